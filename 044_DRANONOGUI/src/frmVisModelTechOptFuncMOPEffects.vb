Option Explicit On
Option Infer Off
Option Strict On

Imports Common.Entities
Imports Common.Filesystem
Imports Common.Identified
Imports Common.Math.Numerics
Imports Common.Units
Imports Common.Collections
Imports DRANONO.GUI.Controls

Public Class frmVisModelTechOptFuncMOPEffects


#Region "Properties"

    Protected WithEvents myFunc As [Function]

#End Region

#Region "Properties - Builders"

    Protected Overrides Function BuildEffectsPlot(ByVal forSubOpt As TechnologySuboption) As ucTechOptEffectsPlot
        ' Uses myFunc, so a call made before the constructor assigns it builds a plot with a
        ' Nothing function.
        Return New ucTechOptFunctionMOPEffectsPlot(myFunc, forSubOpt)
    End Function

#End Region

#Region "Construction/Destruction"

    ''' <summary>
    ''' Designer-only constructor; leaves myFunc Nothing.
    ''' </summary>
    Protected Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' func must not be Nothing, because func.Model is read before the base constructor runs.
    ''' </summary>
    Public Sub New(ByVal func As ModelFunction, ByVal parent As Form, _
                   ByVal utils As Utilities)
        MyBase.New(func, func.Model, parent, utils)

        'Windows Form Designer Required call
        InitializeComponent()

        'Add constructor guts here
        myFunc = func

    End Sub

#End Region

End Class
