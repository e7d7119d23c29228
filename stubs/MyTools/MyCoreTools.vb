' Stand-in for the maker's MyCoreTools and MySessionTools libraries, and for the larger
' system's sign-in: only the members that the pages call.
Imports MyWebTools

Namespace MyCoreTools
    Public Class MyBasePage
        Inherits System.Web.UI.Page

        Public Property CheckAuthentication As Boolean
        Public Property CheckSession As Boolean
        Public Property AddMetaNoCache As Boolean
        Public ReadOnly Property objParamBox As New ParamBox

        Protected Overrides Sub OnLoad(e As EventArgs)
            If AddMetaNoCache Then Response.Cache.SetCacheability(HttpCacheability.NoCache)
            If CheckSession AndAlso MySessionTools.SessionManager.Login_UserName = "" Then
                Response.Redirect(ConfigTool.GetAppSettingVal("LoginUrl") & "?ReturnUrl=" & Server.UrlEncode(Request.RawUrl))
            End If
            MyBase.OnLoad(e)
        End Sub
    End Class

    ''' <summary>The request's parameters; an absent one reads as "".</summary>
    Public Class ParamBox
        Default Public ReadOnly Property Item(name As String) As String
            Get
                Return HttpContext.Current.Request(name) & ""
            End Get
        End Property
    End Class

    ''' <summary>Plain sign-in: ?UserName=...&amp;ReturnUrl=... signs the user in and returns.</summary>
    Public Class SignInHandler
        Implements IHttpHandler, SessionState.IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim userName As String = context.Request("UserName") & ""
            If userName = "" Then
                context.Response.Write("<form>User name: <input name=""UserName"" /><input type=""hidden"" name=""ReturnUrl"" value=""" &
                    HttpUtility.HtmlAttributeEncode(context.Request("ReturnUrl")) & """ /><input type=""submit"" value=""Sign in"" /></form>")
            Else
                MySessionTools.SessionManager.Login_UserName = userName
                MySessionTools.SessionManager.Login_UserSysNo = Val(context.Request("UserSysNo"))
                context.Response.Redirect(context.Request("ReturnUrl"))
            End If
        End Sub
    End Class
End Namespace

Namespace MySessionTools
    Public Class SessionManager
        Public Shared Property Login_UserName As String
            Get
                Return HttpContext.Current.Session("Login_UserName") & ""
            End Get
            Set(value As String)
                HttpContext.Current.Session("Login_UserName") = value
            End Set
        End Property

        Public Shared Property Login_UserSysNo As Integer
            Get
                Return Val(HttpContext.Current.Session("Login_UserSysNo") & "")
            End Get
            Set(value As Integer)
                HttpContext.Current.Session("Login_UserSysNo") = value
            End Set
        End Property
    End Class
End Namespace
