Partial Public Class eroare
    Inherits System.Web.UI.Page
End Class
