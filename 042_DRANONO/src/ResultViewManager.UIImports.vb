Imports Common.CollectionExtensions
Imports Common.Entities
Imports Common.Events
Imports Common.UndoRedoManagement
Imports DRANONO.UI.Controls
Imports Common.Commands
Imports Common.PerformRestorable
Imports DRANONO.UI
Imports Common.Exceptions
Imports ProOpta
Imports Common
Imports Common.LocalizationHelper
Imports Common.ComponentModel
Imports Common.Util

Partial Public Class ResultViewManager
  Inherits Entity

#Region " Events "
#End Region

End Class
