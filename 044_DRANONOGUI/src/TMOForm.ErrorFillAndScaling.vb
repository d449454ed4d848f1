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

    ''' <summary>
    ''' The last scale a designer level asked for. Mono scales a form again each time one of its
    ''' designer levels sets AutoScaleDimensions, so a derived form's controls grew once per level
    ''' (text boxes ran past their tab pages); the form is scaled once, as it loads, by that factor.
    ''' </summary>
    Private _designScale As SizeF = SizeF.Empty
    Private _scaledOnce As Boolean

    Protected Overrides ReadOnly Property ScaleChildren As Boolean
        Get
            Return _scaledOnce
        End Get
    End Property

    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        If _scaledOnce Then MyBase.ScaleControl(factor, specified) Else _designScale = factor
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        If Not _scaledOnce Then
            _scaledOnce = True
            If Not _designScale.IsEmpty Then Scale(_designScale)
        End If
        MyBase.OnHandleCreated(e)
    End Sub

    Partial Public Class SimpleEqualityChangeDetector(Of T)

        ''' <summary>
        ''' The object has changes while the modified object no longer equals the original copy.
        ''' </summary>
        Public Function HasChanges() As Boolean Implements IChangeDetector.HasChanges
            Return Not Object.Equals(Me._original, Me._modified)
        End Function

    End Class

End Class
