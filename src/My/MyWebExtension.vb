' Provides the My.Computer, My.User, My.Log, My.Request and My.Response shortcuts for a web
' project, and is compiled only when _MyType is not "Empty". Computer, User and Log are held in
' ThreadSafeObjectProvider fields and fetched with GetInstance. Request and Response are looked up
' from HttpContext.Current on every access instead of being stored.
#If _MyType <> "Empty" Then

Namespace My
''' <summary>
''' HideModuleName lets callers write My.Request and similar names without naming the module.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleName()> _
Module MyWebExtension
    ''' <summary>
    ''' Each provider creates its object on demand when GetInstance is called.
    ''' </summary>
    Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.ServerComputer)
    Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.WebUser)
    Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.AspLog)
    ''' <summary>
    ''' Returns information about the host computer.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.ServerComputer
        Get
            Return s_Computer.GetInstance()
        End Get
    End Property
    ''' <summary>
    ''' Returns information for the current Web user.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.WebUser
        Get
            Return s_User.GetInstance()
        End Get
    End Property
    ''' <summary>
    ''' Returns Request object.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    <Global.System.ComponentModel.Design.HelpKeyword("My.Request")> _
    Friend ReadOnly Property Request() As Global.System.Web.HttpRequest
        <Global.System.Diagnostics.DebuggerHidden()> _
        Get
            ' HttpContext.Current is Nothing outside a request, such as on a background thread, so
            ' this returns Nothing there and callers must check for it.
            Dim CurrentContext As Global.System.Web.HttpContext = Global.System.Web.HttpContext.Current
            If CurrentContext IsNot Nothing Then
                Return CurrentContext.Request
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns Response object.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
     <Global.System.ComponentModel.Design.HelpKeyword("My.Response")> _
     Friend ReadOnly Property Response() As Global.System.Web.HttpResponse
        <Global.System.Diagnostics.DebuggerHidden()> _
        Get
            ' Same lookup as Request, and the same Nothing result when no request is active.
            Dim CurrentContext As Global.System.Web.HttpContext = Global.System.Web.HttpContext.Current
            If CurrentContext IsNot Nothing Then
                Return CurrentContext.Response
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns the Asp log object.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.AspLog
        Get
            Return s_Log.GetInstance()
        End Get
    End Property
End Module
End Namespace
#End If
