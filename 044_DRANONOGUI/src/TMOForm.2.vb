Imports Common.Logging

Partial Public Class TMOForm

    ''' <summary>
    ''' The fill of an input control whose value has errors.
    ''' </summary>
    Protected Shared ReadOnly ERROR_FILL_COLOR As Color = Color.MistyRose

    ''' <summary>
    ''' Shows the entries of <paramref name="msg"/> at <paramref name="control"/> like the base
    ''' <c>SetError</c> does, and fills the control with the first of <paramref name="fillColors"/>
    ''' while the log holds an error (or worse); otherwise the control keeps its own colour.
    ''' </summary>
    Protected Overloads Function SetError(ByVal control As Control, ByVal msg As Log,
                                          ByVal alignment As ErrorIconAlignment, ByVal maxEntries As Integer,
                                          Optional ByVal htmlIfyMsg As Boolean = True,
                                          Optional ByVal fillColors As Color() = Nothing) As Log
        Dim result As Log = SetError(control, msg, ShowLogEntryTags, True, alignment, maxEntries, htmlIfyMsg)
        If fillColors IsNot Nothing AndAlso fillColors.Length > 0 Then
            If msg IsNot Nothing AndAlso msg.Any(Function(ent) ent.Category >= LogCategories.Error) Then
                control.BackColor = fillColors(0)
            Else
                control.ResetBackColor()
            End If
        End If
        Return result
    End Function

    Partial Public Class SimpleEqualityChangeDetector(Of T)

        ''' <summary>
        ''' The object has changes while the modified object no longer equals the original copy.
        ''' </summary>
        Public Function HasChanges() As Boolean Implements IChangeDetector.HasChanges
            Return Not Object.Equals(Me._original, Me._modified)
        End Function

    End Class

End Class
