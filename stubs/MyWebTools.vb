' Stand-in for the maker's MyWebTools library: the page's base class and its control tools,
' with only the members that the page calls.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace MyWebTools

    ''' <summary>Base page: acts, once Init has run, on what the page set in Page_Init.</summary>
    Public Class MyBasePage
        Inherits Page

        Public Property CheckAuthentication As Boolean
        Public Property CheckSession As Boolean
        Public Property AddMetaNoCache As Boolean

        Protected Overrides Sub OnInitComplete(e As EventArgs)
            If CheckSession AndAlso MySessionTools.SessionManager.Default_Year = 0 Then
                Response.Clear()
                Response.Write("工作階段已逾時或尚未登入，請重新登入。")
                Response.End()
            End If
            If AddMetaNoCache Then
                Header.Controls.Add(New HtmlMeta With {.HttpEquiv = "Pragma", .Content = "no-cache"})
                Header.Controls.Add(New HtmlMeta With {.HttpEquiv = "Cache-Control", .Content = "no-cache"})
                Header.Controls.Add(New HtmlMeta With {.HttpEquiv = "Expires", .Content = "0"})
            End If
            MyBase.OnInitComplete(e)
        End Sub
    End Class

    Public Class GridViewTool
        ''' <summary>Binds the grid again with its header shown when it has no rows.</summary>
        Public Shared Sub EmptyGridShowHeader(grid As GridView)
            If grid.Rows.Count = 0 Then
                grid.ShowHeaderWhenEmpty = True
                grid.DataBind()
            End If
        End Sub
    End Class

    Public Class ObjCtrlTool
        ''' <summary>The value of the control with that ID in the container.</summary>
        Public Shared Function GetCtrlVal(container As Control, id As String) As Object
            Dim ctrl As Control = container.FindControl(id)
            If TypeOf ctrl Is CheckBox Then Return DirectCast(ctrl, CheckBox).Checked
            If TypeOf ctrl Is ITextControl Then Return DirectCast(ctrl, ITextControl).Text
            If TypeOf ctrl Is HtmlInputControl Then Return DirectCast(ctrl, HtmlInputControl).Value
            Return Nothing
        End Function
    End Class

End Namespace
