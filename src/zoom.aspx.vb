' Lists inventory report files for the session's database folder in a paged grid and passes the
' chosen file to default.aspx. Page_Load sends requests without a session id to eroare.aspx;
' otherwise listafisiere binds the matching files and selraport stores the picked name in
' Session("numeraport").
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Data.OleDb
Partial Public Class zoom
    Inherits System.Web.UI.Page
    Protected Sub paginare(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        ' DataBind reuses the file list that Page_Load bound earlier in the same request.
        GridView2.PageIndex = e.NewPageIndex
        GridView2.DataBind()
    End Sub
    Private Sub listafisiere(ByVal cale As String, ByVal filtru As String)
        Dim cale_totala As String
        ' Files are listed on each load, so that paging rebinds them.
        Dim info As String = inc.decript(Session("decript"))
        Dim path As String
        Dim direct As DirectoryInfo

        ' The decrypted text is "~"-separated; its third field is "key=value", and the value names
        ' the folder, e.g. "x~y~db=A" gives "A".
        Dim infodatabase() As String = info.Split("~")
        Dim campbaza As String = infodatabase(2)

        Dim database() As String = campbaza.Split("=")
        path = database(1)

        ' With folder "A" this yields <app root>\Rapoarte\A\Stocuri\.
        cale_totala = Server.MapPath("") & "\Rapoarte\" & path & cale
        direct = New DirectoryInfo(cale_totala)
        GridView2.DataSource = direct.GetFiles(filtru)
        GridView2.DataBind()
    End Sub
    Private Sub afisraport(ByVal s As String)
        Label8.Text = s
        Label8.Visible = True
    End Sub
    Public Sub selraport(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The selected row's first cell holds the file name.
        Session("numeraport") = GridView2.Rows.Item(GridView2.SelectedIndex).Cells.Item(0).Text
        Server.Transfer("default.aspx")
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        sessions_id.Value = Session("sessions_id")
        zoom_printare_raport.Value = "zoom_STC"
        zoom_printare_info.Value = Session("decript")
        If sessions_id.Value = "" Then

            Server.Transfer("eroare.aspx")
        Else
            listafisiere("\Stocuri\", "STC_Inventar_*.rpt")
            afisraport("STC_Inventar_*.rpt")
        End If
    End Sub
End Class
