''' <summary>
''' Stand-in: the program's own strings (addresses, HTTP methods, markers) are hidden behind ids,
''' and this stand-in decodes none of them. It names each string by its id, so GetString(1871)
''' gives "s1871".
''' </summary>
Module ResourceStrings

    Public Function GetString(ByVal id As Integer) As String
        Return "s" & id
    End Function

End Module
