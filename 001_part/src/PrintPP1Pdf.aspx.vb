' Builds one student's PP1 report as a PDF and sends it back to the browser. Page_Load takes the
' student ID from the session and gets a connection string from MyNameTelroren. It reads one
' header row from PP1_Data and the page-1 body rows from PP1_Body, and passes some text columns
' through showmyname to reorder their characters. The rows and header values then fill the Crystal
' Reports template pp1a.rpt. The report is exported to a per-student PDF under ~/report, that file
' is written to the response, and the response is ended.
Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Web.UI
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports CrystalDecisions.Web
Imports System.Web

Partial Class PrintPP1Pdf
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' showmyname has a parameter with the same name, so inside that function the argument is used,
    ''' not this constant.
    ''' </summary>
    Private Const zmaxch As Integer = 5
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim myReportDocument As New ReportDocument
        Dim zxStdid As String = Session("UserID")
        Dim scrpath As String = "~/report/Semester.pdf"
        ' The file name carries the session UserID, so each student's export goes to its own file:
        ' UserID 123 gives ~/report/pp1a123.pdf, and the same student exporting again reuses that
        ' file.
        scrpath = "~/report/pp1a" & zxStdid & ".pdf"
        ' MyNameTelroren reads the license file on every request and throws before any query runs
        ' if that file is missing or its lines are too short.
        Dim xconnection_string As String = MyNameTelroren()
        Dim myconn As OleDb.OleDbConnection
        myconn = New OleDb.OleDbConnection(xconnection_string)
        Dim zadapter As OleDb.OleDbDataAdapter
        Dim ztable As DataTable
        Dim zadapter2 As OleDb.OleDbDataAdapter
        Dim ztable2 As DataTable

        Dim zcriteria_sql As String = ""
        Dim zsemester As String = "TRANSCRIPTS"
        Dim zsql_criteria As String = "CREDITS"


        Dim zSql_student As String
        Dim zSql_result As String
        Dim zpicpath As String
        zSql_student = "SELECT f0,f1,f2,f3,f4,f5,f6,f7,f8,f9,f10,f11,f12,f13,f14,f15,f16,f17,f18,f19,f20,f21,f22,f23,f24,f25,f26 FROM [PP1_Data] where ID = ?"

        zSql_result = "SELECT * from PP1_Body where (ID = ? and pg = '1' ) order by pCounter"

        zadapter = New OleDb.OleDbDataAdapter(zSql_student, myconn)
        ' Without a session UserID this looks up an empty ID, and no student row comes back.
        zadapter.SelectCommand.Parameters.AddWithValue("@ID", If(zxStdid, ""))
        ztable = New DataTable()
        zadapter.Fill(ztable)
        ' Without a PP1_Data row for the ID there is nothing to print: back to the sign-in page.
        If ztable.Rows.Count = 0 Then
            ' Server.Transfer ends the current request, so nothing below runs and Rows(0) is never
            ' read from an empty table.
            Server.Transfer("Default.aspx")
        End If

        zadapter2 = New OleDb.OleDbDataAdapter(zSql_result, myconn)
        zadapter2.SelectCommand.Parameters.AddWithValue("@ID", If(zxStdid, ""))
        ztable2 = New DataTable()
        ' Only rows with pg = '1' are fetched, ordered by pCounter, and the report body lists them
        ' in that order.
        zadapter2.Fill(ztable2)

        ' The reordering is done in the DataTable before it becomes the report's data source. Each
        ' column has its own width argument (7, 6 and 8), and a different width makes showmyname
        ' build a different grid and return different text.
        For Each myrow As DataRow In ztable2.Rows
            myrow.SetField(Of String)("A2", showmyname(myrow("A2").ToString.Trim, 7))
            myrow.SetField(Of String)("B2", showmyname(myrow("B2").ToString.Trim, 6))
            myrow.SetField(Of String)("C2", showmyname(myrow("C2").ToString.Trim, 8))
        Next

        Dim strdate As String = ""
        strdate = digit2(Now.Day) & "/" & digit2(Now.Month) & "/" & digit2(Now.Year + 543)

        Dim exopts As ExportOptions
        Dim dopts As DiskFileDestinationOptions


        Dim rptPath As String = Server.MapPath("pp1a.rpt")
        myReportDocument.Load(rptPath, OpenReportMethod.OpenReportByDefault)
        ' The report's first table gets the body rows, while the single header row reaches the
        ' report through the formula fields set below.
        myReportDocument.Database.Tables(0).SetDataSource(ztable2)
        ' Each value is wrapped in single quotes so the formula holds a string literal; fquote
        ' doubles any quote inside it.
        myReportDocument.DataDefinition.FormulaFields("f0").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f0").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f1").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f1").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f2").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f2").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f3").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f3").ToString) & "'"

        ' Only f4, f6, f10, f20 and f22 go through showmyname, each with its own width; the other
        ' fields are passed as stored.
        myReportDocument.DataDefinition.FormulaFields("f4").Text = "'" & PrintPP1Pdf2.fquote(showmyname(ztable.Rows(0).Item("f4").ToString, 6)) & "'"
        myReportDocument.DataDefinition.FormulaFields("f5").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f5").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f6").Text = "'" & PrintPP1Pdf2.fquote(showmyname(ztable.Rows(0).Item("f6").ToString, 5)) & "'"
        myReportDocument.DataDefinition.FormulaFields("f7").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f7").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f8").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f8").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f9").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f9").ToString) & "'"

        myReportDocument.DataDefinition.FormulaFields("f10").Text = "'" & PrintPP1Pdf2.fquote(showmyname(ztable.Rows(0).Item("f10").ToString, 4)) & "'"
        myReportDocument.DataDefinition.FormulaFields("f11").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f11").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f12").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f12").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f13").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f13").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f14").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f14").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f15").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f15").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f16").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f16").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f17").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f17").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f18").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f18").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f19").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f19").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f21").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f21").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f20").Text = "'" & PrintPP1Pdf2.fquote(showmyname(ztable.Rows(0).Item("f20").ToString, 5)) & "'"
        myReportDocument.DataDefinition.FormulaFields("f22").Text = "'" & PrintPP1Pdf2.fquote(showmyname(ztable.Rows(0).Item("f22").ToString, 6)) & "'"

        myReportDocument.DataDefinition.FormulaFields("f23").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f23").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f24").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f24").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f25").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f25").ToString) & "'"
        myReportDocument.DataDefinition.FormulaFields("f26").Text = "'" & PrintPP1Pdf2.fquote(ztable.Rows(0).Item("f26").ToString) & "'"


        ' The footer text holds the session ID, quoted in the same way as the other values.
        myReportDocument.DataDefinition.FormulaFields("foot_date").Text = "'Report from Secondary56 Web Module for Student ID " & PrintPP1Pdf2.fquote(zxStdid) & "'"


        ' The time stamp has the form hh:mm-dd/mm/yyyy, with each part padded by digit2 and the
        ' year raised by 543.
        myReportDocument.DataDefinition.FormulaFields("time_date").Text = "'" & digit2(Now.Hour) & ":" & digit2(Now().Minute) & "-" & digit2(Now().Day) & "/" & digit2(Now().Month) & "/" & digit2(Now().Year + 543) & "'"

        ' The photo file name is built from f8 and mapped to a physical path, which the report
        ' receives as plain text.
        zpicpath = "~/studphoto/id" & ztable.Rows(0).Item("f8").ToString & ".jpg"
        myReportDocument.DataDefinition.FormulaFields("P76").Text = "'" & PrintPP1Pdf2.fquote(Server.MapPath(zpicpath)) & "'"


        zadapter.Dispose()
        ztable = Nothing
        zadapter2.Dispose()
        ztable2 = Nothing
        myconn.Close()
        exopts = myReportDocument.ExportOptions
        With exopts
            .ExportFormatType = ExportFormatType.PortableDocFormat
            .ExportDestinationType = ExportDestinationType.DiskFile
            .DestinationOptions = New DiskFileDestinationOptions

        End With
        dopts = New DiskFileDestinationOptions()
        ' The file name has to go on the destination object held by the report's ExportOptions;
        ' the cast holds because that object was just set to a DiskFileDestinationOptions.
        CType(myReportDocument.ExportOptions.DestinationOptions, DiskFileDestinationOptions).DiskFileName = Server.MapPath(scrpath)

        ' Export writes the PDF to disk, and WriteFile then sends the bytes of that same file.
        myReportDocument.Export()

        Response.ContentType = "Application/pdf"
        Dim zx_path As String = Server.MapPath(scrpath)
        Response.WriteFile(zx_path)

        myReportDocument.Close()
        myReportDocument.Dispose()
        ' Response.End stops the page after the PDF, so no page markup is added to the response.
        Response.End()
    End Sub
    Protected Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Server.Transfer("Default.aspx")
    End Sub
    ''' <summary>
    ''' Pads to two digits: 7 gives "07", and 23 stays "23".
    ''' </summary>
    Public Function digit2(ByVal n2 As Integer) As String
        If n2 < 10 Then
            Return ("0" & n2.ToString)
        Else
            Return (n2.ToString)
        End If
    End Function
    ''' <summary>
    ''' Reorders the characters of ztxt using a grid whose width comes from the text's character
    ''' codes. Text no longer than zmaxch is returned unchanged.
    ''' </summary>
    Private Function showmyname(ByVal ztxt As String, ByVal zmaxch As Integer) As String
        Dim zmy As String = ""
        If ztxt.Length <= zmaxch Then
            zmy = ztxt
            Return (zmy)
        End If
        Dim zch As Char
        Dim zn As Integer
        Dim zm As Integer
        Dim zln As Integer
        Dim txt As String = ztxt
        Dim s1 As String = ""
        Dim s2 As String = ""
        Dim rw As Integer
        Dim cl As Integer
        Dim ln As Integer
        Dim n As Integer = txt.Length
        zch = ""
        s2 = ""
        rw = 0
        cl = 0
        zm = 0
        zn = 0
        ' The first pass takes every second character counting back from the end: for "ABCDEFG",
        ' positions 7, 5, 3 and 1 give "GECA".
        rw = n
        Do While rw >= 1
            zch = txt.Substring(rw - 1, 1)
            s1 = s1 & zch
            rw = rw - 2
        Loop
        s2 = ""
        ' The second pass takes the remaining positions and prepends each one, so they end up in
        ' ascending order: 6, 4 and 2 give "BDF", and s1 becomes "GECABDF".
        rw = n - 1
        Do While rw >= 1
            zch = txt.Substring(rw - 1, 1)
            s2 = zch & s2
            rw = rw - 2
        Loop
        s1 = s1 & s2
        n = ztxt.Length
        Dim ik As Integer = 0
        ' ik, the sum of the character codes, sets the grid width, so the same text always gets
        ' the same width.
        For rw = 1 To n
            ik = ik + Asc(ztxt.Substring(rw - 1, 1))
        Next


        Dim zdan As Integer
        ' zdan falls between zmaxch and 2*zmaxch-1. For "ABCDEFG" with width 5, ik is 476, 476 Mod
        ' 5 is 1, so zdan is 6, and the 7 characters need ln = 2 rows.
        zdan = (ik Mod zmaxch) + zmaxch
        ln = 0
        If n Mod zdan > 0 Then
            ln = Int(n / zdan) + 1
        Else
            ln = Int(n / zdan) + 0
        End If
        Dim zgrid(ln + 1, zdan + 1) As String
        For rw = 1 To ln
            For cl = 1 To zdan
                ' "#" marks an empty cell, so a "#" that is part of the text would be read as
                ' empty and cut its row short.
                zgrid(rw, cl) = "#"
            Next
        Next
        zln = 0
        ' Cells are filled column by column from s1, skipping any cell whose row-major position zn
        ' is greater than n. With zdan = 6, the rows become "GCABDF" and "E".
        For cl = 1 To zdan
            For rw = 1 To ln
                zn = ((rw - 1) * zdan) + 1 + (cl - 1)
                If zn <= n Then
                    zln = zln + 1
                    zgrid(rw, cl) = s1.Substring(zln - 1, 1)
                End If
            Next
        Next

        txt = ""
        ' The grid is read row by row, and a "#" ends only the current row; the example gives
        ' "GCABDFE".
        For rw = 1 To ln
            For cl = 1 To zdan
                If zgrid(rw, cl) = "#" Then
                    Exit For
                Else
                    txt = txt & zgrid(rw, cl)
                End If
            Next
        Next
        ' Every Chr(251) in the reordered text comes back as a space.
        zmy = txt.Replace(Chr(251), " ")
        Return (zmy)
    End Function
    ''' <summary>
    ''' Builds an ACE OLE DB connection string for a password-protected Access file, taking the file
    ''' name and password from lines of SchoolLicense.txt.
    ''' </summary>
    Public Function MyNameTelroren() As String
        Dim zresult As String = ""
        Dim zmycon_dbsystem As String = ""

        Dim s_imageurl As String = ""
        Dim xsavename As String
        Dim xnameyear As String
        Dim xdatenow As String
        Dim xpassword As String = ""
        Dim xfile As System.IO.FileStream
        Dim xfilename As String
        Dim xamphurs As String = "None"
        Dim xprovince As String = "None"

        Dim line As String

        Dim emailhome As String = "None"
        Dim filename As String
        Dim reader As System.IO.StreamReader
        Dim xnew_file As Boolean

        xsavename = "None"
        filename = Server.MapPath("~/SchoolLicense.txt")
        xnew_file = True
        xfile = New System.IO.FileStream(filename, IO.FileMode.Open)
        reader = New System.IO.StreamReader(xfile)
        xnameyear = ""
        xfilename = ""
        xdatenow = ""

        line = reader.ReadLine()
        line = reader.ReadLine()
        line = reader.ReadLine()
        line = reader.ReadLine()
        ' In VB, comparing a string to Nothing with = is also true for "", so an empty line counts
        ' as missing and the default value stays.
        If line = Nothing Then
            xnew_file = False

        Else
            xnameyear = line.Trim

        End If
        line = reader.ReadLine()
        If line = Nothing Then
            xnew_file = False
        Else
            xprovince = line.Trim
        End If
        line = reader.ReadLine()
        If line = Nothing Then
            xnew_file = False
        Else
            xamphurs = line.Trim
            xfilename = line.Trim
        End If
        line = reader.ReadLine()
        line = reader.ReadLine()
        If line = Nothing Then
            xnew_file = False
        Else
            emailhome = line.Trim
            xdatenow = line.Trim
        End If
        reader.Close()
        xfile.Close()

        zmycon_dbsystem = "~/transcriptsweb" & emailhome.Substring(2, 2) & ".accdb"

        s_imageurl = Server.MapPath(zmycon_dbsystem)
        xpassword = xnameyear.Substring(2, 1) & xfilename.Substring(3, 1) & xdatenow.Substring(2, 2) & LTrim(Str(Asc(Left(xnameyear, 1)) + Asc(Left(xfilename, 1)) + Asc(Right(xfilename, 1)) + Asc(Right(xnameyear, 1)))) & Left(xdatenow, 2) & xnameyear.Substring(1, 1) & xfilename.Substring(4, 1)
        ' The file path is the mapped physical path, so the connection does not depend on the
        ' current directory.
        zresult = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & s_imageurl & ";Jet OLEDB:Database Password=" & xpassword & ";Persist Security Info=False"
        Dim zconnection_string As String = zresult
        Return (zconnection_string)
    End Function
End Class
