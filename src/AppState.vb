''' <summary>
''' The program's state, kept under an index. An index with nothing kept gives 0.
''' </summary>
Module AppState

    Private ReadOnly States As New Dictionary(Of Integer, Integer)

    Public Function GetState(ByVal index As Integer) As Integer
        Dim state As Integer
        States.TryGetValue(index, state)
        Return state
    End Function

End Module
