' Shows a student's transcript page. Flags are read from Config.txt and an Access connection
' string is built from SchoolLicense.txt; then the page loads the school heading, the student row
' matching the session's ID and birthday, the term heading and the grade grid. Student names and
' subject titles go through one character-reordering routine: it is inline in Page_Load with a
' base width of 9, and in showmyname with a base width of 5. After binding, Page_Load raises a
' per-year counter in Telroren_Sollavia and the student's xTimes count. It also stores print text
' in session before Report2 can transfer to PrintFailPdf.aspx.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Drawing

Public Class Default2
    Inherits System.Web.UI.Page

    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Bound to the transcript table; GridView1_RowDataBound colours its rows as they bind.
    ''' </summary>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
    ''' <summary>
    ''' Made visible only by the grade scan in Page_Load; its click hands the request to the print
    ''' page.
    ''' </summary>
    Protected WithEvents Report2 As Global.System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Base width of the reordering grid for subject titles; the real width is chosen per title in
    ''' the range zmaxch to 2*zmaxch-1.
    ''' </summary>
    Const zmaxch = 5

    ''' <summary>
    ''' There is no IsPostBack test, so everything here runs on every request, including the
    ''' postback from Report2, and both counters rise each time.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' CStr of a missing session item gives Nothing; the queries below send "" in its place
        ' through If(x, "").
        Dim vStudentID = CStr(Session.Item("UserID"))
        Dim vStudentPW = CStr(Session.Item("UserPW"))

        Dim sqlama As String
        Dim cmdama As OleDbConnection
        Dim adpama As OleDbDataAdapter
        Dim dsama As DataSet

        Dim zsql As String
        Dim cmd As OleDbConnection
        Dim adp As OleDbDataAdapter
        Dim dt As DataSet
        Dim dr As DataRow
        Dim zGrd As String

        Dim sqlU1, sqlU2 As String

        Dim cmd1, cmd2 As OleDbCommand
        Dim cn1, cn2 As OleDbConnection

        Dim ssX As String
        Dim zOpenAll As Boolean
        Dim zOpenPrint As Boolean

        sqlU1 = ""
        sqlU2 = ""
        zOpenAll = False
        zOpenPrint = False
        zsql = ""

        Dim ConfigFile As String
        ConfigFile = Server.MapPath("~/Config.txt")
        Dim FS As New FileStream(ConfigFile, FileMode.Open)
        Dim SR As New StreamReader(FS)
        Dim xScore As Long
        xScore = 0
        ssX = SR.ReadLine
        ' In VB, comparing a String with Nothing treats Nothing as "", so an empty line counts the
        ' same as end of file. The second line is read only when the first line exists.
        If ssX <> Nothing Then
            If ssX = "RANK=1" Then
                zOpenAll = True
            End If
            ssX = SR.ReadLine
            If ssX <> Nothing Then
                If ssX = "PRINT=1" Then
                    zOpenPrint = True
                End If
            End If
        End If
        SR.Close()
        FS.Close()


        ' Session lifetime in minutes, applied from this request on.
        Session.Timeout = 10


        Dim myConnStr As String = MyNameTelroren()

        Dim cmd1x As OleDbConnection
        Dim cmd1xx As OleDbConnection
        Dim sqlnm As String
        Dim adp1ax As OleDbDataAdapter
        Dim ds1ax, ds1axx As DataSet

        cmd1xx = New OleDbConnection(myConnStr)
        ' Only the first row is used. Rows(0) throws if SchoolInformation is empty.
        sqlnm = "SELECT top 1 [sch_id], [sch_name] , [sch_AMPHUR], [sch_PROVINCE] FROM [SchoolInformation]"
        adp1ax = New OleDbDataAdapter(sqlnm, cmd1xx)
        ds1axx = New DataSet
        adp1ax.Fill(ds1axx, "information")

        Me.Label1.Text = "โรงเรียน" + ds1axx.Tables("information").Rows(0).Item("sch_name").ToString + "  อำเภอ" + ds1axx.Tables("information").Rows(0).Item("sch_AMPHUR").ToString + "  จังหวัด" + ds1axx.Tables("information").Rows(0).Item("sch_PROVINCE").ToString

        Session.Item("StudID") = vStudentID
        ' Kept for later pages together with StudID. It differs from Label1 by leaving out the
        ' district.
        Session.Item("SchlName") = "โรงเรียน" + ds1axx.Tables("information").Rows(0).Item("sch_name").ToString + "  " + ds1axx.Tables("information").Rows(0).Item("sch_PROVINCE").ToString



        ds1axx = Nothing

        cmd1xx.Close()
        cmd1xx = Nothing

        cmd1x = New OleDbConnection(myConnStr)

        ' OleDb parameters are matched by position, not by name, so the two AddWithValue calls
        ' must stay in the order of the two ? marks: ID first, then BIRTHDAY.
        sqlama = "SELECT [ID], [NAMEX] , [xYearth], [xROOM],[xORDINAL],[xTimes] FROM [student] where [id] = ? and BIRTHDAY = ?"
        adp1ax = New OleDbDataAdapter(sqlama, cmd1x)
        adp1ax.SelectCommand.Parameters.AddWithValue("@id", If(vStudentID, ""))
        adp1ax.SelectCommand.Parameters.AddWithValue("@pw", If(vStudentPW, ""))

        ds1ax = New DataSet
        adp1ax.Fill(ds1ax, "student")
        Dim myNAMEX As String
        '*************************************

        If ds1ax.Tables("student").Rows.Count = 1 Then

            ' Only an exact single match gets here; zero rows or duplicate IDs fall to the Else
            ' branch.
            myNAMEX = ds1ax.Tables("student").Rows(0).Item("NAMEX").ToString
            Dim myNAME = ""
            Dim myMidNameLen As Integer
            ' Names of 9 characters or fewer are shown unchanged.
            myMidNameLen = 9  '(ชื่อ+สกุล)
            If myNAMEX.Length <= myMidNameLen Then
                myNAME = myNAMEX
            Else

                Dim ztxtmid As String
                ztxtmid = myNAMEX
                Dim ztxt1 As String
                Dim mypos As Integer
                Dim zccc As Integer

                ztxt1 = ztxtmid
                Dim ztxt As String
                ztxt = ""
                zccc = ztxt1.Length

                Dim myc As Char
                myc = ""
                Dim myleft As String
                myleft = ""
                Dim k1, k2, k3 As Integer

                k1 = 0
                k2 = 0
                mypos = 0
                k3 = 0
                k1 = zccc
                ' Takes characters from the end backwards, skipping one each step. For a length of
                ' 7 that is positions 7, 5, 3, 1.
                While k1 >= 1
                    myc = ztxt1.Substring(k1 - 1, 1)
                    ztxt = ztxt + myc
                    k1 = k1 - 2
                End While

                myleft = ""
                k1 = zccc - 1
                ' Prepends positions n-1, n-3, ..., so myleft ends up in ascending order (2, 4, 6
                ' for a length of 7) and is appended after the backward run.
                While k1 >= 1
                    myc = ztxt1.Substring(k1 - 1, 1)
                    myleft = myc + myleft
                    k1 = k1 - 2
                End While

                ztxt = ztxt + myleft
                zccc = myNAMEX.Length
                Dim myik As Integer
                myik = 0

                ' The sum of character codes picks the grid width. The same text always gives the
                ' same width.
                For k1 = 1 To zccc
                    myik = myik + Asc(myNAMEX.Substring(k1 - 1, 1))
                Next
                ' Gives a width from 9 to 17.
                myMidNameLen = myik Mod (myMidNameLen) + (myMidNameLen)
                Dim myk As Integer
                myk = 0
                ' Row count is the length divided by the width, rounded up, so every character has
                ' a cell.
                If zccc Mod myMidNameLen > 0 Then
                    myk = CInt(Int(zccc / myMidNameLen) + 1)
                Else
                    myk = CInt(Int(zccc / myMidNameLen) + 0)
                End If
                ' Indices start at 1; row 0 and column 0 are never used.
                Dim z1(myk + 1, myMidNameLen + 1) As String

                For k1 = 1 To myk
                    For k2 = 1 To myMidNameLen
                        z1(k1, k2) = "#"
                    Next
                Next
                mypos = 0
                ' Fills column by column. A cell takes the next character of ztxt only if its
                ' row-major index is within the length, so only the tail of the last row keeps
                ' "#".
                For k2 = 1 To myMidNameLen
                    For k1 = 1 To myk
                        k3 = (k1 - 1) * myMidNameLen + 1 + (k2 - 1)
                        If k3 <= zccc Then
                            mypos = mypos + 1
                            z1(k1, k2) = ztxt.Substring(mypos - 1, 1)
                        End If
                    Next
                Next
                ztxt1 = ""
                ' Reads row by row and stops a row at its first "#". Since the unfilled cells sit
                ' only at the end of the last row, the result has the same length as the input.
                For k1 = 1 To myk
                    For k2 = 1 To myMidNameLen
                        If z1(k1, k2) = "#" Then
                            Exit For
                        Else
                            ztxt1 = ztxt1 + z1(k1, k2)
                        End If
                    Next
                Next

                ' Character 251 becomes a space in the shown name.
                myNAME = ztxt1.Replace(Chr(251), " ")

            End If

            ' Shows xTimes plus one, the same value that sqlU2 writes back below.
            Me.Label3.Text = "หมายเลขประจำตัว " + ds1ax.Tables("student").Rows(0).Item("ID").ToString + "  ชื่อ-สกุล " + myNAME + "  ชั้นมัธยมศึกษาปีที่ " + ds1ax.Tables("student").Rows(0).Item("xYearth").ToString + "/" + ds1ax.Tables("student").Rows(0).Item("xROOM").ToString + " [@" + (ds1ax.Tables("student").Rows(0).Item("xTimes") + 1).ToString + "]"

            Session.Item("PrintSName") = "หมายเลขประจำตัว " + ds1ax.Tables("student").Rows(0).Item("ID").ToString + "  ชื่อ-สกุล " + myNAME + "  ชั้นมัธยมศึกษาปีที่ " + ds1ax.Tables("student").Rows(0).Item("xYearth").ToString + "/" + ds1ax.Tables("student").Rows(0).Item("xROOM").ToString
            Session.Item("PrintSNameX") = myNAME
            Session.Item("PrintSNameF") = myNAME + "  ชั้นมัธยมศึกษาปีที่ " + ds1ax.Tables("student").Rows(0).Item("xYearth").ToString + "/" + ds1ax.Tables("student").Rows(0).Item("xROOM").ToString

            ' The value is built into the SQL text now; the ID is bound as a parameter when the
            ' command runs.
            sqlU2 = "update [student] set xTimes = " + (ds1ax.Tables("student").Rows(0).Item("xTimes") + 1).ToString + " where [id] = ?"


        Else
            ds1ax = Nothing
            cmd1x.Close()
            cmd1x = Nothing
            Me.Label3.Text = "* ไม่พบข้อมูลนักเรียนหมายเลขประจำตัว [" + vStudentID + "] *"
            ' Server.Transfer ends this request, so nothing below runs for an unmatched student.
            Me.Server.Transfer("Default.aspx")
        End If

        '--------------------------------------------------------------------------------

        cmdama = New OleDbConnection(myConnStr)
        ' The column read depends on the student's year. For example, xYearth 3 reads RecStatus3,
        ' aliased as RecStatus.
        sqlama = "SELECT top 1 [Created], [xEDBE] , [xTerm], RecStatus" + ds1ax.Tables("student").Rows(0).Item("xYearth").ToString + " as RecStatus FROM [Telroren_Sollavia]"

        adpama = New OleDbDataAdapter(sqlama, cmdama)
        dsama = New DataSet
        adpama.Fill(dsama, "telroren")

        Me.Label2.Text = "ระเบียนผลการเรียนภาคเรียนที่ " + dsama.Tables("telroren").Rows(0).Item("xTerm").ToString + "  ปีการศึกษา " + dsama.Tables("telroren").Rows(0).Item("xEDBE").ToString

        ' This statement has no WHERE, so every row of Telroren_Sollavia gets the new value. For
        ' example, 41 becomes 42.
        sqlU1 = "update [Telroren_Sollavia] set RecStatus" + ds1ax.Tables("student").Rows(0).Item("xYearth").ToString + " = " + (dsama.Tables("telroren").Rows(0).Item("RecStatus") + 1).ToString
        dsama = Nothing

        cmdama.Close()
        cmdama = Nothing

        ' The grade column is the ninth selected column (index 8); GridView1_RowDataBound relies
        ' on that position.
        zsql = "SELECT TRANSCRIPTS.Code as [รหัส], SUBJECTS.Titles as [ชื่อวิชา], SUBJECTS.Types as [ประเภท],SUBJECTS.xCredits as [หน่วยกิต], TRANSCRIPTS.xUnitMark as [รวมหน่วย], TRANSCRIPTS.xMidtermMark as [กลางภาค], TRANSCRIPTS.xFinalMark as [ปลายภาค], TRANSCRIPTS.xTotalMark as [รวม], TRANSCRIPTS.Grade as [เกรด], TRANSCRIPTS.Exam_Grade as [แก้ตัว] , TEACHER.FIRSTNAME as [ครู] FROM (TRANSCRIPTS INNER JOIN TEACHER ON TRANSCRIPTS.TeacCode = TEACHER.TeacCode) INNER JOIN SUBJECTS ON (TRANSCRIPTS.Code = SUBJECTS.Code) WHERE(((TRANSCRIPTS.ID) = ?)) ORDER BY SUBJECTS.Types, SUBJECTS.SubjCode;"

        cmd = New OleDbConnection(myConnStr)
        adp = New OleDbDataAdapter(zsql, cmd)
        adp.SelectCommand.Parameters.AddWithValue("@id", If(vStudentID, ""))
        dt = New DataSet
        adp.Fill(dt, "TRANSCRIPTS")

        ' Replaces each subject title with its reordered form before binding, so the grid shows
        ' the result of showmyname.
        For Each dr In dt.Tables(0).Rows
            dr.SetField("ชื่อวิชา", showmyname((dr.Item("ชื่อวิชา").ToString.Trim)))
        Next

        Me.GridView1.DataSource = dt.Tables(0)
        Me.GridView1.DataBind()
        Me.GridView1.Visible = True

        ' Report2 is shown only when Config.txt enabled printing and at least one subject has
        ' grade 0, ร, มผ or มส; the first such row ends the scan.
        For Each dr In dt.Tables(0).Rows
            zGrd = dr.Item("เกรด").ToString
            If (zGrd = "0" Or zGrd = "ร" Or zGrd = "มผ" Or zGrd = "มส" Or zGrd Is Nothing) And zOpenPrint = True Then
                Me.Report2.Visible = True
                Exit For
            End If
        Next
        dt = Nothing
        cmd.Close()

        'UPDATE TELROREN
        cn1 = New OleDbConnection(myConnStr)
        ' Both updates run only after the page content is built.
        cn1.Open()
        cmd1 = New OleDbCommand(sqlU1, cn1)
        Try
            cmd1.ExecuteNonQuery()
        Catch ex1 As Exception
            ' A failed update replaces the student line in Label3 with the error text, and the
            ' page still renders.
            Me.Label3.Text = ex1.Message

        End Try
        cn1.Close()
        'end UPDATE TELROREN

        'UPDATE STUDENT 
        cn2 = New OleDbConnection(myConnStr)
        cn2.Open()
        cmd2 = New OleDbCommand(sqlU2, cn2)
        ' The single ? in sqlU2 is the student ID.
        cmd2.Parameters.AddWithValue("@id", If(vStudentID, ""))
        Try
            cmd2.ExecuteNonQuery()
        Catch ex2 As Exception
            Me.Label3.Text = ex2.Message

        End Try
        cn2.Close()
        'end UPDATE STUDENT 

        ds1ax = Nothing
        cmd1x.Close()
        cmd1x = Nothing


    End Sub

    Protected Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles GridView1.RowDataBound
        ' Header and footer rows have no DataItem, so rowv is Nothing there. AndAlso checks the
        ' row type first and never reads rowv for those rows.
        Dim rowv As DataRowView = CType(e.Row.DataItem, DataRowView)

        If (e.Row.RowType = DataControlRowType.DataRow) AndAlso _
             (rowv.Item(8).ToString.ToLower = "0" Or rowv.Item(8).ToString.ToLower = "ร" Or rowv.Item(8).ToString.ToLower = "มผ") Then

            e.Row.ForeColor = System.Drawing.Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Returns one star per decimal digit, capped at four. For example, 42 gives "**" and 12345
    ''' gives "****"; values below 10, including negatives, give "*".
    ''' </summary>
    Function digitstar(ByVal n2 As Integer) As String
        If n2 < 10 Then
            Return "*"
        ElseIf n2 < 100 Then
            Return "**"
        ElseIf n2 < 1000 Then
            Return "***"
        Else
            Return "****"
        End If
    End Function


    Protected Sub Report2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Report2.Click
        ' Page_Load has already run on this postback, so the session print values are fresh and
        ' both counters have risen again.
        Me.Server.Transfer("PrintFailPdf.aspx")
    End Sub

    ''' <summary>
    ''' Same reordering as in Page_Load with base width zmaxch. For "ABCDEFG" the codes sum to 476,
    ''' 476 mod 5 = 1, so the width is 6 and there are 2 rows. ztxtx is "GECABDF"; the column fill
    ''' puts G and E in column 1 and C, A, B, D, F in row 1. Reading by rows gives "GCABDFE".
    ''' </summary>
    Private Function showmyname(ztxt As String) As String

        Dim myMidNameLen As Integer
        myMidNameLen = zmaxch  '(ชื่อ+สกุล)
        Dim myNAME As String
        myNAME = ""
        If ztxt.Length <= myMidNameLen Then
            myNAME = ztxt
        Else

            Dim ztxtmid As String
            ztxtmid = ztxt
            Dim ztxt1 As String
            Dim mypos As Integer
            Dim zccc As Integer

            ztxt1 = ztxtmid
            Dim ztxtx As String
            ztxtx = ""
            zccc = ztxt1.Length
            Dim myc As Char
            myc = ""
            Dim myleft As String
            myleft = ""
            Dim k1, k2, k3 As Integer

            k1 = 0
            k2 = 0
            mypos = 0
            k3 = 0
            k1 = zccc
            While k1 >= 1
                myc = ztxt1.Substring(k1 - 1, 1)
                ztxtx = ztxtx + myc
                k1 = k1 - 2
            End While

            myleft = ""
            k1 = zccc - 1
            While k1 >= 1
                myc = ztxt1.Substring(k1 - 1, 1)
                myleft = myc + myleft
                k1 = k1 - 2
            End While

            ztxtx = ztxtx + myleft
            zccc = ztxt.Length
            Dim myik As Integer
            myik = 0

            For k1 = 1 To zccc
                myik = myik + Asc(ztxt.Substring(k1 - 1, 1))
            Next
            ' With zmaxch 5 the width is 5 to 9.
            myMidNameLen = myik Mod (myMidNameLen) + (myMidNameLen)
            Dim myk As Integer
            myk = 0
            If zccc Mod myMidNameLen > 0 Then
                myk = CInt(Int(zccc / myMidNameLen) + 1)
            Else
                myk = CInt(Int(zccc / myMidNameLen) + 0)
            End If
            ' The grid is sized from the width chosen for this title, not from zmaxch.
            Dim z1(myk + 1, myMidNameLen + 1) As String

            For k1 = 1 To myk
                For k2 = 1 To myMidNameLen
                    z1(k1, k2) = "#"
                Next
            Next
            mypos = 0
            For k2 = 1 To myMidNameLen
                For k1 = 1 To myk
                    k3 = (k1 - 1) * myMidNameLen + 1 + (k2 - 1)
                    If k3 <= zccc Then
                        mypos = mypos + 1
                        z1(k1, k2) = ztxtx.Substring(mypos - 1, 1)
                    End If
                Next
            Next
            ztxt1 = ""
            For k1 = 1 To myk
                For k2 = 1 To myMidNameLen
                    If z1(k1, k2) = "#" Then
                        Exit For
                    Else
                        ztxt1 = ztxt1 + z1(k1, k2)
                    End If
                Next
            Next

            myNAME = ztxt1.Replace(Chr(251), " ")
        End If
        Return myNAME
    End Function

    ''' <summary>
    ''' Builds an ACE OLEDB connection string for an .accdb file under the site root. The file name
    ''' and the database password both come from lines of SchoolLicense.txt.
    ''' </summary>
    Function MyNameTelroren() As String
        Dim myLicense As String
        Dim LicensePath As String
        Dim salt1, salt2, salt3, salt4 As String
        Dim sGroup1, sGroup2, sGroup3, sGroup4 As String
        Dim sGroup6 As String
        Dim myserver As String
        Dim FS As FileStream
        Dim SR As StreamReader
        Dim mynet As String
        Dim lcSplit() As String
        Dim ResultX As Boolean
        Dim sz As String

        Dim sGroup5 As String = "None"
        Dim sGroup7 As String = "None"
        Dim sGroup8 As String = "None"

        Dim sGroup9 As String

        LicensePath = Server.MapPath("~/SchoolLicense.txt")
        ResultX = True
        FS = New FileStream(LicensePath, FileMode.Open)
        SR = New StreamReader(FS)
        salt1 = ""
        salt2 = ""
        salt3 = ""
        ' The first three lines are read and discarded.
        sz = SR.ReadLine
        sz = SR.ReadLine
        sz = SR.ReadLine
        '--------------XK---------------
        sz = SR.ReadLine
        ' A missing or empty line leaves that value as "" (or "None") and sets ResultX. The
        ' Substring calls below throw if the salts are shorter than the positions they read.
        If sz = Nothing Then
            ResultX = False
        Else
            salt1 = sz.Trim
        End If
        '-------------XG---------------
        sz = SR.ReadLine
        If sz = Nothing Then
            ResultX = False
        Else
            sGroup8 = sz.Trim
        End If
        '------------XN----------------
        sz = SR.ReadLine
        If sz = Nothing Then
            ResultX = False
        Else
            sGroup5 = sz.Trim
            salt2 = sz.Trim
        End If
        ' The seventh line is skipped.
        sz = SR.ReadLine
        '-------------AM------------------
        sz = SR.ReadLine
        If sz = Nothing Then
            ResultX = False
        Else
            sGroup7 = sz.Trim
            salt3 = sz.Trim
        End If
        SR.Close()
        FS.Close()
        ' Characters 3 and 4 of the eighth line name the database file. If that line is missing,
        ' "None" gives transcriptswebne.accdb.
        mynet = "~/transcriptsweb" + sGroup7.Substring(2, 2) + ".accdb"

        myserver = Server.MapPath(mynet)
        ' Joins characters from fixed positions of the three salts with the decimal sum of four
        ' character codes. Str gives a positive number a leading space, which LTrim removes.
        sGroup9 = salt1.Substring(2, 1) + salt2.Substring(3, 1) + salt3.Substring(2, 2) + LTrim(Str(Asc(Left(salt1, 1)) + Asc(Left(salt2, 1)) + Asc(Right(salt2, 1)) + Asc(Right(salt1, 1)))) + Left(salt3, 2) + salt1.Substring(1, 1) + salt2.Substring(4, 1)
        myLicense = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & myserver & ";Jet OLEDB:Database Password=" + sGroup9 + ";Persist Security Info=False"

        Return myLicense

    End Function

End Class
