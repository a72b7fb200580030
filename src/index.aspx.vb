''' <summary>
''' Page code-behind adding nothing to what System.Web.UI.Page provides.
''' </summary>
Public Class index
    Inherits System.Web.UI.Page

End Class
