' Gives ResponseFunction a reference to an owning entity whose events the class can handle.
Option Strict On

Imports Common.Util
Imports Common.Entities
Imports Common.Events.UtilFuncs
Imports Common.Events
Imports Common.Undoing
Imports Common.Identified
Imports Common.Databinding

Partial Public MustInherit Class ResponseFunction
    Inherits Entity

#Region " Properties "

    ''' <summary>
    ''' Because of WithEvents, assigning a new owner moves any Handles-bound handlers off the
    ''' previous one.
    ''' </summary>
    Protected WithEvents myOwner As IEntity

#End Region

End Class
