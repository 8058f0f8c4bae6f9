' Stand-in for the company's SQL Server (not to be had here): speaks as much TDS 7.4 as Mono's
' SqlClient uses (pre-login without encryption, login, SQL batch, result sets of nvarchar columns, done) on the host and port of
' the "server" setting of the Web.config given as argument. It holds no procedures and no data:
' for each statement of a batch, "exec NAME args" answers one row (procedura, baza, utilizator,
' parametri: NAME, the login's database and user, the arguments as sent); "declare @v ..." and
' "set @v = value" keep variables; "select @v as n, ..." answers one row of their values;
' anything else answers nothing.
Module SqlServer
    Sub Main(ByVal args() As String)
        Dim cfg As New Xml.XmlDocument
        cfg.Load(args(0))
        Dim server() As String = cfg.SelectSingleNode("//appSettings/add[@key='server']/@value").Value.Split(","c)
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Parse(server(0)), CInt(server(1)))
        l.Start()
        Console.WriteLine("SQL Server stand-in on " & l.LocalEndpoint.ToString())
        Do
            Dim c As Net.Sockets.TcpClient = l.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() sesiune(c))
            t.Start()
        Loop
    End Sub

    Private Sub sesiune(ByVal c As Net.Sockets.TcpClient)
        Try
            Using c
                Dim s As Net.Sockets.NetworkStream = c.GetStream()
                Dim tip As Integer
                Dim login() As Byte = citeste(s, tip)
                If tip = &H12 Then
                    'pre-login: versiunea si criptarea (nesuportata)
                    trimite(s, {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                    login = citeste(s, tip)
                End If
                Dim baza As String = camp(login, 68), utilizator As String = camp(login, 40)
                Dim variabile As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                Dim r As New IO.MemoryStream
                Dim nume() As Byte = Text.Encoding.Unicode.GetBytes("SQL Server stand-in")
                r.WriteByte(&HAD)
                scrie16(r, 10 + nume.Length)
                r.Write({1, &H74, 0, 0, 4, CByte(nume.Length \ 2)}, 0, 6)
                r.Write(nume, 0, nume.Length)
                r.Write({15, 0, 0, 0}, 0, 4)
                done(r, 0, 0)
                trimite(s, r.ToArray())
                Do
                    Dim cerere() As Byte = citeste(s, tip)
                    r = New IO.MemoryStream
                    'lotul SQL, dupa antetele lui
                    Dim antete As Integer = BitConverter.ToInt32(cerere, 0)
                    lot(Text.Encoding.Unicode.GetString(cerere, antete, cerere.Length - antete), baza, utilizator, variabile, r)
                    done(r, 0, 0)
                    trimite(s, r.ToArray())
                Loop
            End Using
        Catch ex As IO.IOException
        End Try
    End Sub

    'raspunsul fiecarei instructiuni din lot
    Private Sub lot(ByVal text As String, ByVal baza As String, ByVal utilizator As String, ByVal variabile As Dictionary(Of String, Object), ByVal r As IO.Stream)
        Dim inceput As New List(Of Integer)
        For Each t As Match In Regex.Matches(text, "'(?:[^']|'')*'|\b(declare|set|exec|select)\b", RegexOptions.IgnoreCase)
            If t.Groups(1).Success Then inceput.Add(t.Index)
        Next
        inceput.Add(text.Length)
        For i As Integer = 0 To inceput.Count - 2
            Dim st As String = text.Substring(inceput(i), inceput(i + 1) - inceput(i)).Trim()
            Dim p As Match = Regex.Match(st, "^(\w+)\s+(\S+)\s*(.*)$", RegexOptions.Singleline)
            Select Case p.Groups(1).Value.ToLower()
                Case "exec"
                    rand(r, {"procedura", "baza", "utilizator", "parametri"}, {p.Groups(2).Value, baza, utilizator, p.Groups(3).Value.Trim()})
                Case "declare"
                    variabile(p.Groups(2).Value) = Nothing
                Case "set"
                    Dim v As Match = Regex.Match(st, "^set\s+(@\w+)\s*=\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                    If v.Success Then variabile(v.Groups(1).Value) = v.Groups(2).Value.Trim()
                Case "select"
                    Dim coloane As New List(Of String), valori As New List(Of Object)
                    For Each c As String In st.Substring(6).Split(","c)
                        Dim v As Match = Regex.Match(c, "^\s*(@\w+)\s+as\s+(\w+)\s*$", RegexOptions.IgnoreCase)
                        If Not v.Success OrElse Not variabile.ContainsKey(v.Groups(1).Value) Then Exit Select
                        coloane.Add(v.Groups(2).Value)
                        valori.Add(variabile(v.Groups(1).Value))
                    Next
                    rand(r, coloane.ToArray(), valori.ToArray())
            End Select
        Next
    End Sub

    'un set de rezultate cu un rand, coloane nvarchar
    Private Sub rand(ByVal r As IO.Stream, ByVal coloane() As String, ByVal valori() As Object)
        r.WriteByte(&H81)
        scrie16(r, coloane.Length)
        For Each c As String In coloane
            r.Write({0, 0, 0, 0, 1, 0, &HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34, CByte(c.Length)}, 0, 15)
            Dim b() As Byte = Text.Encoding.Unicode.GetBytes(c)
            r.Write(b, 0, b.Length)
        Next
        r.WriteByte(&HD1)
        For Each v As Object In valori
            If v Is Nothing Then
                scrie16(r, &HFFFF)
            Else
                Dim b() As Byte = Text.Encoding.Unicode.GetBytes(v.ToString())
                scrie16(r, b.Length)
                r.Write(b, 0, b.Length)
            End If
        Next
        done(r, &H11, 1)
    End Sub

    Private Sub done(ByVal r As IO.Stream, ByVal stare As Integer, ByVal randuri As Integer)
        r.WriteByte(&HFD)
        scrie16(r, stare)
        scrie16(r, 0)
        r.Write(BitConverter.GetBytes(CLng(randuri)), 0, 8)
    End Sub

    Private Sub scrie16(ByVal r As IO.Stream, ByVal n As Integer)
        r.WriteByte(CByte(n And &HFF))
        r.WriteByte(CByte(n >> 8 And &HFF))
    End Sub

    'textul de la offset-ul si lungimea scrise la pozitia data in pachetul de login
    Private Function camp(ByVal login() As Byte, ByVal pozitie As Integer) As String
        Return Text.Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, pozitie), 2 * BitConverter.ToUInt16(login, pozitie + 2))
    End Function

    'un mesaj al clientului (tipul in tip): pachetele pana la cel marcat ultimul
    Private Function citeste(ByVal s As IO.Stream, ByRef tip As Integer) As Byte()
        Dim m As New IO.MemoryStream
        Dim antet(7) As Byte
        Do
            exact(s, antet)
            Dim continut((antet(2) * 256 + antet(3)) - 9) As Byte
            exact(s, continut)
            m.Write(continut, 0, continut.Length)
        Loop Until (antet(1) And 1) = 1
        tip = antet(0)
        Return m.ToArray()
    End Function

    Private Sub exact(ByVal s As IO.Stream, ByVal b() As Byte)
        Dim n As Integer = 0
        While n < b.Length
            Dim k As Integer = s.Read(b, n, b.Length - n)
            If k = 0 Then Throw New IO.EndOfStreamException()
            n += k
        End While
    End Sub

    'raspunsul, in pachete de cel mult 512 octeti
    Private Sub trimite(ByVal s As IO.Stream, ByVal b() As Byte)
        Dim i As Integer = 0
        Do
            Dim n As Integer = Math.Min(504, b.Length - i)
            Dim ultim As Boolean = i + n = b.Length
            s.Write({4, CByte(If(ultim, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, 1, 0}, 0, 8)
            s.Write(b, i, n)
            i += n
        Loop Until i = b.Length
    End Sub
End Module
