Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Partial Public Class _Default
    Inherits System.Web.UI.Page
    'variabile globale
    Dim i As Long

    Protected WithEvents CrystalReportViewer1 As Global.CrystalDecisions.Web.CrystalReportViewer
    Protected WithEvents l_mesaj As Global.System.Web.UI.WebControls.Label
    Protected WithEvents l_numeraport As Global.System.Web.UI.WebControls.Label
    Protected WithEvents l_info As Global.System.Web.UI.WebControls.Label

    'dubleaza apostroful pentru valorile puse intre ghilimele in sql
    Private Function sqltext(ByVal v As Object) As String
        ' Doubles each apostrophe so the value can sit inside a quoted SQL literal, e.g. O'Neil
        ' becomes O''Neil; a Nothing value becomes an empty string through the "" & concatenation.
        Return Replace("" & v, "'", "''")
    End Function

    'valoare pusa fara ghilimele in sql: numar sau un singur cuvant
    Private Function sqlnum(ByVal v As Object) As String
        ' Accepts either a number parsed with the invariant culture, e.g. " 12.5 " returns "12.5",
        ' or a single run of word characters. Anything else, such as "1,5" or "a b", throws
        ' ArgumentException.
        Dim t As String = Trim("" & v)
        Dim d As Double
        If Double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, d) OrElse Regex.IsMatch(t, "^\w+$") Then
            Return t
        End If
        Throw New ArgumentException("Valoare numerica invalida: " & t)
    End Function

    ''' <summary>
    ''' Builds an exec call with two unquoted values from a(0) and a(1) and two quoted texts from
    ''' a(2) and a(3), so the list needs at least four items.
    ''' </summary>
    Private Function uv_raport_ag_status_pe_flux_zile(ByVal a As ArrayList) As DataSet
        Dim s As New sql(scon)
        s.l = l_mesaj
        Dim ds As New DataSet
        ' raport ds
        Dim cmdzi As String = "exec uv_raport_ag_status_pe_flux_zile  " & sqlnum(a(0)) & "," & sqlnum(a(1)) & ",'" & sqltext(a(2)) & "','" & sqltext(a(3)) & "'"
        ds = s.sqlset(cmdzi)
        ' Renames the table so the data set carries this name; if the procedure returns no result
        ' set, Tables(0) throws.
        ds.Tables(0).TableName = "uv_raport_ag_status_pe_flux_zile"
        Return ds
    End Function
    Private Function uv_raport_ag_status_pe_flux(ByVal a As ArrayList) As DataSet
        Dim s As New sql(scon)
        s.l = l_mesaj
        Dim ds As New DataSet
        ' raport ds
        Dim cmdzi As String = "exec uv_raport_ag_status_pe_flux  " & sqlnum(a(0)) & "," & sqlnum(a(1)) & ",'" & sqltext(a(2)) & "','" & sqltext(a(3)) & "'"
        ds = s.sqlset(cmdzi)
        ds.Tables(0).TableName = "uv_raport_ag_status_pe_flux"
        Return ds
    End Function

    Private Function uv_raport_status_afaceri(ByVal a As ArrayList) As DataSet
        Dim s As New sql(scon)
        s.l = l_mesaj
        Dim ds As New DataSet
        ' raport ds
        Dim cmdzi As String = "exec uv_raport_status_afaceri  " & sqlnum(a(0)) & "," & sqlnum(a(1)) & ",'" & sqltext(a(2)) & "','" & sqltext(a(3)) & "'"
        ds = s.sqlset(cmdzi)
        ds.Tables(0).TableName = "uv_raport_status_afaceri"
        Return ds
    End Function

    'selectie tinte
    Private Function uv_selectie_tinte(ByVal a As ArrayList) As DataSet
        Dim s As New sql(scon)
        s.l = l_mesaj
        Dim ds As New DataSet
        ' raport ds
        Dim cmdzi As String = "exec uv_selectie_tinte  " & sqlnum(a(0)) & ",0,10000000,NULL"
        ds = s.sqlset(cmdzi)
        ds.Tables(0).TableName = "uv_selectie_tinte"
        Return ds
    End Function

    'raport probleme fx din selectie
    Private Function crm_probleme_sel_raport(ByVal a As ArrayList) As DataSet
        Dim s As New sql(scon)
        s.l = l_mesaj
        Dim ds As New DataSet
        ' raport ds
        Dim cmdzi As String = "exec crm_problema_sel_raport " & sqlnum(a(0)) & "," & sqlnum(a(1)) & ",'" & sqltext(a(2)) & "','" & sqltext(a(3)) & "','" & sqltext(a(4)) & "','" & sqltext(a(5)) & "','" & sqltext(a(6)) & "','" & sqltext(a(7)) & "','" & sqltext(a(8)) & "','" & sqltext(a(9)) & "','" & sqltext(a(10)) & "'," & sqlnum(a(11)) & ",'" & sqltext(a(12)) & "','" & sqltext(a(13)) & "','" & sqltext(a(14)) & "','" & sqltext(a(15)) & "'," & sqlnum(a(16))
        Try
            ds = s.sqlset(cmdzi)
        Catch ex As Exception
            ' On failure the error goes to l_mesaj and ds stays the empty DataSet created above.
            m1(ex.ToString, l_mesaj)
        End Try
        ' The count check keeps the rename from throwing when the query failed or returned
        ' nothing.
        If ds.Tables.Count > 0 Then ds.Tables(0).TableName = "crm_problema_sel_raport"
        Return ds
    End Function

    Private Function front_zoom_agenti(ByVal denumire_agent As String) As DataSet
        Dim s As New sql(scon)
        s.l = l_mesaj
        Dim ds As New DataSet
        ds = s.sqlset("exec front_zoom_agenti '" & sqltext(denumire_agent) & "'")
        ds.Tables(0).TableName = "agenti"
        Return ds
    End Function

    Private Function crm_furnizor() As String
        Dim s As New sql(scon)
        s.l = l_mesaj
        Dim a As New ArrayList
        Dim cmd_crmf As String = " exec crm_furnizor "
        ' Only element 1 of the returned row is used, passed through fixs.
        a = s.sqlrow(cmd_crmf, 4)
        Return fixs(a(1))
    End Function

    'intoarce conexiune citindu-se din xml
    Private Function scon() As String
        Dim construct As String
        ' Reads the connection settings from the posted info text, so l_info must already be
        ' filled by raport before any data method runs. The text is split on "~", and fields 2, 3
        ' and 4 are name=value pairs whose value follows the first "=". The server alone comes
        ' from AppSettings.
        Dim encr As String = decript(l_info.Text)
        Dim sc() As String = encr.Split("~")
        'construct connection string
        Dim database, pwd, uid, server As String
        uid = sc(3).Split("=")(1)
        pwd = sc(4).Split("=")(1)
        database = sc(2).Split("=")(1)
        server = ConfigurationManager.AppSettings("server")
        construct = "Server=" & server & ";Database=" & database & ";UID=" & uid & ";PWD=" & pwd & ";Application Name=Socrate Web Print;Pooling = true;Connect Timeout = 20"
        Return construct
    End Function
    Public Sub raport(ByVal x As String)
        Dim a As String = x & "_printare_raport"
        Dim b As String = x & "_printare_info"
        ' The labels change only when the report field was posted, so an empty post keeps the
        ' earlier values.
        If Request.Form(a) <> "" Then
            Me.l_numeraport.Text = Request.Form(a)
            'info
            Me.l_info.Text = Request.Form(b)
        End If
    End Sub

    Private Function strsuma(ByVal s As String) As String
        Dim text, sep_zec, fraza_zecimale As String
        Dim a_suma() As String
        sep_zec = ConfigurationManager.AppSettings("separatorzecimal")
        ' separator zecimal
        Dim zecimale As Decimal
        ' Appending the separator makes index 1 exist even without decimals. With "." as
        ' separator, "1234.5" splits into 1234 and 5, and "1234" gives an empty decimal part.
        a_suma = (s & sep_zec).Split(sep_zec)
        ' formatez textul
        zecimale = Math.Round(CDec((a_suma(1) & "00").Substring(0, 2)), 2)
        Select Case zecimale
            Case 0
                fraza_zecimale = ""
            Case Else
                fraza_zecimale = "si " & mate.s2(zecimale) & " bani"
        End Select
        ' Only the integer part is written in words; a negative value such as "-12.30" is written
        ' as "minus" followed by the text for 12.
        s = CDec(a_suma(0))
        If (s < 0) Then
            text = "minus " & mate.s13(-s) & " lei " & fraza_zecimale
        Else
            text = mate.s13(s) & " lei " & fraza_zecimale
        End If
        Return text
    End Function
    Private Function banca() As String
        Dim text As String
        Dim encr As String = decript(l_info.Text)
        Dim s() As String = encr.Split("~")
        ' Field 5 of the info text holds the bank value; "0" stands for none and becomes empty.
        ' cont reads field 6 the same way.
        text = s(5).Split("=")(1)
        If (text = "0") Then
            text = ""
        End If
        Return text
    End Function
    Private Function cont() As String
        Dim text As String
        Dim encr As String = decript(l_info.Text)
        Dim s() As String = encr.Split("~")
        text = s(6).Split("=")(1)
        If (text = "0") Then
            text = ""
        End If
        Return text
    End Function
    Private Sub formula(ByVal item As String, ByVal valoare As String)
        ' Wraps the value in single quotes so the report formula gets a string literal.
        r.DataDefinition.FormulaFields(item).Text = "'" & valoare & "'"
    End Sub
    Private Sub param(ByVal item As String, ByVal valoare As Object)
        r.SetParameterValue(item, valoare)
    End Sub
    ''' <summary>
    ''' Sets a parameter by position; a failure is reported with its index and value and does not
    ''' stop the caller's loop.
    ''' </summary>
    Private Sub parami(ByVal item As Integer, ByVal valoare As Object)
        Try
            r.SetParameterValue(item, valoare)
        Catch ex As Exception
            m1(item & "<Br>" & valoare & "<Br>" & ex.ToString, Me.l_mesaj)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new ParameterFields holding just this one field and assigns it to the viewer, so
    ''' any earlier set is replaced.
    ''' </summary>
    Private Sub paramx(ByVal nume As String, ByVal valoare As Object)
        Dim discreteValue1 As New ParameterDiscreteValue
        Dim parameterValues1 As New ParameterValues
        Dim parameterField1 As ParameterField
        Dim reportParameters As ParameterFields
        discreteValue1.Value = valoare
        parameterValues1.Add(discreteValue1)
        parameterField1 = New ParameterField()
        parameterField1.Name = nume
        parameterField1.CurrentValues = parameterValues1
        reportParameters = New ParameterFields
        reportParameters.Add(parameterField1)
        Me.CrystalReportViewer1.ParameterFieldInfo = reportParameters
    End Sub
    Private Sub incarcare(ByVal nume As String)
        ' rap1 runs before the parameters are set and rap2 after them; the loop counter is the
        ' class field i.
        rap1(nume)
        Try
            For i = 0 To a.Count - 1
                parami(i, a(i))
            Next
        Catch ex As LoadSaveReportException
            m1(ex.ToString, l_mesaj)
        End Try
        rap2()
    End Sub

    'printeaza raportul trimis de aplicatie
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim suma As String = ""
        ' Each posted key ending in _printare_raport gives a prefix x, which selects the companion
        ' _printare_info, _printare_parametrii and _printare_suma fields; if several match, the
        ' last one wins.
        For Each k As String In Request.Form.AllKeys
            If k.EndsWith("_printare_raport") Then
                Dim x As String = k.Replace("_printare_raport", "")
                raport(x)
                l_parametrii.Text = Request.Form(x & "_printare_parametrii")
                suma = Request.Form(x & "_printare_suma")
            End If
        Next
        If Request.Form("sessions_id") <> "" Then l_session_id.Text = Request.Form("sessions_id")
        ' Without a session id, posted or kept in the label, the request goes to eroare.aspx.
        If l_session_id.Text = "" Then Server.Transfer("eroare.aspx")
        Session("sessions_id") = l_session_id.Text
        Session("decript") = l_info.Text
        'raport de inventar ales in zoom.aspx
        Dim nume_raport As String = l_numeraport.Text
        If nume_raport = "zoom_STC" Then
            ' The stock report needs both the zoom post and a report name in the session; its file
            ' is looked up under Stocuri.
            If Request.Form("zoom_printare_raport") = "" OrElse Session("numeraport") & "" = "" Then Response.Redirect("zoom.aspx")
            nume_raport = "Stocuri\" & Session("numeraport")
        End If
        ' Parameters arrive as one "~" separated string and fill the list in order, so index i in
        ' the list becomes report parameter i.
        If l_parametrii.Text <> "" Then a.AddRange(l_parametrii.Text.Split("~"))
        'raport cu date din procedura: functia cu numele ei
        Dim proc As ArrayList = nume(nume_raport)
        Dim f As Reflection.MethodInfo = Nothing
        ' The first name from nume selects a private instance method by reflection;
        ' crm_problema_sel_raport is mapped to crm_probleme_sel_raport.
        If proc.Count > 0 Then f = GetType(_Default).GetMethod(Replace(proc(0), "crm_problema_sel_raport", "crm_probleme_sel_raport"), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Only methods returning DataSet supply data, so string helpers such as crm_furnizor or
        ' scon fall back to incarcare.
        If f Is Nothing OrElse f.ReturnType IsNot GetType(DataSet) Then
            incarcare(nume_raport)
        Else
            Dim v As Object = a
            Select Case f.Name
                Case "CNT_BalAnalitic", "CNT_BalInversa", "STC_RaportStocFizicLista"
                    ' These three methods take the whole list joined by commas.
                    v = Join(a.ToArray(), ",")
                Case Else
                    Dim t As Type = f.GetParameters()(0).ParameterType
                    ' A method whose first parameter is not ArrayList gets a(0) converted to that
                    ' type; front_zoom_agenti, for example, gets the agent name as a String.
                    If t IsNot GetType(ArrayList) Then v = Convert.ChangeType(a(0), t)
            End Select
            ' This branch sets the data source and parameters and then calls rap2; it does not
            ' call rap1.
            r.SetDataSource(f.Invoke(Me, {v}))
            For i = 0 To a.Count - 1
                parami(i, a(i))
            Next
            rap2()
        End If
        ' Fills the known formula fields by name. suma_litere stays unset when no sum was posted.
        For Each ff As FormulaFieldDefinition In r.DataDefinition.FormulaFields
            Select Case ff.Name
                Case "banca" : formula(ff.Name, banca())
                Case "cont" : formula(ff.Name, cont())
                Case "furnizor" : formula(ff.Name, crm_furnizor())
                Case "suma_litere" : If suma <> "" Then formula(ff.Name, strsuma(suma))
            End Select
        Next
    End Sub
End Class
