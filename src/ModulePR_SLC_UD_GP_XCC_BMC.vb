''' <summary>
''' The eMMC partition configurations this app can set: their names, the device names that pick
''' them, the target EXT_CSD image of each (written as Buffer1.buf by the settings dialog and
''' checked against it before programming) and the default EXT_CSD stop values.
''' </summary>
Module ModulePR_SLC_UD_GP_XCC_BMC
    Friend Enum eSetCfgMode
        E1MNS0J56X = 1
    End Enum

    Friend gSetCfgName() As String = {"HX Partition_MTK_SlcWrRel", "HX Partition_MTK_SlcWrRel_Size"}
    Friend gSetCfgDev() As String = {"SLCWRREL", "S0J56X"}
    Friend gSetCfgModeByDev As eSetCfgMode = eSetCfgMode.E1MNS0J56X
    Friend gSetEcsdEnable(511) As Boolean
    Friend gStopEcsdEnable(511) As Boolean
    Friend gSetPsaSizeMode() As String = {"MAX_PRE_LOADING_DATA_SIZE", "Actual Data Size (MB)", "Specify Value [3:0]", "Data Max Offset (MB)"}

    ''' <summary>
    ''' Target EXT_CSD (512 bytes) of a configuration. Both set the user-area SLC (ENH_SIZE_MULT
    ''' 140-142 = 0001D6, 3760 MB), write reliability (167 = 1F), RST_n (162), BKOPS (163), the
    ''' erase group (175) and PARTITION_SETTING_COMPLETED (155); the _Size one adds GPP1 as SLC
    ''' (143-145 = 0001D5, 3752 MB) with every ENH attribute bit in 156.
    ''' </summary>
    Friend Function Get_CFG_ECSD_Cval(ByVal mode As eSetCfgMode) As Byte()
        Dim ecsd(511) As Byte
        ecsd(140) = &HD6 : ecsd(141) = &H1 : ecsd(142) = &H0
        ecsd(155) = &H1 : ecsd(156) = &H1
        ecsd(157) = &HAB : ecsd(158) = &H3 : ecsd(159) = &H0
        ecsd(162) = &H2 : ecsd(163) = &H1
        ecsd(167) = &H1F : ecsd(175) = &H1
        If mode = eSetCfgMode.E1MNS0J56X Then
            ecsd(143) = &HD5 : ecsd(144) = &H1 : ecsd(145) = &H0
            ecsd(156) = &H1F
        End If
        Return ecsd
    End Function

    ''' <summary>EXT_CSD bytes checked before programming (0 = unused slot); 157-159 hold MAX_ENH_SIZE_MULT.</summary>
    Friend Function StopByExtCsd_Default() As Integer()
        Dim a(31) As Integer
        Dim b() As Integer = {192, 194, 166, 169, 196, 157, 158, 159}
        Array.Copy(b, a, b.Length)
        Return a
    End Function

    ''' <summary>The values expected in the bytes of StopByExtCsd_Default, slot by slot.</summary>
    Friend Function StopByExtCsdVal_Default(ByVal mode As eSetCfgMode) As Byte()
        Dim a(31) As Byte
        Dim b() As Byte = {&H7, &H2, &H15, &H0, &H57, &HAB, &H3, &H0}
        Array.Copy(b, a, b.Length)
        Return a
    End Function
End Module
