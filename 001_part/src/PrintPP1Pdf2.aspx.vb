Imports System.Data.OleDb
Imports System.IO
Imports System.Configuration         '--- for รับค่า Config
Imports CrystalDecisions.Shared

''' <summary>
''' Code-behind for a page that renders one student's PP1 report as a PDF. Page_Load gathers the
''' data and streams the file back, calling fquote for formula text, digit2 for the time stamp,
''' showmyname for body text and MyNameTelroren for the connection string.
''' </summary>
Public Class PrintPP1Pdf2
    Inherits System.Web.UI.Page
    Const zmaxch As Integer = 5         '---แบ่งคำ
    ''' <summary>
    ''' Does the whole job on every request, in an order the steps depend on: session ID, connection
    ''' string, header row, body rows, rewrite of A2, B2 and C2, report load and binding, formula
    ''' fields, export to a disk file, then streaming that file and ending the response.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim zDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument                             'ออกรายงานใส่ตัวแปรชื่อ zdocument
        zDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument       'ใส่ตัวแปรชื่อ zdocument
        Dim zID As String
        ' UserID from session state keys everything below: both queries, the PDF file name and the
        ' footer. When the session has no such entry it is Nothing, so the queries bind an empty
        ' string, the file name becomes pp1b.pdf and the footer shows no ID.
        zID = Session("UserID")         '--- เอาค่า session มาใส่ตัวแปรชื่อ zID
        Dim zpdffile As String          '--- ที่อยู่ของ file ที่เรา create ว่าเก็บใว้ไหน
        zpdffile = "~/report/Semester.pdf"          '--- ถ้าไม่มี file ใน path เก็บไว้ให้ใช้ครับ
        ' Each ID has its own PDF file, so ID 12345 writes and reads ~/report/pp1b12345.pdf, and
        ' repeated requests for the same ID overwrite the same file.
        zpdffile = "~/report/pp1b" & zID & ".pdf"    '** set file path create for open by id

        Dim cnn_access As OleDbConnection
        Dim zSQL_ppdata, zSQL_ppbody As String
        Dim da_ppdata, da_ppbody As OleDbDataAdapter
        Dim zDiskOption As DiskFileDestinationOptions
        Dim dt_ppdata, dt_ppbody As DataTable
        Dim zExportOption As ExportOptions
        Dim zdestinationfile As String          '--- ที่อยู่ของ file ที่เรา export ที่เราส่ง
        Dim zConnect As String                  '--- ที่อยู่ของ DB access
        ' Reads the license text file to pick the Access database and its password; see
        ' MyNameTelroren.
        zConnect = MyNameTelroren()       '*** call connection
        cnn_access = New OleDbConnection(zConnect)

        Dim zTableName As String
        Dim zSQL_select, zsortfield As String       '*** ที่เตรียมเอาไว้ว่าเลือก body แบบไหน
        zSQL_select = ""
        zTableName = "TRANSCRIPTS"          'ชื่อไฟล์เอกสาร
        zsortfield = "CREDITS"      'ชื่อเรียงลำดับ
        ' OLE DB binds ? marks by position, not by name, so each query's single marker takes the
        ' value of the one AddWithValue call on its adapter, and the @ID name plays no part.
        zSQL_ppdata = "SELECT * FROM [PP1_Data] where ID = ?"
        ' Only body rows whose pg column equals the text '2' are fetched, and they reach the
        ' report in pCounter order.
        zSQL_ppbody = "SELECT * from PP1_Body where (ID = ? and pg = '2' ) order by pCounter"

        da_ppdata = New OleDbDataAdapter(zSQL_ppdata, cnn_access)
        da_ppdata.SelectCommand.Parameters.AddWithValue("@ID", If(zID, ""))
        dt_ppdata = New DataTable
        ' Fill opens the closed connection itself and closes it again after the query.
        da_ppdata.Fill(dt_ppdata)
        ' Without a PP1_Data row for the ID there is nothing to print: back to the sign-in page.
        If dt_ppdata.Rows.Count = 0 Then
            ' Transfer ends this request, so the code below runs only when a PP1_Data row exists
            ' and dt_ppdata.Rows(0) is present.
            Server.Transfer("Default.aspx")
        End If

        da_ppbody = New OleDbDataAdapter(zSQL_ppbody, cnn_access)
        da_ppbody.SelectCommand.Parameters.AddWithValue("@ID", If(zID, ""))
        dt_ppbody = New DataTable
        da_ppbody.Fill(dt_ppbody)

        For Each row As DataRow In dt_ppbody.Rows
            ' DBNull cells become empty strings through ToString. Each column is rearranged by
            ' showmyname with its own limit (A2 7, B2 6, C2 8), and text no longer than that limit
            ' is kept as it is. This runs before the table is handed to the report.
            row.SetField("A2", showmyname(row("A2").ToString.Trim, 7))
            row.SetField("B2", showmyname(row("B2").ToString.Trim, 6))
            row.SetField("C2", showmyname(row("C2").ToString.Trim, 8))

        Next

        'ประกาศตัวแปรชื่อไฟล์อยู่ตรงไหน แล้วก็ใส่ชื่อไฟล์
        Dim zpathfile As String     'ลักษณะไฟล์
        ' The report definition file sits next to the page, because MapPath resolves the relative
        ' name against the page's folder.
        zpathfile = Server.MapPath("pp1b.rpt")
        'เปิดไฟล์เอกสาร
        zDocument.Load(zpathfile, CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
        '*** ให้ crystal report ดึงฐานข้อมูลจาก data ใน dataset ที่ selected แล้ว
        zDocument.Database.Tables(0).SetDataSource(dt_ppbody) '--- PP1_Body
        '*** set formula field with txt from PP1_Data
        zDocument.DataDefinition.FormulaFields("f24").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f24").ToString) & "'"
        ' Every formula here is one string literal: the value wrapped in single quotes, with
        ' fquote doubling any quote inside so the literal does not end early.
        zDocument.DataDefinition.FormulaFields("f25").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f25").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f26").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f26").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f31").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f31").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f32").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f32").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f33").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f33").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f34").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f34").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f35").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f35").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f36").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f36").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f37").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f37").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f38").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f38").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f39").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f39").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f40").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f40").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f41").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f41").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f42").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f42").ToString) & "'"

        ' From here the formula names differ from the columns they read: f9, f10 and f11 take
        ' columns f43, f44 and f45.
        zDocument.DataDefinition.FormulaFields("f9").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f43").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f10").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f44").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f11").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f45").ToString) & "'"

        ' o1 to o8 take columns f71 to f78, while f79 below keeps its own name.
        zDocument.DataDefinition.FormulaFields("o1").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f71").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("o2").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f72").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("o3").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f73").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("o4").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f74").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("o5").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f75").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("o6").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f76").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("o7").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f77").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("o8").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f78").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f79").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f79").ToString) & "'"
        ' f20, f21 and f22 take columns f91, f92 and f93.
        zDocument.DataDefinition.FormulaFields("f20").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f91").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f21").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f92").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f22").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f93").ToString) & "'"
        ' f23 is a fixed literal with dotted blanks and is taken from no column.
        zDocument.DataDefinition.FormulaFields("f23").Text = "'" & "วันที่........เดือน................................พ.ศ.............'"
        ' ไม่มีข้อมูลลงให้นะจ๊ะ
        zDocument.DataDefinition.FormulaFields("f51").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f51").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f52").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f52").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f53").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f53").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f54").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f54").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f55").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f55").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f56").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f56").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f57").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f57").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f58").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f58").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f59").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f59").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f60").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f60").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f61").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f61").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f62").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f62").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f63").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f63").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f64").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f64").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f65").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f65").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f66").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f66").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f67").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f67").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f68").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f68").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f69").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f69").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f70").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f70").ToString) & "'"


        zDocument.DataDefinition.FormulaFields("f81").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f81").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f82").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f82").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f83").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f83").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f84").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f84").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("f85").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f85").ToString) & "'"

        ' r1 reads column f94, and l1 gets '', the empty string literal.
        zDocument.DataDefinition.FormulaFields("r1").Text = "'" & fquote(dt_ppdata.Rows(0).Item("f94").ToString) & "'"
        zDocument.DataDefinition.FormulaFields("l1").Text = "''"

        ' The footer names the session ID, which is quoted through fquote like the data fields.
        zDocument.DataDefinition.FormulaFields("foot_date").Text = "'Report from " & "Secondary56 Web Module for Student ID " & fquote(zID) & "'"
        ' The time stamp has the form HH:MM-DD/MM/YYYY, with each part zero-padded by digit2 and
        ' the year shifted by 543 to the Buddhist era. At 9:05 on day 3 of month 2 the text begins
        ' 09:05-03/02/, followed by the year plus 543.
        zDocument.DataDefinition.FormulaFields("time_date").Text = "'" & digit2(Now.Hour) & ":" & digit2(Now.Minute) & "-" & digit2(Now.Day) & "/" & digit2(Now.Month) & "/" & digit2(Now.Year + 543) & "'"

        da_ppdata.Dispose()
        dt_ppdata = Nothing
        da_ppbody.Dispose()
        ' Setting the variable to Nothing drops only this reference; the report document still
        ' holds the body table it was given.
        dt_ppbody = Nothing
        cnn_access.Close()
        '------- create pdf file here ---------
        '--- เอา zExportOption ไปรวมกับ ExportOptions
        zExportOption = zDocument.ExportOptions
        '----- select export format for pdf file
        zExportOption.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat        '--- แอบ download PDF file
        ' The export goes to a file on disk; its name is set through the cast below, on the
        ' DestinationOptions object created on the next line.
        zExportOption.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
        zExportOption.DestinationOptions = New DiskFileDestinationOptions()
        zDiskOption = New CrystalDecisions.Shared.DiskFileDestinationOptions()
        '--- remark to create physical file every time
        CType(zDocument.ExportOptions.DestinationOptions, CrystalDecisions.Shared.DiskFileDestinationOptions).DiskFileName = Server.MapPath(zpdffile)
        '--- export data to pdf file
        zDocument.Export()
        Response.ContentType = "Application/pdf"
        ' The same mapped path that Export just wrote is read back and sent as the response body.
        zdestinationfile = Server.MapPath(zpdffile)
        Response.WriteFile(zdestinationfile)
        zDocument.Close()
        zDocument.Dispose()
        ' Ending the response keeps the page from rendering its own markup after the PDF bytes.
        Response.End()
    End Sub

    Protected Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Server.Transfer("Default.aspx")
    End Sub

    ' Doubles each single quote, so the text stays one string literal in a report formula.
    Friend Shared Function fquote(ByVal ztxt As String) As String
        ' Nothing, such as a missing session ID, gives an empty string rather than an exception
        ' from Replace.
        If ztxt Is Nothing Then
            Return ""
        End If
        ' For example, it's becomes it''s, which reads back as it's inside '...'.
        Return ztxt.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Pads a single digit with a leading zero, so 5 gives 05; 10 and above, such as a four-digit
    ''' year, come back unchanged.
    ''' </summary>
    Function digit2(ByVal n2 As Integer) As String
        If n2 < 10 Then
            Return "0" & n2.ToString
        Else
            Return n2.ToString
        End If
    End Function
    ''' <summary>
    ''' Rearranges the characters of a text longer than zmaxch into a permutation of the same
    ''' length, fixed by the text and zmaxch. It interleaves odd and even positions, writes them
    ''' down the columns of a grid whose width comes from the character codes, and reads the grid
    ''' back row by row. For example, with zmaxch 6, ABCDEFGL splits to LFDBACEG, and its codes sum
    ''' to 552, so npg is 6 and q is 2. Columns fill as L/F, D/B, A, C, E, G, and the rows read
    ''' LDACEG then FB, giving LDACEGFB.
    ''' </summary>
    Private Function showmyname(ztxt As String, zmaxch As Integer) As String
        Dim stxt As String
        stxt = ""
        ' Text of zmaxch characters or fewer is returned unchanged, so with the limit 7 a value
        ' such as ABCDEFG stays as it is.
        If ztxt.Length <= zmaxch Then
            stxt = ztxt
        Else
            Dim i As Integer
            Dim p As Integer
            Dim r As Integer
            Dim npg As Integer
            Dim q As Integer
            Dim tempchr As Char
            Dim ztxt2 As String
            Dim sumch As Integer
            Dim zleft As String
            Dim zright As String
            Dim ztemp1(,) As String
            Dim zlen As Integer
            Dim n As Integer
            '-------- re-arrange txt --------
            ztxt2 = ztxt
            zleft = ""          '--- ครึ่งหน้า
            zlen = ztxt2.Length
            tempchr = ""
            zright = ""         '--- ครึ่งหลัง
            p = 0
            r = 0
            i = 0
            n = 0
            '----- เอาตัวที่เป็นเลขคี่ไปรวมกัน
            p = zlen
            Do While p >= 1
                tempchr = ztxt2.Substring(p - 1, 1)
                zleft = zleft & tempchr
                p = p - 2
            Loop
            '----- เอาตัวที่เป็นเลขคู่ไปรวมกัน
            zright = ""
            ' zright takes the remaining positions, zlen-1 and every second one before it,
            ' prepending each so they stay in forward order: ACEG.
            p = zlen - 1
            Do While p >= 1
                tempchr = ztxt2.Substring(p - 1, 1)
                zright = tempchr & zright
                p = p - 2
            Loop
            '*** เอาซ้ายขวามารวมกัน
            zleft = zleft & zright
            ' zleft now holds every character exactly once, so the grid below is filled from a
            ' string of the same length zlen.
            zlen = ztxt.Length
            sumch = 0       '--- เรียงลำดับ 
            For p = 1 To zlen
                ' The sum of character codes depends on which characters occur, not on their
                ' order, and it sets the grid width.
                sumch = sumch + Asc(ztxt.Substring(p - 1, 1))
            Next
            ' zmaxch here is the parameter, which hides the class constant of the same name. npg
            ' falls between zmaxch and 2*zmaxch-1, for example 6 to 11 for column B2.
            npg = sumch Mod zmaxch + zmaxch
            q = 0
            ' q is zlen divided by npg and rounded up, which gives the number of grid rows: 8
            ' characters in rows of 6 need 2 rows.
            If zlen Mod npg > 0 Then
                q = Int((zlen / npg)) + 1         '--- หาร ครึ่งตรงตัว + บวกตัวเศษ
            Else
                q = Int((zlen / npg)) + 0
            End If
            ' ReDim takes upper bounds, so the array runs 0 to q+1 by 0 to npg+1; only rows 1 to q
            ' and columns 1 to npg are used.
            ReDim ztemp1(q + 1, npg + 1)
            '*** set value with # for make new array data
            For p = 1 To q
                For r = 1 To npg
                    ' # marks a cell that receives no character.
                    ztemp1(p, r) = "#"          '--- รู้ Array value นะ
                Next
            Next
            i = 0
            For r = 1 To npg
                For p = 1 To q
                    '*** only b size
                    n = (p - 1) * npg + 1 + (r - 1)
                    If n <= zlen Then       '--- เกิน length ของศัพท์แสดง ว่าตกลงพอดี ตัวแท่ง calc
                        i = i + 1
                        ztemp1(p, r) = zleft.Substring(i - 1, 1)
                    End If
                Next
            Next
            '----
            ztxt2 = ""
            ' Reading row by row and leaving each row at its first # returns exactly the zlen
            ' filled cells.
            For p = 1 To q
                For r = 1 To npg
                    If ztemp1(p, r) = "#" Then
                        Exit For
                    Else
                        ztxt2 = ztxt2 & ztemp1(p, r)
                    End If
                Next
            Next
            ' Any Chr(251) in the result is shown as a space.
            stxt = ztxt2.Replace(Chr(251), " ")
        End If
        Return stxt

    End Function
    Public Function MyNameTelroren() As String
        Dim ReturnValue As String = ""

        Dim SchoolID, ConStudent, ExpYear As String
        Dim DBFileName As String = ""
        Dim ConsCode As String
        Dim DBFullPath As String = ""
        ConsCode = ""
        Dim SchoolId_Pro As String
        Dim fs As FileStream
        Dim ConStudent_Pro As String = "None"
        Dim ConStudent2 As String = "None"
        SchoolId_Pro = "None"

        '≥≥≥≥≥≥≥≥≥≥≥ Step 1 : Read Contract File (Text File) ≥≥≥≥≥≥≥≥≥≥≥≥
        Dim LicenseFileName As String
        Dim LineTxt As String
        Dim ExpYear_Pro As String = "None"
        LicenseFileName = Server.MapPath("~/SchoolLicense.txt")

        Dim readingcontract As Boolean = True

        '≥Open Contract Text File≥
        fs = New FileStream(LicenseFileName, FileMode.Open)

        '≥Read Contract Text File≥
        Dim sr As New StreamReader(fs)
        SchoolID = ""
        ConStudent = ""
        ExpYear = ""

        '≥≥≥ School Code ≥≥≥ 
        LineTxt = sr.ReadLine      ' อ่านบรรทัดที่1
        LineTxt = sr.ReadLine      ' อ่านบรรทัดที่2
        LineTxt = sr.ReadLine      ' อ่านบรรทัดที่3
        LineTxt = sr.ReadLine      ' อ่านบรรทัดที่4
        ' In VB, a String compared with = Nothing is also true for an empty line, so a blank line
        ' counts as missing and leaves SchoolID empty.
        If LineTxt = Nothing Then
            readingcontract = False
        Else
            SchoolID = LineTxt.Trim
        End If

        '≥≥≥ Con Student ≥≥≥ 
        LineTxt = sr.ReadLine    ' อ่านบรรทัดที่5
        If LineTxt = Nothing Then
            readingcontract = False
        Else
            ConStudent2 = LineTxt.Trim
        End If

        '≥≥≥ Con Student≥≥≥ 
        LineTxt = sr.ReadLine    ' อ่านบรรทัดที่6
        If LineTxt = Nothing Then
            readingcontract = False
        Else
            ConStudent_Pro = LineTxt.Trim
            ConStudent = LineTxt.Trim
        End If

        '≥≥≥ ExpYear ≥≥≥ 
        LineTxt = sr.ReadLine    ' อ่านบรรทัดที่7
        LineTxt = sr.ReadLine    ' อ่านบรรทัดที่8
        If LineTxt = Nothing Then
            readingcontract = False
        Else
            ExpYear_Pro = LineTxt.Trim
            ExpYear = LineTxt.Trim
        End If
        '≥≥ ปิท้ายต้องปิด Contract file ≥≥
        sr.Close()       '--- ปิ่ด...เราไม่ใช้
        fs.Close()

        '≥≥≥≥≥≥≥ Step 3 Prepare Year Name For Select DB ≥≥≥≥≥≥≥
        '≥≥≥ DB File Name ≥≥≥
        DBFileName = "~/transcriptsweb" & ExpYear_Pro.Substring(2, 2) & ".accdb"
        DBFullPath = Server.MapPath(DBFileName)

        '≥≥≥≥≥≥≥≥≥≥ Sqtep browser Web  & LicenseKey Web ≥≥≥≥≥≥≥≥≥≥
        ConsCode = SchoolID.Substring(2, 1) & _
                   ConStudent.Substring(3, 1) & _
                   ExpYear.Substring(2, 2) & _
         LTrim(Str(Asc(Left(SchoolID, 1)) + _
         Asc(Left(ConStudent, 1)) + _
         Asc(Right(ConStudent, 1)) + _
         Asc(Right(SchoolID, 1)))) & _
         Left(ExpYear, 2) & _
         SchoolID.Substring(1, 1) & _
         ConStudent.Substring(4, 1)

        '≥≥≥ Return Connection String ≥≥≥
        ReturnValue = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                      "Data Source=" & DBFullPath & _
                      ";Jet OLEDB:Database Password=" & ConsCode & _
                      ";Persist Security Info=False"

        Dim mycn As String
        mycn = ReturnValue
        Return mycn
    End Function
End Class
