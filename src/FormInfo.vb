''' <summary>
''' Modal notice: Info as the text and, when ListVisible, a list of rows (Checks, Names, Notes)
''' whose ticks the user can change unless Lock is set. YesNo shows Yes/No buttons in place of
''' OK/Cancel; Yes, No, Ok and Cancel tell which one closed it.
''' </summary>
Public Class FormInfo
    Inherits System.Windows.Forms.Form

    Friend Info As String = ""
    Friend YesNo As Boolean
    Friend ListVisible As Boolean
    Friend Lock As Boolean
    Friend Names() As String
    Friend Notes() As String
    Friend Checks() As Boolean
    Friend Yes, No, Ok, Cancel As Boolean

    Private ReadOnly txtInfo As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}
    Private WithEvents lstRows As New ListView With {.View = View.Details, .CheckBoxes = True, .Dock = DockStyle.Bottom, .Height = 220, .FullRowSelect = True}
    Private WithEvents btnFirst As New Button
    Private WithEvents btnSecond As New Button
    ''' <summary>
    ''' mShown stays False until the rows are filled at the end of Load, so the Lock check does not
    ''' block the ticks set from Checks while the rows are added.
    ''' </summary>
    Private mShown As Boolean

    Public Sub New()
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        buttons.Controls.AddRange({btnSecond, btnFirst})
        lstRows.Columns.Add("", 200) : lstRows.Columns.Add("", 420)
        Controls.Add(txtInfo)
        Controls.Add(lstRows)
        Controls.Add(buttons)
        ' Enter clicks btnFirst and Esc clicks btnSecond, so the keyboard goes through the same
        ' handlers and sets the same flags as the mouse.
        AcceptButton = btnFirst : CancelButton = btnSecond
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(640, 420)
    End Sub

    Private Sub FormInfo_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' All four flags are cleared here, so closing the window by the title bar leaves every one
        ' False.
        Yes = False : No = False : Ok = False : Cancel = False
        txtInfo.Text = Info
        btnFirst.Text = If(YesNo, "Yes", "OK")
        btnSecond.Text = If(YesNo, "No", "Cancel")
        lstRows.Visible = ListVisible
        lstRows.Items.Clear()
        ' Names sets the row count. Notes and Checks may be Nothing or shorter, and a missing
        ' entry gives an empty note and an unticked box.
        If ListVisible AndAlso Names IsNot Nothing Then
            For i As Integer = 0 To Names.Length - 1
                Dim row As ListViewItem = lstRows.Items.Add(Names(i))
                row.SubItems.Add(If(Notes IsNot Nothing AndAlso i < Notes.Length, Notes(i), ""))
                row.Checked = Checks IsNot Nothing AndAlso i < Checks.Length AndAlso Checks(i)
            Next
        End If
        mShown = True
    End Sub

    Private Sub lstRows_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstRows.ItemCheck
        ' Setting NewValue back to CurrentValue cancels the user's tick change while the box still
        ' raises the event.
        If Lock AndAlso mShown Then e.NewValue = e.CurrentValue
    End Sub

    Private Sub btnFirst_Click(sender As Object, e As EventArgs) Handles btnFirst.Click
        ' Only one of the two flags for this button is set, chosen by YesNo.
        If YesNo Then Yes = True Else Ok = True
        Close()
    End Sub

    Private Sub btnSecond_Click(sender As Object, e As EventArgs) Handles btnSecond.Click
        If YesNo Then No = True Else Cancel = True
        Close()
    End Sub
End Class
