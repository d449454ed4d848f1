Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Common.Events.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Reflection
Imports Common.ManagedUnits
Imports Common.Numeric
Imports Common.Progress
Imports libjegafe_m_r_mt_dl

<Common.Util.TypeName("sizing inputs")>
Partial Public Class MicrogridSizingCapability
    Inherits SiteEntity

#Region "Fields"

#End Region

#Region "Events"

#Region "MyDERsList Events"

    ''' <summary>
    ''' Shares the ModifyingListEventArgs(Of DER) argument type with AfterAddingDER, so one handler
    ''' method can serve both add events.
    ''' </summary>
    Public Event AddingDER As EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of DER))
    Public Event AfterAddingDER As EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of DER))
    ''' <summary>
    ''' Only the completed add carries undo event args. The other add events use plain list args.
    ''' </summary>
    Public Event AddedDER As EventHandler(Of MicrogridSizingCapability, ModifiedListWithUndoEventArgs(Of DER))
    ''' <summary>
    ''' Carries ModifyListCanceledEventArgs(Of DER), an argument type separate from the other add
    ''' events, so cancel handlers need their own signature.
    ''' </summary>
    Public Event AddDERCanceled As EventHandler(Of MicrogridSizingCapability, ModifyListCanceledEventArgs(Of DER))

    ''' <summary>
    ''' Uses the same argument type as the adding events, so a single ModifyingListEventArgs(Of DER)
    ''' handler can be attached to adding and removing alike.
    ''' </summary>
    Public Event RemovingDER As EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of DER))
    Public Event AfterRemovingDER As EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of DER))

#End Region

#End Region

End Class
