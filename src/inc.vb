'decodeaza info-ul primit, cu algoritmul paginii de printare
Public Module inc
    Public Function decript(ByVal s As String) As String
        Return New _Default().decript(s)
    End Function
End Module
