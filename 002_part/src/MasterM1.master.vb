' Displays the school name from session state in the master page's label on a page's first load.
Partial Public Class MasterM1
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            Dim vStudID As String = Session("StudID")
            ' A missing session entry yields Nothing, so the label shows no text.
            Dim strSchlName As String = Session("SchlName")
            lblSchool.Text = strSchlName
        End If

    End Sub
End Class
