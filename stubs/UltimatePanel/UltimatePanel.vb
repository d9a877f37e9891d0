' Stand-in for the UltimatePanel web control (Bellevia.WebControls), which can't be had: the live
' demo of the panel designer. Only the members the page calls.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Xml

Namespace Bellevia.WebControls

    Public Class PanelClickEventArgs
        Inherits EventArgs

        Public ReadOnly PostBackValue As String

        Public Sub New(ByVal postBackValue As String)
            Me.PostBackValue = postBackValue
        End Sub
    End Class

    ' Renders the group headers and their items, nested, by their captions, with the CSS text in a
    ' style block. An item with a PostBackValue posts back and raises Click.
    Public Class UltimatePanel
        Inherits Control
        Implements IPostBackEventHandler

        Public Property PanelSourceXml As String
        Public Property PanelCssText As String
        Public Property DataSource As Object

        Public Event Click As EventHandler

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent Click(Me, New PanelClickEventArgs(eventArgument))
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<div id=""{0}""><style type=""text/css"">{1}</style>", ClientID, PanelCssText)
            If PanelSourceXml <> "" Then
                Dim doc As New XmlDocument
                doc.XmlResolver = Nothing
                doc.LoadXml(PanelSourceXml)
                If doc.DocumentElement.FirstChild IsNot Nothing Then RenderGroup(writer, doc.DocumentElement.FirstChild)
            End If
            writer.Write("</div>")
        End Sub

        Private Sub RenderGroup(ByVal writer As HtmlTextWriter, ByVal group As XmlNode)
            writer.Write("<ul>")
            For Each item As XmlNode In group.ChildNodes
                Dim caption As String = HttpUtility.HtmlEncode(Attribute(item, "Caption"))
                Dim postBackValue As String = Attribute(item, "PostBackValue")
                writer.Write("<li>")
                If postBackValue <> "" Then
                    writer.Write("<a href=""{0}"">{1}</a>", HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(Me, postBackValue)), caption)
                Else
                    writer.Write(caption)
                End If
                If item.HasChildNodes Then RenderGroup(writer, item.FirstChild)
                writer.Write("</li>")
            Next
            writer.Write("</ul>")
        End Sub

        Private Shared Function Attribute(ByVal node As XmlNode, ByVal name As String) As String
            Dim attr As XmlNode = node.Attributes.GetNamedItem(name)
            If attr Is Nothing Then Return ""
            Return attr.Value
        End Function

        ' Builds PanelSourceXml from the tables UltimatePanel, UltimatePanelGroup and
        ' UltimatePanelItem, as the designer's Save to database writes them.
        Public Overrides Sub DataBind()
            Dim ds As DataSet = CType(DataSource, DataSet)
            Dim doc As New XmlDocument
            Dim panel As XmlElement = doc.CreateElement("Panel", "http://schemas.bellevia.com/WebControls/UltimatePanel")
            doc.AppendChild(panel)
            Dim panelRows As DataRowCollection = ds.Tables("UltimatePanel").Rows
            If panelRows.Count > 0 Then CopyColumns(panelRows(0), panel, "ID")
            Dim items As DataTable = ds.Tables("UltimatePanelItem")
            Dim ids As New List(Of String)
            For Each row As DataRow In items.Rows
                ids.Add(CStr(row("ID")))
            Next
            Dim top As List(Of DataRow) = ChildRows(items, Nothing, ids)
            If top.Count > 0 Then AddItems(ds, doc.CreateElement("Group"), panel, top, ids, True)
            PanelSourceXml = doc.OuterXml
        End Sub

        Private Sub AddItems(ByVal ds As DataSet, ByVal group As XmlElement, ByVal parent As XmlElement, ByVal rows As List(Of DataRow), ByVal ids As List(Of String), ByVal topLevel As Boolean)
            parent.AppendChild(group)
            For Each row As DataRow In rows
                Dim item As XmlElement = group.OwnerDocument.CreateElement("Item")
                group.AppendChild(item)
                CopyColumns(row, item, "ParentItemID", "SortOrder", "PanelID", "GroupID")
                Dim children As List(Of DataRow) = ChildRows(ds.Tables("UltimatePanelItem"), CStr(row("ID")), ids)
                Dim groupID As String = ""
                If row.Table.Columns.Contains("GroupID") AndAlso Not IsDBNull(row("GroupID")) Then groupID = CStr(row("GroupID"))
                If topLevel OrElse children.Count > 0 OrElse groupID <> "" Then
                    Dim subgroup As XmlElement = group.OwnerDocument.CreateElement("Group")
                    For Each groupRow As DataRow In ds.Tables("UltimatePanelGroup").Rows
                        If groupID <> "" AndAlso CStr(groupRow("ID")) = groupID Then CopyColumns(groupRow, subgroup, "ID", "PanelID")
                    Next
                    AddItems(ds, subgroup, item, children, ids, False)
                End If
            Next
        End Sub

        ' Rows whose ParentItemID is parentID, or for Nothing no other item's ID, by SortOrder.
        Private Shared Function ChildRows(ByVal items As DataTable, ByVal parentID As String, ByVal ids As List(Of String)) As List(Of DataRow)
            Dim result As New List(Of DataRow)
            For Each row As DataRow In items.Rows
                Dim parent As String = CStr(row("ParentItemID"))
                If (parentID Is Nothing AndAlso Not ids.Contains(parent)) OrElse parent = parentID Then result.Add(row)
            Next
            result.Sort(Function(a, b) CDbl(a("SortOrder")).CompareTo(CDbl(b("SortOrder"))))
            Return result
        End Function

        ' Copies the non-NULL columns, but the bookkeeping ones, as attributes, undoing ConvertXML.
        Private Shared Sub CopyColumns(ByVal row As DataRow, ByVal element As XmlElement, ByVal ParamArray skip As String())
            For Each column As DataColumn In row.Table.Columns
                If Array.IndexOf(skip, column.ColumnName) < 0 AndAlso Not IsDBNull(row(column)) Then
                    Dim value As String = CStr(row(column)).Replace("&quot;", """").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&amp;", "&")
                    element.SetAttribute(column.ColumnName, value)
                End If
            Next
        End Sub
    End Class

End Namespace
