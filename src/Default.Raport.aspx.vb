Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web

Partial Public Class _Default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Reverses the app's byte encoding. s is a list of numbers separated by dots. The i-th number
    ''' minus the code of key character (i mod key length)+1 of the "cript" setting, taken mod 256,
    ''' gives the i-th character. For example, number 43 with key code 200 gives (256+43-200) mod
    ''' 256 = 99, the character "c". The result is the "~"-separated name=value list that the
    ''' methods below split.
    ''' </summary>
    Public Function decript(ByVal s As String) As String
        Dim ch1 As String
        Dim L, x As Long
        Dim ch As String = System.Configuration.ConfigurationManager.AppSettings("cript")
        Dim retVal As String = ""

        Dim elemente() As String = s.Split(".")
        L = elemente.Length
        For i = 0 To L - 1
            x = i Mod Len(ch) + 1
            ch1 = Mid(ch, x, 1)
            ' Adding 256 before Mod keeps the result non-negative when the number is below the key
            ' code, because VB's Mod keeps the sign of the dividend; elemente(i) is a string
            ' converted late-bound here.
            ch1 = ((2 ^ 8 + (elemente(i)) - Asc(ch1)) Mod 2 ^ 8)
            retVal = retVal + Chr(ch1)
        Next

        Return retVal
    End Function
    ''' <summary>
    ''' Takes the first field of the decoded info, such as "cod=7", and returns the text after "="
    ''' converted to Int16; the tmp field is overwritten on each call.
    ''' </summary>
    Public Function coduser() As Int16
        tmp = decript(l_info.Text).Split("~")
        Dim t() As String = tmp(0).Split("=")
        Return t(1)
    End Function
    ''' <summary>
    ''' Reads the third field, so "baza=FIRMA2" gives "FIRMA2", the same field DoCRLogin and
    ''' cale_raport use as the database.
    ''' </summary>
    Public Function db_name() As String
        tmp = decript(l_info.Text).Split("~")
        Dim t() As String = tmp(2).Split("=")
        Return t(1)
    End Function

    ''' <summary>
    ''' Field indexes are fixed: 2 is the database, 3 the user, 4 the password. The server is picked
    ''' from the configuration pairs and applied to every table of the main report, and to every
    ''' subreport except those of the two receipt reports.
    ''' </summary>
    Public Sub DoCRLogin(ByRef oRpt As ReportDocument)

        Dim login As New ApplyCRLogin
        '' se efectueaza ajustarea logonului si parolei pentru fiecare subraport
        '' care nu este foreign si se aplica la rap in cazul in care exista
        Dim k As Integer
        l_decript.Text = decript(l_info.Text)
        Dim tmp() As String = l_decript.Text.Split("~")
        ' The info must hold at least five fields, each containing "=", or an
        ' IndexOutOfRangeException reaches the caller.
        Dim pass As String = tmp(4).Split("=")(1)
        Dim log As String = tmp(3).Split("=")(1)
        Dim db As String = tmp(2).Split("=")(1)

        Dim baza1, baza2, baza3, baza4, baza5 As String
        Dim dsn1, dsn2, dsn3, dsn4, dsn5 As String
        baza1 = System.Configuration.ConfigurationManager.AppSettings("baza1")
        baza2 = System.Configuration.ConfigurationManager.AppSettings("baza2")
        baza3 = System.Configuration.ConfigurationManager.AppSettings("baza3")
        baza4 = System.Configuration.ConfigurationManager.AppSettings("baza4")
        baza5 = System.Configuration.ConfigurationManager.AppSettings("baza5")

        dsn1 = System.Configuration.ConfigurationManager.AppSettings("dsn1")
        dsn2 = System.Configuration.ConfigurationManager.AppSettings("dsn2")
        dsn3 = System.Configuration.ConfigurationManager.AppSettings("dsn3")
        dsn4 = System.Configuration.ConfigurationManager.AppSettings("dsn4")
        dsn5 = System.Configuration.ConfigurationManager.AppSettings("dsn5")
        Dim dsn As String = ""
        ' The first bazaN equal to db selects dsnN. When none matches, the server stays empty but
        ' the database, user and password are still applied.
        Select Case db
            Case baza1
                dsn = dsn1
            Case baza2
                dsn = dsn2
            Case baza3
                dsn = dsn3
            Case baza4
                dsn = dsn4
            Case baza5
                dsn = dsn5
            Case Else
                dsn = ""
        End Select

        login._dbName = db
        login._passWord = pass
        login._serverName = dsn
        login._userID = log
        login.ApplyInfo(oRpt)
        Dim cate As Integer = oRpt.Subreports.Count
        If oRpt.FileName = "rassdk://" & System.Configuration.ConfigurationManager.AppSettings("cale") & db & "\Vanzari\VNZ_ChitTipDoc.rpt" Then

        Else
            If oRpt.FileName = "rassdk://" & System.Configuration.ConfigurationManager.AppSettings("cale") & db & "\Vanzari\VNZ_ChitTipDocPos.rpt" Then

            Else
                If cate > 0 Then
                    For k = 0 To cate - 1
                        login.ApplyInfo(oRpt.Subreports.Item(k))
                    Next

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Joins the "cale" setting, the database folder and x. It refuses a database name that is
    ''' empty, ".", ".." or holds characters invalid in a file name. It also refuses any x that
    ''' resolves outside the database folder, such as "..\FIRMA1\x.rpt". The unresolved path is
    ''' returned, which keeps FileName comparable in DoCRLogin.
    ''' </summary>
    Private Function cale_raport(ByVal db As String, ByVal x As String) As String
        If String.IsNullOrEmpty(db) OrElse db = "." OrElse db = ".." OrElse db.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 Then
            Throw New ArgumentException("Baza de date invalida.")
        End If
        Dim folder As String = System.Configuration.ConfigurationManager.AppSettings("cale") & db & "\"
        Dim cale As String = folder & x
        Dim radacina As String = System.IO.Path.GetFullPath(folder)
        ' The trailing separator keeps a sibling folder such as FIRMA20 from passing the prefix
        ' test for FIRMA2.
        If Not radacina.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            radacina &= System.IO.Path.DirectorySeparatorChar
        End If
        If Not System.IO.Path.GetFullPath(cale).StartsWith(radacina, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Raport invalid.")
        End If
        Return cale
    End Function
    Public Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' r is released at the end of every request, so each postback must load the report again.
        r.Close()
        r.Dispose()
        GC.Collect()
    End Sub
    Public Sub rap1(ByVal x As String)
        tmp = decript(l_info.Text).Split("~")
        Dim db As String = tmp(2).Split("=")(1)
        Dim cale As String = cale_raport(db, x)
        Try
            ' A load failure writes the exception text to l_mesaj and returns before logon.
            ' ArgumentException from cale_raport is not caught here.
            r.Load(cale)
        Catch ex As CrystalDecisions.CrystalReports.Engine.LoadSaveReportException
            util.m1(ex.ToString(), l_mesaj)
            Exit Sub
        End Try
        Try
            DoCRLogin(r)
        Catch ex As CrystalDecisions.CrystalReports.Engine.LoadSaveReportException
            util.m1(ex.ToString(), l_mesaj)
        End Try
    End Sub
    Public Sub rapload_ttx(ByVal x As String)
        tmp = decript(l_info.Text).Split("~")
        Dim db As String = tmp(2).Split("=")(1)
        Dim cale As String = cale_raport(db, x)
        Try
            ' Loads the report without applying any logon; a failure is only reported in l_mesaj.
            r.Load(cale)
        Catch ex As CrystalDecisions.CrystalReports.Engine.LoadSaveReportException
            util.m1(ex.ToString(), l_mesaj)
        End Try

    End Sub
    Public Sub rap2()
        Try
            CrystalReportViewer1.ReportSource = r
        Catch ex As CrystalDecisions.CrystalReports.Engine.LoadSaveReportException
            util.m1(ex.ToString, l_mesaj)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the Location of each main-report table, which names its procedure. Subreport tables
    ''' are not included, and a failed load gives an empty list.
    ''' </summary>
    Public Function nume(ByVal x As String) As ArrayList
        tmp = decript(l_info.Text).Split("~")
        Dim db As String = tmp(2).Split("=")(1)
        Dim cale As String = cale_raport(db, x)
        Try
            r.Load(cale)
        Catch ex As CrystalDecisions.CrystalReports.Engine.LoadSaveReportException
            util.m1(ex.ToString(), l_mesaj)
            Return New ArrayList
        End Try
        Dim o As New ApplyCRLogin
        Return o.numeprocedura(r)
    End Function
    Public Sub er(ByRef ex As CrystalDecisions.CrystalReports.Engine.LoadSaveReportException)
        util.m1(ex.ToString(), l_mesaj)
    End Sub
End Class
