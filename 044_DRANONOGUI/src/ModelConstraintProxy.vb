''' <summary>
''' Specializes ResponseFunctionProxy for ModelConstraint and passes the tag unchanged to the base
''' constructor.
''' </summary>
Public Class ModelConstraintProxy
    Inherits ResponseFunctionProxy(Of ModelConstraint)
    Public Sub New(ByVal tag As Object)
        MyBase.new(tag)
    End Sub
End Class
