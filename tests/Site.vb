' The site's jobs through HTTP, against the site that "bash site.sh start" started (the address in
' SITE, else http://127.0.0.1:8080/), with the stand-ins and the company folder src/Rapoarte/FIRMA2.
Public Class Site
    ''' <summary>
    ''' The SITE environment variable overrides the default address.
    ''' </summary>
    Private Shared ReadOnly adresa As String = If(Environment.GetEnvironmentVariable("SITE"), "http://127.0.0.1:8080/")

    'info-ul aplicatiei, codat cum il citeste decript (cheia: setarea cript din src/Web.config)
    Private Shared Function info(ByVal baza As String, Optional ByVal banca As String = "BCR") As String
        ' Must equal the cript setting the site decodes with.
        Const cheie As String = "cheie-print"
        ' Field order matters: baza third, login fourth and parola fifth, as DoCRLogin reads by
        ' index.
        Dim s As String = "cod=7~nume=test~baza=" & baza & "~login=ion~parola=secret~banca=" & banca & "~cont=RO49"
        ' Inverse of decript: each character code plus the key code at the same index, mod 256,
        ' joined by dots. For example, 99 with key code 200 gives 43, and decript turns 43 back
        ' into 99.
        Return String.Join(".", s.Select(Function(c, i) (AscW(c) + AscW(cheie(i Mod cheie.Length))) Mod 256))
    End Function

    'formularul trimis de aplicatie (prefixul app)
    Private Shared Function formular(ByVal raport As String, Optional ByVal parametrii As String = "", Optional ByVal baza As String = "FIRMA2") As Dictionary(Of String, String)
        ' A non-empty sessions_id is what keeps the page from answering that the session does not
        ' exist, as Cereri_respinse checks by removing it.
        Return New Dictionary(Of String, String) From {{"app_printare_raport", raport}, {"app_printare_info", info(baza)}, {"app_printare_parametrii", parametrii}, {"sessions_id", "s1"}}
    End Function

    Private Shared Function posteaza(ByVal f As Dictionary(Of String, String), Optional ByVal pagina As String = "Default.aspx", Optional ByVal c As HttpClient = Nothing) As String
        c = If(c, New HttpClient())
        ' The rendered report HTML-encodes its values, so decoding lets assertions use plain
        ' quotes such as 'O''Brien'.
        Return WebUtility.HtmlDecode(c.PostAsync(adresa & pagina, New FormUrlEncodedContent(f)).Result.Content.ReadAsStringAsync().Result)
    End Function

    Private Shared Function printeaza(ByVal raport As String, Optional ByVal parametrii As String = "", Optional ByVal baza As String = "FIRMA2") As String
        Return posteaza(formular(raport, parametrii, baza))
    End Function

    'formularul trimis inapoi de un clic in GridView2
    Private Shared Function clic(ByVal pagina As String, ByVal argument As String) As Dictionary(Of String, String)
        ' Rebuilds a postback: the grid event and argument, such as "Page$2" or "Select$1", plus
        ' every input of the page with a name and then a value; the first input of a name wins.
        Dim f As New Dictionary(Of String, String) From {{"__EVENTTARGET", "GridView2"}, {"__EVENTARGUMENT", argument}}
        For Each m As Match In Regex.Matches(pagina, "<input[^>]*name=""(\w+)""[^>]*value=""([^""]*)""")
            If Not f.ContainsKey(m.Groups(1).Value) Then f(m.Groups(1).Value) = m.Groups(2).Value
        Next
        Return f
    End Function

    <Fact>
    Public Sub Pagina_de_eroare_si_zoom_fara_sesiune()
        Dim r As HttpResponseMessage = New HttpClient().GetAsync(adresa & "eroare.aspx").Result
        Assert.Equal(HttpStatusCode.OK, r.StatusCode)
        ' The error page answers 200 with the missing-session message rather than an error status.
        Assert.Contains("<span id=""Label3"">Sesiunea nu exista", r.Content.ReadAsStringAsync().Result)
        Assert.Contains("<span id=""Label3"">Sesiunea nu exista", New HttpClient().GetStringAsync(adresa & "zoom.aspx").Result)
    End Sub

    <Fact>
    Public Sub Raport_cu_datele_procedurii()
        Dim h As String = printeaza("Generale\status_afaceri.rpt", "1~2~x~O'Brien")
        Assert.Contains("<caption>uv_raport_status_afaceri</caption>", h)
        Assert.Contains("<td>uv_raport_status_afaceri</td><td>FIRMA2</td><td>ion</td><td>1,2,'x','O''Brien'</td>", h)
    End Sub

    <Fact>
    Public Sub Stoc_fizic_primeste_valorile_unite_si_totalurile()
        Dim h As String = printeaza("Stocuri\STC_StocFizic.rpt", "1~2~3")
        Assert.Contains("<td>STC_RaportStocFizicLista</td><td>FIRMA2</td><td>ion</td><td>1,2,3,@p13 output", h)
        ' The data table ending with column totalvalvanz must hold one row of seven zero cells.
        Assert.Contains("<th>totalvalvanz</th></tr><tr>" & String.Concat(Enumerable.Repeat("<td>0</td>", 7)) & "</tr>", h)
    End Sub

    <Fact>
    Public Sub Furnizor_fara_banca_primeste_coloanele_cont_si_banca()
        Assert.Contains("<th>parametri</th><th>cont</th><th>banca</th>", printeaza("Generale\furnizor.rpt", "Firma"))
    End Sub

    <Fact>
    Public Sub Valoare_nenumerica_respinsa()
        ' A non-numeric value for a numeric parameter is refused with the value shown.
        Assert.Contains("Valoare numerica invalida: 1;drop", printeaza("Generale\status_afaceri.rpt", "1;drop~2~x~y"))
    End Sub

    <Fact>
    Public Sub Raport_logat_cu_parametrii_si_subraportul()
        Dim h As String = printeaza("Vanzari\factura.rpt", "100~2026-01-01")
        ' With the test configuration, FIRMA2 maps to DSN2, and the subreport table receives the
        ' same logon as the main one.
        Assert.Contains("<td>VNZ_Facturi</td><td>server=DSN2</td><td>baza=FIRMA2</td><td>utilizator=ion</td>", h)
        Assert.Contains("<td>VNZ_PozitiiFactura</td><td>server=DSN2</td><td>baza=FIRMA2</td><td>utilizator=ion</td>", h)
        Assert.Contains("<td>numar</td><td>100</td></tr><tr><th>parametru</th><td>data</td><td>2026-01-01</td>", h)
    End Sub

    <Fact>
    Public Sub Dsn_dupa_baza_chitanta_fara_logon_la_subraport_si_parametru_in_plus()
        ' ALTA matches no bazaN, so the server stays empty.
        Assert.Contains("<td>server=</td><td>baza=ALTA</td>", printeaza("raport.rpt", "", "ALTA"))
        Dim h As String = printeaza("Vanzari\VNZ_ChitTipDoc.rpt", "5")
        Assert.Contains("<td>VNZ_Chitante</td><td>server=DSN2</td>", h)
        ' The receipt's subreport table keeps an empty logon, as DoCRLogin skips subreports for
        ' this file.
        Assert.Contains("<td>VNZ_PozitiiFactura</td><td>server=</td><td>baza=</td>", h)
        Assert.Contains("<span id=""l_mesaj"">0<Br>5<Br>", h)
    End Sub

    <Fact>
    Public Sub Cereri_respinse()
        ' Each request is refused: a path leaving the company folder, a ".." database, and a
        ' missing file, whose load exception text lands in l_mesaj.
        Assert.Contains("Raport invalid.", printeaza("..\FIRMA1\x.rpt"))
        Assert.Contains("Baza de date invalida.", printeaza("x.rpt", "", ".."))
        Assert.Contains("<span id=""l_mesaj"">CrystalDecisions.CrystalReports.Engine.LoadSaveReportException", printeaza("Vanzari\lipsa.rpt"))
        Dim f As Dictionary(Of String, String) = formular("Vanzari\factura.rpt")
        f.Remove("sessions_id")
        Assert.Contains("<span id=""Label3"">Sesiunea nu exista", posteaza(f))
    End Sub

    <Fact>
    Public Sub Zoom_alege_si_printeaza_raportul_de_inventar()
        ' The cookie container keeps one session across the three requests of the zoom flow.
        Dim c As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        Dim h As String = posteaza(formular("zoom_STC"), , c)
        ' The first grid page lists ten inventory report files, and the stock report is not among
        ' them.
        Assert.Equal(10, Regex.Matches(h, "<td>STC_Inventar_\d+\.rpt</td>").Count)
        Assert.DoesNotContain("STC_StocFizic", h)
        h = posteaza(clic(h, "Page$2"), "zoom.aspx", c)
        Dim fisiere As MatchCollection = Regex.Matches(h, "<td>(STC_Inventar_\d+\.rpt)</td>")
        Assert.Equal(2, fisiere.Count)
        ' Selects the second row of page two; the printed report heading must be that file's
        ' FileName.
        h = posteaza(clic(h, "Select$1"), "zoom.aspx", c)
        Assert.Contains("<h3>rassdk://./Rapoarte\FIRMA2\Stocuri\" & fisiere(1).Groups(1).Value & "</h3>", h)
    End Sub

    <Fact>
    Public Sub Formulele_banca_cont_furnizor_si_suma_in_litere()
        Dim f As Dictionary(Of String, String) = formular("Vanzari\chitanta.rpt")
        ' A comma-decimal amount: the part after the comma becomes bani, so "12,5" gives fifty
        ' bani and "12" leaves a trailing space after "lei".
        f("app_printare_suma") = "1234,56"
        Dim h As String = posteaza(f)
        Assert.Contains("<td>banca</td><td>'BCR'</td></tr><tr><th>formula</th><td>cont</td><td>'RO49'</td></tr><tr><th>formula</th><td>furnizor</td><td>'FIRMA2'</td>", h)
        Assert.Contains("<td>suma_litere</td><td>'o mie doua sute treizeci si patru lei si cincizeci si sase bani'</td>", h)
        f("app_printare_suma") = "12,5"
        Assert.Contains("<td>suma_litere</td><td>'doisprezece lei si cincizeci bani'</td>", posteaza(f))
        f("app_printare_suma") = "12"
        Assert.Contains("<td>suma_litere</td><td>'doisprezece lei '</td>", posteaza(f))
        ' A bank value of "0" makes the banca formula an empty quoted string.
        f("app_printare_info") = info("FIRMA2", "0")
        Assert.Contains("<td>banca</td><td>''</td>", posteaza(f))
    End Sub

    <Fact>
    Public Sub Numere_in_litere()
        Assert.Equal("unu", mate.s2(1))
        Assert.Equal("doisprezece", mate.s2(12))
        Assert.Equal("douazeci si unu", mate.s2(21))
        Assert.Equal("o suta", mate.s13(100))
        Assert.Equal("doua sute doi", mate.s13(202))
        Assert.Equal("o mie", mate.s13(1000))
        Assert.Equal("doua mii", mate.s13(2000))
        ' The feminine form used before "mii" also turns "doisprezece" into "douasprezece".
        Assert.Equal("douasprezece mii", mate.s13(12000))
        Assert.Equal("douazeci de mii", mate.s13(20000))
        Assert.Equal("un milion", mate.s13(1000000))
        Assert.Equal("doua milioane", mate.s13(2000000))
        Assert.Equal("un miliard", mate.s13(1000000000))
        Assert.Equal("zero", mate.s13(0))
    End Sub
End Class
