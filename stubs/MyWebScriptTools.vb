' Stand-in for the maker's MyWebScriptTools library: script that the page sends to the browser.
Imports System.Web
Imports System.Web.UI

Namespace MyWebScriptTools

    Public Class WebMsgBox
        ''' <summary>Pops the message up in the browser when the page loads.</summary>
        Public Shared Sub Show(message As String)
            ScriptTool.Register("alert('" & HttpUtility.JavaScriptStringEncode(message) & "');")
        End Sub
    End Class

    Public Class ScriptTool
        ''' <summary>Runs the script, then closes the page's window with no message.</summary>
        Public Shared Sub CloseWebPageNoMsg(script As String)
            Register(script & "window.close();")
        End Sub

        Friend Shared Sub Register(script As String)
            Dim page As Page = DirectCast(HttpContext.Current.Handler, Page)
            page.ClientScript.RegisterStartupScript(GetType(ScriptTool), Guid.NewGuid.ToString, script, True)
        End Sub
    End Class

End Namespace
