Partial Public Class MasterPage4
    Inherits System.Web.UI.MasterPage

End Class
