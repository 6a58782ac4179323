Module GlobalForms
    ''' <summary>
    ''' iTimeout argument of PowerOffOnIC for each socket power state.
    ''' </summary>
    Public Enum eSocketPowerState
        Inactive = 0
        Active = 1
        Inactive_Recover = 20
    End Enum

    ''' <summary>
    ''' Option_1 of DC_Verify (1 compares the two files) and of CalculateCheckSumByDevice (only 2
    ''' computes a checksum).
    ''' </summary>
    Public Enum eChecksumType
        NO_CheckSum = 1
        Program_Flash_CheckSum_2Bytes = 2
    End Enum
End Module
