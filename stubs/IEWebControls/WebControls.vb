' Stand-in for the old Microsoft IE WebControls (Microsoft.Web.UI.WebControls), which no registry
' serves: only the TreeView, TabStrip and MultiPage members the designer pages call.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Web.UI

Namespace Microsoft.Web.UI.WebControls

    Public Class TreeNode
        Private ReadOnly childNodes As New TreeNodeCollection(Me)

        Public Property ID As String
        ' The parent TreeNode, or the TreeView for a root node.
        Public Property Parent As Object
        Public Property Text As String

        Public ReadOnly Property Nodes As TreeNodeCollection
            Get
                Return childNodes
            End Get
        End Property

        Private ReadOnly Property Siblings As TreeNodeCollection
            Get
                If TypeOf Parent Is TreeNode Then Return CType(Parent, TreeNode).Nodes
                Return CType(Parent, TreeView).Nodes
            End Get
        End Property

        ' Dotted index: "0" is the first root node, "0.1" its second child.
        Public Function GetNodeIndex() As String
            Dim index As String = CStr(Siblings.IndexOf(Me))
            If TypeOf Parent Is TreeNode Then Return CType(Parent, TreeNode).GetNodeIndex() & "." & index
            Return index
        End Function

        Friend Function GetTreeView() As TreeView
            If TypeOf Parent Is TreeNode Then Return CType(Parent, TreeNode).GetTreeView()
            Return CType(Parent, TreeView)
        End Function

        ' A selection on this node or below it moves to the root.
        Public Sub Remove()
            Dim tree As TreeView = GetTreeView()
            Dim index As String = GetNodeIndex()
            Siblings.Remove(Me)
            If tree.SelectedNodeIndex = index OrElse tree.SelectedNodeIndex.StartsWith(index & ".") Then
                tree.SelectedNodeIndex = "0"
            End If
        End Sub
    End Class

    Public Class TreeNodeCollection
        Inherits Collection(Of TreeNode)

        Private ReadOnly owner As Object

        Public Sub New(ByVal owner As Object)
            Me.owner = owner
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TreeNode)
            item.Parent = owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class TreeViewSelectEventArgs
        Inherits EventArgs
    End Class

    ' Renders the nodes as links; a click posts the node's index in a hidden field, loaded before
    ' Page_Load, and SelectedIndexChange is raised after Load.
    <ParseChildren(True, "Nodes")>
    Public Class TreeView
        Inherits Control
        Implements IPostBackDataHandler

        Private ReadOnly rootNodes As New TreeNodeCollection(Me)

        Public Event SelectedIndexChange(ByVal sender As Object, ByVal e As TreeViewSelectEventArgs)

        <PersistenceMode(PersistenceMode.InnerDefaultProperty)>
        Public ReadOnly Property Nodes As TreeNodeCollection
            Get
                Return rootNodes
            End Get
        End Property

        Public Property SelectedNodeIndex As String
            Get
                If ViewState("SelectedNodeIndex") Is Nothing Then Return "0"
                Return CStr(ViewState("SelectedNodeIndex"))
            End Get
            Set(ByVal value As String)
                ViewState("SelectedNodeIndex") = value
            End Set
        End Property

        Public Function GetNodeFromIndex(ByVal index As String) As TreeNode
            Dim nodes As TreeNodeCollection = rootNodes
            Dim node As TreeNode = Nothing
            For Each part As String In index.Split("."c)
                node = nodes(CInt(part))
                nodes = node.Nodes
            Next
            Return node
        End Function

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            If posted Is Nothing OrElse posted = SelectedNodeIndex Then Return False
            SelectedNodeIndex = posted
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChange(Me, New TreeViewSelectEventArgs())
        End Sub

        ''' <summary>
        ''' Every node is always written out expanded, as a plain nested list, and each click
        ''' submits the first form on the page; the real TreeView draws nodes that can be expanded
        ''' and collapsed, and in browsers that support its client behaviors it does this without a
        ''' postback.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<input type=""hidden"" name=""{0}"" id=""{1}"" value=""{2}"" />", UniqueID, ClientID, SelectedNodeIndex)
            RenderNodes(writer, rootNodes)
        End Sub

        Private Sub RenderNodes(ByVal writer As HtmlTextWriter, ByVal nodes As TreeNodeCollection)
            If nodes.Count = 0 Then Return
            writer.Write("<ul>")
            For Each node As TreeNode In nodes
                Dim index As String = node.GetNodeIndex()
                writer.Write("<li><a href=""#"" data-index=""{0}"" onclick=""document.getElementById('{1}').value='{0}';document.forms[0].submit();return false;"">", index, ClientID)
                Dim text As String = System.Web.HttpUtility.HtmlEncode(node.Text)
                If index = SelectedNodeIndex Then text = "<b>" & text & "</b>"
                writer.Write(text & "</a>")
                RenderNodes(writer, node.Nodes)
                writer.Write("</li>")
            Next
            writer.Write("</ul>")
        End Sub
    End Class

    Public Class TabItem
        Public Property Text As String
        Public Property Enabled As Boolean = True
    End Class

    Public Class Tab
        Inherits TabItem
    End Class

    Public Class TabSeparator
        Inherits TabItem
    End Class

    ' Renders the enabled tabs as links that select them; shows the selected tab's PageView of the
    ' MultiPage named by TargetID. The selection and the enabled tabs are kept across postbacks.
    <ParseChildren(True, "Items")>
    Public Class TabStrip
        Inherits Control
        Implements IPostBackEventHandler

        Private ReadOnly tabItems As New Collection(Of TabItem)

        <PersistenceMode(PersistenceMode.InnerDefaultProperty)>
        Public ReadOnly Property Items As Collection(Of TabItem)
            Get
                Return tabItems
            End Get
        End Property

        Public Property TargetID As String

        ' Counts tabs only, not separators.
        Public Property SelectedIndex As Integer
            Get
                If ViewState("SelectedIndex") Is Nothing Then Return 0
                Return CInt(ViewState("SelectedIndex"))
            End Get
            Set(ByVal value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Private Function Tabs() As List(Of TabItem)
            Dim result As New List(Of TabItem)
            For Each item As TabItem In tabItems
                If TypeOf item Is Tab Then result.Add(item)
            Next
            Return result
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim state As Pair = CType(savedState, Pair)
            MyBase.LoadViewState(state.First)
            Dim enabled As Boolean() = CType(state.Second, Boolean())
            For i As Integer = 0 To Math.Min(enabled.Length, tabItems.Count) - 1
                tabItems(i).Enabled = enabled(i)
            Next
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Dim enabled As New List(Of Boolean)
            For Each item As TabItem In tabItems
                enabled.Add(item.Enabled)
            Next
            Return New Pair(MyBase.SaveViewState(), enabled.ToArray())
        End Function

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim index As Integer = CInt(eventArgument)
            If Tabs()(index).Enabled Then SelectedIndex = index
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim target As MultiPage = CType(NamingContainer.FindControl(TargetID), MultiPage)
            If target IsNot Nothing Then target.SelectedIndex = SelectedIndex
        End Sub

        ''' <summary>
        ''' Changing tabs here always takes a postback, through the tab links; the real TabStrip,
        ''' linked to its MultiPage by TargetID, can switch the shown page on the client.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim all As List(Of TabItem) = Tabs()
            writer.Write("<div id=""{0}"">", ClientID)
            For i As Integer = 0 To all.Count - 1
                Dim text As String = System.Web.HttpUtility.HtmlEncode(all(i).Text)
                If i = SelectedIndex Then
                    writer.Write("[<b>{0}</b>] ", text)
                ElseIf all(i).Enabled Then
                    writer.Write("[<a href=""{0}"">{1}</a>] ", Page.ClientScript.GetPostBackClientHyperlink(Me, CStr(i)), text)
                Else
                    writer.Write("[{0}] ", text)
                End If
            Next
            writer.Write("</div>")
        End Sub
    End Class

    Public Class PageView
        Inherits Control
    End Class

    ' Holds the PageViews and renders only the selected one; the others stay Visible.
    Public Class MultiPage
        Inherits Control

        Public Property SelectedIndex As Integer

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim index As Integer = 0
            For Each child As Control In Controls
                If TypeOf child Is PageView Then
                    If index = SelectedIndex Then child.RenderControl(writer)
                    index += 1
                End If
            Next
        End Sub
    End Class

End Namespace
