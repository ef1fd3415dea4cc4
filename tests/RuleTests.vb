' The rules and error paths the jobs rest on, each path once.

Public Class SignInRules
    Private ReadOnly visitor As New Visitor()
    Private Const NotFound As String = "* ไม่พบข้อมูลนักเรียนหมายเลขประจำตัว ["

    <Fact>
    Public Sub UnknownIdOrWrongBirthdayGivesTheEncodedNotFoundLine()
        visitor.SignIn("Button1", "a&b""", "12/05/2553")
        Assert.Equal(NotFound & "a&amp;b&quot;] *", visitor.Label("Label3"))
        visitor.SignIn("Button1", "10001", "01/01/2500")
        Assert.Equal(NotFound & "10001] *", visitor.Label("Label3"))
        visitor.SignIn("Button2", "a&b""", "12/05/2553")
        Assert.Equal(NotFound & "a&amp;b&quot;] *", visitor.Label("Label3"))
        Assert.Contains("action=""Default.aspx""", visitor.Text)
    End Sub

    <Fact>
    Public Sub PinSignsInLikeTheId()
        visitor.SignIn("Button1", "1100100000011", "12/05/2553")
        Assert.StartsWith("หมายเลขประจำตัว 10001  ชื่อ-สกุล", visitor.Label("Label3"))
    End Sub

    <Fact>
    Public Sub MasterPasswordIsLicenceLineNineOnly()
        ' Without line 9 there is none: neither a built-in one nor an empty one signs anybody in.
        visitor.SignIn("Button1", "20002", "!@/#$/%^&*")
        Assert.Equal(NotFound & "20002] *", visitor.Label("Label3"))
        visitor.SignIn("Button1", "20002", "")
        Assert.Equal(NotFound & "20002] *", visitor.Label("Label3"))
        Dim licence As String = File.ReadAllText(IO.Path.Combine(Visitor.SiteDir, "SchoolLicense.txt"))
        Visitor.WithSiteFile("SchoolLicense.txt", licence & "Secret9" & vbLf,
            Sub()
                visitor.SignIn("Button1", "20002", "Secret9")
                Assert.StartsWith("หมายเลขประจำตัว 20002  ชื่อ-สกุล Nida Dee", visitor.Label("Label3"))
                visitor.SignIn("Button2", "20002", "Secret9")
                Assert.Contains("action=""/Default4.aspx""", visitor.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub WrongPasswordOnTheRecordButtonKeepsThePage()
        visitor.SignIn("Button2", "10001", "wrong")
        Assert.Contains("action=""Default.aspx""", visitor.Text)
        Assert.Equal("หมายเลขประจำตัว 10001  ชั้นมัธยมศึกษาปีที่ 3/2", visitor.Label("Label3"))
    End Sub

    <Fact>
    Public Sub WithoutSigningInEachRecordPageEndsOnTheSignInPage()
        For Each page As String In {"Default2.aspx", "Default4.aspx", "PrintFailPdf.aspx", "PrintGradePdf.aspx", "PrintPP1Pdf.aspx", "PrintPP1Pdf2.aspx"}
            visitor.Open(page)
            Assert.Equal(HttpStatusCode.OK, visitor.Status)
            Assert.Contains("ctl00$ContentPlaceHolder1$Button1", visitor.Text)
        Next
        Dim nextVisitor As New Visitor()
        nextVisitor.Open("Default3.aspx")
        Assert.Equal(HttpStatusCode.OK, nextVisitor.Status)
    End Sub
End Class

Public Class LicenceRules
    <Fact>
    Public Sub AnotherLicenceCannotOpenTheData()
        ' Line 4 ends in 2 instead of 1: the derived password changes, the file name does not.
        Dim licence As String = File.ReadAllText(IO.Path.Combine(Visitor.SiteDir, "SchoolLicense.txt"))
        Visitor.WithSiteFile("SchoolLicense.txt", licence.Replace("TSW1001", "TSW1002"),
            Sub()
                Dim visitor As New Visitor()
                visitor.Open("Default.aspx")
                Assert.Equal(HttpStatusCode.InternalServerError, visitor.Status)
                Assert.Contains("Not a valid password.", visitor.Text)
            End Sub)
    End Sub
End Class

' Each copy of the reordering steps: a text at or under the width comes back as it is; a longer one
' as the steps give it. Worked by hand, e.g. "Mathematics" at width 5: every second letter from the
' end, then the others forward, gives "siaetM"+"ahmtc"; its Asc sum 1136 Mod 5 = 1, so 6 columns and
' 2 rows, filled column by column (s/i a/e t/M a/h m/t c) and read by rows: "satamc"+"ieMht".
Public Class ReorderRules
    Private ReadOnly visitor As New Visitor()

    <Fact>
    Public Sub SemesterTranscriptNamesAndTitles()
        ' "Nida Dee" (8) is within the name width 9; "Thai" and "Art" within the title width 5.
        visitor.SignIn("Button1", "20002", "03/11/2551")
        Assert.StartsWith("หมายเลขประจำตัว 20002  ชื่อ-สกุล Nida Dee  ชั้น", visitor.Label("Label3"))
        Dim titles = visitor.Rows("GridView1").Select(Function(r) r.Cells(1)).ToList()
        Assert.Equal({"e ninasEhuglgLga", "satamcieMht", "eniScec", "Thai", "Art", "naElHtdtoiuhea c"}, titles)
    End Sub

    <Fact>
    Public Sub ThaiNameFollowsTheThaiCodePage()
        ' "สมชาย๛ใจดีมาก" (13) gives "กมดใยชส"+"มา๛จีา"; under code page 874 (the site's th-TH) its Asc
        ' sum is 2572, Mod 9 = 7: 16 columns, one row, read as it is; ๛ (251) becomes a space.
        visitor.SignIn("Button1", "30003", "01/02/2552")
        Assert.StartsWith("หมายเลขประจำตัว 30003  ชื่อ-สกุล กมดใยชสมา จีา  ชั้น", visitor.Label("Label3"))
    End Sub

    <Fact>
    Public Sub GraduationRecordNamesAndTitles()
        ' Width 7: "Science" (7) stays, "Mathematics" gives "satMahmtcie" (1136 Mod 7 = 2: 9 columns).
        ' Width 6: "Art" stays, "Thai Language" gives "eg TinugaaahL" (1226 Mod 6 = 2: 8 columns, 2 rows).
        ' Width 8: "Music" stays, "Earth Science" gives "eniShrEat cec" (one row of 14).
        visitor.SignIn("Button2", "20002", "03/11/2551")
        Assert.StartsWith("หมายเลขประจำตัว 20002  ชื่อ-สกุล Nida Dee  ชั้น", visitor.Label("Label3"))
        visitor.SignIn("Button2", "10001", "12/05/2553")
        Assert.Equal({"satMahmtcie", "Science"}, visitor.Rows("GridView1").Take(2).Select(Function(r) r.Cells(1)))
        Assert.Equal({"eg TinugaaahL", "Art"}, {visitor.Rows("GridView2")(0).Cells(1), visitor.Rows("GridView2")(3).Cells(1)})
        Assert.Equal({"eniShrEat cec", "Music"}, visitor.Rows("GridView3").Take(2).Select(Function(r) r.Cells(1)))
    End Sub

    <Fact>
    Public Sub GraduationRecordPdfFieldsAndRows()
        ' Page 1: f4 "Kanda Srisuk" at width 6 (1152 Mod 6 = 0: 6 columns, 2 rows) gives "krdKais anSu";
        ' C2 "Music" stays within width 8. Page 2: A2 "Health Education" at width 7 (1554 Mod 7 = 0:
        ' 7 columns, 3 rows) gives "nulHtdtiEea coah"; B2 "Art" stays within width 6.
        visitor.SignIn("Button2", "10001", "12/05/2553")
        visitor.Click("Report1")
        Dim page1 = visitor.PdfLines()
        Assert.Contains("f4: krdKais anSu", page1)
        Assert.Contains(" | A21102 | Music | ", page1.Find(Function(l) l.StartsWith("10001 | 1 | 2 |")))
        visitor.SignIn("Button2", "10001", "12/05/2553")
        visitor.Click("Report2")
        Assert.StartsWith("10001 | 2 | 4 | H21101 | nulHtdtiEea coah | 0.5 |  | A21101 | Art | ", visitor.PdfLines().Find(Function(l) l.StartsWith("10001 | 2 | 4")))
    End Sub
End Class

Public Class ConfigRules
    Private ReadOnly visitor As New Visitor()

    <Fact>
    Public Sub OnlyTheExactLinesShowRanksAndReportButtons()
        Visitor.WithSiteFile("Config.txt", "rank=1" & vbLf & "PRINT=1 " & vbLf,
            Sub()
                visitor.SignIn("Button1", "10001", "12/05/2553")
                Assert.DoesNotContain("Report2", visitor.Text)
                visitor.Open("PrintGradePdf.aspx")
                ' Masked ranks: one star per digit, up to four (57 and 1234).
                Assert.Contains("C51: **", visitor.PdfLines())
                Assert.Contains("C52: ****", visitor.PdfLines())
                visitor.SignIn("Button2", "10001", "12/05/2553")
                Assert.DoesNotContain("Report1", visitor.Text)
                Assert.DoesNotContain("Report2", visitor.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReportButtonNeedsAFailingGrade()
        visitor.SignIn("Button1", "20002", "03/11/2551")
        Assert.DoesNotContain(visitor.Rows("GridView1"), Function(r) r.Red)
        Assert.DoesNotContain("Report2", visitor.Text)
    End Sub
End Class

Public Class ChartRules
    <Fact>
    Public Sub TermsFollowTheHighestYearAverageOverHalf()
        Dim visitor As New Visitor()
        visitor.SignIn("Button2", "20002", "03/11/2551")
        Assert.Contains("<tr><th>ระดับชั้น</th><td>เทอม1 3.1</td><td>เทอม2 3.2</td><td>เทอม3 3.3</td><td>เทอม4 3.4</td><td>เทอม5 3.5</td><td>เทอม6 3.6</td></tr>", visitor.Text)
        Assert.Contains("<tr><th>นักเรียน</th><td>เทอม1 3.2</td><td>เทอม2 3.4</td><td>เทอม3 3.5</td><td>เทอม4 3.6</td><td>เทอม5 3.7</td><td>เทอม6 3.8</td></tr>", visitor.Text)
    End Sub
End Class
