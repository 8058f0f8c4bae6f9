'logon-ul raportului la baza de date a firmei
Public Class ApplyCRLogin
    Public _serverName, _dbName, _userID, _passWord As String

    'aplica logon-ul fiecarei tabele a raportului
    Public Sub ApplyInfo(ByVal rap As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        For Each t In rap.Database.Tables
            Dim info = t.LogOnInfo
            info.ConnectionInfo.ServerName = _serverName
            info.ConnectionInfo.DatabaseName = _dbName
            info.ConnectionInfo.UserID = _userID
            info.ConnectionInfo.Password = _passWord
            t.ApplyLogOnInfo(info)
        Next
    End Sub

    'procedurile din care se citesc tabelele raportului
    Public Function numeprocedura(ByVal rap As CrystalDecisions.CrystalReports.Engine.ReportDocument) As ArrayList
        Dim z As New ArrayList
        For Each t In rap.Database.Tables
            z.Add(t.Location)
        Next
        Return z
    End Function
End Class
