' Stand-in for the UltimateMenu web control (Karamasoft.WebControls), which can't be had: the live
' demo of the menu designer. Only the members the page calls.
Imports System.Data
Imports System.Web.UI

Namespace Karamasoft.WebControls

    Public Class MenuClickEventArgs
        Inherits EventArgs

        Public ReadOnly PostBackValue As String

        Public Sub New(ByVal postBackValue As String)
            Me.PostBackValue = postBackValue
        End Sub
    End Class

    Public Class UltimateMenu
        Inherits Control
        Implements IPostBackEventHandler

        Public Property MenuSourceXml As String
        Public Property MenuCssText As String
        Public Property DataSource As Object

        ' Raised when an item that has a PostBackValue is clicked.
        Public Event Click As EventHandler

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent Click(Me, New MenuClickEventArgs(eventArgument))
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            DemoXml.Render(Me, writer, MenuSourceXml, MenuCssText)
        End Sub

        ' Builds MenuSourceXml from the tables UltimateMenu, UltimateMenuGroup, UltimateMenuItem.
        Public Overrides Sub DataBind()
            MenuSourceXml = DemoXml.BuildXml(CType(DataSource, DataSet), "UltimateMenu", "Menu", "", "MenuID", False)
        End Sub
    End Class

End Namespace
