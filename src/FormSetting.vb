' Holds the per-instance private state of a designer-generated Windows Forms settings form,
' including device, option, report and INI structures and several flags, all starting at their
' language defaults unless initialized here.
Option Explicit On

Imports UP2013Module.ModuleDLL
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    Private mDev As gDeviceStructure
    Private mMaster As Boolean
    Private mProgramerMbVerE As Boolean

    Private mAppIniFileName As String
    Private mOpt As gOptionStructure
    Private mOk As Boolean
    Private mProNo As Integer
    Private mLanguage As String
    Private mRep As gReportStructure

    Private mUpdateAppDevOpt As Boolean
    Private mShowType As String
    ''' <summary>
    ''' True until FormSetting_Shown ends, so the designer's initial values raise no prompts.
    ''' </summary>
    Private mBusy As Boolean = True
    Private mAppIni As AppIniStructure
    Private mFormCloseType As String
    Private mShowAbout As Boolean
    Private mCheckAppRmi As Integer

    ''' <summary>
    ''' Created along with the form, so each FormSetting owns one FormMsgBox instance for its whole
    ''' lifetime.
    ''' </summary>
    Private frmMsg As New FormMsgBox
    Private mEraseTimesSelectedIndex As Integer

    ''' <summary>
    ''' Holds the numeric value 0 until assigned.
    ''' </summary>
    Private mSetCfgModeNum As ModulePR_SLC_UD_GP_XCC_BMC.eSetCfgMode
    ''' <summary>
    ''' Stays Nothing until an array is assigned.
    ''' </summary>
    Private mSetCfgEcsdVal As Byte()
End Class
