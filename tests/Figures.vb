Public Module Figures
    ''' <summary>The figures of a row, joined by "|": zero for each of the count days or months, but
    ''' where a pair of day (or month) and figure gives another.</summary>
    Public Function Periods(count As Integer, zero As String, ParamArray pairs() As Object) As String
        Dim cells As String() = Enumerable.Repeat(zero, count).ToArray()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            cells(pairs(i) - 1) = pairs(i + 1)
        Next
        Return String.Join("|", cells)
    End Function
End Module
