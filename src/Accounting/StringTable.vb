Namespace Accounting

''' <summary>
''' Stand-in for the program's own string table. The real table is hidden from a reader and is
''' not part of this source, so every id reads as empty text here.
''' </summary>
Friend Module StringTable

    Friend Function ReadString(ByVal id As Integer) As String
        Return ""
    End Function

End Module
End Namespace
