Partial Public Class Default3
    Inherits System.Web.UI.Page

End Class
