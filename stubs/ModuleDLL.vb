' Stand-in for the programmer host's shared module UP2013Module.ModuleDLL (not available here):
' only the types and members the plug-in uses. Names that the callers use for one value share it.
Namespace UP2013Module
    Public Module ModuleDLL
        ''' <summary>Root folder of the host (INI\, DAT\, App\, SIM\); the host sets it at start.</summary>
        Public gcBasePath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)

        Public Enum gRes
            Fail = 0 : r0_Fail = 0 : NO = 0 : [Error] = 0 : eResErr = 0
            OK = 1 : Pass = 1 : Correct = 1 : r1_Pass = 1 : eResOk = 1
            LoadFwOk = 2
            Start = 3
            Busy = 4
            NoChange = 5
            WaitTouch = 6
            NoTouch = 7
            ErrTouch = 9
            NoChipPresent = 10
            r11_Nothing = 11
            cWait = 12
            Unknown = 13
            CommError = 128
            r255_All = 255
        End Enum

        Public Enum gColor
            Black = 0 : cBlack = 0
            Red = 1 : cRed = 1
            Blue = 2
            Green = 3 : GreenColor = 3
            GreenStop = 4
            RedError = 5
            Alarm = 6
            cBackNone = 7
        End Enum

        ''' <summary>Partition numbers as the plug-in counts its areas (0 USER, 1 EXT_CSD, 2 BOOT1).</summary>
        Public Enum ePartitionType
            eMmcPartitionBootArea1 = 2
        End Enum

        Public Enum gCopyCode
            Normal = 0
        End Enum

        Public Structure gDeviceStructure
            Public Device As String
            Public Manu As String
            Public IdDevNand As String
            Public IdManuNand As String
            Public LgoName() As String
            Public LibSum As Integer
            Public Md As Integer
            Public SizeNand() As Long
            Public SizeNandPage() As Integer
            Public SizeNandBlock() As Long
            Public SizeNandBlockSum() As Integer
        End Structure

        Public Structure gOptionStructure
            Public AppId As Integer
            Public AppName As String
            Public BasePath As String
            Public Beep As Boolean
            Public BufferPath As String
            Public CheckTouch As Boolean
            Public ChecksumAlgo As String
            Public ChecksumValue() As String
            Public FileName() As String
            Public IdDevEmmc() As String
            Public IdManuEmmc() As String
            Public IdDevNandNow As String
            Public IdManuNandNow As String
            Public ImageName As String
            Public Language As String
            Public LockImage As Boolean
            Public MassMode As Boolean
            Public MbVer As String
            Public MdNc() As Integer
            Public NoneBuffer As Boolean
            Public ProjectName As String
            Public PulseNand As Integer
            Public TimeOutNand As Integer
            Public TimeEraseNand As Integer
            Public TimeOutNandMlc As Integer
            Public SelectAreaSize() As Long
            Public StartByAuto As Boolean
            Public StartByWait As Boolean
            Public StartByWaitTimes As Integer
        End Structure

        Public Structure gPartStructure
            Public ParAddrFile(,) As Long
            Public ParAddrCard(,) As Long
            Public ParAddrChip(,) As Long
            Public ParSize(,) As Long
            Public ParCheckSum(,) As Long
            Public DataSize() As Long
            Public AreaCheckSum() As Long
            Public ParType As String
        End Structure

        Public Structure gReportStructure
            Public AppId As Integer
            Public Oper As String
            Public OperByUpMain As String
            Public Info As String
            Public Log As String
            Public TipAll As String
            Public ProgText As String
            Public Ts As String
            Public Color As gColor
            Public Md As Integer
            Public MdNc As Integer
            Public MdStart As Integer
            Public Rmd As Integer
            Public TouchOk As Integer
            Public RetryByAuto As Integer
            Public StartByAuto As Integer
            Public VerifyByAuto As Integer
            Public RunByRetry As Integer
            Public RunByStart As Integer
            Public RunByVerify As Integer
            Public TotalTimes As Integer
            Public MassMode As Boolean
            Public CommError As Boolean
            Public StopByAuto As Boolean
            Public Prog As Double
            Public Times As Double
            Public Res() As gRes
            Public Tip() As String
            Public ResAll As gRes
        End Structure
    End Module
End Namespace
