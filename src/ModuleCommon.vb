' Shared helpers for reading and writing INI files, querying disk free space, filtering typed
' characters, and converting between byte arrays, bit arrays and hex or decimal text. The INI and
' disk functions are thin wrappers over the kernel32 declarations in SafeNativeMethods. A bit
' array here is a Byte array holding one 0 or 1 per element. The converters differ in which byte
' comes first and whether each byte's bits run least- or most-significant first, so a caller must
' pair a splitter with the matching joiner. The display functions build on BitsToBytesByLast and
' Hex00 to print bit groups beside their byte values.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Module ModuleCommon
    ''' <summary>
    ''' AppName is passed as the key name and lpDefault as the value written. The Win32 call returns
    ''' nonzero on success, widened here to Long.
    ''' </summary>
    Friend Function WriteINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As Long
        WriteINI = SafeNativeMethods.WritePrivateProfileString(Section, AppName, lpDefault, FileName)
    End Function
    Friend Function GetINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As String
        Dim S As String = ""
        ' LSet pads the empty string to 2048 spaces, giving the API a buffer to write into through
        ' the VBByRefStr marshalling. Len(S) tells it that capacity.
        S = LSet(S, 2048)
        SafeNativeMethods.GetPrivateProfileString(Section, AppName, lpDefault, S, Len(S), FileName)
        ' The API null-terminates what it writes, so the result is everything before the first
        ' null character. A missing key yields lpDefault.
        GetINI = Left(S, InStr(S, vbNullChar) - 1)
    End Function
    Friend Function GetINI(ByVal Section As String, ByVal AppName As String, ByVal FileName As String) As String
        Dim S As String = ""
        S = LSet(S, 2048)
        ' Same as the overload above, with an empty default, so a missing key yields an empty
        ' string.
        SafeNativeMethods.GetPrivateProfileString(Section, AppName, "", S, Len(S), FileName)
        GetINI = Left(S, InStr(S, vbNullChar) - 1)
    End Function
    Friend Function GetDiskFreeSpace(ByVal RootPathName As String, ByRef BytesFreeToCalller As Int64, ByRef TotalBytes As Int64, ByRef TotalFreeBytes As Int64) As Int64
        ' The three ByRef counters are filled by the API and passed straight back. The return is
        ' nonzero on success.
        GetDiskFreeSpace = SafeNativeMethods.GetDiskFreeSpaceEx(RootPathName, BytesFreeToCalller, TotalBytes, TotalFreeBytes)
    End Function
    Friend Function IsVbSdk() As Boolean
        Dim VbDir As String = "E:\UP848PRO\VB\BIN"
        ' The result depends only on whether this fixed file exists.
        If File.Exists("E:\PACK818_MHF.DAT") = True Then
            Return True
        End If
        Return False
    End Function
    Friend Function Hex00(ByVal d As Byte) As String
        ' Pads a one-digit hex value to two digits, e.g. 10 gives "0A".
        Hex00 = Hex(d)
        If Len(Hex00) = 1 Then Hex00 = "0" & Hex00
    End Function
    Friend Function Hex00(ByVal str As String, Optional ByVal l As Integer = 2, Optional ByVal toLcase As Boolean = 0) As String
        ' Trims, upper-cases and left-pads with zeros to length l. For example, "a" gives "0A",
        ' while strings already l long or longer are kept as is. AddPreString is only reached when
        ' the text is shorter than l, which meets its length precondition.
        Hex00 = UCase(str.Trim)
        If Len(Hex00) < l Then Hex00 = AddPreString(Hex00, "0", l)
        If toLcase Then Hex00 = LCase(Hex00)
    End Function
    Friend Function HexALL(ByVal d() As Byte, Optional ByVal s As Integer = 0, Optional ByVal l As Integer = 0) As String
        Dim i As Integer
        Dim t As String
        ' A length of 0 means the whole array. The loop reads d(s) through d(s + l - 1), so s plus
        ' the length must stay within the array.
        If l = 0 Then l = d.Length
        l = l - 1
        HexALL = ""
        For i = 0 To l
            ' Each byte becomes two upper-case hex digits, e.g. {&H1, &HAB} gives "01AB".
            t = Hex(d(s + i))
            If Len(t) = 1 Then t = "0" & t
            HexALL = HexALL & t
        Next
    End Function
    Friend Function HexALL(ByVal d() As Byte, ByVal s As Integer, ByVal l As Integer, Optional ByVal NotZero As Boolean = False) As String
        Dim i As Integer
        Dim t As String
        Dim c As Integer = 0
        l = l - 1
        HexALL = ""
        For i = 0 To l
            c += 1
            t = Hex(d(s + i))
            ' With NotZero set, single-digit values keep one digit (5 gives "5"), so groups may be
            ' shorter than 16 characters.
            If NotZero Then
            ElseIf Len(t) = 1 Then
                t = "0" & t
            End If
            HexALL = HexALL & t
            ' A space follows every 8 bytes, e.g. 9 bytes give 16 hex characters, a space, then
            ' the ninth byte's digits.
            If c = 8 Then
                HexALL = HexALL & " "
                c = 0
            End If
        Next
    End Function
    Friend Function HexAllBits(ByVal bits() As Byte, ByVal s As Integer, ByVal l As Integer, Optional ByVal space As Boolean = 0) As String
        Dim i As Integer
        Dim c As Integer = 0
        Dim e As Integer = s + l - 1
        Dim t As String
        HexAllBits = ""
        ' Reads from the highest index down to s, so the text shows bit s at its right end.
        For i = e To s Step -1
            c += 1
            t = bits(i).ToString
            HexAllBits = HexAllBits & t
        Next
        If space Then
            ' Spaces are inserted from the right end first, so earlier insert positions stay valid
            ' and groups align to the right. For example, l = 12 inserts only at position 4,
            ' giving "xxxx xxxxxxxx".
            For i = l To 0 Step -8
                c = i - 8
                If c > 0 Then HexAllBits = HexAllBits.Insert(c, " ")
            Next
        End If
    End Function
    Friend Function HexAllBitsPerBytes(ByVal bits() As Byte, ByVal s As Integer, ByVal l As Integer, Optional ByVal toBytes As Boolean = 0) As String
        Dim i As Integer
        Dim c As Integer = 0
        Dim e As Integer = s + l - 1
        Dim t As String
        HexAllBitsPerBytes = ""
        ' Emits bits from the highest index down. After each 8 bits, or at bit s, it appends the
        ' value of that group.
        For i = e To s Step -1
            c += 1
            t = bits(i).ToString
            HexAllBitsPerBytes = HexAllBitsPerBytes & t
            If toBytes And (c = 8 Or i = s) Then
                ' At this point i is the lowest index of the group and i + c - 1 the highest. With
                ' little-endian packing, the lowest index is the least significant bit, e.g. only
                ' bits(0) = 1 over 0..7 prints "00000001=0x01 ".
                HexAllBitsPerBytes = HexAllBitsPerBytes & "=0x" & Hex00((BitsToBytesByLast(bits, i, i + c - 1))(0)) & " "
                c = 0
            End If
        Next
    End Function
    Friend Function DisplayHexAllBit(ByVal bits() As Byte, ByVal s As Integer, ByVal l As Integer, Optional ByVal StrRev As Boolean = False) As String
        l = l - 1
        Dim i As Integer
        Dim t As String = ""
        Dim ss As String = ""
        Dim c As Integer = 1
        Dim e As Integer = l - s + 1
        Dim b As Integer = 0
        Dim a As Integer = s
        ' Walks forward from s in groups of 8. a is the first index of the current group and b is
        ' its size minus one.
        For i = 0 To l
            t = t & Hex(bits(s + i))
            If c Mod 8 = 0 Or i = l Then
                ' StrRev only reverses the displayed bits. The value after "=0x" is still packed
                ' with the group's first bit as the most significant, e.g. 1,0,0,0,0,0,0,0 shows
                ' "10000000=0x80 ".
                If StrRev Then t = StrReverse(t)
                ss = ss & t & "=0x" & Hex00((BitsToBytesByLast(bits, a, a + b, True))(0)) & " "

                ' c counts bits from 1, so a line break follows every eighth group of 8.
                If c Mod 64 = 0 Then ss = ss & vbCrLf
                t = ""
                b = 0
                a = s + i + 1
            Else
                b = b + 1
            End If
            c = c + 1
        Next
        Return ss
    End Function
    Friend Function GetKeyCharHex(ByVal keychar As Char) As Char
        GetKeyCharHex = keychar
        ' Codes up to &H1A, such as backspace, pass through unchanged so editing keys keep working
        ' in a key-press filter.
        If Asc(keychar) <= &H1A Then Exit Function
        Dim reg As Regex = New System.Text.RegularExpressions.Regex("^[A-Fa-f0-9]+$")
        ' A character outside 0-9, A-F or a-f is blanked; an accepted one is returned upper-cased.
        If Not reg.IsMatch(keychar) Then
            GetKeyCharHex = ""
        Else
            GetKeyCharHex = UCase(keychar)
        End If
    End Function
    Friend Function GetKeyCharNumeral(ByVal keychar As Char) As Char
        GetKeyCharNumeral = keychar
        ' Only the digits 0-9 are kept; other printable characters are blanked.
        If Asc(keychar) <= &H1A Then Exit Function
        Dim reg As Regex = New System.Text.RegularExpressions.Regex("^[0-9]+$")
        If Not reg.IsMatch(keychar) Then
            GetKeyCharNumeral = ""
        Else
            GetKeyCharNumeral = UCase(keychar)
        End If
    End Function
    Friend Function GetKeyCharNumeralCommaDashes(ByVal keychar As Char) As Char
        GetKeyCharNumeralCommaDashes = keychar
        If Asc(keychar) <= &H1A Then Exit Function
        ' Accepts digits, comma and dash, e.g. for typing lists or ranges.
        Dim reg As Regex = New System.Text.RegularExpressions.Regex("^[0-9,-]+$")
        If Not reg.IsMatch(keychar) Then
            GetKeyCharNumeralCommaDashes = ""
        Else
            GetKeyCharNumeralCommaDashes = UCase(keychar)
        End If
    End Function
    Friend Function GetKeyCharPassword(ByVal keychar As Char) As Char
        GetKeyCharPassword = keychar
        If Asc(keychar) <= &H1A Then Exit Function
        ' \w accepts letters, digits and underscore. Letters are returned upper-cased.
        Dim reg As Regex = New System.Text.RegularExpressions.Regex("^\w+$")
        If Not reg.IsMatch(keychar) Then
            GetKeyCharPassword = ""
        Else
            GetKeyCharPassword = UCase(keychar)
        End If
    End Function
    Friend Function BytesToBits128(ByVal Bytes As Byte(), ByVal start As Integer, ByVal len As Integer) As Byte()
        BytesToBits128 = New Byte(len * 8 - 1) {}
        Dim res As Byte() = BytesToBits128
        Dim i As Integer, j As Integer, l As Integer
        Dim b As Integer
        l = len - 1
        ' Byte i fills block (len - 1 - i) with its bits least significant first. For {&H1, &H80}
        ' the result has res(8) = 1 and res(7) = 1, so index k holds bit k of the bytes read as a
        ' big-endian number.
        For i = 0 To l
            b = Bytes(start + i)
            For j = 0 To 7
                If b And 1 Then
                    res((l - i) * 8 + j) = 1
                Else
                    res((l - i) * 8 + j) = 0
                End If
                b = b \ 2
            Next
        Next
    End Function
    Friend Function StringToBytes(ByVal str As String) As Byte()
        ' Two characters per byte; a trailing odd character is ignored, and an empty string gives
        ' an empty array.
        Dim l As Integer = str.Length \ 2 - 1
        Dim i As Integer = 0
        Dim t As String
        Dim dd(l) As Byte
        For i = 0 To l
            t = Mid(str, i * 2 + 1, 2)
            ' The string conversion of "&H" plus two characters parses them as hex, so both must
            ' be hex digits.
            dd(i) = "&H" & t
        Next
        Return dd
    End Function
    Friend Function BitsToBytesByLast(ByVal Bits As Byte(), ByVal start As Integer, ByVal last As Integer, Optional ByVal BigEndian As Boolean = False) As Byte()
        Dim i As Integer, j As Integer, t As Integer
        Dim b As Integer
        Dim l As Integer = last - start + 1
        ' The byte count rounds up, so a partial last group still gets a byte.
        If l Mod 8 = 0 Then
            t = l \ 8
        Else
            t = l \ 8 + 1
        End If
        BitsToBytesByLast = New Byte(t - 1) {}
        Dim res As Byte() = BitsToBytesByLast
        t = 0
        Dim o As Byte, n As Byte
        ' Bits start..last, inclusive, are packed 8 at a time from start. A short final group
        ' fills only its first j positions.
        For i = start To last Step 8
            For j = 0 To 7
                If i + j > last Then Exit For
                o = Bits(i + j)
                If o = 1 Then
                    If BigEndian Then
                        ' BigEndian makes the group's first bit the most significant. Bits 1,1,0
                        ' give &HC0 this way and &H3 otherwise.
                        n = 2 ^ (7 - j)
                    Else
                        n = 2 ^ j
                    End If
                    res(t) = res(t) Or n
                End If
            Next
            t = t + 1
        Next
    End Function
    Friend Function BitsToBytes(ByVal Bits As Byte(), ByVal start As Integer, ByVal len As Integer) As Byte()
        Dim i As Integer, j As Integer, t As Integer
        Dim b As Integer
        Dim o As Integer
        If len Mod 8 = 0 Then
            t = len \ 8
        Else
            t = len \ 8 + 1
        End If
        BitsToBytes = New Byte(t - 1) {}
        Dim res As Byte() = BitsToBytes
        Dim last As Integer = start + len - 1
        t = 0
        Dim n As Integer
        ' Same packing as BitsToBytesByLast without BigEndian, with the range given as start and
        ' length: bit start + j of each group has weight 2^j.
        For i = start To last Step 8
            For j = 0 To 7
                If i + j > last Then Exit For
                b = Bits(i + j)
                If b = 1 Then
                    n = 2 ^ j
                    res(t) = res(t) Or n
                End If
            Next
            t = t + 1
        Next
    End Function
    Friend Function ByteToBits(ByVal Bytes As Byte) As Byte()
        ByteToBits = New Byte(7) {}
        Dim res As Byte() = ByteToBits
        Dim i As Integer, b As Integer
        b = Bytes
        ' Index 0 receives the least significant bit, e.g. &H5 gives 1,0,1,0,0,0,0,0.
        For i = 0 To 7
            If b And 1 Then
                res(i) = 1
            Else
                res(i) = 0
            End If
            b = b \ 2
        Next
    End Function
    Friend Function ByteToBits(ByVal data As Integer) As String
        Dim i As Integer, b As Integer
        Dim bi(7) As Byte
        b = data
        Dim s As String = ""
        ' Only the low 8 bits of data are read. The string is built in loop order, so it starts
        ' with the least significant bit, e.g. 5 gives "10100000".
        For i = 0 To 7
            If b And 1 Then
                bi(7 - i) = 1
            Else
                bi(7 - i) = 0
            End If
            s = s + Hex(bi(7 - i))
            b = b \ 2
        Next
        Return s
    End Function
    Friend Function ByteToBits(ByVal data As Integer, ByRef reStr As String) As Byte()
        Dim bi(7) As Byte
        Dim i As Integer, b As Integer
        b = data
        reStr = ""
        ' Returns the bits least significant first and writes the same order into reStr, e.g. 5
        ' gives "10100000".
        For i = 0 To 7
            If b And 1 Then
                bi(i) = 1
            Else
                bi(i) = 0
            End If
            reStr = reStr + Hex(bi(i))
            b = b \ 2
        Next
        Return bi
    End Function
    Friend Function BytesToBits(ByVal Bytes As Byte(), ByVal start As Integer, ByVal len As Integer) As Byte()
        BytesToBits = New Byte(len * 8 - 1) {}
        Dim res As Byte() = BytesToBits
        Dim i As Integer, j As Integer, l As Integer
        Dim b As Integer
        l = len - 1
        ' Byte i goes to block (len - 1 - i) with its most significant bit first. For {&H1, &H80},
        ' res(0) = 1 from &H80 and res(15) = 1 from &H1, so the bytes appear in reverse order.
        For i = 0 To l
            b = Bytes(start + i)
            For j = 0 To 7
                If b And 1 Then
                    res((l - i) * 8 + (7 - j)) = 1
                Else
                    res((l - i) * 8 + (7 - j)) = 0
                End If
                b = b \ 2
            Next
        Next
    End Function
    Friend Function BytesToBits(ByVal Bytes As Byte(), ByVal start As Integer, ByVal len As Integer, ByVal little2big As Boolean) As Byte()
        BytesToBits = New Byte(len * 8 - 1) {}
        Dim res As Byte() = BytesToBits
        Dim i As Integer, j As Integer, l As Integer
        Dim b As Integer
        l = len - 1
        ' Byte i fills block i least significant bit first, so index k holds bit k of the bytes
        ' read as a little-endian number.
        For i = 0 To l
            b = Bytes(start + i)
            For j = 0 To 7
                If b And 1 Then
                    res((i * 8) + j) = 1
                Else
                    res((i * 8) + j) = 0
                End If
                b = b \ 2
            Next
        Next
        ' little2big reverses the whole array, so index 0 holds the top bit of the last byte, e.g.
        ' {&H1} gives res(7) = 1. The copy into dd is needed because reversing in one pass over
        ' res would overwrite values not yet read.
        If little2big Then
            Dim dd(BytesToBits.Length - 1) As Byte
            l = len * 8 - 1
            For i = 0 To l
                dd(i) = res(l - i)
            Next
            For i = 0 To l
                res(i) = dd(i)
            Next
        End If
    End Function

    Friend Function AddPre00(ByVal str As String) As String
        Dim pre As String = "00"
        ' str must have at most 2 characters; "A" gives "0A".
        Return pre.Substring(0, 2 - str.Length) & str
    End Function
    Friend Function AddPreString(ByVal str As String, ByVal pre As String, ByVal revlen As Integer) As String
        'revlen为总长度
        Dim preall As String = ""
        ' Repeats pre revlen times and keeps only as many characters as are needed, so a longer
        ' pad string is cut. For example, pre "ab", revlen 5 and str "x" give "ababx". str must
        ' not be longer than revlen.
        For i As Integer = 0 To revlen - 1
            preall = preall & pre
        Next
        Return preall.Substring(0, revlen - str.Length) & str

    End Function
    Friend Function AddSufString(ByVal str As String, ByVal suf As String, ByVal revlen As Integer) As String
        'revlen为总长度
        Dim preall As String = ""
        For i As Integer = 0 To revlen - 1
            preall = preall & suf
        Next
        ' Mirrors AddPreString on the right, e.g. "x" with suf "0" and revlen 3 gives "x00".
        Return str & preall.Substring(0, revlen - str.Length)
    End Function
    Friend Function ArrByteToStrNum(ByVal dat() As Byte, Optional ByVal delimiter As String = "", Optional ByVal addr As Integer = 0, Optional ByVal length As Integer = 0, Optional ByVal littleEndian As Boolean = 0) As String
        If length = 0 Then length = dat.Length
        Dim i As Integer
        Dim lrev As Integer = length - 1
        Dim t(lrev) As String
        ' littleEndian keeps array order, while the default reverses it. For example, {1, 2} gives
        ' "21", or "2,1" with a comma delimiter. A length of 0 means the whole array from addr.
        If littleEndian Then
            For i = 0 To lrev
                t(i) = dat(addr + i)
            Next
        Else
            For i = lrev To 0 Step -1
                t(lrev - i) = dat(addr + i)
            Next
        End If
        Return Join(t, delimiter)
    End Function
    Friend Function ArrByteToStrHex(ByVal dat() As Byte, Optional ByVal delimiter As String = "", Optional ByVal addr As Integer = 0, Optional ByVal length As Integer = 0, Optional ByVal littleEndian As Boolean = 0, Optional ByVal toLcase As Boolean = 0) As String
        If length = 0 Then length = dat.Length
        Dim i As Integer
        Dim lrev As Integer = length - 1
        Dim t(lrev) As String
        If littleEndian Then
            For i = 0 To lrev
                t(i) = Hex(dat(addr + i))
                If Len(t(i)) = 1 Then t(i) = "0" & t(i)
            Next
        Else
            ' Reversed order by default, with two upper-case hex digits per byte, e.g. {&HA, &H1}
            ' gives "010A".
            For i = lrev To 0 Step -1
                t(lrev - i) = Hex(dat(addr + i))
                If Len(t(lrev - i)) = 1 Then t(lrev - i) = "0" & t(lrev - i)
            Next
        End If
        ArrByteToStrHex = UCase(Join(t, delimiter))
        If toLcase Then ArrByteToStrHex = LCase(ArrByteToStrHex)
    End Function
    Friend Function ArrByteToStrChr(ByVal dat() As Byte, Optional ByVal delimiter As String = "", Optional ByVal addr As Integer = 0, Optional ByVal length As Integer = 0, Optional ByVal littleEndian As Boolean = 0) As String
        If length = 0 Then length = dat.Length
        Dim i As Integer
        Dim lrev As Integer = length - 1
        Dim t(lrev) As String
        If littleEndian Then
            For i = 0 To lrev
                ' Each byte becomes one character through Chr, using the same ordering rule as
                ' ArrByteToStrNum.
                t(i) = Chr(dat(addr + i))
            Next
        Else
            For i = lrev To 0 Step -1
                t(lrev - i) = Chr(dat(addr + i))
            Next
        End If
        Return Join(t, delimiter)
    End Function

    Friend Function ArrByteFromStrHex(ByVal str As String, Optional ByVal delimiter As String = "", Optional ByVal addr As Integer = 0, Optional ByVal length As Integer = 0, Optional ByVal littleEndian As Boolean = 0) As Byte()
        Dim l As Integer = str.Length \ 2 - 1
        Dim i As Integer = 0
        Dim t As String
        Dim dd(l) As Byte
        ' Parses consecutive two-character hex pairs from the start of str, the same way as
        ' StringToBytes.
        For i = 0 To l
            t = Mid(str, i * 2 + 1, 2)
            dd(i) = "&H" & t
        Next
        Return dd
    End Function


End Module
