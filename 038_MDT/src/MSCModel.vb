' Lets a Model act as an entity of a MicrogridSizingCapability by keeping a reference to that
' capability alongside the SystemOfSystems the base class receives. Constructors given a
' capability take the SystemOfSystems from it. Those given only a SystemOfSystems leave the
' capability reference empty until ResolveMSCReference supplies it.
Imports Common.Logging
Imports Common.Undoing
Imports Common.Exceptions
Imports DRANONO

Public Class MSCModel
    Inherits Model
    Implements IMSCEntity


    Private WithEvents myMSC As MicrogridSizingCapability
    Public ReadOnly Property MicrogridSizingCapability() As MicrogridSizingCapability Implements IMSCEntity.MicrogridSizingCapability
        Get
            Return Me.myMSC
        End Get
    End Property

    Public Sub Install(into As MicrogridSizingCapability, Optional undos As IUndoPack = Nothing) Implements IMSCEntity.Install
        ' Always throws, so an MSCModel can never be installed into a capability through
        ' IMSCEntity.
        Throw New ApplicationError("Cannot install an MSC Model into the MSC capability")
    End Sub

    ''' <summary>
    ''' Through this interface copyUID defaults to False, while the copy constructors default to
    ''' True.
    ''' </summary>
    Public Overloads Function Clone(forMSC As MicrogridSizingCapability, Optional copyUID As Boolean = False) As IMSCEntity Implements IMSCEntity.Clone
        Return New MSCModel(Me, forMSC, copyUID)
    End Function

    ''' <summary>
    ''' This clone leaves the capability reference empty. ResolveMSCReference must be called
    ''' afterwards before MicrogridSizingCapability returns anything but Nothing.
    ''' </summary>
    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        Return New MSCModel(Me, forSOS, copyUID)
    End Function

    Public Sub ResolveMSCReference(msc As MicrogridSizingCapability)
        ' Fills the reference only when it is empty, so a model that already has a capability
        ' keeps it.
        If (Me.myMSC Is Nothing) Then Me.myMSC = msc
    End Sub

    Public Sub New(forMSC As MicrogridSizingCapability)
        MyBase.New(forMSC.SystemOfSystems, String.Empty)
        Me.myMSC = forMSC
    End Sub

    Public Sub New(forMSC As MicrogridSizingCapability, name As String)
        MyBase.New(forMSC.SystemOfSystems, name)
        Me.myMSC = forMSC
    End Sub

    ''' <summary>
    ''' The capability reference and the SystemOfSystems both come from forMSC.
    ''' </summary>
    Public Sub New(copy As MSCModel, forMSC As MicrogridSizingCapability, Optional copyUID As Boolean = True)
        MyBase.New(copy, forMSC.SystemOfSystems, copyUID)
        Me.myMSC = forMSC
    End Sub

    Public Sub New(copy As MSCModel, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
    End Sub

    Public Sub New(copy As MSCModel, Optional copyUID As Boolean = True)
        Me.New(copy, copy.MicrogridSizingCapability, copyUID)
    End Sub

    Public Sub New(forSOS As SystemOfSystems)
        MyBase.New(forSOS, String.Empty)
    End Sub
End Class
