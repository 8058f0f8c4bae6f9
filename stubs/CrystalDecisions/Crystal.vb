' Stand-in for Crystal Reports (a report engine and renderer that can't be had here): only the
' members the site calls. A report file is plain text, one item a line: "table NAME" (NAME is its
' procedure), "parameter NAME", "formula NAME", "subreport FILE" (relative to the report's folder).
' The viewer renders the report as plain HTML: its tables with their logon, parameters, formulas,
' the data given by SetDataSource, and its subreports.

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class LoadSaveReportException
        Inherits Exception
        Public Sub New(ByVal mesaj As String)
            MyBase.New(mesaj)
        End Sub
    End Class

    Public Class Table
        Public ReadOnly Property Location As String
        Public ReadOnly Property LogOnInfo As New CrystalDecisions.Shared.TableLogOnInfo
        Friend Sub New(ByVal nume As String)
            Location = nume
        End Sub
        Public Sub ApplyLogOnInfo(ByVal info As CrystalDecisions.Shared.TableLogOnInfo)
            _LogOnInfo = info
        End Sub
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New List(Of Table)
    End Class

    Public Class FormulaFieldDefinition
        Public ReadOnly Property Name As String
        Public Property Text As String = ""
        Friend Sub New(ByVal nume As String)
            Name = nume
        End Sub
    End Class

    Public Class FormulaFieldDefinitions
        Inherits ObjectModel.KeyedCollection(Of String, FormulaFieldDefinition)
        Protected Overrides Function GetKeyForItem(ByVal f As FormulaFieldDefinition) As String
            Return f.Name
        End Function
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
    End Class

    Public Class ReportDocument
        Implements IDisposable
        Public Property FileName As String = ""
        Public ReadOnly Property Subreports As New List(Of ReportDocument)
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property DataDefinition As New DataDefinition
        Private parametri As New List(Of String)
        Private valori As New Dictionary(Of String, Object)
        Private date_raport As DataSet

        Public Sub Load(ByVal cale As String)
            Close()
            If Not IO.File.Exists(cale) Then Throw New LoadSaveReportException("Raportul nu poate fi incarcat: " & cale)
            FileName = "rassdk://" & cale
            For Each linie As String In IO.File.ReadAllLines(cale)
                Dim p() As String = linie.Trim().Split(New Char() {" "c}, 2)
                Select Case p(0)
                    Case "table" : Database.Tables.Add(New Table(p(1)))
                    Case "parameter" : parametri.Add(p(1))
                    Case "formula" : DataDefinition.FormulaFields.Add(New FormulaFieldDefinition(p(1)))
                    Case "subreport"
                        Dim s As New ReportDocument
                        s.Load(cale.Substring(0, cale.LastIndexOfAny("\/".ToCharArray()) + 1) & p(1))
                        Subreports.Add(s)
                End Select
            Next
        End Sub

        Public Sub SetParameterValue(ByVal nume As String, ByVal valoare As Object)
            If Not parametri.Contains(nume) Then Throw New ArgumentException("Parametru necunoscut: " & nume)
            valori(nume) = valoare
        End Sub

        Public Sub SetParameterValue(ByVal index As Integer, ByVal valoare As Object)
            valori(parametri(index)) = valoare
        End Sub

        Public Sub SetDataSource(ByVal ds As DataSet)
            date_raport = ds
        End Sub

        Public Sub Close()
            FileName = ""
            Subreports.Clear()
            Database.Tables.Clear()
            DataDefinition.FormulaFields.Clear()
            parametri.Clear()
            valori.Clear()
            date_raport = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Friend Sub Render(ByVal w As IO.TextWriter)
            Dim e As Func(Of Object, String) = Function(v) HttpUtility.HtmlEncode("" & v)
            w.Write("<div class=""raport""><h3>" & e(FileName) & "</h3><table>")
            For Each t As Table In Database.Tables
                Dim c As CrystalDecisions.Shared.ConnectionInfo = t.LogOnInfo.ConnectionInfo
                w.Write("<tr><th>tabela</th><td>" & e(t.Location) & "</td><td>server=" & e(c.ServerName) & "</td><td>baza=" & e(c.DatabaseName) & "</td><td>utilizator=" & e(c.UserID) & "</td></tr>")
            Next
            For Each p As String In parametri
                w.Write("<tr><th>parametru</th><td>" & e(p) & "</td><td>" & e(If(valori.ContainsKey(p), valori(p), "")) & "</td></tr>")
            Next
            For Each f As FormulaFieldDefinition In DataDefinition.FormulaFields
                w.Write("<tr><th>formula</th><td>" & e(f.Name) & "</td><td>" & e(f.Text) & "</td></tr>")
            Next
            w.Write("</table>")
            If date_raport IsNot Nothing Then
                For Each dt As DataTable In date_raport.Tables
                    w.Write("<table class=""date""><caption>" & e(dt.TableName) & "</caption><tr>")
                    For Each col As DataColumn In dt.Columns
                        w.Write("<th>" & e(col.ColumnName) & "</th>")
                    Next
                    For Each rand As DataRow In dt.Rows
                        w.Write("</tr><tr>")
                        For Each v As Object In rand.ItemArray
                            w.Write("<td>" & e(v) & "</td>")
                        Next
                    Next
                    w.Write("</tr></table>")
                Next
            End If
            For Each s As ReportDocument In Subreports
                s.Render(w)
            Next
            w.Write("</div>")
        End Sub
    End Class
End Namespace

Namespace CrystalDecisions.Shared

    Public Class ConnectionInfo
        Public Property ServerName As String
        Public Property DatabaseName As String
        Public Property UserID As String
        Public Property Password As String
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo
    End Class

    Public Class ParameterDiscreteValue
        Public Property Value As Object
    End Class

    Public Class ParameterValues
        Inherits List(Of ParameterDiscreteValue)
    End Class

    Public Class ParameterField
        Public Property Name As String
        Public Property CurrentValues As ParameterValues
    End Class

    Public Class ParameterFields
        Inherits List(Of ParameterField)
    End Class
End Namespace

Namespace CrystalDecisions.Web

    Public Class CrystalReportViewer
        Inherits UI.WebControls.WebControl
        Public Property ReportSource As Object
        ''' <summary>
        ''' Stored but never read in this stub. The real viewer applies these parameter fields to
        ''' the report it shows, while rendering here shows only values set on the ReportDocument.
        ''' </summary>
        Public Property ParameterFieldInfo As CrystalDecisions.Shared.ParameterFields

        Protected Overrides Sub RenderContents(ByVal w As UI.HtmlTextWriter)
            ' Only a ReportDocument works here. Any other ReportSource, such as a report file path
            ' that the real viewer would load, fails the cast.
            If ReportSource IsNot Nothing Then CType(ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument).Render(w)
        End Sub
    End Class
End Namespace
