Imports UP2013Module.ModuleDLL

''' <summary>
''' Register access used by the partition-configuration steps: EXT_CSD writes to the sockets
''' selected on the shared driver, and reads of one socket's EXT_CSD by its index. ClassFlash
''' hands in the driver and settings at every operation; while Cancel is set nothing reaches the
''' chip.
''' </summary>
Friend Class ClassAccess
    Public Event ReportAcc(ByVal rep As String)

    Friend Property Dll As UP2013DLL.ClassDll
    Friend Property Dev As gDeviceStructure
    Friend Property Opt As gOptionStructure
    Friend Property AppIni As AppIniStructure
    Friend Property Rep As gReportStructure
    Friend Property Cancel As Boolean

    Friend Function EmmcWriteExtCsd(ByVal index As Integer, ByVal value As Integer) As gRes
        If Cancel Then Return gRes.Fail
        Return Dll.EmmcWriteExtCsd(index, value)
    End Function

    ''' <summary>socket is the index 0..8; dat (512 bytes) is left as it was on failure.</summary>
    Friend Function EmmcReadExtCsd(ByVal socket As Integer, ByRef dat() As Byte) As gRes
        If Cancel Then Return gRes.Fail
        Return Dll.EmmcReadExtCsd(1 << socket, dat)
    End Function
End Class
