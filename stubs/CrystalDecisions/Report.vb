' Stand-in for Crystal Reports, a Windows-only renderer that no registry serves: only the members
' the PDF pages call. Load needs no .rpt file; Export writes a plain one-page PDF that lists the
' report's file name, each formula field with its text and each row of the data source.

Namespace CrystalDecisions.Shared

    Public Enum ExportFormatType
        PortableDocFormat
    End Enum

    Public Enum ExportDestinationType
        DiskFile
    End Enum

    Public Enum OpenReportMethod
        OpenReportByDefault
    End Enum

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class ExportOptions
        Public Property ExportFormatType As ExportFormatType
        Public Property ExportDestinationType As ExportDestinationType
        Public Property DestinationOptions As Object
    End Class

End Namespace

Namespace CrystalDecisions.Web

    ' The viewer the print pages hold in their markup; it renders nothing.
    Public Class CrystalReportViewer
        Inherits System.Web.UI.Control
    End Class

End Namespace

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class Table
        Friend DataSource As DataTable

        Public Sub SetDataSource(dataTable As DataTable)
            DataSource = dataTable
        End Sub
    End Class

    Public Class Database
        ''' <summary>
        ''' The stub database always has exactly one table, whatever the report; in Crystal Reports
        ''' the tables come from the loaded report.
        ''' </summary>
        Public ReadOnly Property Tables As New List(Of Table) From {New Table()}
    End Class

    Public Class FormulaFieldDefinition
        Friend Property Name As String
        Public Property Text As String = ""
    End Class

    Public Class FormulaFieldDefinitions
        Friend ReadOnly Fields As New List(Of FormulaFieldDefinition)

        Default Public ReadOnly Property Item(fieldName As String) As FormulaFieldDefinition
            Get
                Dim field As FormulaFieldDefinition = Fields.Find(Function(f) f.Name = fieldName)
                If field Is Nothing Then
                    field = New FormulaFieldDefinition() With {.Name = fieldName}
                    Fields.Add(field)
                End If
                Return field
            End Get
        End Property
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
    End Class

    Public Class ReportDocument
        Implements IDisposable

        Public ReadOnly Property Database As New Database
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property ExportOptions As New CrystalDecisions.Shared.ExportOptions
        Private reportName As String = ""

        Public Sub Load(filename As String)
            reportName = Path.GetFileName(filename)
        End Sub

        Public Sub Load(filename As String, openMethod As CrystalDecisions.Shared.OpenReportMethod)
            Load(filename)
        End Sub

        ''' <summary>
        ''' The stub ignores ExportFormatType and ExportDestinationType and always writes a PDF to
        ''' DiskFileName; Crystal Reports honours both settings.
        ''' </summary>
        Public Sub Export()
            Dim lines As New List(Of String) From {"Report " & reportName}
            For Each field As FormulaFieldDefinition In DataDefinition.FormulaFields.Fields
                lines.Add(field.Name & ": " & StringLiteral(field.Text))
            Next
            Dim data As DataTable = Database.Tables(0).DataSource
            If data IsNot Nothing Then
                For Each row As DataRow In data.Rows
                    lines.Add(String.Join(" | ", row.ItemArray))
                Next
            End If
            WritePdf(CType(ExportOptions.DestinationOptions, CrystalDecisions.Shared.DiskFileDestinationOptions).DiskFileName, lines)
        End Sub

        ' A formula of one quoted string shows the text inside the quotes, '' standing for '.
        ' A single ' inside ends the string early, which the engine refuses as a formula error.
        Private Shared Function StringLiteral(formula As String) As String
            If formula.Length >= 2 AndAlso formula.StartsWith("'") AndAlso formula.EndsWith("'") Then
                Dim text As String = formula.Substring(1, formula.Length - 2)
                If text.Replace("''", "").Contains("'") Then Throw New InvalidOperationException("Formula error: text follows the end of the string in " & formula)
                Return text.Replace("''", "'")
            End If
            Return formula
        End Function

        ' An uncompressed PDF: one page of Helvetica lines, the text written as its UTF-8 bytes.
        Private Shared Sub WritePdf(target As String, lines As List(Of String))
            Dim content As New StringBuilder("BT /F1 8 Tf 10 TL 30 815 Td" & vbLf)
            For Each line As String In lines
                content.Append("(" & line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '" & vbLf)
            Next
            content.Append("ET")
            Dim stream() As Byte = Encoding.UTF8.GetBytes(content.ToString())
            Dim objects() As String = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 5 0 R >> >> /Contents 4 0 R >>",
                "<< /Length " & stream.Length & " >>" & vbLf & "stream" & vbLf,
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
            Using pdf As New MemoryStream()
                Dim write = Sub(text As String) pdf.Write(Encoding.ASCII.GetBytes(text), 0, text.Length)
                Dim offsets As New List(Of Long)
                write("%PDF-1.4" & vbLf)
                For i As Integer = 0 To objects.Length - 1
                    offsets.Add(pdf.Position)
                    write((i + 1) & " 0 obj" & vbLf & objects(i))
                    If i = 3 Then
                        pdf.Write(stream, 0, stream.Length)
                        write(vbLf & "endstream")
                    End If
                    write(vbLf & "endobj" & vbLf)
                Next
                Dim xref As Long = pdf.Position
                write("xref" & vbLf & "0 " & (objects.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each offset As Long In offsets
                    write(offset.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                write("trailer" & vbLf & "<< /Size " & (objects.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
                File.WriteAllBytes(target, pdf.ToArray())
            End Using
        End Sub

        ''' <summary>
        ''' Empty in this stub, whereas Crystal's Close unloads the report and releases its
        ''' resources.
        ''' </summary>
        Public Sub Close()
        End Sub

        ''' <summary>
        ''' Empty in this stub, whereas Crystal's Dispose frees the document's engine resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
