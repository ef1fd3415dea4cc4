Partial Public Class MasterPage1
    Inherits System.Web.UI.MasterPage

End Class
