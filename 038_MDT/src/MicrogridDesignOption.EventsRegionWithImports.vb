Imports System.Drawing
Imports System.Windows.Forms
Imports Common.Collections
Imports Common.Distributions
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Identification
Imports Common.Progress
Imports Common.Random
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Util
Imports sollenix.common.Numeric

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity

#Region " EVENTS "




#End Region

End Class
