' Shows modal prompts through the shared frmMsg form and writes each prompt to the log through
' ReportSaveLog. MsgOk shows an OK-only prompt, while Msg adds a Cancel button and returns whether
' the user chose OK. The QC verify button handler sets mBusy while it runs, asks for confirmation
' through Msg, and on OK switches the settings to verify-only.
Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form


    Private Function MsgOk(ByVal info As String, Optional ByVal title As String = "") As Boolean
        '显示一个警告/提示窗口，它有一个按钮：[确定]
        '对话框在屏幕中心显示，模态主窗口，一直等待用户的点击，返回是否确定的结果
        frmMsg.Title = Lang("算法警告", "APP Warning") & title
        frmMsg.Info = info
        frmMsg.CancelVisible = False
        ' The log entry is written before the dialog opens, so it records only the message and not
        ' the user's answer.
        ReportSaveLog(Lang("算法警告信息：", "APP Warning: ") & info, True, False)
        frmMsg.ShowDialog()
        Return frmMsg.Ok
    End Function

    Private Function Msg(ByVal info As String) As Boolean
        '显示一个警告/提示窗口，它有两个按钮：[确定][取消]
        '对话框在屏幕中心显示，模态主窗口，一直等待用户的点击，返回是否确定的结果
        frmMsg.Title = Lang("算法警告", "APP Warning")
        frmMsg.Info = info
        frmMsg.CancelVisible = True
        frmMsg.ShowDialog()
        Dim ret As Boolean = frmMsg.Ok
        Dim s As String = Lang("【取消】", "[Cancel]")
        If ret Then s = Lang("【确定】", "[Ok]")
        ' The log entry is written after the dialog closes, so it can include which button the
        ' user chose.
        ReportSaveLog(Lang("算法警告信息：", "APP Warning: ") & info & Lang(" (用户选择了", ", User selected") & s & Lang("操作)", ""), True, False)
        Return ret
    End Function

    Private Function Msg(ByVal info As String, ByVal question As String) As Boolean
        '显示一个警告/提示窗口，它有两个按钮：[确定][取消]
        '对话框在屏幕中心显示，模态主窗口，一直等待用户的点击，返回是否确定的结果
        Return Msg(info & vbCrLf & question)
    End Function


#Region " Event handlers "

    Private Sub ButtonQcVerifySetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonQcVerifySetting.Click
        If mBusy Then Exit Sub
        mBusy = True

        Dim s As String = "选择【" & ButtonQcVerifySetting.Text & "】，后续烧录将按照已烧录芯片的校验设置进行：选择了〖校验+整片校验〗操作。注意：如果芯片已经Set PSA Mode，指定寄存器值在上电后会复位默认值(0x00)，芯片不能在校验操作后焊接生产！请慎重选择与核对确认。"
        Beep()
        If Msg(s, "是否继续？") Then
            ' Only on OK do the settings change: only Verify stays checked, full-chip verify is
            ' selected, and the auto tab is shown. Cancel leaves everything unchanged.
            CheckBoxBlank.Checked = False
            CheckBoxErase.Checked = False
            CheckBoxProgram.Checked = False
            CheckBoxVerify.Checked = True
            RadioButtonVerifyFull.Checked = True
            CheckBoxEraseLast.Checked = False
            TabControlAlgo.SelectTab(TabPageAuto)
        End If

        mBusy = False
    End Sub

#End Region

End Class
