''' <summary>
''' Shows the application's about window. On load it puts the version into the title and a label,
''' removes some tabs, and adds a pvlib entry to the library list when that plugin is present. The
''' main tab strip is owner-drawn: the licenses, credits and contacts tabs are drawn as captions
''' taken from their Tag, and every other tab as a logo from an image list. Pressing Escape closes
''' the form, and links in the contacts label open through the shell.
''' </summary>
Public Class frmSplash

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' The designer runs OnLoad too, so the runtime changes are skipped there.
        If Not DesignMode Then
            Text = "The Microgrid Design Toolkit v" & My.Application.Info.Version.ToString
            CenterToScreen()
            MaximizeBox = False
            labVersion.Text = "Version " & My.Application.Info.Version.ToString

            tcLicenses.TabPages.Remove(tpWNTRLicense)
            tcDescriptions.TabPages.Remove(tpWNTRDesc)
            tcMain.TabPages.Remove(tpCredits)

            If UtilFuncs.HavePVLibPlugin() Then
                With labLibraries
                    ' The label grows by 60 pixels so the appended entry has room.
                    .Height += 60
                    .Text += "<hr><br>" &
                             "<font size=""4""><b>pvlib python:</b></font><br>" &
                             "pvlib python is a community developed toolbox that provides a set of functions and classes for simulating the performance of photovoltaic energy systems and accomplishing related tasks.<br>" &
                             "****BSD 3-clause<br>"
                End With
            End If
        End If
    End Sub

    Private Sub frmSplash_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar() = ChrW(Keys.Escape) Then
            Close()
        End If
    End Sub

    Private Sub tcMain_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles tcMain.DrawItem
        Dim tp As TabPage = tcMain.TabPages.Item(e.Index)

        ' Only the licenses tab gets the Info background; the credits and contacts tabs use the
        ' Control color.
        Dim br As Brush = If(tp Is tpLicenses, SystemBrushes.Info, SystemBrushes.Control)

        If tp Is tpLicenses OrElse
           tp Is tpCredits OrElse
           tp Is tpContacts Then

            Dim fm As New StringFormat With
                {
                    .Alignment = StringAlignment.Center,
                    .LineAlignment = StringAlignment.Center
                }
            With e.Graphics
                .FillRectangle(br, e.Bounds)
                Using textBrush As New SolidBrush(tp.ForeColor)
                    ' The caption comes from Tag, so each of these tabs needs a non-null Tag or
                    ' ToString throws.
                    .DrawString(tp.Tag.ToString(),
                                tp.Font,
                                textBrush,
                                e.Bounds,
                                fm)
                End Using
            End With
            fm.Dispose()
        Else
            With e.Graphics
                .FillRectangle(Brushes.White, e.Bounds)
                ' The logo is picked by tab position, so the image list order must match the tab
                ' order.
                Dim img = ilLogos.Images(e.Index)

                Dim width = e.Bounds.Width
                Dim height = e.Bounds.Height
                Dim imageWidth = img.Width
                Dim imageHeight = img.Height
                Dim xDiff = width - imageWidth
                Dim yDiff = height - imageHeight
                ' This centers the logo: with bounds 100 wide and an image 60 wide, xDiff is 40
                ' and the offset is Left+20.
                Dim xOffset = e.Bounds.Left + CInt(xDiff / 2)
                Dim yOffset = e.Bounds.Top + CInt(yDiff / 2)

                .DrawImage(img, xOffset, yOffset)

            End With
        End If

    End Sub

    Private Sub cslContacts_LinkClicked(sender As Object, e As C1.Win.C1SuperTooltip.C1SuperLabelLinkClickedEventArgs) Handles cslContacts.LinkClicked
        ' The link's HRef is passed to the shell, which opens it with its default handler.
        Process.Start(e.HRef)
    End Sub

End Class
