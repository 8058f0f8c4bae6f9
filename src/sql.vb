'comenzi pe baza de date a firmei
Public Class sql
    Public l As Label
    Private con As String

    Public Sub New(ByVal s As String)
        con = s
    End Sub

    'toate seturile de rezultate ale comenzii
    Public Function sqlset(ByVal cmd As String) As DataSet
        Dim ds As New DataSet
        Try
            Using c As New SqlConnection(con)
                Dim da As New SqlDataAdapter(cmd, c)
                da.Fill(ds)
            End Using
        Catch ex As SqlException
            m1(ex.Message, l)
            'o tabela goala, pe care apelantii o numesc
            If ds.Tables.Count = 0 Then ds.Tables.Add()
        End Try
        Return ds
    End Function

    'primele n coloane din primul rand
    Public Function sqlrow(ByVal cmd As String, ByVal n As Integer) As ArrayList
        Dim a As New ArrayList
        Dim r As DataRow = sqlset(cmd).Tables(0).Rows(0)
        For i As Integer = 0 To n - 1
            a.Add(r(i))
        Next
        Return a
    End Function
End Class
