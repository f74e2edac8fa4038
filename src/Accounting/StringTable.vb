Namespace Accounting

''' <summary>
''' Stand-in for the program's own string table. The real table is hidden from a reader and is
''' not part of this source, so every id reads as empty text here, except four ids whose callers
''' cannot take empty text. Those read as a placeholder naming the id ("StringTable " and the id),
''' not as a text of the hidden table:
''' 9172: the old value of DescribePeriod's last String.Replace, which throws on empty text.
''' 6439: the old value of the String.Replace in a payment amount box, which throws the same way.
''' 7396: the sample text measured to size every schedule cell; empty text measures 0x0.
''' 15256: the summary sheet's name; an empty sheet name is refused.
''' </summary>
Friend Module StringTable

    Friend Function ReadString(ByVal id As Integer) As String
        Select Case id
            Case 9172, 6439, 7396, 15256
                Return "StringTable " & id
        End Select
        Return ""
    End Function

End Module
End Namespace
