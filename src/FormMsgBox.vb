''' <summary>
''' Modal message box of the settings dialog: Title as the caption, Info as the text, an OK button
''' and, when CancelVisible, a Cancel button. Ok tells whether OK closed it.
''' </summary>
Public Class FormMsgBox
    Inherits System.Windows.Forms.Form

    Friend Title As String = ""
    Friend Info As String = ""
    Friend CancelVisible As Boolean
    Friend Ok As Boolean

    Private ReadOnly txtInfo As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}
    Private WithEvents btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        buttons.Controls.AddRange({btnCancel, btnOk})
        Controls.Add(txtInfo)
        Controls.Add(buttons)
        AcceptButton = btnOk : CancelButton = btnCancel
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(480, 200)
    End Sub

    Private Sub FormMsgBox_Load(sender As Object, e As EventArgs) Handles Me.Load
        Ok = False
        Text = Title
        txtInfo.Text = Info
        btnCancel.Visible = CancelVisible
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Ok = True
    End Sub
End Class
