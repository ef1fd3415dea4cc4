' Builds one student's semester grade report as a PDF and streams it back to the browser.
' Page_Load reads two flags from Config.txt. It then uses the student ID held in session to pull
' the student's subject marks, summary totals, current term and school details from an Access
' database, and binds them into the ListByID Crystal report. Subject titles pass through
' showmyname before binding, and the config flag decides whether ranks print as stored or are
' masked by digitstar. The report is exported to a per-student file under ~/report, written to the
' response, and the response is ended.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System

Partial Class PrintGradePdf
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Length threshold for showmyname: titles this long or shorter pass through unchanged. It also
    ''' sets the range of grid widths there, 5 to 9.
    ''' </summary>
    Private Const zmaxch As Integer = 5
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim myReportDocument As New ReportDocument()

        Dim filepart As String
        Dim zPdfFile As String
        Dim zTargetFile As String
        Dim strSchlName As String
        zTargetFile = "~/report/Semester.pdf"
        Dim CompPass As String
        Dim zStudentID As String
        Dim dt As DataTable
        Dim tbl As DataTable
        Dim tsb As DataTable
        Dim tinf As DataTable
        Dim da As OleDbDataAdapter
        Dim daSub As OleDbDataAdapter
        Dim dasb As OleDbDataAdapter
        Dim daInf As OleDbDataAdapter
        Dim zPrintDate As String
        strSchlName = CType(Session("SchlName"), String)
        zStudentID = CType(Session("StudID"), String)

        ' Each student gets their own output file, replacing the fixed name above; for example, ID
        ' 12345 writes ~/report/rp12345.pdf.
        zTargetFile = "~/report/rp" & zStudentID & ".pdf"

        filepart = Server.MapPath("~/Config.txt")
        Dim fs As New System.IO.FileStream(filepart, IO.FileMode.Open)
        '##  อ่านจากข้อมูลในไฟล์กำหนดว่าจะให้อ่านเท่าไร 
        Dim sr3 As New System.IO.StreamReader(fs)
        Dim Config3 As String = ""
        Dim zfpointer As Long = 0
        Dim IfRank As Boolean = False
        Dim IfPrint0 As Boolean = False
        ' Only the first two lines are read. A first line of exactly RANK=1 prints real ranks, and
        ' a second line of exactly PRINT=1 sets IfPrint0. In VB, comparing a String to Nothing
        ' with = is also true for an empty string, so a missing or blank first line leaves both
        ' flags False and the second line unread.
        Config3 = sr3.ReadLine()
        If Config3 = Nothing Then
        Else
            If Config3 = "RANK=1" Then
                IfRank = True
            End If
            Config3 = sr3.ReadLine()
            If Config3 = Nothing Then
            Else
                If Config3 = "PRINT=1" Then
                    IfPrint0 = True
                End If
            End If
        End If
        sr3.Close()
        fs.Close()


        CompPass = "YOUR_DB_PASSWORD"
        Dim zMyFile As String = Server.MapPath("~/semesterweb.accdb")

        Dim cn As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & zMyFile & ";Jet OLEDB:Database Password=" & CompPass & ";Persist Security Info=False")
        Dim strSQL As String = ""
        Dim strSQLSUB As String = ""
        Dim strSQLSB As String = ""
        Dim xSQLInf As String = ""
        Dim zTableA As String = "TRANSCRIPTS"
        Dim zTableSub As String = "CREDITS"

        ' Marks are joined to subject data on both subject code and year level, and ordered by
        ' subject type, then subject code. OleDb binds the ? placeholders by position, so the @ID
        ' names below only label them.
        strSQL = "SELECT TRANSCRIPTS.Code, SUBJECTS.Titles, SUBJECTS.Types, SUBJECTS.xCredits as [Credits], TRANSCRIPTS.SubjectHours As SubjectHourf, SUBJECTS.SubjectHours, TRANSCRIPTS.xUnitMark as [UnitMark], TRANSCRIPTS.xMidtermMark as [MidtermMark], TRANSCRIPTS.xFinalMark as [FinalMark], TRANSCRIPTS.xTotalMark as [TotalMark], TRANSCRIPTS.Grade, TRANSCRIPTS.Exam_Grade, TRANSCRIPTS.QGrade, TRANSCRIPTS.LGrade " &
             "FROM TRANSCRIPTS INNER JOIN SUBJECTS ON (TRANSCRIPTS.Code = SUBJECTS.Code) AND (TRANSCRIPTS.xYearth = SUBJECTS.xYearth) " &
             "WHERE(((TRANSCRIPTS.ID) = ?)) ORDER BY SUBJECTS.Types, SUBJECTS.SubjCode;"
        strSQLSB = "SELECT STUDENT.xUnitA, STUDENT.xUnitB, STUDENT.xPassA, STUDENT.xPassB, STUDENT.xUnit, STUDENT.xPass, STUDENT.xGPA, STUDENT.LRank, STUDENT.CRank, STUDENT.ID, STUDENT.xYearth, STUDENT.xEDBE  " &
            "FROM(STUDENT) " &
            "WHERE (((STUDENT.ID)=?));"

        daSub = New OleDbDataAdapter("Select top 1 xTerm,xEDBE from Telroren_Sollavia", cn)
        dt = New DataTable
        daSub.Fill(dt)

        ' Fill the DataTable.
        da = New OleDbDataAdapter(strSQL, cn)
        ' A missing session ID is sent as an empty string rather than Nothing.
        da.SelectCommand.Parameters.AddWithValue("@ID", If(zStudentID, ""))
        tbl = New DataTable
        da.Fill(tbl)

        ' Titles are rewritten in the table before it is bound, so the report shows the showmyname
        ' output rather than the stored title.
        For Each row As DataRow In tbl.Rows
            row.SetField("Titles", showmyname((row.Item("Titles").ToString.Trim)))
        Next

        dasb = New OleDbDataAdapter(strSQLSB, cn)
        dasb.SelectCommand.Parameters.AddWithValue("@ID", If(zStudentID, ""))
        tsb = New DataTable
        dasb.Fill(tsb)
        ' Without a student row for the ID there is nothing to print: back to the sign-in page.
        If tsb.Rows.Count = 0 Then
            Server.Transfer("Default.aspx")
        End If

        daInf = New OleDbDataAdapter("Select top 1 sch_name,sch_PROVINCE from SchoolInformation", cn)
        tinf = New DataTable
        daInf.Fill(tinf)

        zPrintDate = ""
        ' Day and month are zero-padded and 543 is added to the year; for example, 5 March 2024
        ' prints as 05/03/2567.
        zPrintDate = digit2(Now.Day) & "/" & digit2(Now.Month) & "/" & digit2(Now.Year + 543)

        ' Set the crystal report with path of the report is located   
        myReportDocument.Load(Server.MapPath("ListByID.rpt"), OpenReportMethod.OpenReportByDefault)
        ' Only the first report table takes rows: the subject marks become the detail lines, while
        ' the heading and summary values below are set as formula text.
        myReportDocument.Database.Tables(0).SetDataSource(tbl)

        ' Each value is wrapped in single quotes so Crystal reads the formula as a string literal;
        ' fquote doubles any single quote inside it.
        myReportDocument.DataDefinition.FormulaFields("A1").Text = "'" & "โรงเรียน" &
                                                                   PrintPP1Pdf2.fquote(tinf.Rows(0)("sch_name").ToString() & "  " & tinf.Rows(0)("sch_PROVINCE").ToString()) & "'"
        ' Rows(0) of dt and tinf must exist.
        myReportDocument.DataDefinition.FormulaFields("A2").Text = "'" & "ชั้นมัธยมศึกษาปีที่ " & tsb.Rows(0)("xYearth").ToString() & "  " &
                                                                   "ปีการศึกษา " & tsb.Rows(0)("xEDBE").ToString() & "  " &
                                                                   "ภาคเรียนที่ " & dt.Rows(0)("xTerm").ToString() &
                                                                   "'"
        myReportDocument.DataDefinition.FormulaFields("A3").Text = "'" & PrintPP1Pdf2.fquote(CType(Session("PrintSName"), String)) & "'"
        myReportDocument.DataDefinition.FormulaFields("A4").Text = "'" & "รายงานจากโปรแกรมระเบียนผลการเรียนรายภาค [Semester2551 Internet Module]" & "'"
        myReportDocument.DataDefinition.FormulaFields("A5").Text = "'" & zPrintDate & "'"
        myReportDocument.DataDefinition.FormulaFields("C11").Text = "'" & tsb.Rows(0)("xUnitA").ToString() & "'"
        myReportDocument.DataDefinition.FormulaFields("C21").Text = "'" & tsb.Rows(0)("xUnitB").ToString() & "'"
        myReportDocument.DataDefinition.FormulaFields("C31").Text = "'" & tsb.Rows(0)("xUnit").ToString() & "'"
        myReportDocument.DataDefinition.FormulaFields("C12").Text = "'" & tsb.Rows(0)("xPassA").ToString() & "'"
        myReportDocument.DataDefinition.FormulaFields("C22").Text = "'" & tsb.Rows(0)("xPassB").ToString() & "'"
        myReportDocument.DataDefinition.FormulaFields("C32").Text = "'" & tsb.Rows(0)("xPass").ToString() & "'"
        myReportDocument.DataDefinition.FormulaFields("C4").Text = "'" & tsb.Rows(0)("xGPA").ToString() & "'"
        ' With RANK=1 the stored ranks print as they are. Otherwise each rank is replaced by one
        ' star per digit, so its length shows but not its value.
        If IfRank = True Then
            myReportDocument.DataDefinition.FormulaFields("C51").Text = "'" & tsb.Rows(0)("LRank").ToString() & "'"
            myReportDocument.DataDefinition.FormulaFields("C52").Text = "'" & tsb.Rows(0)("CRank").ToString() & "'"
        Else
            myReportDocument.DataDefinition.FormulaFields("C51").Text = "'" & digitstar(CInt((tsb.Rows(0)("LRank").ToString()))) & "'"
            myReportDocument.DataDefinition.FormulaFields("C52").Text = "'" & digitstar(CInt((tsb.Rows(0)("CRank").ToString()))) & "'"
        End If
        ' C6 to C8 are set to empty string literals so they print nothing.
        myReportDocument.DataDefinition.FormulaFields("C6").Text = "''"
        myReportDocument.DataDefinition.FormulaFields("C7").Text = "''"
        myReportDocument.DataDefinition.FormulaFields("C8").Text = "''"
        ' The report already holds tbl through SetDataSource, so the adapters and the connection
        ' can be released before export.
        da.Dispose()
        tbl = Nothing
        dasb.Dispose()
        tsb = Nothing
        daSub.Dispose()
        dt = Nothing
        daInf.Dispose()
        tinf = Nothing
        cn.Close()
        Dim CrDiskFileDestinationOptions As CrystalDecisions.Shared.DiskFileDestinationOptions
        Dim CrExportOptions As ExportOptions
        CrExportOptions = myReportDocument.ExportOptions
        With CrExportOptions
            .ExportFormatType = ExportFormatType.PortableDocFormat
            .ExportDestinationType = ExportDestinationType.DiskFile
            .DestinationOptions = New CrystalDecisions.Shared.DiskFileDestinationOptions()
        End With
        CrDiskFileDestinationOptions = New CrystalDecisions.Shared.DiskFileDestinationOptions()
        ' The file name goes on the destination options object assigned in the With block, which
        ' is the one held by ExportOptions when Export runs.
        CType(myReportDocument.ExportOptions.DestinationOptions, CrystalDecisions.Shared.DiskFileDestinationOptions).DiskFileName = Server.MapPath(zTargetFile)
        ' Export writes the PDF to disk first. WriteFile then sends that file, and Response.End
        ' stops the page so no page markup follows the PDF bytes.
        myReportDocument.Export()

        Response.ContentType = "Application/pdf"
        zPdfFile = Server.MapPath(zTargetFile)
        Response.WriteFile(zPdfFile)

        myReportDocument.Close()
        myReportDocument.Dispose()
        Response.End()

    End Sub
    Protected Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        ' Cancel sends the user back to Default.aspx without producing a report.
        Server.Transfer("Default.aspx")
    End Sub

    ''' <summary>
    ''' Pads values below 10 with one leading zero, so 7 becomes 07; larger values, such as the
    ''' year, pass unchanged.
    ''' </summary>
    Function digit2(n2 As Integer) As String
        If n2 < 10 Then
            digit2 = "0" & n2.ToString
        Else
            digit2 = n2.ToString
        End If
        Return digit2
    End Function
    ''' <summary>
    ''' Maps a rank to one star per digit, capped at four: 7 gives *, 42 gives **, 315 gives ***,
    ''' 1200 gives ****. Zero and negative values give a single star.
    ''' </summary>
    Function digitstar(n2 As Integer) As String
        If n2 < 10 Then
            digitstar = "*"
        ElseIf n2 < 100 Then
            digitstar = "**"
        ElseIf n2 < 1000 Then
            digitstar = "***"
        Else
            digitstar = "****"
        End If
        Return digitstar
    End Function
    ''' <summary>
    ''' Reorders a subject title for display. Titles of zmaxch characters or fewer come back
    ''' unchanged. Longer ones are interleaved, laid out in a grid and read back in a different
    ''' order, and at the end character code 251 becomes a space.
    ''' </summary>
    Private Function showmyname(ztxt As String) As String
        '****************** [ split string ] *******************
        Dim xtxt As String = ""
        If ztxt.Length <= zmaxch Then
            xtxt = ztxt
        Else
            Dim ztexts As String = ztxt
            Dim yStr As String = ""
            Dim zTotal As Integer, xch As Integer, xline As Integer, xj As Integer, xk As Integer, znt As Integer
            Dim xchr As Char = ""
            Dim zEng As Char = ""
            Dim zstr As String = ""
            Dim b As Integer = 0
            zTotal = 0
            xch = 0
            xline = 0
            xj = 0
            xk = 0
            znt = 0
            zTotal = ztexts.Length
            xchr = ""
            zEng = ""
            zstr = ""
            xj = 0
            xk = 0
            ' These two loops take every second character counting back from the end, then the
            ' skipped ones in forward order. For example, "abcde" becomes "ecabd".
            For xj = zTotal To 1 Step -2
                xchr = ztexts.Substring(xj - 1, 1)
                yStr = yStr & xchr
            Next
            zstr = ""
            For xj = zTotal - 1 To 1 Step -2
                xchr = ztexts.Substring(xj - 1, 1)
                zstr = xchr & zstr
            Next
            '
            yStr = yStr & zstr
            '**** Count Total
            zTotal = ztxt.Length
            ' The sum of the Asc character codes picks the grid width: xch = (sum Mod 5) + 5,
            ' always between 5 and 9. For "abcdefg" the codes sum to 700, so xch is 5.
            Dim ztotalA As Integer = 0
            For xj = 1 To zTotal
                ztotalA = ztotalA + Asc(ztxt.Substring(xj - 1, 1))
            Next xj

            '
            xch = (ztotalA Mod zmaxch) + zmaxch
            xline = 0
            ' xline is the row count, rounded up: 7 characters over 5 columns gives 2 rows.
            If zTotal Mod xch > 0 Then
                xline = Int(zTotal / xch) + 1
            Else
                xline = Int(zTotal / xch) + 0
            End If
            ' Indexes run from 1, so the extra slot in each dimension is never filled.
            Dim sArray(xline + 1, xch + 1) As String
            '************************************ Vetical
            For xj = 1 To xline
                For xk = 1 To xch
                    sArray(xj, xk) = "#"
                Next
            Next
            '************************ Horictal Down string
            b = 0
            ' Filling goes column by column, but a cell is used only if its row-major position znt
            ' is within the text length. Cells past the end can only sit at the tail of the last
            ' row, and they keep their #. For "abcdefg", yStr "gecabdf" fills column 1 with g then
            ' e, column 2 with c then a, and b, d and f across the rest of row 1.
            For xk = 1 To xch
                For xj = 1 To xline
                    znt = (xj - 1) * xch + 1 + (xk - 1)
                    If znt <= zTotal Then
                        b = b + 1
                        sArray(xj, xk) = yStr.Substring(b - 1, 1)
                    End If
                Next
            Next
            ''
            ''
            Dim zxTxt As String = ""
            ' Reading row by row and stopping each row at its first # gives the result. The
            ' example reads gcbdf, then ea, so "abcdefg" becomes "gcbdfea".
            For xj = 1 To xline
                For xk = 1 To xch
                    If sArray(xj, xk) = "#" Then
                        Exit For
                    End If
                    zxTxt = zxTxt & sArray(xj, xk)
                Next
            Next
            xtxt = zxTxt.Replace(Chr(251), " ")
        End If
        Return xtxt
    End Function
End Class
