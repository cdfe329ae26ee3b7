' Declares the kernel32 profile-string and disk-space functions used by ModuleCommon. Each one
' uses the ANSI entry point with its exact name. VBByRefStr marshals a VB string by reference, so
' text the API writes into a preallocated buffer shows up in the managed string afterward.
Imports System.Runtime.InteropServices
Imports System.Security

''' <summary>
''' The attribute skips the runtime's unmanaged-code permission demand on each call.
''' </summary>
<System.Security.SuppressUnmanagedCodeSecurity()> _
Friend NotInheritable Class SafeNativeMethods

    <Global.System.Runtime.InteropServices.DllImportAttribute("kernel32", EntryPoint:="WritePrivateProfileStringA", SetLastError:=True, CharSet:=Global.System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True)> _
    Friend Shared Function WritePrivateProfileString( _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Int32
    End Function

    ''' <summary>
    ''' lpReturnedString must already be nSize characters long, because the API writes up to that
    ''' many characters into it.
    ''' </summary>
    <Global.System.Runtime.InteropServices.DllImportAttribute("kernel32", EntryPoint:="GetPrivateProfileStringA", SetLastError:=True, CharSet:=Global.System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True)> _
    Friend Shared Function GetPrivateProfileString( _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, _
            ByVal nSize As Int32, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Int32
    End Function

    ''' <summary>
    ''' The three Int64 outputs receive byte counts for the directory's volume.
    ''' </summary>
    <Global.System.Runtime.InteropServices.DllImportAttribute("kernel32", EntryPoint:="GetDiskFreeSpaceExA", SetLastError:=True, CharSet:=Global.System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True)> _
    Friend Shared Function GetDiskFreeSpaceEx( _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDirectoryName As String, _
            ByRef lpFreeBytesAvailableToCaller As Int64, _
            ByRef lpTotalNumberOfBytes As Int64, _
            ByRef lpTotalNumberOfFreeBytes As Int64 _
            ) As Int32
    End Function

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so it only holds the shared
    ''' declarations.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
