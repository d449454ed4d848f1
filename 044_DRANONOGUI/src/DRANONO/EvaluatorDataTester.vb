Imports DRANONO.GUI
Imports Common.Entities

Namespace Global.DRANONO

''' <summary>
''' A base class for both <see cref="ModelDataTester" /> and <see cref="SOSDataTester" />.  Contains a single property
''' used to track an <see cref="Evaluator" />.
''' </summary>
Public MustInherit Class EvaluatorDataTester
  Inherits DataTester

  ''' <summary>
  ''' Gets or sets the <see cref="Evaluator" /> object that is tested by this <see cref="EvaluatorDataTester" />.
  ''' </summary>
  Public Property Evaluator As Evaluator

  ''' <summary>
  ''' Creates a new instance of <see cref="EvaluatorDataTester" /> that wraps the given <see cref="Evaluator" />.
  ''' </summary>
  ''' <param name="evaler">The <see cref="Evaluator" /> object tested by this <see cref="EvaluatorDataTester" />.</param>
  Protected Sub New(ByVal evaler As Evaluator)
    ' Stored as given. Nothing is accepted, since no check is made here.
    Me.Evaluator = evaler
  End Sub

End Class

End Namespace
