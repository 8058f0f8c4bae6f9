Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpResponse
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Array
Imports System.Object
Imports System.Collections.Specialized

Partial Public Class _Default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents PageCaption As Global.System.Web.UI.HtmlControls.HtmlTitle
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents l_parametrii As Global.System.Web.UI.WebControls.Label
    Protected WithEvents l_session_id As Global.System.Web.UI.WebControls.Label
    Protected WithEvents l_decript As Global.System.Web.UI.WebControls.Label
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private r As New ReportDocument
    Private p As New Specialized.NameValueCollection
    Private par As String
    Dim a As New ArrayList
    Dim tmp() As String
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get

    End Property
    ''' <summary>
    ''' Runs GEN_ZoomSocietati with fixed arguments around the company name. The name goes through
    ''' sqltext and is wrapped in single quotes. For example, "Alpha" gives exec GEN_ZoomSocietati
    ''' '%',0,'Alpha','','%',1. The first table is renamed "firma" and the whole DataSet is kept in
    ''' Session("dataset"), so later requests in the same session can reuse it.
    ''' </summary>
    Private Function GEN_ZoomSocietati(ByVal denumire_societate As String) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim d As New DataSet
        d = tmpsql.sqlset("exec GEN_ZoomSocietati '%',0,'" & sqltext(denumire_societate) & "','','%',1")
        ' Tables(0) throws if the call returned no result set, so the procedure must always return
        ' at least one.
        d.Tables(0).TableName = "firma"
        Session("dataset") = d
        Return d
    End Function

    ''' <summary>
    ''' The Long is concatenated with no quotes. For example, 1234 gives exec
    ''' GEN_SelectieCodFirmaAviz 1234. The result goes under Session("client"), the same key
    ''' GEN_SelectieCodFirma writes, so whichever of the two ran last decides what that key holds.
    ''' </summary>
    Private Function GEN_SelectieCodFirmaAviz(ByVal nrintaviz As Long) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim d As New DataSet
        d = tmpsql.sqlset("exec GEN_SelectieCodFirmaAviz " & nrintaviz)
        d.Tables(0).TableName = "client"
        Session("client") = d
        Return d
    End Function

    ''' <summary>
    ''' parametrii is appended verbatim after the procedure name, so the caller must pass a
    ''' complete, already quoted argument list. Nothing is renamed or stored in Session.
    ''' </summary>
    Private Function CNT_BalAnalitic(ByVal parametrii As String) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As DataSet
        ds = tmpsql.sqlset("exec CNT_BalAnalitic " & parametrii)
        Return ds
    End Function
    ''' <summary>
    ''' Returns the stock list plus a final one-row table of seven totals. The procedure fills those
    ''' totals through output arguments declared in the same batch.
    ''' </summary>
    Private Function STC_RaportStocFizicLista(ByVal parametrii As String) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim d As DataSet

        Dim declar, outp As String
        ' Declares @p13 to @p19 as numeric(28,8), each set to 0, with Chr(13) between statements.
        ' Each output starts from 0 rather than NULL if the procedure leaves it untouched.
        declar = "declare @p13 numeric(28,8)" & Chr(13) & "set @p13=0 " & Chr(13) & "declare @p14 numeric(28,8)" & Chr(13) & "set @p14=0" & Chr(13) & _
        "declare @p15 numeric(28,8)" & Chr(13) & "set @p15=0" & Chr(13) & "declare @p16 numeric(28,8)" & Chr(13) & "set @p16=0" & Chr(13) & _
        "declare @p17 numeric(28,8)" & Chr(13) & "set @p17=0" & Chr(13) & "declare @p18 numeric(28,8)" & Chr(13) & "set @p18=0" & Chr(13) & _
        "declare @p19 numeric(28,8)" & Chr(13) & "set @p19=0" & Chr(13)

        ' These output arguments are positional and follow parametrii directly. So parametrii must
        ' supply every argument before them and must not end with a comma.
        outp = ",@p13 output,@p14 output,@p15 output,@p16 output,@p17 output,@p18 output,@p19 output"

        ' The trailing select adds one more result set after those of the procedure. The totals
        ' therefore sit in the last table, at an index that depends on how many sets
        ' STC_RaportStocFizicLista returns.
        d = tmpsql.sqlset(declar + "exec STC_RaportStocFizicLista " & parametrii + outp + " select @p13 as totalcantramasa, @p14 as totalcantcondramasa, @p15 as totalcantsec,@p16 as totalgreutate , @p17 as totalvolum , @p18 as totalvalint, @p19 as totalvalvanz")
        Return d
    End Function
    ''' <summary>
    ''' Same pattern as CNT_BalAnalitic: a verbatim argument list, no table rename and no Session
    ''' copy.
    ''' </summary>
    Private Function CNT_BalInversa(ByVal parametrii As String) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As DataSet
        ds = tmpsql.sqlset("exec CNT_BalInversa " & parametrii)
        Return ds
    End Function
    ''' <summary>
    ''' The number is inserted unquoted. Table 0 becomes "nravize" and the DataSet is kept in
    ''' Session("nravize").
    ''' </summary>
    Private Function VNZ_SelNrAvizFact(ByVal nrintdoc As Long) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        ds = tmpsql.sqlset("exec VNZ_SelNrAvizFact " & nrintdoc)
        ds.Tables(0).TableName = "nravize"
        Session("nravize") = ds
        Return ds
    End Function
    ''' <summary>
    ''' Writes Session("client") like GEN_SelectieCodFirmaAviz, and also names its table "client". A
    ''' consumer of that key sees the same table name whichever method filled it.
    ''' </summary>
    Private Function GEN_SelectieCodFirma(ByVal nrintdoc As Long) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        ds = tmpsql.sqlset("exec GEN_SelectieCodFirma " & nrintdoc)
        ds.Tables(0).TableName = "client"
        Session("client") = ds
        Return ds
    End Function

    ''' <summary>
    ''' Only the first argument varies; the other nine are fixed wildcards and flags. For example,
    ''' "Beta" gives exec GEN_ZoomFirme 'Beta','%','%',1,'','%',0,0,'%',0. The result is kept in
    ''' Session("datafirma").
    ''' </summary>
    Private Function GEN_ZoomFirme(ByVal x As String) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        ds = tmpsql.sqlset("exec GEN_ZoomFirme " & "'" & sqltext(x) & "','%','%',1,'','%',0,0,'%',0")
        ds.Tables(0).TableName = "firma"
        Session("datafirma") = ds
        Return ds
    End Function

    ''' <summary>
    ''' The third argument is passed as SQL NULL rather than a quoted string. The result is kept in
    ''' Session("datapozitie").
    ''' </summary>
    Private Function GEN_SelectieFirmaPozitie(ByVal x As String) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        ds = tmpsql.sqlset("exec GEN_SelectieFirmaPozitie " & "'" & sqltext(x) & "','%',NULL,1")
        ds.Tables(0).TableName = "firma"
        Session("datapozitie") = ds
        Return ds
    End Function

    ''' <summary>
    ''' The Long is passed unquoted, and the result is returned as the procedure produced it.
    ''' </summary>
    Private Function GEN_ContBancaSocietate(ByVal x As Long) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        ds = tmpsql.sqlset("exec GEN_ContBancaSocietate " & x)

        Return ds
    End Function

    Private Function GEN_SelectieFirma(ByVal firma As String) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet

        ' @P1 is declared and set to 0 and is filled as an output argument. The trailing select
        ' returns it as a one-row table with the column "arebanca". That table is Tables(1) only
        ' when GEN_SelectieFirma itself returns exactly one result set.
        ds = tmpsql.sqlset("declare @P1 int set @P1=0 exec GEN_SelectieFirma " & "'" & sqltext(firma) & "',@P1 output select @P1 as arebanca")
        ds.Tables(0).TableName = "furnizor"
        ' When arebanca is 0, empty string columns "cont" and "banca" are added to the supplier
        ' table. Code reading those columns then finds them whether or not bank data came back.
        ' The Object-to-0 comparison relies on VB converting the value at run time.
        If ds.Tables(1).Rows(0)(0) = 0 Then
            Dim col As DataColumn = New DataColumn("cont")
            col.DataType = System.Type.GetType("System.String")
            ds.Tables(0).Columns.Add(col)
            Dim col2 As DataColumn = New DataColumn("banca")
            col2.DataType = System.Type.GetType("System.String")
            ds.Tables(0).Columns.Add(col2)
        End If

        ' The adjusted DataSet, including any added columns, is what Session("datefurnizor")
        ' holds.
        Session("datefurnizor") = ds
        Return ds
    End Function

    ''' <summary>
    ''' The list must hold at least 16 items. Items 0, 1, 4 and 5 are inserted unquoted. Items 2, 3
    ''' and 6 to 15 go through sqltext and single quotes, and a literal 0 closes the call. An
    ''' unquoted item that is Nothing becomes an empty string, leaving two adjacent commas in the
    ''' call.
    ''' </summary>
    Private Function front_vizualizare_bonuri(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String


        cautare = " exec front_vizualizare_bonuri " & a.Item(0) & "," & a.Item(1) & _
        ",'" & sqltext(a.Item(2)) & "','" & sqltext(a.Item(3)) & "'," & a.Item(4) & "," & a.Item(5) & _
         ",'" & sqltext(a.Item(6)) & "','" & sqltext(a.Item(7)) & "','" & sqltext(a.Item(8)) & "','" & sqltext(a.Item(9)) & "','" & sqltext(a.Item(10)) & "','" & sqltext(a.Item(11)) & "','" & sqltext(a.Item(12)) & "','" & sqltext(a.Item(13)) & "','" & sqltext(a.Item(14)) & "','" & sqltext(a.Item(15)) & "',0"
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "front_vizualizare_bonuri"


        Return ds
    End Function
    ''' <summary>
    ''' Uses the same argument layout as front_vizualizare_bonuri. The one difference is that item
    ''' 16 replaces the closing 0, so this list needs 17 items.
    ''' </summary>
    Private Function front_vizualizare_bonuri_articole(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String


        cautare = " exec front_vizualizare_bonuri_articole " & a.Item(0) & "," & a.Item(1) & _
        ",'" & sqltext(a.Item(2)) & "','" & sqltext(a.Item(3)) & "'," & a.Item(4) & "," & a.Item(5) & _
         ",'" & sqltext(a.Item(6)) & "','" & sqltext(a.Item(7)) & "','" & sqltext(a.Item(8)) & "','" & sqltext(a.Item(9)) & "','" & sqltext(a.Item(10)) & "','" & sqltext(a.Item(11)) & "','" & sqltext(a.Item(12)) & "','" & sqltext(a.Item(13)) & "','" & sqltext(a.Item(14)) & "','" & sqltext(a.Item(15)) & "'," & a.Item(16)
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "front_vizualizare_bonuri_articole"


        Return ds
    End Function

    ''' <summary>
    ''' Items 0 to 3 are all passed as quoted strings.
    ''' </summary>
    Private Function crm_rpt_rapoartec_grupare_clienti_departamente_useri(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String

        cautare = "exec crm_rpt_rapoartec_grupare_clienti_departamente_useri " & "'" & sqltext(a.Item(0)) & "','" & sqltext(a.Item(1)) & "','" & sqltext(a.Item(2)) & "','" & sqltext(a.Item(3)) & "'"

        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "crm_rpt_rapoartec_grupare_clienti_departamente_useri"


        Return ds
    End Function
    ''' <summary>
    ''' Passes a fixed first argument of 1, then item 0 unquoted and item 1 quoted. For example,
    ''' {5,"x"} gives exec crm_rpt_rapoartec_realizari_agenti 1,5,'x'.
    ''' </summary>
    Private Function crm_rpt_rapoartec_realizari_agenti(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String

        cautare = "exec crm_rpt_rapoartec_realizari_agenti 1," & a.Item(0) & ",'" & sqltext(a.Item(1)) & "'"

        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "crm_rpt_rapoartec_realizari_agenti"


        Return ds
    End Function
    ''' <summary>
    ''' Uses the same items as crm_rpt_rapoartec_realizari_agenti without the leading 1, so the
    ''' procedure receives two arguments.
    ''' </summary>
    Private Function crm_rpt_rapoartec_realizari_agenti2(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String

        cautare = "exec crm_rpt_rapoartec_realizari_agenti2 " & a.Item(0) & ",'" & sqltext(a.Item(1)) & "'"

        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "crm_rpt_rapoartec_realizari_agenti2"


        Return ds
    End Function


    ''' <summary>
    ''' Items 0 to 2 are passed as quoted strings.
    ''' </summary>
    Private Function crm_rpt_rapoartec_grupare_useri_nivel(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String
        cautare = "exec crm_rpt_rapoartec_grupare_useri_nivel '" & sqltext(a.Item(0)) & "','" & sqltext(a.Item(1)) & "','" & sqltext(a.Item(2)) & "'"

        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "crm_rpt_rapoartec_grupare_useri_nivel"


        Return ds
    End Function
    ''' <summary>
    ''' Items 0 to 3 are quoted, followed by the fixed values 0, 10000000 and NULL.
    ''' </summary>
    Private Function uv_selectie_persoane(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String
        cautare = "exec uv_selectie_persoane  '" & sqltext(a.Item(0)) & "','" & sqltext(a.Item(1)) & "','" & sqltext(a.Item(2)) & "','" & sqltext(a.Item(3)) & "',0,10000000,NULL"
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "uv_selectie_persoane"
        Return ds
    End Function
    ''' <summary>
    ''' Item 1 sits unquoted between quoted items 0, 2 and 3.
    ''' </summary>
    Private Function crm_raport_lunar(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String
        cautare = "exec crm_raport_lunar  '" & sqltext(a.Item(0)) & "'," & a.Item(1) & ",'" & sqltext(a.Item(2)) & "','" & sqltext(a.Item(3)) & "'"
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "crm_raport_lunar"
        Return ds
    End Function
    ''' <summary>
    ''' Item 0 is unquoted, and items 1 and 2 are quoted.
    ''' </summary>
    Private Function crm_rapoarte_cetateni_selectie_1(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String
        cautare = "exec crm_rapoarte_cetateni_selectie_1  " & a.Item(0) & ",'" & sqltext(a.Item(1)) & "','" & sqltext(a.Item(2)) & "'"
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "crm_rapoarte_cetateni_selectie_1"
        Return ds
    End Function

    ''' <summary>
    ''' Items 0 and 1 are passed as quoted strings.
    ''' </summary>
    Private Function crm_rapoarte_registru(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String
        cautare = "exec crm_rapoarte_registru  '" & sqltext(a.Item(0)) & "','" & sqltext(a.Item(1)) & "'"
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "crm_rapoarte_registru"
        Return ds
    End Function

    ''' <summary>
    ''' The two quoted items are followed by 0, 10000000 and NULL. The table is named
    ''' "crm_selectie_crm", not after the procedure, so anything that binds to it must use that
    ''' name.
    ''' </summary>
    Private Function crm_selectie_clienti(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String
        cautare = "exec crm_selectie_clienti  '" & sqltext(a.Item(0)) & "','" & sqltext(a.Item(1)) & "',0,10000000,NULL"
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "crm_selectie_crm"
        Return ds
    End Function

    ''' <summary>
    ''' Uses the same shape as uv_selectie_persoane: four quoted items, then 0, 10000000 and NULL.
    ''' </summary>
    Private Function uv_selectie_organizatii(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String
        cautare = "exec uv_selectie_organizatii  '" & sqltext(a.Item(0)) & "','" & sqltext(a.Item(1)) & "','" & sqltext(a.Item(2)) & "','" & sqltext(a.Item(3)) & "',0,10000000,NULL"
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "uv_selectie_organizatii"
        Return ds
    End Function

    ''' <summary>
    ''' Items 0, 2 and 3 are unquoted, and items 1 and 4 are quoted. The fixed 0, 10000000 and NULL
    ''' close the call.
    ''' </summary>
    Private Function uv_selectie_activitati(ByVal a As ArrayList) As DataSet
        Dim tmpsql As New sql(scon)
        tmpsql.l = l_mesaj
        Dim ds As New DataSet
        Dim cautare As String
        cautare = "exec uv_selectie_activitati  " & a.Item(0) & ",'" & sqltext(a.Item(1)) & "'," & a.Item(2) & "," & a.Item(3) & ",'" & sqltext(a.Item(4)) & "', 0,10000000,NULL"
        ds = tmpsql.sqlset(cautare)
        ds.Tables(0).TableName = "uv_selectie_activitati"
        Return ds
    End Function

End Class
