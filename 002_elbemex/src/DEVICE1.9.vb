' The rest of DEVICE1: the log colours and online states that DEVICE1.2 names.
Partial Module DEVICE1

    ' QBColor indices for onlineF.AddToText (6 yellow, 1 blue, 4 red).
    Public Const LogWarn_Yellow As Integer = 6
    Public Const LogWarn_Blue As Integer = 1
    Public Const LogWarn_Red As Integer = 4

    ''' <summary>
    ''' A reloaded device whose OnlineStatus stands above DX_online (try again or error) drops
    ''' back to Warnung, so the next status poll tries it again.
    ''' </summary>
    Public Enum OnlineStatus
        DX_online = ONLINE_DISABLED
        Warnung = ONLINE_TRY_AGAIN
    End Enum

End Module
