' Stand-in for the commercial Telerik.Web.UI control suite, which no registry serves here.
' It holds only what add.aspx and its code-behind use: plain containers and a tab strip
' that links to every page view, with no client-side behaviour beyond RadAjaxManager.Alert.
Namespace Telerik.Web.UI

    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadScriptManager
        Inherits Control
    End Class

    Public Class RadAjaxManager
        Inherits Control

        ''' <summary>Shows the message in a browser alert once the page has loaded.</summary>
        Public Sub Alert(message As String)
            Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), "alert", "alert(" & HttpUtility.JavaScriptStringEncode(message, True) & ");", True)
        End Sub
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class RadMultiPage
        Inherits Panel
    End Class

    Public Class RadPageView
        Inherits Panel
    End Class

    Public Class RadTab
        Public Property Text As String
        Public Property PageViewID As String
    End Class

    <ParseChildren(True)>
    Public Class RadTabStrip
        Inherits WebControl

        Private ReadOnly _tabs As New List(Of RadTab)

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Tabs As List(Of RadTab)
            Get
                Return _tabs
            End Get
        End Property

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For Each item In _tabs
                Dim view = NamingContainer.FindControl(item.PageViewID)
                writer.Write("<a href=""#" & If(view Is Nothing, item.PageViewID, view.ClientID) & """>" & HttpUtility.HtmlEncode(item.Text) & "</a> ")
            Next
        End Sub
    End Class

End Namespace
