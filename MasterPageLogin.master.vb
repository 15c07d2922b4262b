Partial Public Class MasterPageLogin
    Inherits System.Web.UI.MasterPage

End Class
