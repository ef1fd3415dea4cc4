Imports System.Web.UI

Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Imports System.Data.OleDb
Imports System.Data
Imports System.IO

Partial Class _Default
    Inherits System.Web.UI.Page

    ' The master password is licence line 9; without that line there is none.
    Dim pass_all As String
    ''' <summary>
    ''' Shared by every page instance in the application, so all requests that load this page take
    ''' turns on the counter file; it does not coordinate with other processes writing the same
    ''' file.
    ''' </summary>
    Shared ReadOnly nCounterLock As New Object
    ''' <summary>
    ''' Runs on every request, postbacks included, and does three things. It bumps the visit counter
    ''' file, reads the school licence file to fill pass_all and to derive the database file name
    ''' and password, and, on first load only, shows school and term details and bumps a second
    ''' counter stored in the database. Because a new page instance serves each request, this must
    ''' run before Button1_Click or Button2_Click so that pass_all is set when they compare it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Sets the session idle timeout to 10 minutes; the login handlers below store the student
        ' ID and birthday in this session.
        Session.Timeout = 10

        Dim my_name1_1, my_name2_2, my_file_path As String
        Dim myFileStream As FileStream
        Dim myDBFile As String
        Dim my_name_now, my_name_yesterday, my_puan As String

        Dim my_d As String = "?"
        Dim my_s As String = "?"

        ' The counter file must already exist, because it is opened with FileMode.Open, which
        ' throws when the file is absent.
        my_file_path = Server.MapPath("~/nCounter.txt")

        Dim my_update_nCounter As String = ""
        Dim my_today As String = ""
        Dim myDBFile1 As String = ""
        Dim my_Count As Long
        ' One visit at a time reads and rewrites the counter, so no count is lost.
        SyncLock nCounterLock
            Dim aFileStream0 As New FileStream(my_file_path, FileMode.Open)
            Dim aStreamReader0 As New StreamReader(aFileStream0)

            my_Count = 0
            my_name_yesterday = aStreamReader0.ReadLine
            ' In VB a string compared with Nothing is treated as empty, so both a missing first
            ' line and a blank one start the count at 1.
            If my_name_yesterday = Nothing Then
                my_Count = 1
            Else
                ' Val reads only the leading number, so "41" gives 42 and "41 visits" also gives
                ' 42.
                my_Count = Val(my_name_yesterday) + 1
            End If

            aStreamReader0.Close()
            aFileStream0.Close()

            ' FileMode.Create truncates the file, so after this the file holds only the new count
            ' as plain digits with no newline.
            myFileStream = New FileStream(my_file_path, FileMode.Create)
            Dim myStreamWriter As New StreamWriter(myFileStream)
            myStreamWriter.Write(my_Count.ToString)
            myStreamWriter.Close()
            myFileStream.Close()
        End SyncLock

        Dim myLisence As String
        myLisence = "None"
        Dim myLisence_Daltatia41, myLisence_Daltatia42, myLisence_Daltatia43 As String
        myLisence_Daltatia41 = "None"
        myLisence_Daltatia42 = "None"
        myLisence_Daltatia43 = "None"


        ''''''''' รวมของเดิม   
        Dim my_fine As Boolean
        Dim myLisence_school As String
        myLisence_school = Server.MapPath("~/SchoolLicense.txt")

        Dim aStreamReader As StreamReader
        Dim aFileStream1 As FileStream
        Dim aString, aString_year As String
        Dim writeFileStream As FileStream
        Dim writeStreamWriter As StreamWriter


        my_fine = True
        aFileStream1 = New FileStream(myLisence_school, FileMode.Open)
        aStreamReader = New StreamReader(aFileStream1)

        my_name1_1 = ""
        my_name2_2 = ""
        my_puan = ""

        ' The first three licence lines are skipped. The fourth feeds the password derivation
        ' below.
        aString = aStreamReader.ReadLine
        aString = aStreamReader.ReadLine
        aString = aStreamReader.ReadLine
        aString = aStreamReader.ReadLine
        If aString = Nothing Then
            my_fine = False
        Else
            my_name1_1 = aString.Trim
        End If

        ' The fifth line is kept in two locals; the first of them gets no further use here, and
        ' my_name_now is later overwritten by the school name on first load.
        aString = aStreamReader.ReadLine
        If aString = Nothing Then
            my_fine = False
        Else
            myLisence_Daltatia42 = aString.Trim
            my_name_now = aString.Trim
        End If

        ' The sixth line must equal sch_id from SchoolInformation for my_fine to stay True, and it
        ' also feeds the password derivation.
        aString = aStreamReader.ReadLine
        If aString = Nothing Then
            my_fine = False
        Else
            myLisence_Daltatia41 = aString.Trim
            my_name2_2 = aString.Trim
        End If

        ' The seventh line is skipped. The eighth supplies both the database year digits and part
        ' of the password.
        aString = aStreamReader.ReadLine
        aString = aStreamReader.ReadLine
        If aString = Nothing Then
            my_fine = False
        Else
            myLisence_Daltatia43 = aString.Trim
            my_puan = aString.Trim
        End If

        aString = aStreamReader.ReadLine
        ' A blank ninth line also compares equal to Nothing here, so pass_all stays Nothing.
        ' String.Equals with Nothing never matches the textbox text, which is at least an empty
        ' string.
        If aString <> Nothing Then
            pass_all = aString.Trim
        End If

        aStreamReader.Close()
        aFileStream1.Close()


        Dim myDB_pass As String = ""
        Dim name_year_db As String
        name_year_db = "~/transcriptsweb" + myLisence_Daltatia43.Substring(2, 2) + ".accdb"
        myDBFile = Server.MapPath(name_year_db)

        myDB_pass = my_name1_1.Substring(2, 1) + my_name2_2.Substring(3, 1) + my_puan.Substring(2, 2) _
        + LTrim(Str(Asc(Left(my_name1_1, 1)) + Asc(Left(my_name2_2, 1)) + Asc(Right(my_name2_2, 1)) + Asc(Right(my_name1_1, 1)))) + Left(my_puan, 2) _
        + my_name1_1.Substring(1, 1) + my_name2_2.Substring(4, 1)

        ' Only the first load reads the database and increments the stored counter, so a button
        ' postback leaves the labels as view state restored them.
        If Not Page.IsPostBack Then

            ''''''  ตัดรับข้อมูลนักเรียน  ''''''
            Dim strConString2 As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + myDBFile + ";Jet OLEDB:Database Password=" & myDB_pass & ";Persist Security Info=False"
            Dim bridge_dataConnect2 As New OleDbConnection(strConString2)

            Dim dataAdapter2 As OleDbDataAdapter

            ' Fill opens and closes the connection by itself. Rows(0) throws if SchoolInformation
            ' is empty.
            Dim strmy_job_table2 As String = "SELECT top 1 [sch_id], [sch_name] , [sch_AMPHUR], [sch_PROVINCE],[ActivateKey_51] FROM [SchoolInformation]"

            dataAdapter2 = New OleDbDataAdapter(strmy_job_table2, bridge_dataConnect2)
            Dim stu_data As New DataSet
            dataAdapter2.Fill(stu_data, "information")

            Label1.Text = "โรงเรียน" + stu_data.Tables("information").Rows(0)("sch_name").ToString() + "  อำเภอ" + stu_data.Tables("information").Rows(0)("sch_AMPHUR").ToString() + "  จังหวัด" + stu_data.Tables("information").Rows(0)("sch_PROVINCE").ToString()
            my_name_now = stu_data.Tables("information").Rows(0)("sch_name").ToString()
            If my_fine Then
                ' my_fine only records the mismatch here; the page still renders and logins still
                ' work.
                If myLisence_Daltatia41 <> stu_data.Tables("information").Rows(0)("sch_id").ToString Then
                    my_fine = False
                End If
            End If

            stu_data = Nothing
            bridge_dataConnect2.Close()
            bridge_dataConnect2 = Nothing

            Dim bridge_dataConnect3 As OleDbConnection

            Dim dataAdapter3 As OleDbDataAdapter
            Dim telroren_data As DataSet
            Dim query1 As String = ""
            bridge_dataConnect3 = New OleDbConnection(strConString2)

            Dim strmy_job_table3 As String = "SELECT top 1 [Created], [xEDBE] , [xTerm], [RecStatus9] FROM [Telroren_Sollavia]"

            dataAdapter3 = New OleDbDataAdapter(strmy_job_table3, bridge_dataConnect3)
            telroren_data = New DataSet
            dataAdapter3.Fill(telroren_data, "telroren")

            ' Label4 pairs the database counter after this visit with the file counter, as
            ' "[db/file]".
            Label2.Text = "ภาคเรียนที่ " + telroren_data.Tables("telroren").Rows(0)("xTerm").ToString() + "  ปีการศึกษา " + telroren_data.Tables("telroren").Rows(0)("xEDBE").ToString()
            Label5.Text = "ปรับปรุงข้อมูล " + telroren_data.Tables("telroren").Rows(0)("Created").ToString()
            Label4.Text = "[" + (telroren_data.Tables("telroren").Rows(0)("RecStatus9") + 1).ToString + "/" + my_Count.ToString + "]"
            ' The statement has no WHERE clause, so every row of Telroren_Sollavia gets the value
            ' read from its first row plus one.
            query1 = "update [Telroren_Sollavia] set [RecStatus9] = " + (telroren_data.Tables("telroren").Rows(0)("RecStatus9") + 1).ToString

            telroren_data = Nothing
            bridge_dataConnect3.Close()
            bridge_dataConnect3 = Nothing

            ' Unlike the adapters, a command needs an open connection, hence the explicit Open.
            Dim conn As New OleDbConnection(strConString2)
            conn.Open()
            Dim command1 As New OleDbCommand(query1, conn)

            Try
                command1.ExecuteNonQuery()
            Catch ex As Exception
                ' A failed update replaces the counter display with the error text; the page still
                ' loads.
                Label4.Text = ex.Message
            End Try
            conn.Close()
        End If
        ' Runs on every request, so the ID box regains focus after postbacks too.
        TextBox1.Focus()

    End Sub

    ''' <summary>
    ''' Pads to two digits by prefixing "0" below 10: 7 gives "07" and 12 gives "12". Negatives also
    ''' get the prefix, so -3 gives "0-3".
    ''' </summary>
    Function digit2(ByVal n2 As Integer) As String
        Dim my_abc As String = ""

        If n2 < 10 Then
            my_abc = "0" + n2.ToString
        Else
            my_abc = n2.ToString
        End If
        digit2 = my_abc
    End Function

    ''' <summary>
    ''' Login that sends a found student to Default2.aspx. Normally the ID or PIN must match
    ''' together with the birthday; the master password drops the birthday test.
    ''' </summary>
    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Dim thaiblood_connect_string1 As String
        Dim thaiblood_dataConnect_bridge1 As OleDbConnection

        Dim thaiblood_dataAdapter1 As OleDbDataAdapter
        Dim thaiblood_mydata1 As DataSet

        Dim my_username, my_password As String

        Dim thaiblood_SelectCommand_str1 As String

        my_username = TextBox1.Text
        my_password = TextBox2.Text

        ' Builds the connection string from the licence file again rather than reusing Page_Load's
        ' locals, which do not survive into this handler.
        thaiblood_connect_string1 = MyNameTelroren()

        thaiblood_dataConnect_bridge1 = New OleDbConnection(thaiblood_connect_string1)

        thaiblood_SelectCommand_str1 = ""
        If String.Equals(pass_all, my_password) Then
            thaiblood_SelectCommand_str1 = "SELECT [ID], [NAMEX] , [xYearth], [xROOM],[xORDINAL],[BIRTHDAY] FROM [student] where ([id] = ? OR [PIN] = ? )"
        Else
            thaiblood_SelectCommand_str1 = "SELECT [ID], [NAMEX] , [xYearth], [xROOM],[xORDINAL],[BIRTHDAY] FROM [student] where ([id] = ? OR [PIN] = ? ) and (BIRTHDAY = ?)"
        End If

        thaiblood_dataAdapter1 = New OleDbDataAdapter(thaiblood_SelectCommand_str1, thaiblood_dataConnect_bridge1)
        ' OleDb binds "?" markers by position, so the names are ignored and the order id, pin,
        ' birthday must match the markers in the query.
        thaiblood_dataAdapter1.SelectCommand.Parameters.AddWithValue("@id", my_username)
        thaiblood_dataAdapter1.SelectCommand.Parameters.AddWithValue("@pin", my_username)
        If Not String.Equals(pass_all, my_password) Then
            ' The birthday test happens in SQL against the typed text, so its format must match
            ' how the column compares.
            thaiblood_dataAdapter1.SelectCommand.Parameters.AddWithValue("@birthday", my_password)
        End If
        thaiblood_mydata1 = New DataSet
        thaiblood_dataAdapter1.Fill(thaiblood_mydata1, "student")

        ' Exactly one row is required. None, or several rows (for example one student's ID equal
        ' to another's PIN), both give the not-found message.
        If thaiblood_mydata1.Tables("student").Rows.Count = 1 Then
            my_username = thaiblood_mydata1.Tables("student").Rows(0)("ID").ToString()
            ' Default2.aspx receives the student through these session keys.
            Session("UserID") = thaiblood_mydata1.Tables("student").Rows(0)("ID").ToString()
            Session("UserPW") = thaiblood_mydata1.Tables("student").Rows(0)("BIRTHDAY").ToString()
            Label3.Text = "หมายเลขประจำตัว " + thaiblood_mydata1.Tables("student").Rows(0)("ID").ToString() + "  ชั้นมัธยมศึกษาปีที่ " + thaiblood_mydata1.Tables("student").Rows(0)("xYearth").ToString() + "/" + thaiblood_mydata1.Tables("student").Rows(0)("xROOM").ToString()
            Server.Transfer("Default2.aspx")
            Session.Remove("UserID")
            Session.Remove("UserPW")
        Else
            ' HtmlEncode keeps the echoed input from being rendered as markup.
            Label3.Text = "* ไม่พบข้อมูลนักเรียนหมายเลขประจำตัว [" + Server.HtmlEncode(my_username) + "] *"
            TextBox1.Focus()
        End If

        thaiblood_mydata1 = Nothing
        thaiblood_dataConnect_bridge1.Close()
        thaiblood_dataConnect_bridge1 = Nothing


    End Sub

    Function MyNameTelroren() As String
        Dim myname, myname2 As String
        Dim my_name1_1, my_name2_2 As String
        Dim my_file_path As String
        Dim myDBFile, myDB_pass As String
        Dim myLisence_school As String
        Dim my_fine As Boolean
        Dim myLisence As String
        Dim myLisence_Daltatia41, myLisence_Daltatia42, myLisence_Daltatia43 As String
        Dim name_year_db As String
        Dim aStreamReader As StreamReader
        Dim aFileStream1 As FileStream
        Dim aString As String
        Dim my_d As String

        myname = ""
        my_name2_2 = ""
        my_d = ""
        myDBFile = ""
        myDB_pass = ""
        myname2 = ""
        my_file_path = ""

        myLisence = "None"
        myLisence_Daltatia41 = "None"
        myLisence_Daltatia42 = "None"
        myLisence_Daltatia43 = "None"
        myLisence_school = Server.MapPath("~/SchoolLicense.txt")

        my_fine = True
        aFileStream1 = New FileStream(myLisence_school, FileMode.Open)
        aStreamReader = New StreamReader(aFileStream1)

        my_name1_1 = ""
        my_name2_2 = ""
        my_d = ""

        aString = aStreamReader.ReadLine
        aString = aStreamReader.ReadLine
        aString = aStreamReader.ReadLine
        aString = aStreamReader.ReadLine
        If aString = Nothing Then
            my_fine = False
        Else
            my_name1_1 = aString.Trim
        End If

        aString = aStreamReader.ReadLine
        If aString = Nothing Then
            my_fine = False
        Else
            myLisence_Daltatia42 = aString.Trim

        End If

        aString = aStreamReader.ReadLine
        If aString = Nothing Then
            my_fine = False
        Else
            myLisence_Daltatia41 = aString.Trim
            my_name2_2 = aString.Trim
        End If

        aString = aStreamReader.ReadLine
        aString = aStreamReader.ReadLine
        If aString = Nothing Then
            my_fine = False
        Else
            myLisence_Daltatia43 = aString.Trim
            my_d = aString.Trim
        End If

        aStreamReader.Close()
        aFileStream1.Close()

        name_year_db = "~/transcriptsweb" + myLisence_Daltatia43.Substring(2, 2) + ".accdb"
        myDBFile = Server.MapPath(name_year_db)

        myDB_pass = my_name1_1.Substring(2, 1) + my_name2_2.Substring(3, 1) + my_d.Substring(2, 2) _
        + LTrim(Str(Asc(Left(my_name1_1, 1)) + Asc(Left(my_name2_2, 1)) + Asc(Right(my_name2_2, 1)) + Asc(Right(my_name1_1, 1)))) + Left(my_d, 2) _
        + my_name1_1.Substring(1, 1) + my_name2_2.Substring(4, 1)
        ' Persist Security Info=False keeps the password out of the connection's ConnectionString
        ' once the connection is opened.
        MyNameTelroren = "Provider=Microsoft.ACE.OLEDB.12.0;" + "Data Source=" + myDBFile + ";Jet OLEDB:Database Password=" & myDB_pass & ";Persist Security Info=False"
    End Function

    ''' <summary>
    ''' Second login path, leading to Default4.aspx. The student is found by ID or PIN alone, and
    ''' the password is then checked in code rather than in SQL.
    ''' </summary>
    Protected Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim thaiblood_connect_string1 As String
        Dim thaiblood_dataConnect_bridge1 As OleDbConnection

        Dim thaiblood_dataAdapter1 As OleDbDataAdapter
        Dim thaiblood_mydata1 As DataSet

        Dim my_username, my_password As String

        Dim thaiblood_SelectCommand_str1 As String

        my_username = TextBox1.Text
        my_password = TextBox2.Text

        thaiblood_connect_string1 = MyNameTelroren()

        thaiblood_dataConnect_bridge1 = New OleDbConnection(thaiblood_connect_string1)

        thaiblood_SelectCommand_str1 = "SELECT [ID], [NAMEX] , [xYearth], [xROOM],[xORDINAL],[BIRTHDAY] FROM [student] where ([id] = ? OR [PIN] = ?)"

        thaiblood_dataAdapter1 = New OleDbDataAdapter(thaiblood_SelectCommand_str1, thaiblood_dataConnect_bridge1)
        thaiblood_dataAdapter1.SelectCommand.Parameters.AddWithValue("@id", my_username)
        thaiblood_dataAdapter1.SelectCommand.Parameters.AddWithValue("@pin", my_username)
        thaiblood_mydata1 = New DataSet
        thaiblood_dataAdapter1.Fill(thaiblood_mydata1, "student")

        ' The same exactly-one-row rule as Button1_Click applies; the class label is set even when
        ' the password check below fails.
        If thaiblood_mydata1.Tables("student").Rows.Count = 1 Then
            Session("UserID") = thaiblood_mydata1.Tables("student").Rows(0)("ID").ToString()
            Session("UserPW") = thaiblood_mydata1.Tables("student").Rows(0)("BIRTHDAY").ToString()

            my_username = thaiblood_mydata1.Tables("student").Rows(0)("ID").ToString()
            Label3.Text = "หมายเลขประจำตัว " + thaiblood_mydata1.Tables("student").Rows(0)("ID").ToString() + "  ชั้นมัธยมศึกษาปีที่ " + thaiblood_mydata1.Tables("student").Rows(0)("xYearth").ToString() + "/" + thaiblood_mydata1.Tables("student").Rows(0)("xROOM").ToString()
            ' The typed password is compared with the BIRTHDAY column's ToString text or with
            ' pass_all; both sides are evaluated because Or does not short-circuit.
            If my_password = thaiblood_mydata1.Tables("student").Rows(0)("BIRTHDAY").ToString() Or String.Equals(my_password, pass_all) Then
                Server.Transfer("Default4.aspx")
            End If
            ' When the password does not match, the session keys set above are cleared and the
            ' page stays shown with the student's label.
            Session.Remove("UserID")
            Session.Remove("UserPW")
        Else
            Label3.Text = "* ไม่พบข้อมูลนักเรียนหมายเลขประจำตัว [" + Server.HtmlEncode(my_username) + "] *"
            TextBox1.Focus()
        End If

        thaiblood_mydata1 = Nothing
        thaiblood_dataConnect_bridge1.Close()
        thaiblood_dataConnect_bridge1 = Nothing

    End Sub

End Class
