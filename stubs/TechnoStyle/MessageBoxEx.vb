' A small working stand-in for the maker's library: a message box centred on its owner window.
Namespace Global.TechnoStyle

    ''' <summary>
    ''' Builds a modal form with an Error or Question icon or none, text wrapped at 600 pixels, and
    ''' Yes/No buttons or a lone OK that also cancels; the default button index is the enum value
    ''' divided by 256, so Button2 (256) picks 1, clamped to the last button.
    ''' </summary>
    Public Class MessageBoxEx
        ''' <summary>Shows a modal message box centred on vOwner and gives the button pressed.</summary>
        Public Shared Function Show(vOwner As IWin32Window, vText As String, vCaption As String,
                                    vButtons As MessageBoxButtons, vIcon As MessageBoxIcon,
                                    vDefaultButton As MessageBoxDefaultButton) As DialogResult
            Dim lResults As DialogResult()
            Select Case vButtons
                Case MessageBoxButtons.YesNo : lResults = {DialogResult.Yes, DialogResult.No}
                Case Else : lResults = {DialogResult.OK}
            End Select
            Dim lCaptions As New Dictionary(Of DialogResult, String) From {
                {DialogResult.OK, "OK"}, {DialogResult.Yes, "はい(&Y)"}, {DialogResult.No, "いいえ(&N)"}}
            Dim lIcon As Icon = Nothing
            Select Case vIcon
                Case MessageBoxIcon.Error : lIcon = SystemIcons.Error
                Case MessageBoxIcon.Question : lIcon = SystemIcons.Question
            End Select

            Using lForm As New Form With {.Text = vCaption, .FormBorderStyle = FormBorderStyle.FixedDialog,
                                          .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False,
                                          .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
                                          .Padding = New Padding(12),
                                          .StartPosition = If(vOwner Is Nothing, FormStartPosition.CenterScreen, FormStartPosition.CenterParent)}
                Dim lTable As New TableLayoutPanel With {.AutoSize = True, .ColumnCount = 2, .RowCount = 2, .Dock = DockStyle.Fill}
                If lIcon IsNot Nothing Then
                    lTable.Controls.Add(New PictureBox With {.Image = lIcon.ToBitmap, .Size = New Size(32, 32), .Margin = New Padding(0, 0, 12, 0)}, 0, 0)
                End If
                lTable.Controls.Add(New Label With {.Text = vText, .AutoSize = True, .MaximumSize = New Size(600, 0), .Margin = New Padding(0, 8, 0, 16)}, 1, 0)
                Dim lPanel As New FlowLayoutPanel With {.AutoSize = True, .Anchor = AnchorStyles.Right, .WrapContents = False}
                lTable.Controls.Add(lPanel, 0, 1)
                lTable.SetColumnSpan(lPanel, 2)
                For Each lResult In lResults
                    Dim lButton As New Button With {.Text = lCaptions(lResult), .DialogResult = lResult, .AutoSize = True}
                    lPanel.Controls.Add(lButton)
                    If lResults.Length = 1 Then lForm.CancelButton = lButton
                Next
                lForm.Controls.Add(lTable)
                ' Without a Cancel button the box cannot be closed but by a button, as a message box.
                lForm.ControlBox = lForm.CancelButton IsNot Nothing
                Dim lDefault As Button = CType(lPanel.Controls(Math.Min(CInt(vDefaultButton) \ 256, lResults.Length - 1)), Button)
                lForm.AcceptButton = lDefault
                lForm.ActiveControl = lDefault
                Return lForm.ShowDialog(vOwner)
            End Using
        End Function
    End Class
End Namespace
