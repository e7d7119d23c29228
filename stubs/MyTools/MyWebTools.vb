' Stand-in for the maker's MyWebTools library: only the members that the pages call.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace MyWebTools
    Public Class DDLTools
        ''' <summary>The index of the item whose value (or, with parByText, whose text) is parValue; -1 if none.</summary>
        Public Shared Function FindIndex(parItems As ListItemCollection, parValue As String, Optional parByText As Boolean = False) As Integer
            Return parItems.IndexOf(If(parByText, parItems.FindByText(parValue), parItems.FindByValue(parValue)))
        End Function
    End Class

    Public Class ConfigTool
        Public Shared Function GetAppSettingVal(parKey As String) As String
            Return Configuration.ConfigurationManager.AppSettings(parKey)
        End Function
    End Class

    Public Class WebMsgBox
        ''' <summary>Shows parMsg in an alert when the current page renders.</summary>
        Public Shared Sub Show(parMsg As String)
            Dim page As Page = HttpContext.Current.Handler
            page.ClientScript.RegisterStartupScript(GetType(WebMsgBox), parMsg, "alert(" & HttpUtility.JavaScriptStringEncode(parMsg, True) & ");", True)
        End Sub
    End Class

    Public Class ObjCtrlTool
        Public Shared Function GetCtrlVal(parPage As Page, parID As String) As String
            Return CType(parPage.FindControl(parID), ITextControl).Text
        End Function
    End Class
End Namespace
