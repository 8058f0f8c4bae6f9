'functii ajutatoare pentru pagini
Public Module util
    'adauga mesajul in eticheta
    Public Sub m1(ByVal text As String, ByVal l As Label)
        l.Text &= text & "<br>"
    End Sub

    'valoare citita din baza, ca text (NULL devine gol)
    Public Function fixs(ByVal v As Object) As String
        Return Trim("" & v)
    End Function
End Module
