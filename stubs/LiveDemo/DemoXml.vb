' Shared by the live-demo stand-ins (UltimatePanel, UltimateMenu): renders a designer's XML as
' nested lists and builds that XML from the tables the designers' Save to database writes.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Xml

Friend Module DemoXml

    ' Renders the items of each Group, nested, by their captions, with the CSS text in a style
    ' block. An item with a PostBackValue posts it back to the control.
    Public Sub Render(ByVal control As Control, ByVal writer As HtmlTextWriter, ByVal sourceXml As String, ByVal cssText As String)
        writer.Write("<div id=""{0}""><style type=""text/css"">{1}</style>", control.ClientID, cssText)
        If sourceXml <> "" Then
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            ' XML that can't be read renders an empty demo; the page reports it.
            Try
                doc.LoadXml(sourceXml)
                If doc.DocumentElement.FirstChild IsNot Nothing Then RenderGroup(control, writer, doc.DocumentElement.FirstChild)
            Catch ex As XmlException
            End Try
        End If
        writer.Write("</div>")
    End Sub

    Private Sub RenderGroup(ByVal control As Control, ByVal writer As HtmlTextWriter, ByVal group As XmlNode)
        writer.Write("<ul>")
        For Each item As XmlNode In group.ChildNodes
            Dim caption As String = HttpUtility.HtmlEncode(Attribute(item, "Caption"))
            Dim postBackValue As String = Attribute(item, "PostBackValue")
            writer.Write("<li>")
            If postBackValue <> "" Then
                writer.Write("<a href=""{0}"">{1}</a>", HttpUtility.HtmlAttributeEncode(control.Page.ClientScript.GetPostBackClientHyperlink(control, postBackValue)), caption)
            Else
                writer.Write(caption)
            End If
            If item.HasChildNodes Then RenderGroup(control, writer, item.FirstChild)
            writer.Write("</li>")
        Next
        writer.Write("</ul>")
    End Sub

    Private Function Attribute(ByVal node As XmlNode, ByVal name As String) As String
        Dim attr As XmlNode = node.Attributes.GetNamedItem(name)
        If attr Is Nothing Then Return ""
        Return attr.Value
    End Function

    ' Builds the XML from the tables NAME, NAMEGroup and NAMEItem (NAME is the root element, e.g.
    ' UltimatePanel for Panel). ownerColumn (PanelID, MenuID) and the other bookkeeping columns are
    ' not attributes. Items whose ParentItemID is no other item's ID are top level; with
    ' topLevelGroups each of those gets a Group even when empty.
    Public Function BuildXml(ByVal ds As DataSet, ByVal tablePrefix As String, ByVal root As String, ByVal rootNamespace As String, ByVal ownerColumn As String, ByVal topLevelGroups As Boolean) As String
        Dim doc As New XmlDocument
        Dim rootElement As XmlElement = doc.CreateElement(root, rootNamespace)
        doc.AppendChild(rootElement)
        Dim rootRows As DataRowCollection = ds.Tables(tablePrefix).Rows
        If rootRows.Count > 0 Then CopyColumns(rootRows(0), rootElement, "ID")
        Dim items As DataTable = ds.Tables(tablePrefix & "Item")
        Dim ids As New List(Of String)
        For Each row As DataRow In items.Rows
            ids.Add(CStr(row("ID")))
        Next
        Dim builder As New Builder With {.Groups = ds.Tables(tablePrefix & "Group"), .Items = items, .Ids = ids, .OwnerColumn = ownerColumn}
        Dim top As List(Of DataRow) = builder.ChildRows(Nothing)
        If top.Count > 0 Then builder.AddItems(AddGroup(rootElement, Nothing, builder), top, topLevelGroups)
        Return doc.OuterXml
    End Function

    Private Function AddGroup(ByVal parent As XmlElement, ByVal groupID As String, ByVal builder As Builder) As XmlElement
        Dim group As XmlElement = parent.OwnerDocument.CreateElement("Group")
        parent.AppendChild(group)
        For Each groupRow As DataRow In builder.Groups.Rows
            If groupID <> "" AndAlso CStr(groupRow("ID")) = groupID Then CopyColumns(groupRow, group, "ID", builder.OwnerColumn)
        Next
        Return group
    End Function

    Private Class Builder
        Public Groups, Items As DataTable
        Public Ids As List(Of String)
        Public OwnerColumn As String

        Public Sub AddItems(ByVal group As XmlElement, ByVal rows As List(Of DataRow), ByVal withGroups As Boolean)
            For Each row As DataRow In rows
                Dim item As XmlElement = group.OwnerDocument.CreateElement("Item")
                group.AppendChild(item)
                CopyColumns(row, item, "ParentItemID", "SortOrder", OwnerColumn, "GroupID")
                Dim children As List(Of DataRow) = ChildRows(CStr(row("ID")))
                Dim groupID As String = ""
                If row.Table.Columns.Contains("GroupID") AndAlso Not IsDBNull(row("GroupID")) Then groupID = CStr(row("GroupID"))
                If withGroups OrElse children.Count > 0 OrElse groupID <> "" Then AddItems(AddGroup(item, groupID, Me), children, False)
            Next
        End Sub

        ' Rows whose ParentItemID is parentID, or for Nothing no other item's ID, by SortOrder.
        Public Function ChildRows(ByVal parentID As String) As List(Of DataRow)
            Dim result As New List(Of DataRow)
            For Each row As DataRow In Items.Rows
                Dim parent As String = CStr(row("ParentItemID"))
                If (parentID Is Nothing AndAlso Not Ids.Contains(parent)) OrElse parent = parentID Then result.Add(row)
            Next
            result.Sort(Function(a, b) CDbl(a("SortOrder")).CompareTo(CDbl(b("SortOrder"))))
            Return result
        End Function
    End Class

    ' Copies the non-NULL columns, but the skipped ones, as attributes, undoing ConvertXML.
    Private Sub CopyColumns(ByVal row As DataRow, ByVal element As XmlElement, ByVal ParamArray skip As String())
        For Each column As DataColumn In row.Table.Columns
            If Array.IndexOf(skip, column.ColumnName) < 0 AndAlso Not IsDBNull(row(column)) Then
                Dim value As String = CStr(row(column)).Replace("&quot;", """").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&amp;", "&")
                element.SetAttribute(column.ColumnName, value)
            End If
        Next
    End Sub

End Module
