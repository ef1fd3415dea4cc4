' Builds a PDF listing one student's transcript rows whose grade is one of four listed values,
' then sends it to the browser. Page_Load reads the student ID from session and connects to an
' Access database; MyNameTelroren derives that database's file name and password from a license
' file. It queries the matching transcript rows and the student record, rewrites each subject
' title through showmyname, and passes these with school and session values into a Crystal Reports
' template as formula fields. The report is exported to a per-student PDF on disk, written to the
' response, and the request is then ended.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Imports System.Data
Imports System.Data.OleDb

Imports System.IO
Imports System.Web.UI

Partial Public Class PrintFailPdf
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Titles of this length or shorter pass through showmyname unchanged, and longer ones are
    ''' arranged in a grid of zmaxch to 2*zmaxch-1 columns (5 to 9).
    ''' </summary>
    Const zmaxch As Integer = 5


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        Dim rptFName As String
        Dim report As New ReportDocument()

        Dim strStdID As String
        Dim xImage As String

        strStdID = Session.Item("StudID")
        Dim strSchoolName As String = Session.Item("SchlName")

        rptFName = "~/report/Semester.pdf"
        ' One PDF path per student ID, overwritten each time that student prints.
        rptFName = "~/report/rf" & strStdID & ".pdf"

        Dim strcon As String = MyNameTelroren()
        Dim mycon As New OleDbConnection(strcon)
        Dim strStudentSQL As String = ""
        Dim strFailTable As String = "TRANSCRIPTS"
        Dim strTable As String = "CREDITS"
        Dim strSQL As String

        ' OleDb parameters are positional, so the single ? is bound by order, not by the "@ID"
        ' name given when the value is added.
        strSQL = "SELECT TRANSCRIPTS.Code, " & _
            "SUBJECTS.Titles, " & _
            "SUBJECTS.Types, " & _
            "SUBJECTS.xCredits as [Credits], " & _
            "SUBJECTS.Credits as [nCredits], " & _
            "TRANSCRIPTS.xUnitMark as [UnitMark]," & _
            "TRANSCRIPTS.xMidtermMark as [MidtermMark], " & _
            "TRANSCRIPTS.xFinalMark as [FinalMark], " & _
            "TRANSCRIPTS.xTotalMark as [TotalMark], " & _
            "TRANSCRIPTS.Grade, " & _
            "TRANSCRIPTS.Exam_Grade, " & _
            " TEACHER.TeacCode, " & _
            "TEACHER.FIRSTNAME " & _
            " FROM (TRANSCRIPTS INNER JOIN SUBJECTS ON " & _
            "(TRANSCRIPTS.Code = SUBJECTS.Code)) " & _
            " INNER JOIN TEACHER ON TRANSCRIPTS.TeacCode = TEACHER.TeacCode " & _
            " WHERE (((TRANSCRIPTS.Grade) In ('0','ร','มผ','มส')) AND ((TRANSCRIPTS.ID)=?)) ORDER BY SUBJECTS.Types, SUBJECTS.SubjCode;"

        strStudentSQL = "SELECT STUDENT.xUnitA, " & _
            "STUDENT.xUnitB, " & _
            "STUDENT.xPassA, " & _
            "STUDENT.xPassB, " & _
            "STUDENT.xUnit, " & _
            "STUDENT.xPass, " & _
            "STUDENT.xGPA, " & _
            "STUDENT.LRank, " & _
            "STUDENT.CRank, " & _
            "STUDENT.ID, " & _
            "STUDENT.xYearth, " & _
            "STUDENT.xEDBE " & _
            " FROM(STUDENT) WHERE (((STUDENT.ID)=?));"

        Dim adapter2 As New OleDbDataAdapter("Select top 1 xTerm,xEDBE from Telroren_Sollavia", mycon)
        Dim data2 As New DataTable()
        adapter2.Fill(data2)

        Dim adapter0 As New OleDbDataAdapter(strSQL, mycon)
        ' A missing session ID binds an empty string, which finds no rows rather than failing.
        adapter0.SelectCommand.Parameters.AddWithValue("@ID", If(strStdID, ""))
        Dim FailData As New DataTable()
        adapter0.Fill(FailData)

        Dim nCreditSum As Single
        nCreditSum = 0

        ' Titles are rewritten in place before the table reaches the report, so the template sees
        ' the readable text. A null nCredits would make the addition throw.
        For Each dr As DataRow In FailData.Rows
            dr.SetField("Titles", showmyname(dr("Titles").ToString().Trim()))
            nCreditSum += dr("nCredits")
        Next

        Dim adapter01 As New OleDbDataAdapter(strStudentSQL, mycon)
        adapter01.SelectCommand.Parameters.AddWithValue("@ID", If(strStdID, ""))
        Dim StudentData As New DataTable()
        adapter01.Fill(StudentData)
        ' Without a student row for the ID there is nothing to print: back to the sign-in page.
        If StudentData.Rows.Count = 0 Then
            Server.Transfer("Default.aspx")
        End If

        ' Only the first row is used, and an empty SchoolInformation table makes Rows(0) below
        ' throw.
        Dim adapter1 As New OleDbDataAdapter("Select top 1 sch_name,sch_PROVINCE from SchoolInformation", mycon)
        Dim data As New DataTable()
        adapter1.Fill(data)

        Dim strDate As String = ""
        strDate = digit2(Now.Day) & "/" & digit2(Now.Month) & "/" & digit2(Now.Year + 543)

        Dim strmyreport As String = Server.MapPath("FailListByID.rpt")
        report.Load(strmyreport)
        ' The template's first table takes the failing rows directly; the scalar values below go
        ' in as formula text.
        report.Database.Tables(0).SetDataSource(FailData)
        ' Formula text is a Crystal string literal in single quotes; fquote doubles any single
        ' quote inside it.
        report.DataDefinition.FormulaFields("A1").Text = "'ผู้อำนวยการโรงเรียน" & PrintPP1Pdf2.fquote(data.Rows(0).Item("sch_name").ToString) & "'"
        report.DataDefinition.FormulaFields("A2").Text = "'" & PrintPP1Pdf2.fquote(Session.Item("PrintSNameF")) & "'"
        report.DataDefinition.FormulaFields("A3").Text = "'" & PrintPP1Pdf2.fquote(strStdID) & "'"
        report.DataDefinition.FormulaFields("A6").Text = "'" & PrintPP1Pdf2.fquote(Session.Item("PrintSNameX")) & "'"
        report.DataDefinition.FormulaFields("A8").Text = "'" & PrintPP1Pdf2.fquote(StudentData.Rows(0).Item("xEDBE").ToString()) & "'"

        report.DataDefinition.FormulaFields("A4").Text = "'Report from Secondary56 Web Module'"
        report.DataDefinition.FormulaFields("A5").Text = "'" & digit2(Now.Hour) & ":" & digit2(Now.Minute) & "-" & digit2(Now.Day) & "/" & digit2(Now.Month) & "/" & digit2(Now.Year + 543) & "'"
        ' The summed credits reach the report as a quoted string, not a number.
        report.DataDefinition.FormulaFields("nTTL").Text = "'" & nCreditSum.ToString() & "'"

        xImage = "~/SchoolLogo.jpg"
        report.DataDefinition.FormulaFields("filelogo").Text = "'" & PrintPP1Pdf2.fquote(Server.MapPath(xImage)) & "'"

        adapter0.Dispose()
        FailData = Nothing

        adapter01.Dispose()
        StudentData = Nothing

        adapter2.Dispose()
        data2 = Nothing

        adapter1.Dispose()
        data = Nothing

        mycon.Close()


        ' Set the output page to PDF
        Dim CrExportOptions As ExportOptions
        Dim CrDiskFileDestinationOptions As DiskFileDestinationOptions

        CrExportOptions = report.ExportOptions
        With CrExportOptions
            .ExportFormatType = ExportFormatType.PortableDocFormat
            .ExportDestinationType = ExportDestinationType.DiskFile
            .DestinationOptions = New DiskFileDestinationOptions()
            CrDiskFileDestinationOptions = New DiskFileDestinationOptions()
            ' The file name is set on the options object created two lines above, which is the one
            ' the export reads.
            CType(report.ExportOptions.DestinationOptions, DiskFileDestinationOptions).DiskFileName = Server.MapPath(rptFName)

        End With


        ' Export writes the PDF to disk first; the response below streams that file rather than an
        ' in-memory stream.
        report.Export()


        Response.ContentType = "Application/pdf"
        Dim filePath As String = Server.MapPath(rptFName)
        Response.WriteFile(filePath)
        report.Close()
        report.Dispose()
        ' Ending the response here stops normal page rendering, so no page markup is appended
        ' after the PDF bytes.
        Response.End()

    End Sub

    Protected Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Server.Transfer("Default.aspx")

    End Sub

    ''' <summary>
    ''' Pads only values below 10, so 7 gives "07" while day 15 or a four-digit year come back
    ''' unchanged.
    ''' </summary>
    Function digit2(n2 As Integer) As String
        Dim xchar As String
        If n2 < 10 Then
            xchar = "0" & n2.ToString()
        Else
            xchar = n2.ToString()
        End If

        Return xchar
    End Function


    ''' <summary>
    ''' Rearranges a title's characters by a fixed, text-dependent permutation. For example
    ''' "ABCDEFG" (7 chars) becomes "GECA" + "BDF" = "GECABDF"; its character codes sum to 476, so c
    ''' = 476 Mod 5 + 5 = 6 and ln = 2. Filling column by column gives rows "GCABDF" and "E", read
    ''' back as "GCABDFE".
    ''' </summary>
    Private Function showmyname(ztxt As String) As String
        '================================================
        '  1) grouping 
        '  2) rotate
        Dim zch As Char
        Dim i, j, r, c As Integer
        Dim rs As String
        Dim rmyname As String
        Dim rmy(,) As String
        Dim ln, lc, j3 As Integer
        Dim wstr As String
        Dim totch0 As Integer
        rmyname = ""
        If ztxt.Length <= zmaxch Then
            ' f(n<=5) = n 
            Return ztxt
        End If
        rs = ztxt
        i = rs.Length
        zch = Nothing
        wstr = ""
        j = 0
        lc = 0
        r = 0
        j3 = 0

        ' Takes every second character from the end backwards, starting at the last one.
        For j = i To 1 Step -2
            zch = rs.Substring(j - 1, 1)
            rmyname = rmyname & zch
        Next

        wstr = ""
        ' Takes the remaining characters, starting at the second-to-last, and prepends each so
        ' they end up in forward order.
        For j = i - 1 To 1 Step -2
            zch = rs.Substring(j - 1, 1)
            wstr = zch & wstr
        Next
        rmyname = rmyname & wstr
        i = ztxt.Length
        'Total ch. in string ztxt
        totch0 = 0

        For j = 1 To i
            totch0 = totch0 + Asc(ztxt.Substring(j - 1, 1))
        Next j
        ' The column count depends only on the text's character codes, so the same title always
        ' gets the same grid.
        c = (totch0 Mod zmaxch) + zmaxch

        ' determines c-cols (5-9 box) by computer base totch0 
        ln = 0
        If (i Mod c) > 0 Then
            ln = Int(i / c) + 1
        Else
            ln = Int(i / c) + 0
        End If
        ' Arrays are 1-based here; row and column 0 stay unused.
        ReDim rmy(ln + 1, c + 1)
        For j = 1 To ln
            For lc = 1 To c
                rmy(j, lc) = "#"
            Next
        Next
        ' creating matrix(ln, c) for the number char = i 
        ' with # : hi by string "#" or empty = null or "" .
        r = 0
        For lc = 1 To c
            For j = 1 To ln
                ' j3 = position of the char in the matrix
                j3 = (j - 1) * c + 1 + (lc - 1)
                ' Only cells whose row-major position is within the text length are filled, so the
                ' unfilled "#" cells can only be the tail of the last row.
                If j3 <= i Then
                    ' total by one char every time. 
                    r = r + 1
                    rmy(j, lc) = rmyname.Substring(r - 1, 1)
                End If
            Next
        Next
        ' copy rmyname to matrix : rmy 

        rs = ""
        For j = 1 To ln
            For lc = 1 To c
                ' Exit For leaves just the column loop, and because "#" appears only at the end of
                ' the last row, exactly i characters are collected.
                If rmy(j, lc) = "#" Then
                    Exit For
                Else
                    rs = rs & rmy(j, lc)
                End If
            Next
        Next
        'rmy := reshaping by one string.

        Return rs.Replace(Chr(251), " ")


    End Function

    Function MyNameTelroren() As String

        Dim strXXX As String = ""
        Dim strAdoConnectString As String = ""
        Dim mystr As String
        Dim MyDbStr As String = ""
        mystr = ""

        Dim FilePath As String
        Dim tmp_string As String
        Dim FS As FileStream
        Dim schoolEmis As String = "None"
        Dim schoolCode As String = "None"
        tmp_string = "None"
        Dim tmp_file As StreamReader
        Dim readCCC As String
        Dim readCCCX As String
        Dim readCCCXX As String
        Dim dbCode As String = "None"
        Dim keyout As Boolean

        FilePath = Server.MapPath("~/SchoolLicense.txt")
        keyout = True

        FS = New FileStream(FilePath, FileMode.Open)
        tmp_file = New StreamReader(FS)

        readCCC = ""
        readCCCX = ""
        readCCCXX = ""


        Dim myline As String

        myline = tmp_file.ReadLine()
        myline = tmp_file.ReadLine()
        myline = tmp_file.ReadLine()
        myline = tmp_file.ReadLine()

        ' Comparing to Nothing with = treats an empty line like a missing one, so keyout becomes
        ' False and the field keeps its default.
        If myline = Nothing Then
            keyout = False
        Else
            readCCC = myline.Trim()
        End If


        myline = tmp_file.ReadLine()
        If myline = Nothing Then
            keyout = False
        Else
            schoolCode = myline.Trim()
        End If

        myline = tmp_file.ReadLine()
        If myline = Nothing Then
            keyout = False
        Else
            schoolEmis = myline.Trim()
            readCCCX = myline.Trim()
        End If

        myline = tmp_file.ReadLine()
        myline = tmp_file.ReadLine()
        If myline = Nothing Then
            keyout = False
        Else
            dbCode = myline.Trim()
            readCCCXX = myline.Trim()
        End If

        tmp_file.Close()
        FS.Close()
        MyDbStr = "~/transcriptsweb" & dbCode.Substring(2, 2) & ".accdb"
        strXXX = Server.MapPath(MyDbStr)

        mystr = readCCC.Substring(2, 1) & readCCCX.Substring(3, 1) & _
                readCCCXX.Substring(2, 2) & LTrim(Str(Asc(Left(readCCC, 1)) + Asc(Left(readCCCX, 1)) + Asc(Right(readCCCX, 1)) + Asc(Right(readCCC, 1)))) _
                & Left(readCCCXX, 2) & readCCC.Substring(1, 1) & readCCCX.Substring(4, 1)

        strAdoConnectString = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                         "Data Source=" & strXXX & ";" & _
            "Jet OLEDB:Database Password=" & mystr & ";" & _
            "Persist Security Info=False"

        MyNameTelroren = strAdoConnectString

    End Function

End Class
