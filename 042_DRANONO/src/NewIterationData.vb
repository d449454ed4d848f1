' Exposes the protected setters of IterationData as public Overloads that forward straight to the
' base class, so outside code can build and edit an iteration's data; the constructors forward
' unchanged.
Imports Common
Imports Common.Identified

Public Class NewIterationData : Inherits IterationData

    Public Overloads Sub AddConfiguration(config As SOSUpgradeConfiguration)
        MyBase.AddConfiguration(config)
    End Sub

    Public Overloads Sub ClearConfigurations()
        MyBase.ClearConfigurations()
    End Sub

    Public Overloads Sub SetUserData([data] As Double)
        MyBase.SetUserData([data])
    End Sub

    ''' <summary>
    ''' IterationDataSet orders its groups by each group's first Iteration, so changing this after
    ''' the item has been added to a set breaks that order.
    ''' </summary>
    Public Overloads Sub SetIteration(it As Integer)
        MyBase.SetIteration(it)
    End Sub

    Public Sub New(forSOS As SystemOfSystems, iteration As Integer)
        MyBase.New(forSOS, iteration)
    End Sub

    Public Sub New(forSOS As SystemOfSystems, iteration As Integer, userData As Double)
        MyBase.New(forSOS, iteration, userData)
    End Sub

    Public Sub New(copy As IterationData, forSOS As SystemOfSystems, Optional copyUID As Boolean = False)
        MyBase.New(copy, forSOS, copyUID)
    End Sub

    Public Sub New(copy As IterationData, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

End Class
