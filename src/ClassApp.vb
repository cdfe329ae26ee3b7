' Wraps one shared ClassFlash instance in a remotable object. Most properties pass straight
' through to the flash class, while Dev and Opt also keep local copies. The Get* loaders record a
' done flag so that repeat calls are skipped unless forced. GetAppIni and the Dev and Opt setters
' are the routes by which configuration reaches clsFlash. FlashDoWork hands an operation name to a
' new thread, where ThreadDowork dispatches it to the matching ClassFlash method, and report text
' comes back through ReportFlash and is re-raised as ReportApp.
Imports System.Threading
Imports UP2013Module.ModuleDLL

Public Class ClassApp
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Carries the flash class's text unchanged; for work started by FlashDoWork it fires on the
    ''' worker thread, so UI handlers have to marshal back to their own thread.
    ''' </summary>
    Public Event ReportApp(ByVal rep As String)

    Private mDev As gDeviceStructure
    Private mOpt As gOptionStructure
    ''' <summary>
    ''' WithEvents lets ReportFlash below handle this instance's event; this one instance is shared
    ''' by every operation thread.
    ''' </summary>
    Private WithEvents clsFlash As New ClassFlash
    Private mAppIni As AppIniStructure
    ''' <summary>
    ''' Each mAlreadyGet* flag is set before its read runs, so only a call with force = True repeats
    ''' a read, whether or not the earlier one succeeded.
    ''' </summary>
    Private mAlreadyGetAppIni As Boolean = False
    Private mAlreadyGetDat As Boolean
    Private mAlreadyGetDev As Boolean
    Private mAlreadyGetOpt As Boolean

    Public Delegate Sub VoidDelegate(ByVal rep As String)

    ''' <summary>
    ''' Returning Nothing gives the remoting lease no expiry, so a client's proxy keeps working
    ''' however long it sits idle.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' The getter returns the local copy, which GetDev refreshes; the setter also pushes the value
    ''' into clsFlash.
    ''' </summary>
    Public Property Dev() As gDeviceStructure
        Get
            Return mDev
        End Get
        Set(ByVal value As gDeviceStructure)
            mDev = value
            clsFlash.Dev = mDev
        End Set
    End Property

    Public Property Opt() As gOptionStructure
        Get
            Return mOpt
        End Get
        Set(ByVal value As gOptionStructure)
            mOpt = value
            clsFlash.Opt = value
        End Set
    End Property

    ''' <summary>
    ''' Reads clsFlash.Opt rather than mOpt, so it reflects what the flash class holds; False only
    ''' when that read throws.
    ''' </summary>
    Public Function GetOpt(ByRef opt As gOptionStructure) As Boolean
        Try
            opt = clsFlash.Opt
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property Ok() As Boolean
        Get
            Return clsFlash.Ok
        End Get
        Set(ByVal value As Boolean)
            clsFlash.Ok = value
        End Set
    End Property

    Public WriteOnly Property Cancel() As Boolean
        Set(ByVal value As Boolean)
            clsFlash.Cancel = value
        End Set
    End Property
    Public ReadOnly Property GetCancel() As Boolean
        Get
            Return clsFlash.Cancel
        End Get
    End Property

    Public WriteOnly Property RetryStartByAuto() As Integer
        Set(ByVal value As Integer)
            clsFlash.RetryStartByAuto = value
        End Set
    End Property
    Public ReadOnly Property GetRetryStartByAuto() As Integer
        Get
            Return clsFlash.RetryStartByAuto
        End Get
    End Property

    Public WriteOnly Property StartByAuto() As Integer
        Set(ByVal value As Integer)
            clsFlash.StartByAuto = value
        End Set
    End Property
    Public ReadOnly Property GetStartByAuto() As Integer
        Get
            Return clsFlash.StartByAuto
        End Get
    End Property

    Public WriteOnly Property RetryByAuto() As Integer
        Set(ByVal value As Integer)
            clsFlash.RetryByAuto = value
        End Set
    End Property
    Public ReadOnly Property GetRetryByAuto() As Integer
        Get
            Return clsFlash.RetryByAuto
        End Get
    End Property

    Public WriteOnly Property VerifyByAuto() As Integer
        Set(ByVal value As Integer)
            clsFlash.VerifyByAuto = value
        End Set
    End Property
    Public ReadOnly Property GetVerifyByAuto() As Integer
        Get
            Return clsFlash.VerifyByAuto
        End Get
    End Property

    Public WriteOnly Property StopByAuto() As Boolean
        Set(ByVal value As Boolean)
            clsFlash.StopByAuto = value
        End Set
    End Property
    Public ReadOnly Property GetStopByAuto() As Boolean
        Get
            Return clsFlash.StopByAuto
        End Get
    End Property

    Public WriteOnly Property ShowTouch() As Boolean
        Set(ByVal value As Boolean)
            clsFlash.ShowTouch = value
        End Set
    End Property
    Public WriteOnly Property ReConnect() As Boolean
        Set(ByVal value As Boolean)
            clsFlash.ReConnect = value
        End Set
    End Property

    ''' <summary>
    ''' Reads a fixed INI file under gcBasePath\INI and passes mAppIni to clsFlash only when
    ''' ReadAppIni succeeds; a repeat call without force returns True without reading.
    ''' </summary>
    Public Function GetAppIni(ByVal force As Boolean) As Boolean
        If Not mAlreadyGetAppIni Or force Then
            mAlreadyGetAppIni = True
            Dim appFile As String = gcBasePath & "\INI\eMMC_Partition_MTK_SlcWrRel_Size_X4.ini"
            Dim getApp As Boolean = ModuleApp.ReadAppIni(False, mAppIni, mDev, mOpt, appFile)
            If getApp Then
                clsFlash.AppIni = mAppIni
            End If
            Return getApp
        Else
            Return True
        End If
    End Function

    Public Function GetDat(ByVal force As Boolean) As Boolean
        If Not mAlreadyGetDat Or force Then
            mAlreadyGetDat = True
            Return clsFlash.GetDat
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' On success copies clsFlash.Dev into mDev without pushing it back; a repeat call without
    ''' force returns False, so False does not by itself mean a failed read.
    ''' </summary>
    Friend Function GetDev(ByVal force As Boolean) As Boolean
        If Not mAlreadyGetDev Or force Then
            mAlreadyGetDev = True
            Dim b As Boolean = clsFlash.GetDev
            If b Then
                mDev = clsFlash.Dev
            End If
            Return b
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Friend overload taking a force flag; on success it refreshes mOpt from clsFlash.Opt.
    ''' </summary>
    Friend Function GetOpt(ByVal force As Boolean) As Boolean
        If Not mAlreadyGetOpt Or force Then
            mAlreadyGetOpt = True
            Dim b As Boolean = clsFlash.GetOpt
            If b Then
                mOpt = clsFlash.Opt
            End If
            Return b
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Forwards each string unchanged, on the thread that raised it.
    ''' </summary>
    Private Sub ReportFlash(ByVal rep As String) Handles clsFlash.ReportFlash
        RaiseEvent ReportApp(rep)
    End Sub

    ''' <summary>
    ''' Starts a new foreground thread for each call and returns True at once; the outcome arrives
    ''' only through ReportApp, and overlapping calls act on the same clsFlash concurrently.
    ''' </summary>
    Public Function FlashDoWork(ByVal oper As String) As Boolean
        Dim thread As New Threading.Thread(AddressOf ThreadDowork)
        thread.Start(oper)
        Return True
    End Function

    ''' <summary>
    ''' Stores the name in clsFlash.Oper for every value, including Cancel, then runs the matching
    ''' method synchronously on this thread; a name that matches no case only sets Oper.
    ''' </summary>
    Public Sub ThreadDowork(ByVal oper As Object)
        Dim opr As String = oper
        clsFlash.Oper = opr
        Select Case opr
            Case "Cancel" : clsFlash.Cancel = True
            Case "MassProgram" : clsFlash.MassProgram()
            Case "AutoProgram" : clsFlash.AutoProgram()
            Case "CheckId" : clsFlash.CheckId()
            Case "ReadFlash" : clsFlash.ReadFlash()
            Case "EraseFlash" : clsFlash.EraseFlash()
            Case "BlankFlash" : clsFlash.BlankFlash()
            Case "ProgramFlash" : clsFlash.ProgramFlash()
            Case "VerifyFlash" : clsFlash.VerifyFlash()
            Case "CheckMaster" : clsFlash.CheckMaster()
            Case "ScanMaster" : clsFlash.ScanMaster()
            Case "ScanChip" : clsFlash.ScanChip()
        End Select
    End Sub

End Class
