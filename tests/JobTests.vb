' One test for each job of the site, through the pages as test.sh serves them with the sample school.
' Student 10001 (Kanda Srisuk, year 3, birthday 12/05/2553) fails four subjects; 20002 fails none.
Public Class JobTests
    ''' <summary>
    ''' xUnit builds a new JobTests for each test, so each test starts with a fresh Visitor whose
    ''' cookie container holds no session until it signs in.
    ''' </summary>
    Private ReadOnly visitor As New Visitor()

    ''' <summary>
    ''' Runs the query through sqlite3 and converts the trimmed output, so the query must print one
    ''' integer; empty or non-numeric output makes CInt throw and fails the test.
    ''' </summary>
    Private Shared Function Number(sql As String) As Integer
        Return CInt(Visitor.Data(sql))
    End Function

    <Fact>
    Public Sub HomePageCountsTheVisit()
        ' Reads the counter before the visit and adds one, because opening the home page must
        ' raise the stored count by exactly one.
        Dim visits As Integer = CInt(File.ReadAllText(IO.Path.Combine(Visitor.SiteDir, "nCounter.txt"))) + 1
        ' Like nCounter.txt, RecStatus9 is expected to rise by one for this single home visit.
        Dim home As Integer = Number("SELECT RecStatus9 FROM Telroren_Sollavia") + 1
        visitor.Open("Default.aspx")
        Assert.Equal("โรงเรียนตัวอย่างวิทยา  อำเภอเมือง  จังหวัดขอนแก่น", visitor.Label("Label1"))
        Assert.Equal("ภาคเรียนที่ 2  ปีการศึกษา 2569", visitor.Label("Label2"))
        Assert.Equal("ปรับปรุงข้อมูล 16/12/2569", visitor.Label("Label5"))
        ' Label4 shows both counts as "[RecStatus9/file count]", e.g. a stored 41 and a file
        ' holding 99 give "[42/100]".
        Assert.Equal("[" & home & "/" & visits & "]", visitor.Label("Label4"))
        ' The file must hold the bare number with no trailing newline, since the whole text is
        ' compared.
        Assert.Equal(visits.ToString(), File.ReadAllText(IO.Path.Combine(Visitor.SiteDir, "nCounter.txt")))
        Assert.Equal(home, Number("SELECT RecStatus9 FROM Telroren_Sollavia"))
        ' Twenty visits at once: each one is counted.
        Using client As New HttpClient()
            ' These requests go through a plain HttpClient with no cookies and run concurrently;
            ' WaitAll blocks until all twenty have finished.
            Task.WaitAll(Enumerable.Range(0, 20).Select(Function(i) client.GetAsync(Environment.GetEnvironmentVariable("SITE_URL") & "Default.aspx")).ToArray())
        End Using
        ' If overlapping requests lost any update to the counter, the file would hold less than
        ' visits + 20 and this check fails.
        Assert.Equal((visits + 20).ToString(), File.ReadAllText(IO.Path.Combine(Visitor.SiteDir, "nCounter.txt")))
    End Sub

    <Fact>
    Public Sub SemesterSignInOpensTheTranscript()
        visitor.SignIn("Button1", "10001", "12/05/2553")
        ' The returned page's form action shows which page answered the sign-in; Button1 must land
        ' on /Default2.aspx.
        Assert.Contains("action=""/Default2.aspx""", visitor.Text)
        Assert.StartsWith("หมายเลขประจำตัว 10001  ชื่อ-สกุล", visitor.Label("Label3"))
    End Sub

    <Fact>
    Public Sub RecordSignInOpensTheGraduationRecord()
        visitor.SignIn("Button2", "10001", "12/05/2553")
        ' Button2 must land on /Default4.aspx instead.
        Assert.Contains("action=""/Default4.aspx""", visitor.Text)
        Assert.StartsWith("หมายเลขประจำตัว 10001  ชื่อ-สกุล", visitor.Label("Label3"))
        ' 30003 has no PP1_Data row: the record page hands over to the semester transcript.
        visitor.SignIn("Button2", "30003", "01/02/2552")
        Assert.Equal("ระเบียนผลการเรียนภาคเรียนที่ 2  ปีการศึกษา 2569", visitor.Label("Label2"))
    End Sub

    <Fact>
    Public Sub SemesterTranscriptShowsGradesAndCounts()
        ' xTimes and RecStatus3 are each expected to rise by one for a single transcript view; the
        ' new xTimes appears after "[@" in Label3.
        Dim times As Integer = Number("SELECT xTimes FROM student WHERE ID = '10001'") + 1
        Dim year3 As Integer = Number("SELECT RecStatus3 FROM Telroren_Sollavia") + 1
        visitor.SignIn("Button1", "10001", "12/05/2553")
        Assert.Equal("โรงเรียนตัวอย่างวิทยา  อำเภอเมือง  จังหวัดขอนแก่น", visitor.Label("Label1"))
        Assert.Equal("ระเบียนผลการเรียนภาคเรียนที่ 2  ปีการศึกษา 2569", visitor.Label("Label2"))
        ' Kanda Srisuk: the name at width 9 (see ReorderRules).
        Assert.Equal("หมายเลขประจำตัว 10001  ชื่อ-สกุล krdKnaSius a  ชั้นมัธยมศึกษาปีที่ 3/2 [@" & times & "]", visitor.Label("Label3"))
        Dim rows = visitor.Rows("GridView1")
        ' Cells come back as raw inner HTML, in grid order.
        Assert.Equal({"E21101", "M21101", "S21101", "T21101", "A21101", "H21101"}, rows.Select(Function(r) r.Cells(0)))
        ' An empty cell arrives as "&nbsp;" because Rows does not decode cell text.
        Assert.Equal({"M21101", "satamcieMht", "1", "1.5", "10", "8", "10", "28", "0", "&nbsp;", "Suda"}, rows(1).Cells)
        ' A row counts as red only when its tr carries style="color:Red;"; here the first three
        ' subjects are red.
        Assert.Equal({True, True, True, False, False, False}, rows.Select(Function(r) r.Red))
        ' The failed-subjects button is rendered only when some grade fails (see
        ' ReportButtonNeedsAFailingGrade).
        Assert.Contains("ctl00$ContentPlaceHolder1$Report2", visitor.Text)
        Assert.Equal(times, Number("SELECT xTimes FROM student WHERE ID = '10001'"))
        Assert.Equal(year3, Number("SELECT RecStatus3 FROM Telroren_Sollavia"))
    End Sub

    <Fact>
    Public Sub FailedSubjectsPdfListsTheFailedSubjects()
        visitor.SignIn("Button1", "10001", "12/05/2553")
        ' Posts the transcript form back as a click on Report2, so the response must be the PDF.
        visitor.Click("Report2")
        Dim lines = visitor.PdfLines()
        Assert.Equal("Report FailListByID.rpt", lines(0))
        Assert.Contains("A3: 10001", lines)
        Assert.Contains("A6: krdKnaSius a", lines)
        ' nCredits of the four subjects: 1.5 + 1.0 + 1.0 + 2.0, not their listed credits (4.5).
        Assert.Contains("nTTL: 5.5", lines)
        ' The year is in the Buddhist era, Now.Year + 543, e.g. 2026 gives 2569.
        Assert.Matches("^A5: \d\d:\d\d-\d\d/\d\d/" & (Now.Year + 543) & "$", lines.Find(Function(l) l.StartsWith("A5:")))
        Dim rows = Visitor.PdfRows(lines)
        ' Index 9 of each row split on " | " is the grade; for M21101 it is "0", per the next
        ' assertion.
        Assert.Equal({"มผ", "0", "ร", "มส"}, rows.Select(Function(r) r.Split(" | ")(9)))
        Assert.Contains("M21101 | satamcieMht | 1 | 1.5 | 1.5 | 10 | 8 | 10 | 28 | 0 |  | T01 | Suda", rows)
        ' The PDF is also written to the site's report folder as rf plus the student ID.
        Assert.True(File.Exists(IO.Path.Combine(Visitor.SiteDir, "report", "rf10001.pdf")))
        ' The report folder, where every PDF page writes, is not served: another visitor cannot fetch the file.
        Dim stranger As New Visitor()
        stranger.Open("report/rf10001.pdf")
        Assert.Equal(HttpStatusCode.Forbidden, stranger.Status)
    End Sub

    <Fact>
    Public Sub SemesterGradePdfComesFromSemesterweb()
        visitor.SignIn("Button1", "10001", "12/05/2553")
        ' A plain GET works here because the session cookie from SignIn is still held.
        visitor.Open("PrintGradePdf.aspx")
        Dim lines = visitor.PdfLines()
        Assert.Equal("Report ListByID.rpt", lines(0))
        Assert.Contains("A1: โรงเรียนตัวอย่างวิทยา  ขอนแก่น", lines)
        Assert.Contains("A2: ชั้นมัธยมศึกษาปีที่ 3  ปีการศึกษา 2569  ภาคเรียนที่ 2", lines)
        Assert.Contains("C4: 1.2", lines)
        Assert.Contains("C51: 57", lines)
        Assert.Contains("C52: 1234", lines)
        ' The PDF lists three rows, fewer than the six subjects on the transcript grid.
        Assert.Equal({"M21101 | satamcieMht | 1 | 1.5 | 60 | 60 | 10 | 8 | 10 | 28 | 0 |  | 2 | 1",
                      "T21101 | Thai | 1 | 1.5 | 60 | 60 | 30 | 25 | 30 | 85 | 3.5 |  | 3 | 3",
                      "H21101 | naElHtdtoiuhea c | 2 | 0.5 | 20 | 20 | 15 | 10 | 0 | 25 | มส |  | 1 | 1"},
                     Visitor.PdfRows(lines))
        Assert.True(File.Exists(IO.Path.Combine(Visitor.SiteDir, "report", "rp10001.pdf")))
    End Sub

    <Fact>
    Public Sub GraduationRecordPageShowsRecordGridsAndChart()
        ' The record page is expected to raise the same two counters as the semester transcript.
        Dim times As Integer = Number("SELECT xTimes FROM student WHERE ID = '10001'") + 1
        Dim year3 As Integer = Number("SELECT RecStatus3 FROM Telroren_Sollavia") + 1
        visitor.SignIn("Button2", "10001", "12/05/2553")
        Assert.Equal("โรงเรียนตัวอย่างวิทยา  ขอนแก่น", visitor.Label("Label1"))
        Assert.Equal("ระเบียนแสดงผลการเรียนหลักสูตรแกนกลางการศึกษาขั้นพื้นฐาน  [ปีการศึกษา 2569]", visitor.Label("Label2"))
        Assert.Equal("หมายเลขประจำตัว 10001  ชื่อ-สกุล krdKnaSius a  ชั้นมัธยมศึกษาปีที่ 3/2 [@" & times & "]", visitor.Label("Label3"))
        Assert.Equal("ภาษาไทย", visitor.Label("lbl31"))
        Assert.Equal("7-8", visitor.Label("lbl37_38"))
        Assert.Equal("10-1", visitor.Label("lbl69_70"))
        Assert.Equal("ร้อยละ 75 ของผลการเรียนเฉลี่ยตลอดหลักสูตร", visitor.Label("lbl81"))
        Assert.Equal("52.50", visitor.Label("lbl84"))
        ' Each grid's first row holds code, reordered title, credits and grade; ReorderRules works
        ' out the widths behind these titles.
        Assert.Equal({"M21101", "satMahmtcie", "1.5", "0"}, visitor.Rows("GridView1")(0).Cells)
        Assert.Equal({"T21102", "eg TinugaaahL", "1.5", "3"}, visitor.Rows("GridView2")(0).Cells)
        Assert.Equal({"S21103", "eniShrEat cec", "1.0", "4"}, visitor.Rows("GridView3")(0).Cells)
        ' GridView1 has five rows, of which the first, second and fourth are red.
        Assert.Equal({True, True, False, True, False}, visitor.Rows("GridView1").Select(Function(r) r.Red))
        ' The chart is checked as raw HTML: one row for the student's term averages and one for
        ' the year level's.
        Assert.Contains("<tr><th>นักเรียน</th><td>เทอม1 2.75</td><td>เทอม2 2.5</td><td>เทอม3 2.1</td></tr>", visitor.Text)
        Assert.Contains("<tr><th>ระดับชั้น</th><td>เทอม1 2.6</td><td>เทอม2 2.55</td><td>เทอม3 2.4</td></tr>", visitor.Text)
        Assert.Contains("ctl00$ContentPlaceHolder1$Report1", visitor.Text)
        Assert.Contains("ctl00$ContentPlaceHolder1$Report2", visitor.Text)
        Assert.Equal(times, Number("SELECT xTimes FROM student WHERE ID = '10001'"))
        Assert.Equal(year3, Number("SELECT RecStatus3 FROM Telroren_Sollavia"))
    End Sub

    <Fact>
    Public Sub GraduationRecordPdfPageOne()
        visitor.SignIn("Button2", "10001", "12/05/2553")
        visitor.Click("Report1")
        Dim lines = visitor.PdfLines()
        Assert.Equal("Report pp1a.rpt", lines(0))
        Assert.Contains("f0: ระเบียนแสดงผลการเรียนหลักสูตรแกนกลางการศึกษาขั้นพื้นฐาน", lines)
        Assert.Contains("f26: ผ่าน", lines)
        ' f23 holds a single quote: fquote doubles it inside the formula's string literal.
        Assert.Contains("f23: O'Brien", lines)
        ' Substring(0, 13) keeps exactly the first three values, e.g. "10001 | 1 | 1".
        Assert.Equal({"10001 | 1 | 1", "10001 | 1 | 2", "10001 | 1 | 3"}, Visitor.PdfRows(lines).Select(Function(r) r.Substring(0, 13)))
        Assert.True(File.Exists(IO.Path.Combine(Visitor.SiteDir, "report", "pp1a10001.pdf")))
    End Sub

    <Fact>
    Public Sub GraduationRecordPdfPageTwo()
        visitor.SignIn("Button2", "10001", "12/05/2553")
        visitor.Click("Report2")
        Dim lines = visitor.PdfLines()
        Assert.Equal("Report pp1b.rpt", lines(0))
        Assert.Contains("f9: กิจกรรมแนะแนว", lines)
        Assert.Contains("o2: ดี", lines)
        ' f91 holds a single quote: fquote doubles it inside the formula's string literal.
        Assert.Contains("f20: Ms. O'Neil", lines)
        Assert.Contains("foot_date: Report from Secondary56 Web Module for Student ID 10001", lines)
        ' Page two has two data rows, numbered 4 and 5 after page one's three.
        Assert.Equal({"10001 | 2 | 4", "10001 | 2 | 5"}, Visitor.PdfRows(lines).Select(Function(r) r.Substring(0, 13)))
        Assert.True(File.Exists(IO.Path.Combine(Visitor.SiteDir, "report", "pp1b10001.pdf")))
    End Sub

    <Fact>
    Public Sub PageFramesShowTheSchoolFromTheSession()
        visitor.Open("Default.aspx")
        ' Master-page controls carry the ctl00_ prefix without ContentPlaceHolder1, so Label()
        ' cannot read them and the raw text is matched.
        Assert.Contains("<span id=""ctl00_Label1"">ระบบรายงานผลการเรียน</span>", visitor.Text)
        visitor.SignIn("Button1", "20002", "03/11/2551")
        ' After sign-in, the master page's lblSchool shows the school name taken from the session.
        Assert.Contains("<span id=""ctl00_lblSchool"">โรงเรียนตัวอย่างวิทยา  ขอนแก่น</span>", visitor.Text)
        Assert.Contains("id=""ctl00_lblCounter""", visitor.Text)
    End Sub

    <Fact>
    Public Sub BlankPageOpens()
        visitor.Open("Default3.aspx")
        Assert.Equal(HttpStatusCode.OK, visitor.Status)
        ' The page is expected to be an empty form holding only the hidden-field div and its
        ' inputs.
        Assert.Matches("<form method=""post"" action=""Default3.aspx"" id=""form1"">\s*<div class=""aspNetHidden"">\s*<input[^>]*>\s*</div>\s*</form>", visitor.Text)
    End Sub
End Class
