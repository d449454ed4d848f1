Imports Common.Entities
Imports Common.Logging

Partial Public NotInheritable Class UtilFuncs

    ''' <summary>
    ''' Puts the given items on the clipboard as one archive in the given format; the counterpart
    ''' of <see cref="PasteItemsFromClipboard"/>. The DRANONO GUI helper does the work.
    ''' </summary>
    ''' <param name="ver">The application version the items are written for; the running version when Nothing.</param>
    Public Shared Function CopyItemsToClipboard(Of T As IEntity)(items As IEnumerable(Of T), Optional format As String = "Archive",
                                                              Optional ver As Version = Nothing, Optional errLog As Log = Nothing) As Log
        Return DRANONO.GUI.UtilFuncs.CopyItemsToClipboard(Of T)(items, format, If(ver, My.Application.Info.Version), errLog)
    End Function

    ''' <summary>
    ''' Shows a Boolean data member in a check box bound through its CheckState and writes it back as
    ''' a Boolean: the Format and Parse handlers do the conversion that Mono's binding does not make.
    ''' </summary>
    Public Shared Sub ConvertCheckStateBindings(ParamArray boxes As CheckBox())
        For Each box As CheckBox In boxes
            Dim b As Binding = box.DataBindings("CheckState")
            If b Is Nothing Then Continue For
            AddHandler b.Format, Sub(sender As Object, e As ConvertEventArgs)
                                     If TypeOf e.Value Is Boolean Then e.Value = If(CBool(e.Value), CheckState.Checked, CheckState.Unchecked)
                                 End Sub
            AddHandler b.Parse, Sub(sender As Object, e As ConvertEventArgs)
                                    If TypeOf e.Value Is CheckState Then e.Value = (CType(e.Value, CheckState) = CheckState.Checked)
                                End Sub
        Next
    End Sub

End Class
