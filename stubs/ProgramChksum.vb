' Stand-in for the host's checksum library FileChksumPros (not available here): only the EXT_CSD
' sum the plug-in calls.
Namespace FileChksumPros
    Public Class ProgramChksum
        ''' <summary>
        ''' Puts the 32-bit byte sum of the 512-byte EXT_CSD image in sum and returns 1; returns 0
        ''' for a shorter image. With excludeVolatile, bytes 179 and 177 (partition access and boot
        ''' bus, which change in use) are left out.
        ''' </summary>
        Public Function CalcEcsdSum(ByVal excludeVolatile As Boolean, ByVal buf() As Byte, ByRef sum As UInteger) As UInteger
            If buf Is Nothing OrElse buf.Length < 512 Then Return 0
            Dim total As Long = 0
            For i As Integer = 0 To 511
                If excludeVolatile AndAlso (i = 179 OrElse i = 177) Then Continue For
                total += buf(i)
            Next
            sum = CUInt(total And &HFFFFFFFFL)
            Return 1
        End Function
    End Class
End Namespace
