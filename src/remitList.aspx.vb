' Code-behind for a page whose empty Load handler adds nothing to the base Page.
Imports System.Web.UI

Public Class FrmRemitList
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
