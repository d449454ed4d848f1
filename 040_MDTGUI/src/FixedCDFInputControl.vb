' Edits a fixed-CDF distribution by handing the distribution object to a form binding source when
' the control loads. The control wraps the given distribution or a new one, and input checking is
' delegated to the distribution's own check.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports Common.Util
Imports Common.Distributions
Imports Common.Logging
Imports Common.Windows

Public Class FixedCDFInputControl
  Inherits Common.Distributions.GUI.DistributionInputControl

#Region " SHARED "

  Public Shared ReadOnly DIST_TYPE As Type = GetType(FixedCDFDist)

#End Region

#Region " CONSTRUCTORS "

  Public Sub New(Optional initDist As FixedCDFDist = Nothing)
    ' A Nothing argument is replaced by a new distribution, so myFixedDist is not Nothing after
    ' construction.
    MyBase.New(If(initDist, New FixedCDFDist()))

    'This call is required by the Windows Form Designer.
    Me.InitializeComponent()

    'add any initialization after the InitializeComponent() call.
    Me.myFixedDist = DirectCast(Me.myDist, FixedCDFDist)

  End Sub

#End Region

#Region " PROPERTIES "

  Protected WithEvents myFixedDist As FixedCDFDist
  Public ReadOnly Property Distribution As FixedCDFDist
    Get
      Return myFixedDist
    End Get
  End Property

#End Region

#Region " METHS "

  Public Overrides Function CheckAllInput() As Log
    Return myFixedDist.CheckDistribution
  End Function

#End Region

#Region " EVENT HANDLERS "

  Protected Overrides Sub OnLoad(e As System.EventArgs)

    MyBase.OnLoad(e)

    ' Error markers are refreshed before the binding source receives its data source.
    Me.UpdateAllErrorIndicators()
    Me.FixedCDFDistBindingSource.DataSource = Me.myFixedDist

  End Sub

#End Region

End Class
