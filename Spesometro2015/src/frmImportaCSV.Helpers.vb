' Helpers for the CSV import form: cleaning and truncating field strings, clearing the shared Dato
' array, closing and disposing the form, and syncing the model option buttons with frmModello's
' tab pages. AbilitaOpt reads frmModello's tab state, so it relies on that form's tabs being set
' up first.
Partial Public Class frmImportaCSV

    ''' <summary>
    ''' Strips spaces, dots, colons, semicolons and commas, and also hyphens unless
    ''' tsTieniTrattini is True. For example, "12.345-6" gives "123456", or "12345-6" with
    ''' tsTieniTrattini True.
    ''' </summary>
    Private Function TogliSpazi(ByVal tsCampo As String, Optional ByVal tsTieniTrattini As Boolean = False) As String
        TogliSpazi = Trim(Replace(tsCampo, " ", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ".", ""))
        If tsTieniTrattini = False Then
            TogliSpazi = Trim(Replace(TogliSpazi, "-", ""))
        End If
        TogliSpazi = Trim(Replace(TogliSpazi, ":", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ";", ""))
        TogliSpazi = Trim(Replace(TogliSpazi, ",", ""))
    End Function
    ''' <summary>
    ''' Returns at most the first vblLen characters, leaving shorter strings unchanged; for example
    ''' ("ABCDEF", 3) gives "ABC".
    ''' </summary>
    Private Function VBL(ByVal vblCampo As String, ByVal vblLen As Integer) As String
        VBL = Strings.Left(vblCampo, vblLen)
    End Function

    Private Sub cmdEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsci.Click
        Me.Close()
    End Sub

    Private Sub frmImportaCSV_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Disposing on close means this instance cannot be shown again, so reopening needs a new
        ' instance.
        Me.Dispose()
    End Sub
    Private Sub SvuotaDato()
        Dim i As Integer
        ' Resets every slot from 0 to the upper bound to Nothing, keeping the array's size.
        For i = 0 To UBound(Dato)
            Dato(i) = vbNullString
        Next
    End Sub

    Public Sub AbilitaOpt()
        ' Each option follows the Enabled state of the tab page with the matching key.
        optModelloFA.Enabled = frmModello.tabModello.TabPages("UiTabPageFA").Enabled
        optModelloSA.Enabled = frmModello.tabModello.TabPages("UiTabPageSA").Enabled
        optModelloBL.Enabled = frmModello.tabModello.TabPages("UiTabPageBL").Enabled
        optModelloFE.Enabled = frmModello.tabModello.TabPages("UiTabPageFE").Enabled
        optModelloNE.Enabled = frmModello.tabModello.TabPages("UiTabPageNE").Enabled
        optModelloDF.Enabled = frmModello.tabModello.TabPages("UiTabPageDF").Enabled
        optModelloFR.Enabled = frmModello.tabModello.TabPages("UiTabPageFR").Enabled
        optModelloNR.Enabled = frmModello.tabModello.TabPages("UiTabPageNR").Enabled
        optModelloFN.Enabled = frmModello.tabModello.TabPages("UiTabPageFN").Enabled
        optModelloTU.Enabled = frmModello.tabModello.TabPages("UiTabPageTU").Enabled
        optModelloSE.Enabled = frmModello.tabModello.TabPages("UiTabPageSE").Enabled
        ' Select Case True checks the first enabled option in the order FA, BL, FE, TU. For
        ' example, if FA is disabled and BL is enabled, BL is checked. The other options are never
        ' picked here, and if none of these four is enabled, no option's Checked state is changed.
        Select Case True
            Case optModelloFA.Enabled
                optModelloFA.Checked = True
            Case optModelloBL.Enabled
                optModelloBL.Checked = True
            Case optModelloFE.Enabled
                optModelloFE.Checked = True
            Case optModelloTU.Enabled
                optModelloTU.Checked = True
        End Select
    End Sub

End Class
