' The rest of HISTORY: the history (event) numbers that DEVICE2 names.
Partial Module HISTORY

    Public Enum HistoryNumberEnum
        h96_anlageLeserAbgelehnt = 96
        h128_leseVorgangAbgelehnt = 128
        h129_leseVorgangAbgelehntFunk = 129
    End Enum

End Module
