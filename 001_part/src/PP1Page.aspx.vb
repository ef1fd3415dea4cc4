' Shows a signed-in student's transcript page. It reads two flags from Config.txt and gets an OLE
' DB connection string from MyNameTelroren, which reads SchoolLicense.txt. It then loads the
' school record, the student record (matched on the session user ID and password), three subject
' grids and a term-by-term GPA chart. Student names and subject titles go through a
' character-rearranging routine, inline in Page_Load and in showmyname, before display. Page_Load
' also builds two UPDATE statements early, a per-student view counter and a per-year status
' counter, and runs them only after the grids are bound; the RowDataBound handlers colour some
' results red.
Imports System.Data.OleDb
Imports System.IO
Imports System.Web.UI.WebControls

''' <summary>
''' Every data access in the class opens its own OleDbConnection from the string returned by
''' MyNameTelroren. No connection or data set is kept in a field, so each request rebuilds the whole
''' page from the database.
''' </summary>
Public Class Default4
    Inherits System.Web.UI.Page

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label2 control.
    '''</summary>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''GridView1 control.
    '''</summary>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''GridView2 control.
    '''</summary>
    Protected WithEvents GridView2 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''GridView3 control.
    '''</summary>
    Protected WithEvents GridView3 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''lbl31 control.
    '''</summary>
    Protected WithEvents lbl31 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl32 control.
    '''</summary>
    Protected WithEvents lbl32 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl33 control.
    '''</summary>
    Protected WithEvents lbl33 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl34 control.
    '''</summary>
    Protected WithEvents lbl34 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl35 control.
    '''</summary>
    Protected WithEvents lbl35 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl36 control.
    '''</summary>
    Protected WithEvents lbl36 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl37_38 control.
    '''</summary>
    Protected WithEvents lbl37_38 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl39_40 control.
    '''</summary>
    Protected WithEvents lbl39_40 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl41_42 control.
    '''</summary>
    Protected WithEvents lbl41_42 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl51_52 control.
    '''</summary>
    Protected WithEvents lbl51_52 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl53_54 control.
    '''</summary>
    Protected WithEvents lbl53_54 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl55_56 control.
    '''</summary>
    Protected WithEvents lbl55_56 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl57_58 control.
    '''</summary>
    Protected WithEvents lbl57_58 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl59_60 control.
    '''</summary>
    Protected WithEvents lbl59_60 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl61_62 control.
    '''</summary>
    Protected WithEvents lbl61_62 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl63_64 control.
    '''</summary>
    Protected WithEvents lbl63_64 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl65_66 control.
    '''</summary>
    Protected WithEvents lbl65_66 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl67_68 control.
    '''</summary>
    Protected WithEvents lbl67_68 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl69_70 control.
    '''</summary>
    Protected WithEvents lbl69_70 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl81 control.
    '''</summary>
    Protected WithEvents lbl81 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl82 control.
    '''</summary>
    Protected WithEvents lbl82 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl83 control.
    '''</summary>
    Protected WithEvents lbl83 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl84 control.
    '''</summary>
    Protected WithEvents lbl84 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl85 control.
    '''</summary>
    Protected WithEvents lbl85 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Report1 control.
    '''</summary>
    Protected WithEvents Report1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Report2 control.
    '''</summary>
    Protected WithEvents Report2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Chart1 control.
    '''</summary>
    Protected WithEvents Chart1 As Global.System.Web.UI.DataVisualization.Charting.Chart

    ''' <summary>
    ''' Page_Load declares a local zmaxch and showmyname takes a parameter of that name, and each
    ''' hides this constant inside its method. The widths used for rearranging come from those, not
    ''' from here.
    ''' </summary>
    Const zmaxch As Integer = 5

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            ' Casts the request's profile to DefaultProfile. Shadows hides any inherited member of
            ' the same name with this typed version.
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.System.Web.HttpApplication
        Get
            ' Returns the application object for the current request through Context, typed as
            ' HttpApplication.
            Return CType(Me.Context.ApplicationInstance, Global.System.Web.HttpApplication)
        End Get
    End Property

    ''' <summary>
    ''' Runs on every request, postbacks included, since nothing here checks IsPostBack. A click on
    ''' Report1 or Report2 therefore reruns every query and both counter updates before the click
    ''' handler transfers the request. The order of steps matters: the student row loaded first
    ''' supplies the year used to pick the RecStatus column and the GPA6Term row.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim username As String
        Dim password As String

        Dim myConnectionTelroren As OleDbConnection

        Dim myConnection7 As OleDbConnection
        Dim myAdapter7 As OleDbDataAdapter

        Dim myConnection As OleDbConnection
        Dim myAdapter As OleDbDataAdapter
        Dim myDataSet As DataSet
        Dim myDataSet2 As DataSet
        Dim myDataSet7 As DataSet
        Dim sel As String
        Dim sel2 As String
        Dim file As FileStream
        Dim path As String
        Dim myConnection2 As OleDbConnection
        Dim myAdapter3 As OleDbDataAdapter
        Dim myDataSet3 As DataSet
        Dim myConnection3 As OleDbConnection
        Dim myAdapter6 As OleDbDataAdapter
        Dim myDataSet6 As DataSet
        Dim myConnection4 As OleDbConnection
        Dim myAdapter5 As OleDbDataAdapter
        Dim myDataSet4 As DataSet
        Dim reccnt As Long
        Dim selRecStatus As String
        Dim isrank As Boolean = False
        Dim isprint As Boolean = False
        Dim selCount As String = ""

        ' Both values come from session. The If(x, "") calls below pass an empty string as the
        ' parameter value when either is Nothing.
        username = Session("UserID")
        password = Session("UserPW")

        selRecStatus = ""
        selCount = ""

        isrank = False
        isprint = False

        ' Open Config.txt to check Config 
        Dim objReader2 As StreamReader
        Dim myStr2 As String
        path = Server.MapPath("~/Config.txt")
        file = New FileStream(path, FileMode.Open, FileAccess.Read)
        objReader2 = New StreamReader(file)
        reccnt = 0

        myStr2 = objReader2.ReadLine()

        ' VB compares a String with Nothing as if Nothing were an empty string. An empty first
        ' line is therefore handled like end of file, and the second line is then not read at all.
        If myStr2 <> Nothing Then
            If myStr2 = "RANK=1" Then
                isrank = True
            End If
            myStr2 = objReader2.ReadLine()
            If myStr2 <> Nothing Then
                If myStr2 = "PRINT=1" Then
                    isprint = True
                End If
            End If
        End If

        objReader2.Close()
        file.Close()

        ' Sets the session lifetime to 10 minutes each time this page loads.
        Session.Timeout = 10
        Dim cnstr4 As String
        ' The same connection string is reused for every connection opened below, so all tables
        ' come from the one database file chosen by MyNameTelroren.
        cnstr4 = MyNameTelroren()
        myConnectionTelroren = New OleDbConnection(cnstr4)
        'Select school record.
        Dim sel7 As String
        ' Without a PP1_Data row for the ID the page goes where the not-found branch below goes.
        sel7 = "SELECT *  FROM [PP1_Data] where ID = ?"
        myAdapter7 = New OleDbDataAdapter(sel7, myConnectionTelroren)
        ' OleDb binds ? placeholders by position, not by name, so @ID is only a label. The order
        ' of AddWithValue calls must follow the order of ? marks in the SQL.
        myAdapter7.SelectCommand.Parameters.AddWithValue("@ID", If(username, ""))
        myDataSet7 = New DataSet()
        myAdapter7.Fill(myDataSet7, "PP1_Data")
        ' Server.Transfer ends the current response after the target page runs. The Rows(0) reads
        ' below are therefore reached only when at least one row exists.
        If myDataSet7.Tables("PP1_Data").Rows.Count = 0 Then
            Server.Transfer("Default2.aspx")
        End If
        ' If several rows share the ID, only the first is used. Each field goes through ToString,
        ' so a DBNull value shows as an empty label instead of throwing.
        Label1.Text = "โรงเรียน" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f1").ToString() & "  " & myDataSet7.Tables("PP1_Data").Rows(0).Item("f7").ToString()
        ' StudID and SchlName are kept in session so later requests in the same session can read
        ' them.
        Session("StudID") = username
        Session("SchlName") = Label1.Text
        Label2.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f0").ToString()
        lbl31.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f31").ToString()
        lbl32.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f32").ToString()
        lbl33.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f33").ToString()
        lbl34.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f34").ToString()
        lbl35.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f35").ToString()
        lbl36.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f36").ToString()
        ' Each pair of fields is joined into one label with a hyphen. For example f37 = 3.25 and
        ' f38 = 4.00 produce 3.25-4.00, and two empty fields show just -.
        lbl37_38.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f37").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f38").ToString()
        lbl39_40.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f39").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f40").ToString()
        lbl41_42.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f41").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f42").ToString()
        lbl51_52.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f51").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f52").ToString()
        lbl53_54.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f53").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f54").ToString()
        lbl55_56.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f55").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f56").ToString()
        lbl57_58.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f57").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f58").ToString()
        lbl59_60.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f59").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f60").ToString()
        lbl61_62.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f61").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f62").ToString()
        lbl63_64.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f63").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f64").ToString()
        lbl65_66.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f65").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f66").ToString()
        lbl67_68.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f67").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f68").ToString()
        lbl69_70.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f69").ToString() & "-" & myDataSet7.Tables("PP1_Data").Rows(0).Item("f70").ToString()

        lbl82.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f82").ToString()
        lbl84.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f84").ToString()
        lbl85.Text = myDataSet7.Tables("PP1_Data").Rows(0).Item("f85").ToString()

        ' f81 and f83 are inserted as stored, without number formatting, between fixed Thai text
        ' that presents each value as a percentage.
        lbl81.Text = "ร้อยละ " & myDataSet7.Tables("PP1_Data").Rows(0).Item("f81").ToString() & " ของผลการเรียนเฉลี่ยตลอดหลักสูตร"
        lbl83.Text = "ร้อยละ " & myDataSet7.Tables("PP1_Data").Rows(0).Item("f83").ToString() & " ของผลการทดสอบทางการศึกษาระดับชาติขั้นพื้นฐาน"


        myDataSet7 = Nothing
        ' Fill opens a closed connection and closes it again itself, so this connection was never
        ' left open. Close and the Nothing assignment only drop the references.
        myConnectionTelroren.Close()
        myConnectionTelroren = Nothing

        'Select Student for Header detail.
        myConnection7 = New OleDbConnection(cnstr4)
        Dim sName As String
        Dim sNameNew As String
        Dim zmaxch As Integer
        Dim Mylen As Integer
        Dim zi As Char
        Dim zstr As String
        Dim MyDim(,) As String
        Dim zcntr As Integer
        Dim zrow As Integer
        Dim zcol As Integer
        Dim zAmax As Integer
        Dim zBmax As Integer
        Dim zpos As Integer
        Dim zileft As Integer

        Dim sel3 As String
        ' The row is found by matching ID to the session user ID and BIRTHDAY to the session
        ' password. The two parameters below must be added in that same order.
        sel3 = "SELECT [ID], [NAMEX] , [xYearth], [xROOM],[xORDINAL],[xUnitA],[xUnitB],[xPassA],[xPassB],[xUnit],[xPass],[xGPA],[xTimes],[GPA_T1],[GPA_T2],[GPA_T3],[GPA_T4],[GPA_T5],[GPA_T6],[LRank],[CRank] FROM [student] where [id] = ? and BIRTHDAY = ?"

        myAdapter7 = New OleDbDataAdapter(sel3, myConnection7)
        myAdapter7.SelectCommand.Parameters.AddWithValue("@id", If(username, ""))
        myAdapter7.SelectCommand.Parameters.AddWithValue("@BIRTHDAY", If(password, ""))
        myDataSet = New DataSet
        myAdapter7.Fill(myDataSet, "student")

        Dim selRank As String = ""

        ' Exactly one match is required. Zero rows and several rows with the same ID and birthday
        ' both take the not-found branch.
        If myDataSet.Tables("student").Rows.Count() = 1 Then
            'Zigzag trip of NameX.
            sName = myDataSet.Tables("student").Rows(0).Item("NAMEX").ToString()
            sNameNew = ""
            zmaxch = 9
            ' Only names longer than the local zmaxch of 9 are rearranged; shorter names are shown
            ' unchanged. The same value also sets the column range used below.
            If sName.Length <= zmaxch Then
                sNameNew = sName
            Else
                Dim szigzag As String
                Dim istr2 As String
                ' This block is the same permutation as showmyname, with zmaxch = 9. A change to
                ' one must be mirrored in the other, or names and subject titles will be
                ' rearranged by different rules.
                szigzag = sName
                istr2 = ""
                Mylen = szigzag.Length
                zi = ""
                zstr = ""
                zrow = 0
                zcol = 0
                zpos = 0
                ' First pass: take characters from the last position backwards in steps of two
                ' (Mylen, Mylen-2, ...), then append the other positions in ascending order. For
                ' ABCDEFGHIJKL (12 characters) this gives LJHFDB followed by ACEGIK.
                For zrow = Mylen To 1 Step -2
                    zi = szigzag.Substring(zrow - 1, 1)
                    istr2 = istr2 & zi
                Next zrow
                zstr = ""
                zileft = Mylen - 1
                For zrow = zileft To 1 Step -2
                    zi = szigzag.Substring(zrow - 1, 1)
                    zstr = zi & zstr
                Next zrow
                istr2 = istr2 & zstr
                Mylen = sName.Length
                ' Count ASC 
                zcntr = 0
                ' The column count comes from the text itself: the sum of its Asc codes Mod
                ' zmaxch, plus zmaxch. With a non-negative sum it lies between 9 and 17 here. The
                ' row count is the length divided by the columns, rounded up. For ABCDEFGHIJKL the
                ' codes sum to 846, 846 Mod 9 = 0, so there are 9 columns and 2 rows.
                For zrow = 1 To Mylen
                    zcntr = zcntr + Asc(sName.Substring(zrow - 1, 1))
                Next zrow
                ' Calculate Column (zBmax)
                zcol = (zcntr Mod zmaxch) + zmaxch
                ' Calculate Row (zAmax)
                zrow = 0
                If (Mylen Mod zcol) > 0 Then
                    zrow = Int(Mylen / zcol) + 1
                Else
                    zrow = Int(Mylen / zcol) + 0
                End If
                ' Both bounds get one spare index because the loops count from 1. Every used cell
                ' is first set to # as an empty marker.
                Dim MyDim2(zrow + 1, zcol + 1) As String
                MyDim = MyDim2
                For zAmax = 1 To zrow
                    For zBmax = 1 To zcol
                        MyDim(zAmax, zBmax) = "#"
                    Next zBmax
                Next zAmax
                ' Place text into column by column order.
                zcntr = 0
                ' Second pass: walk the grid column by column and put the next first-pass
                ' character into each cell whose row-major position zpos is within the text
                ' length. Cells beyond the length keep #, and these are exactly the tail of the
                ' last row.
                For zBmax = 1 To zcol
                    For zAmax = 1 To zrow
                        zpos = ((zAmax - 1) * zcol) + 1 + (zBmax - 1)
                        If zpos <= Mylen Then
                            zcntr = zcntr + 1
                            MyDim(zAmax, zBmax) = istr2.Substring(zcntr - 1, 1)
                        End If
                    Next zAmax
                Next zBmax
                ' Place text into row by row order.
                istr2 = ""
                ' Third pass: read row by row, stopping each row at its first #. In the
                ' 12-character example the rows are L H D A C E G I K and J F B #, so the name
                ' becomes LHDACEGIKJFB.
                For zAmax = 1 To zrow
                    For zBmax = 1 To zcol
                        If MyDim(zAmax, zBmax) = "#" Then
                            Exit For
                        End If
                        istr2 = istr2 & MyDim(zAmax, zBmax)
                    Next zBmax
                Next zAmax
                ' Any Chr(251) character left in the rearranged name is shown as a space.
                sNameNew = istr2.Replace(Chr(251), " ")
            End If
            ' The bracketed number is the stored xTimes plus one, the same value the counter
            ' UPDATE writes back. The header therefore shows the count including this view.
            Label3.Text = "หมายเลขประจำตัว " & myDataSet.Tables("student").Rows(0).Item("ID").ToString() & "  ชื่อ-สกุล " & sNameNew & "  ชั้นมัธยมศึกษาปีที่ " & myDataSet.Tables("student").Rows(0).Item("xYearth").ToString() & "/" & myDataSet.Tables("student").Rows(0).Item("xROOM").ToString() & " [@" & (myDataSet.Tables("student").Rows(0).Item("xTimes") + 1).ToString() & "]"
            Session("PrintSName") = "หมายเลขประจำตัว " & myDataSet.Tables("student").Rows(0).Item("ID").ToString() & "  ชื่อ-สกุล " & sNameNew & "  ชั้นมัธยมศึกษาปีที่ " & myDataSet.Tables("student").Rows(0).Item("xYearth").ToString() & "/" & myDataSet.Tables("student").Rows(0).Item("xROOM").ToString()
            Session("PrintSNameX") = sNameNew
            Session("PrintSNameF") = sNameNew & "  ชั้นมัธยมศึกษาปีที่ " & myDataSet.Tables("student").Rows(0).Item("xYearth").ToString() & "/" & myDataSet.Tables("student").Rows(0).Item("xROOM").ToString()
            ' Only the new count is concatenated into the SQL text; the ID stays a ? parameter,
            ' bound when the command runs further down. The statement is only stored in selCount
            ' at this point.
            sel3 = "update [student] set xTimes = " & (myDataSet.Tables("student").Rows(0).Item("xTimes") + 1).ToString() & " where [id] = ?"
            selCount = sel3
            ' The report buttons appear only when Config.txt has PRINT=1 on its second line.
            Report1.Visible = isprint
            Report2.Visible = isprint
            ' GPA6Term is later queried with Mo bound to the student's xYearth, and its first row
            ' supplies the second chart series and the choice of how many terms to plot.
            selRank = "SELECT * FROM [GPA6Term] where Mo = ?"
        Else
            myDataSet = Nothing
            myConnection7.Close()
            myConnection7 = Nothing
            Label3.Text = "* ไม่พบข้อมูลนักเรียนหมายเลขประจำตัว [" & username & "] *"
            ' The connection and data set are released before the transfer because Server.Transfer
            ' ends the response. Nothing after this point runs for that request.
            Server.Transfer("Default2.aspx")
        End If

        'Select header detail.
        myConnection2 = New OleDbConnection(cnstr4)
        Dim sel5 As String
        ' The status column name is built from the year: for xYearth 3 the query reads RecStatus3
        ' and aliases it to RecStatus. TOP 1 reads a single row, and Rows(0) below assumes
        ' Telroren_Sollavia is not empty.
        sel5 = "SELECT top 1 [Created], [xEDBE] , [xTerm], RecStatus" & myDataSet.Tables("student").Rows(0).Item("xYearth").ToString() & " as RecStatus FROM [Telroren_Sollavia]"
        myAdapter3 = New OleDbDataAdapter(sel5, myConnection2)
        myDataSet3 = New DataSet
        myAdapter3.Fill(myDataSet3, "telroren")
        ' The xEDBE value of that row is appended in brackets to the school line that was set from
        ' f0.
        Label2.Text = Label2.Text & "  [ปีการศึกษา " & myDataSet3.Tables("telroren").Rows(0).Item("xEDBE").ToString() & "]"
        ' This update has no WHERE clause, so every row of Telroren_Sollavia receives the first
        ' row's value plus one.
        selRecStatus = "update [Telroren_Sollavia] set RecStatus" & myDataSet.Tables("student").Rows(0).Item("xYearth").ToString() & " = " & (myDataSet3.Tables("telroren").Rows(0).Item("RecStatus") + 1).ToString()
        ' Like selCount, the RecStatus update text is only stored now and runs after the grids are
        ' bound.
        myDataSet3 = Nothing
        myConnection2.Close()
        myConnection2 = Nothing
        ' Each PP1_Body row holds three side-by-side subject slots in its A, B and C columns. The
        ' three queries read the same rows for the same ID in pCounter order, so row N of each
        ' grid comes from the same stored row.
        sel = "SELECT A1 as [รหัส],A2 as [รายวิชา],A3 as [หน่วยกิต],A4 as [ผลการเรียน]  from PP1_Body where (ID = ?) order by pCounter"
        myConnection = New OleDbConnection(cnstr4)
        myAdapter = New OleDbDataAdapter(sel, myConnection)
        myAdapter.SelectCommand.Parameters.AddWithValue("@ID", If(username, ""))
        myDataSet2 = New DataSet
        myAdapter.Fill(myDataSet2, "PP1_Body")

        Dim row As DataRow
        ' Subject titles are rearranged with showmyname before binding, using width 7 here.
        ' SetField targets the aliased column name, so the alias in the SQL and the name used here
        ' must match.
        For Each row In myDataSet2.Tables(0).Rows
            row.SetField("รายวิชา", showmyname(row("รายวิชา").ToString().Trim(), 7))
        Next
        GridView1.DataSource = myDataSet2.Tables(0)
        GridView1.DataBind()
        GridView1.Visible = True
        myDataSet2 = Nothing
        myConnection.Close()
        sel2 = "SELECT B1 as [รหัส],B2 as [รายวิชา],B3 as [หน่วยกิต],B4 as [ผลการเรียน]  from PP1_Body where (ID = ?) order by pCounter"
        myConnection3 = New OleDbConnection(cnstr4)
        myAdapter6 = New OleDbDataAdapter(sel2, myConnection3)
        myAdapter6.SelectCommand.Parameters.AddWithValue("@ID", If(username, ""))
        myDataSet6 = New DataSet
        myAdapter6.Fill(myDataSet6, "PP1_Body")

        Dim row6 As DataRow
        For Each row6 In myDataSet6.Tables(0).Rows
            ' Width 6 makes showmyname use between 6 and 11 columns for titles longer than six
            ' characters.
            row6.SetField("รายวิชา", showmyname(row6("รายวิชา").ToString().Trim(), 6))
        Next
        GridView2.DataSource = myDataSet6.Tables(0)
        GridView2.DataBind()
        GridView2.Visible = True
        myDataSet6 = Nothing
        myConnection3.Close()
        Dim sel8 As String

        sel8 = "SELECT C1 as [รหัส],C2 as [รายวิชา],C3 as [หน่วยกิต],C4 as [ผลการเรียน]  from PP1_Body where (ID = ?) order by pCounter"
        Dim myConnection8 As OleDbConnection
        Dim myAdapter8 As OleDbDataAdapter
        Dim myDataSet8 As DataSet
        myConnection8 = New OleDbConnection(cnstr4)
        myAdapter8 = New OleDbDataAdapter(sel8, myConnection8)
        myAdapter8.SelectCommand.Parameters.AddWithValue("@ID", If(username, ""))
        myDataSet8 = New DataSet
        myAdapter8.Fill(myDataSet8, "PP1_Body")

        Dim row8 As DataRow
        For Each row8 In myDataSet8.Tables(0).Rows
            ' Width 8 makes showmyname use between 8 and 15 columns for titles longer than eight
            ' characters.
            row8.SetField("รายวิชา", showmyname(row8("รายวิชา").ToString().Trim(), 8))
        Next
        GridView3.DataSource = myDataSet8.Tables(0)
        GridView3.DataBind()
        GridView3.Visible = True
        myDataSet8 = Nothing
        myConnection8.Close()
        ' Runs the per-year RecStatus update built earlier. It has no parameters, because the year
        ' and the new value are already part of its text.
        Dim m_Connection4 As New OleDbConnection(cnstr4)
        Dim m_Command4 As OleDbCommand
        m_Connection4.Open()
        m_Command4 = New OleDbCommand(selRecStatus, m_Connection4)
        ' then I execute my command
        Try
            m_Command4.ExecuteNonQuery()
        Catch ex4 As Exception
            ' A failure replaces the student header in Label3 with the error message instead of
            ' stopping the page.
            Label3.Text = ex4.Message
        End Try
        m_Connection4.Close()
        Dim m_Connection8 As New OleDbConnection(cnstr4)
        Dim m_Command8 As OleDbCommand
        m_Connection8.Open()
        ' Runs the xTimes update. Its single ? is bound to the session user ID, which is the ID of
        ' the student row loaded above.
        m_Command8 = New OleDbCommand(selCount, m_Connection8)
        m_Command8.Parameters.AddWithValue("@id", If(username, ""))
        ' then I execute my command
        Try
            m_Command8.ExecuteNonQuery()
        Catch ex8 As Exception
            Label3.Text = ex8.Message
        End Try
        m_Connection8.Close()

        myConnection4 = New OleDbConnection(cnstr4)
        myAdapter5 = New OleDbDataAdapter(selRank, myConnection4)
        ' Mo is bound to xYearth as text. Rows(0) below assumes GPA6Term has a row for that value.
        myAdapter5.SelectCommand.Parameters.AddWithValue("@Mo", myDataSet.Tables("student").Rows(0).Item("xYearth").ToString())
        myDataSet4 = New DataSet
        myAdapter5.Fill(myDataSet4, "GPA6Term")

        ' Picks how many terms to plot by finding the highest term whose GPA6Term value exceeds
        ' 0.5, checking term 6 down to term 2. For example, GPA_T6 = 0 and GPA_T5 = 2.75 plot five
        ' points per series. If none of terms 2 to 6 exceeds 0.5, the Else branch plots term 1
        ' alone, whatever its value.
        If myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T6") > 0.5 Then
            Dim xData() As String = {"เทอม1", "เทอม2", "เทอม3", "เทอม4", "เทอม5", "เทอม6"}
            Dim yData1() As Double = {0, 0, 0, 0, 0, 0}
            Dim yData2() As Double = {0, 0, 0, 0, 0, 0}
            ' Format with #.00 rounds each GPA to two decimals as text, which is converted back to
            ' Double on assignment; 3.456 becomes 3.46. The table was filled as student, and
            ' Tables("Student") still finds it because DataSet name lookup falls back to a
            ' case-insensitive match.
            yData1(0) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T1"), "#.00")
            yData1(1) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T2"), "#.00")
            yData1(2) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T3"), "#.00")
            yData1(3) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T4"), "#.00")
            yData1(4) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T5"), "#.00")
            yData1(5) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T6"), "#.00")
            yData2(0) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T1"), "#.00")
            yData2(1) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T2"), "#.00")
            yData2(2) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T3"), "#.00")
            yData2(3) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T4"), "#.00")
            yData2(4) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T5"), "#.00")
            yData2(5) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T6"), "#.00")
            Chart1.Series("Series1").Points.DataBindXY(xData, yData1)
            Chart1.Series("Series2").Points.DataBindXY(xData, yData2)
        ElseIf myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T5") > 0.5 Then
            Dim xData() As String = {"เทอม1", "เทอม2", "เทอม3", "เทอม4", "เทอม5"}
            Dim yData1() As Double = {0, 0, 0, 0, 0}
            Dim yData2() As Double = {0, 0, 0, 0, 0}
            yData1(0) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T1"), "#.00")
            yData1(1) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T2"), "#.00")
            yData1(2) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T3"), "#.00")
            yData1(3) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T4"), "#.00")
            yData1(4) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T5"), "#.00")
            yData2(0) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T1"), "#.00")
            yData2(1) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T2"), "#.00")
            yData2(2) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T3"), "#.00")
            yData2(3) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T4"), "#.00")
            yData2(4) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T5"), "#.00")
            Chart1.Series("Series1").Points.DataBindXY(xData, yData1)
            Chart1.Series("Series2").Points.DataBindXY(xData, yData2)
        ElseIf myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T4") > 0.5 Then
            Dim xData() As String = {"เทอม1", "เทอม2", "เทอม3", "เทอม4"}
            Dim yData1() As Double = {0, 0, 0, 0}
            Dim yData2() As Double = {0, 0, 0, 0}
            yData1(0) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T1"), "#.00")
            yData1(1) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T2"), "#.00")
            yData1(2) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T3"), "#.00")
            yData1(3) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T4"), "#.00")
            yData2(0) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T1"), "#.00")
            yData2(1) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T2"), "#.00")
            yData2(2) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T3"), "#.00")
            yData2(3) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T4"), "#.00")
            Chart1.Series("Series1").Points.DataBindXY(xData, yData1)
            Chart1.Series("Series2").Points.DataBindXY(xData, yData2)
        ElseIf myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T3") > 0.5 Then
            Dim xData() As String = {"เทอม1", "เทอม2", "เทอม3"}
            Dim yData1() As Double = {0, 0, 0}
            Dim yData2() As Double = {0, 0, 0}
            yData1(0) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T1"), "#.00")
            yData1(1) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T2"), "#.00")
            yData1(2) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T3"), "#.00")
            yData2(0) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T1"), "#.00")
            yData2(1) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T2"), "#.00")
            yData2(2) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T3"), "#.00")
            Chart1.Series("Series1").Points.DataBindXY(xData, yData1)
            Chart1.Series("Series2").Points.DataBindXY(xData, yData2)
        ElseIf myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T2") > 0.5 Then
            Dim xData() As String = {"เทอม1", "เทอม2"}
            Dim yData1() As Double = {0, 0}
            Dim yData2() As Double = {0, 0}
            yData1(0) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T1"), "#.00")
            yData1(1) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T2"), "#.00")
            yData2(0) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T1"), "#.00")
            yData2(1) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T2"), "#.00")
            Chart1.Series("Series1").Points.DataBindXY(xData, yData1)
            Chart1.Series("Series2").Points.DataBindXY(xData, yData2)
        Else
            Dim xData() As String = {"เทอม1"}
            Dim yData1() As Double = {0}
            Dim yData2() As Double = {0}
            yData1(0) = Format(myDataSet.Tables("Student").Rows(0).Item("GPA_T1"), "#.00")
            yData2(0) = Format(myDataSet4.Tables("GPA6Term").Rows(0).Item("GPA_T1"), "#.00")
            Chart1.Series("Series1").Points.DataBindXY(xData, yData1)
            Chart1.Series("Series2").Points.DataBindXY(xData, yData2)
        End If

        ' Series1 (the student row) is drawn as straight segments and Series2 (the GPA6Term row)
        ' as a smoothed spline. The indexer requires series named Series1 and Series2 on Chart1.
        Chart1.Series("Series1").ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Line
        Chart1.Series("Series2").ChartType = System.Web.UI.DataVisualization.Charting.SeriesChartType.Spline
        Chart1.Series("Series1").LegendText = "นักเรียน"
        Chart1.Series("Series2").LegendText = "ระดับชั้น"
        ' myConnection7 and myConnection4 were only used through Fill, which closes them itself,
        ' so these calls only release the references.
        myDataSet = Nothing
        myConnection7.Close()
        myConnection7 = Nothing
        myDataSet4 = Nothing
        myConnection4.Close()
        myConnection4 = Nothing

    End Sub

    ''' <summary>
    ''' Colours a data row red when its fourth column (index 3, the result column) is 0, ร, มผ or
    ''' empty. The RowType test comes first with AndAlso, so header and footer rows, whose DataItem
    ''' is Nothing, never reach rowv(3).
    ''' </summary>
    Protected Sub GridView1_RowDataBound(ByVal sender As Object, _
  ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        Dim rowv As DataRowView = e.Row.DataItem
        With e.Row
            If e.Row.RowType = DataControlRowType.DataRow AndAlso _
  (rowv(3).ToString.ToLower = "0" Or rowv(3).ToString.ToLower = "ร" Or rowv(3).ToString.ToLower = "มผ" Or rowv(3).ToString.ToLower = "") Then
                .ForeColor = System.Drawing.Color.Red
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same rule as GridView1_RowDataBound, applied to the grid built from the B columns.
    ''' </summary>
    Protected Sub GridView2_RowDataBound(ByVal sender As Object, _
  ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView2.RowDataBound
        Dim rowv As DataRowView = e.Row.DataItem
        With e.Row
            If e.Row.RowType = DataControlRowType.DataRow AndAlso _
  (rowv(3).ToString.ToLower = "0" Or rowv(3).ToString.ToLower = "ร" Or rowv(3).ToString.ToLower = "มผ" Or rowv(3).ToString.ToLower = "") Then
                .ForeColor = System.Drawing.Color.Red
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same rule for the grid built from the C columns. The three handlers must be changed together
    ''' to keep the colouring consistent.
    ''' </summary>
    Protected Sub GridView3_RowDataBound(ByVal sender As Object, _
  ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView3.RowDataBound
        Dim rowv As DataRowView = e.Row.DataItem
        With e.Row
            If e.Row.RowType = DataControlRowType.DataRow AndAlso _
  (rowv(3).ToString.ToLower = "0" Or rowv(3).ToString.ToLower = "ร" Or rowv(3).ToString.ToLower = "มผ" Or rowv(3).ToString.ToLower = "") Then
                .ForeColor = System.Drawing.Color.Red
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns one star per decimal digit for 0 to 999 and stops at four stars from 1000 up. For
    ''' example, 7 gives *, 42 gives ** and 12345 gives ****; negative inputs fall into the first
    ''' branch and give a single star.
    ''' </summary>
    Public Function digitstar(ByVal n2 As Integer) As String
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

    ''' <summary>
    ''' Page_Load has already run for this postback when the click is handled. The session values it
    ''' sets are therefore up to date when the request moves to the PDF page.
    ''' </summary>
    Protected Sub Report1_Click(sender As Object, e As EventArgs) Handles Report1.Click
        Server.Transfer("PrintPP1Pdf.aspx")
    End Sub
    Private Function showmyname(ztxt As String, zmaxch As Integer) As String
        Dim zsNameNew As String
        zsNameNew = ""
        ' Text no longer than zmaxch, the empty string included, is returned as is. ztxt must not
        ' be Nothing, since its Length is read directly.
        If ztxt.Length <= zmaxch Then
            zsNameNew = ztxt
        Else
            Dim zigzag As String
            Dim zstr As String
            Dim zstr2 As String
            Dim zmatch As Integer
            Dim zcol As Integer
            Dim zrow As Integer
            Dim zcntr As Integer
            Dim zi As Char
            Dim MyDim(,) As String
            Dim zAmax As Integer
            Dim zBmax As Integer
            Dim zpos As Integer
            Dim zileft As Integer
            zigzag = ztxt
            zstr2 = ""
            zmatch = zigzag.Length
            zi = ""
            zstr = ""
            zrow = 0
            zcol = 0
            zpos = 0
            ' With length n this takes positions n, n-2, ... and then the other positions n-1,
            ' n-3, ... in ascending order, so every character is used exactly once.
            For zrow = zmatch To 1 Step -2
                zi = zigzag.Substring(zrow - 1, 1)
                zstr2 = zstr2 & zi
            Next zrow
            zstr = ""
            zileft = zmatch - 1
            For zrow = zileft To 1 Step -2
                zi = zigzag.Substring(zrow - 1, 1)
                zstr = zi & zstr
            Next zrow
            zstr2 = zstr2 & zstr
            zmatch = ztxt.Length
            ' Count ASC 
            zcntr = 0
            ' The sum of the Asc codes decides the column count below. The same text therefore
            ' always produces the same grid layout.
            For zrow = 1 To zmatch
                zcntr = zcntr + Asc(ztxt.Substring(zrow - 1, 1))
            Next zrow
            ' Calculate Column (zBmax)
            zcol = (zcntr Mod zmaxch) + zmaxch
            ' Calculate Row (zAmax)
            zrow = 0
            ' Rows are the length divided by the column count, rounded up. zmatch Mod zcol decides
            ' whether a partial last row is needed.
            If (zmatch Mod zcol) > 0 Then
                zrow = Int(zmatch / zcol) + 1
            Else
                zrow = Int(zmatch / zcol) + 0
            End If
            ' Index 0 and the spare top index are never used. Cells 1..zrow by 1..zcol start as #
            ' so the read-back can tell filled cells from empty ones.
            Dim MyDim2(zrow + 1, zcol + 1) As String
            MyDim = MyDim2
            For zAmax = 1 To zrow
                For zBmax = 1 To zcol
                    MyDim(zAmax, zBmax) = "#"
                Next zBmax
            Next zAmax
            ' Place text into column by column order.
            zcntr = 0
            For zBmax = 1 To zcol
                For zAmax = 1 To zrow
                    ' zpos is the cell's position in row-major order. Only positions up to the
                    ' text length receive characters, taken in column-major order, so the unfilled
                    ' cells are exactly the end of the last row.
                    zpos = ((zAmax - 1) * zcol) + 1 + (zBmax - 1)
                    If zpos <= zmatch Then
                        zcntr = zcntr + 1
                        MyDim(zAmax, zBmax) = zstr2.Substring(zcntr - 1, 1)
                    End If
                Next zAmax
            Next zBmax
            ' Place text into row by row order.
            zstr2 = ""
            For zAmax = 1 To zrow
                For zBmax = 1 To zcol
                    ' Reading stops at the first # in a row. Empty cells occur only at the end of
                    ' the last row, so every placed character is read back once.
                    If MyDim(zAmax, zBmax) = "#" Then
                        Exit For
                    End If
                    zstr2 = zstr2 & MyDim(zAmax, zBmax)
                Next zBmax
            Next zAmax
            ' Any Chr(251) in the rearranged text is replaced with a space before returning, as
            ' Page_Load does for the student name.
            zsNameNew = zstr2.Replace(Chr(251), " ")
        End If
        Return zsNameNew
    End Function
    ''' <summary>
    ''' Builds the ACE OLE DB connection string from SchoolLicense.txt. Both the database file name
    ''' and its password come from fixed lines and character positions of that file, so the file's
    ''' line layout must stay as read here.
    ''' </summary>
    Function MyNameTelroren() As String
        Dim MyDB As String
        Dim MyNum As String
        Dim MyProv As String
        Dim MyCmp0 As String
        Dim MyCmp1 As String
        Dim MyCmp2 As String
        Dim MyCmp3 As String
        Dim MyOffice As String
        Dim MySeja As String
        Dim MyConfig As String
        Dim newfile As FileStream
        Dim streamReader As StreamReader
        Dim myCmp00 As String
        Dim myCmp11 As String
        Dim myCmp22 As String
        Dim myStr As String
        Dim Myname As String
        Dim Myschl As String
        Dim myProvName As String
        Dim Myamp As String = "None"
        Dim mypath As String
        Dim MyDB00 As String
        Dim isLicense As Boolean
        Dim MyConx As String
        MyDB = ""
        MyNum = ""
        MyProv = ""
        MyCmp0 = ""
        MyCmp1 = ""
        MyCmp2 = ""
        MyCmp3 = ""
        mypath = Server.MapPath("~/SchoolLicense.txt")
        MyConfig = ""
        Myname = "None"
        Myschl = "None"
        myProvName = "None"
        isLicense = True
        newfile = New FileStream(mypath, FileMode.Open, FileAccess.Read)
        streamReader = New StreamReader(newfile)
        myCmp00 = ""
        myCmp11 = ""
        myCmp22 = ""
        myStr = streamReader.ReadLine()
        myStr = streamReader.ReadLine()
        myStr = streamReader.ReadLine()
        myStr = streamReader.ReadLine()
        ' As with Config.txt, an empty line compares equal to Nothing and counts as missing. A
        ' missing line sets isLicense to False, but the method carries on with the default values.
        If myStr = Nothing Then
            isLicense = False
        Else
            myCmp00 = myStr.Trim()
        End If
        myStr = streamReader.ReadLine()
        If myStr = Nothing Then
            isLicense = False
        Else
            Myamp = myStr.Trim()
        End If
        myStr = streamReader.ReadLine()
        If myStr = Nothing Then
            isLicense = False
        Else
            Myname = myStr.Trim()
            myCmp11 = myStr.Trim()
        End If
        myStr = streamReader.ReadLine()
        myStr = streamReader.ReadLine()
        If myStr = Nothing Then
            isLicense = False
        Else
            myProvName = myStr.Trim()
            myCmp22 = myStr.Trim()
        End If
        streamReader.Close()
        newfile.Close()
        MyDB00 = myProvName
        MyConfig = "~/transcriptsweb" & MyDB00.Substring(2, 2) & ".accdb"
        MyDB = Server.MapPath(MyConfig)
        MyCmp0 = myCmp00.Substring(2, 1)
        MyCmp1 = myCmp11.Substring(3, 1)
        MyCmp2 = myCmp22.Substring(2, 2)
        MyCmp3 = LTrim(Str(Asc(Left(myCmp00, 1)) + Asc(Left(myCmp11, 1)) + Asc(Right(myCmp11, 1)) + Asc(Right(myCmp00, 1))))
        MyNum = Left(myCmp22, 2)
        MyOffice = myCmp00.Substring(1, 1)
        MySeja = myCmp11.Substring(4, 1)
        MyProv = MyCmp0 & MyCmp1 & MyCmp2 & MyCmp3 & MyNum & MyOffice & MySeja
        ' Persist Security Info=False keeps the password out of the ConnectionString property once
        ' a connection has been opened.
        MyConx = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyDB & ";Jet OLEDB:Database Password=" & MyProv & ";Persist Security Info=False"
        Return MyConx
    End Function

    ''' <summary>
    ''' Same flow as Report1_Click, but the request moves to the second PDF page. The button is
    ''' visible only when Config.txt has PRINT=1.
    ''' </summary>
    Protected Sub Report2_Click(sender As Object, e As EventArgs) Handles Report2.Click
        Server.Transfer("PrintPP1Pdf2.aspx")
    End Sub
End Class
