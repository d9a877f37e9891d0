' Stand-in for the UltimatePanel web control (Bellevia.WebControls), which can't be had: the live
' demo of the panel designer. Only the members the page calls.
Imports System.Data
Imports System.Web.UI

Namespace Bellevia.WebControls

    Public Class PanelClickEventArgs
        Inherits EventArgs

        Public ReadOnly PostBackValue As String

        Public Sub New(ByVal postBackValue As String)
            Me.PostBackValue = postBackValue
        End Sub
    End Class

    Public Class UltimatePanel
        Inherits Control
        Implements IPostBackEventHandler

        Public Property PanelSourceXml As String
        Public Property PanelCssText As String
        Public Property DataSource As Object

        ' Raised when an item that has a PostBackValue is clicked.
        Public Event Click As EventHandler

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent Click(Me, New PanelClickEventArgs(eventArgument))
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            DemoXml.Render(Me, writer, PanelSourceXml, PanelCssText)
        End Sub

        ' Builds PanelSourceXml from the tables UltimatePanel, UltimatePanelGroup, UltimatePanelItem.
        Public Overrides Sub DataBind()
            PanelSourceXml = DemoXml.BuildXml(CType(DataSource, DataSet), "UltimatePanel", "Panel", "http://schemas.bellevia.com/WebControls/UltimatePanel", "PanelID", True)
        End Sub
    End Class

End Namespace
