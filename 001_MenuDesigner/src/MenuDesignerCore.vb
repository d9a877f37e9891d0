''' <summary>
''' Core Function for Menu Designer: the menu XML model, Menu &gt; Group &gt; Item &gt; Group &gt; Item ...
''' </summary>
Public Class MenuDesignerCore

    ''' <summary>
    ''' The one document that every method reads and changes. It must be filled by LoadBlank,
    ''' LoadXml or Load first: on a new XmlDocument DocumentElement is Nothing, so FindNode and the
    ''' property methods would throw NullReferenceException.
    ''' </summary>
    Dim xmlMenu As New Xml.XmlDocument
    ''' <summary>
    ''' Defaults keyed by scope prefix plus attribute name. The constructor fills it once, and
    ''' GetXMLAttribute reads it when an attribute is absent. A key that was never added gives
    ''' Nothing, which CStr passes on as Nothing rather than an empty string.
    ''' </summary>
    Dim DefaultValue As New Hashtable
    ''' <summary>
    ''' This is the ID callers pass to address the Menu element itself.
    ''' </summary>
    Const MENU_ROOT_ITEM_ID As String = "Menu Root"

    ''' <summary>
    ''' Builds the defaults table only; no document is loaded yet.
    ''' </summary>
    Sub New()
        ' Hashtable.Add throws ArgumentException on a key already present, so a duplicated entry
        ' in InitializeDefaultValues would make every construction fail.
        InitializeDefaultValues()
    End Sub

    ''' <summary>
    ''' Each key is a scope prefix (_menu, _group, _item) plus the attribute name. A property shown
    ''' in a drop-down defaults to one of its entries.
    ''' </summary>
    Private Sub InitializeDefaultValues()
        'Menu Properties
        DefaultValue.Add("_menuScriptPath", "~/Scripts")
        DefaultValue.Add("_menuImagePath", "~/Images/UltimateMenu")
        DefaultValue.Add("_menuCssFile", "~/UltimateMenu.css")
        DefaultValue.Add("_menuBaseURL", "")
        DefaultValue.Add("_menuCurrentUser", "")
        DefaultValue.Add("_menuCurrentUserSessionVar", "")
        DefaultValue.Add("_menuSourceFrame", "")
        DefaultValue.Add("_menuTargetFrame", "")
        DefaultValue.Add("_menuTargetFrameOffsetX", "")
        DefaultValue.Add("_menuTargetFrameOffsetY", "")
        ' The menu's own layout defaults to Horizontal while a group's defaults to Vertical, so a
        ' Group with no Layout attribute reads as Vertical even under a horizontal menu.
        DefaultValue.Add("_menuLayout", "Horizontal")
        DefaultValue.Add("_menuContextMenu", "False")
        DefaultValue.Add("_menuContextMenuSourceID", "")
        DefaultValue.Add("_menuContextMenuFadeOverlap", "")
        DefaultValue.Add("_menuOpenOnClick", "False")
        DefaultValue.Add("_menuHighlightPath", "False")
        DefaultValue.Add("_menuDisableSelectedItem", "True")
        DefaultValue.Add("_menuPathFindingMethod", "MatchPathAndQuery")
        DefaultValue.Add("_menuShowPath", "False")
        DefaultValue.Add("_menuTabView", "False")
        DefaultValue.Add("_menuMenuOverlay", "False")
        DefaultValue.Add("_menuUseDefaultRightIcon", "True")
        DefaultValue.Add("_menuUseArrowForNoOnClick", "True")
        ' Every default is a string, numbers and booleans included; an empty string means the
        ' property has no value of its own.
        DefaultValue.Add("_menuHideTimeout", "300")
        DefaultValue.Add("_menuShowTimeout", "300")
        DefaultValue.Add("_menuScrollTimeout", "")
        DefaultValue.Add("_menuScrollIncrement", "")
        DefaultValue.Add("_menuDefaultOffsetX", "")
        DefaultValue.Add("_menuDefaultOffsetY", "")
        DefaultValue.Add("_menuSelectedItemID", "")
        DefaultValue.Add("_menuMenuCssClass", "")
        DefaultValue.Add("_menuMenuItemCssClass", "")
        DefaultValue.Add("_menuMenuItemOverCssClass", "")
        DefaultValue.Add("_menuMenuItemClickCssClass", "")
        DefaultValue.Add("_menuMenuItemSelectCssClass", "")
        DefaultValue.Add("_menuMenuItemOnPathCssClass", "")
        DefaultValue.Add("_menuMenuItemWidth", "")
        DefaultValue.Add("_menuMenuItemHeight", "")
        DefaultValue.Add("_menuMenuItemNowrap", "Default")
        DefaultValue.Add("_menuDefaultGroupCssClass", "")
        DefaultValue.Add("_menuDefaultItemCssClass", "")
        DefaultValue.Add("_menuDefaultItemOverCssClass", "")
        DefaultValue.Add("_menuDefaultItemSelectCssClass", "")
        DefaultValue.Add("_menuDefaultItemOnPathCssClass", "")
        DefaultValue.Add("_menuDefaultItemWidth", "")
        DefaultValue.Add("_menuDefaultItemHeight", "")
        DefaultValue.Add("_menuDefaultItemNowrap", "Default")
        DefaultValue.Add("_menuDefaultLeftIconWidth", "")
        DefaultValue.Add("_menuDefaultLeftIconHeight", "")
        DefaultValue.Add("_menuDefaultRightIconWidth", "")
        DefaultValue.Add("_menuDefaultRightIconHeight", "")
        DefaultValue.Add("_menuDefaultDisabledItemCssClass", "")
        DefaultValue.Add("_menuDefaultScrollArrowCssClass", "")
        DefaultValue.Add("_menuDefaultScrollArrowOverCssClass", "")
        DefaultValue.Add("_menuDefaultDisabledScrollArrowCssClass", "")

        'Group Properties
        DefaultValue.Add("_groupLayout", "Vertical")
        DefaultValue.Add("_groupHorizontalOpenDirection", "Auto")
        DefaultValue.Add("_groupVerticalAlign", "Auto")
        DefaultValue.Add("_groupVerticalOpenDirection", "Auto")
        DefaultValue.Add("_groupHorizontalAlign", "Auto")
        DefaultValue.Add("_groupScrolling", "False")
        DefaultValue.Add("_groupAutoScrollHeight", "False")
        DefaultValue.Add("_groupScrollHeight", "")
        DefaultValue.Add("_groupScrollWidth", "")
        DefaultValue.Add("_groupScrollArrowCssClass", "")
        DefaultValue.Add("_groupScrollArrowOverCssClass", "")
        DefaultValue.Add("_groupDisabledScrollArrowCssClass", "")
        DefaultValue.Add("_groupFilter", "None")
        ' Sub-properties of a filter or transition are flat keys joined by underscores:
        ' GetGroupProperty(id, "Filter_Transparent_Opacity") looks up
        ' "_groupFilter_Transparent_Opacity" and gets "50" when the Group lacks that attribute.
        DefaultValue.Add("_groupFilter_Transparent_Opacity", "50")
        DefaultValue.Add("_groupFilter_Rotation_Rotation", "3")
        DefaultValue.Add("_groupFilter_DropShadow_Color", "#999999")
        DefaultValue.Add("_groupFilter_DropShadow_OffsetX", "5")
        DefaultValue.Add("_groupFilter_DropShadow_OffsetY", "5")
        DefaultValue.Add("_groupFilter_Gradient_GradientType", "0")
        DefaultValue.Add("_groupFilter_Gradient_StartColor", "#6699ff")
        DefaultValue.Add("_groupFilter_Gradient_EndColor", "#ccffcc")
        DefaultValue.Add("_groupFilter_Shadow_Direction", "135")
        DefaultValue.Add("_groupFilter_Shadow_Color", "#999999")
        DefaultValue.Add("_groupFilter_Shadow_Strength", "5")
        DefaultValue.Add("_groupTransition", "None")
        DefaultValue.Add("_groupTransition_Fade_Overlap", "0.50")
        DefaultValue.Add("_groupTransition_GradientWipe_GradientSize", "0.50")
        DefaultValue.Add("_groupTransition_GradientWipe_WipeStyle", "0")
        DefaultValue.Add("_groupTransition_GradientWipe_Motion", "Forward")
        DefaultValue.Add("_groupTransition_GradientWipe_Duration", "")
        DefaultValue.Add("_groupTransition_Iris_IrisStyle", "Circle")
        DefaultValue.Add("_groupTransition_Iris_Motion", "Out")
        DefaultValue.Add("_groupTransition_Pixelate_MaxSquare", "5")
        DefaultValue.Add("_groupTransition_RandomDissolve_Duration", "0.50")
        DefaultValue.Add("_groupTransition_Wheel_Spokes", "2")
        DefaultValue.Add("_groupOffsetX", "")
        DefaultValue.Add("_groupOffsetY", "")
        DefaultValue.Add("_groupGroupCssClass", "")
        DefaultValue.Add("_groupDefaultItemCssClass", "")
        DefaultValue.Add("_groupDefaultItemOverCssClass", "")
        DefaultValue.Add("_groupDefaultItemSelectCssClass", "")
        DefaultValue.Add("_groupDefaultItemOnPathCssClass", "")
        DefaultValue.Add("_groupDefaultItemWidth", "")
        DefaultValue.Add("_groupDefaultItemHeight", "")
        DefaultValue.Add("_groupDefaultItemNowrap", "Default")
        DefaultValue.Add("_groupDefaultLeftIconWidth", "")
        DefaultValue.Add("_groupDefaultLeftIconHeight", "")
        DefaultValue.Add("_groupDefaultRightIconWidth", "")
        DefaultValue.Add("_groupDefaultRightIconHeight", "")
        DefaultValue.Add("_groupDisabledItemCssClass", "")

        'Item Properties
        DefaultValue.Add("_itemID", "")
        DefaultValue.Add("_itemCaption", "")
        ' An Item with no Type attribute reads as Text.
        DefaultValue.Add("_itemType", "Text")
        DefaultValue.Add("_itemAllowedUsers", "")
        DefaultValue.Add("_itemItemNowrap", "Default")
        DefaultValue.Add("_itemServerControlID", "")
        DefaultValue.Add("_itemHotKey", "")
        DefaultValue.Add("_itemClientCall", "")
        DefaultValue.Add("_itemPostBackValue", "")
        DefaultValue.Add("_itemURL", "")
        DefaultValue.Add("_itemTarget", "")
        DefaultValue.Add("_itemItemCssClass", "")
        DefaultValue.Add("_itemItemOverCssClass", "")
        DefaultValue.Add("_itemItemSelectCssClass", "")
        DefaultValue.Add("_itemItemOnPathCssClass", "")
        DefaultValue.Add("_itemItemWidth", "")
        DefaultValue.Add("_itemItemHeight", "")
        DefaultValue.Add("_itemItemToolTip", "")
        DefaultValue.Add("_itemItemStatus", "")
        DefaultValue.Add("_itemItemOverClientCall", "")
        DefaultValue.Add("_itemItemOutClientCall", "")
        DefaultValue.Add("_itemLeftIcon", "")
        DefaultValue.Add("_itemLeftIconOver", "")
        DefaultValue.Add("_itemLeftIconWidth", "")
        DefaultValue.Add("_itemLeftIconHeight", "")
        DefaultValue.Add("_itemRightIcon", "")
        DefaultValue.Add("_itemRightIconOver", "")
        DefaultValue.Add("_itemRightIconWidth", "")
        DefaultValue.Add("_itemRightIconHeight", "")
        ' Enabled and Visible default to "True", so an item reads as enabled and visible until
        ' such an attribute is written.
        DefaultValue.Add("_itemEnabled", "True")
        DefaultValue.Add("_itemImagePath", "")
        DefaultValue.Add("_itemImageOverPath", "")
        DefaultValue.Add("_itemImageToolTip", "")
        DefaultValue.Add("_itemImageWidth", "")
        DefaultValue.Add("_itemImageHeight", "")
        DefaultValue.Add("_itemSeparatorImage", "")
        DefaultValue.Add("_itemSeparatorCssClass", "")
        DefaultValue.Add("_itemSeparatorWidth", "")
        DefaultValue.Add("_itemSeparatorHeight", "")
        DefaultValue.Add("_itemVisible", "True")
    End Sub

    ''' <summary>
    ''' Replaces the whole document with an empty Menu root, discarding whatever was loaded; the
    ''' root gets its Group only on the first AddNewItem.
    ''' </summary>
    Public Sub LoadBlank()
        xmlMenu.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?><Menu></Menu>")
    End Sub

    ''' <summary>
    ''' Parses the text as given; XmlDocument.LoadXml throws XmlException on malformed input, and
    ''' the root element's name is not checked here.
    ''' </summary>
    Public Sub LoadXml(ByVal MenuSource As String)
        xmlMenu.LoadXml(MenuSource)
    End Sub

    ''' <summary>
    ''' The name is handed straight to XmlDocument.Load, which also accepts a URI.
    ''' </summary>
    Public Sub Load(ByVal filename As String)
        xmlMenu.Load(filename)
    End Sub

    Public Sub Save(ByVal filename As String)
        xmlMenu.Save(filename)
    End Sub

    ''' <summary>
    ''' Returns the serialized document with its declaration; right after LoadBlank this is the same
    ''' text LoadBlank parsed.
    ''' </summary>
    Public Function GetMenu() As String
        Return xmlMenu.OuterXml
    End Function


    '-------------------------
    ' XML ATTRIBUTE OPERATIONS
    '-------------------------
    Private Function GetXMLAttribute(ByVal name As String, ByVal node As Xml.XmlNode, ByVal defaultName As String) As String
        ' Attribute names match exactly and case-sensitively.
        Dim attr As Xml.XmlNode = node.Attributes.GetNamedItem(name)
        ' An attribute that is present but empty, possible in loaded XML, is returned as ""
        ' instead of the default; SetXMLAttribute itself never leaves an empty attribute.
        If Not attr Is Nothing Then
            Return (attr.InnerText)
        End If
        ' Example: GetMenuProperty("Layout") on a Menu without Layout looks up "_menuLayout" and
        ' returns "Horizontal".
        Return CStr(DefaultValue(defaultName))
    End Function

    ''' <summary>
    ''' An empty value removes the attribute, so a later read falls back to the default.
    ''' </summary>
    Private Sub SetXMLAttribute(ByVal name As String, ByVal value As String, ByVal node As Xml.XmlNode)
        ' VB string equality treats Nothing as "", so passing Nothing also removes the attribute.
        If value = "" Then
            ' RemoveNamedItem on a name that is not there returns Nothing without error, so
            ' clearing an unset property changes nothing.
            node.Attributes.RemoveNamedItem(name)
        Else
            ' The cast needs an element node; Item, Group and Menu all are.
            CType(node, Xml.XmlElement).SetAttribute(name, value)
        End If
    End Sub

    ''' <summary>
    ''' Creating through OwnerDocument keeps the new element in the same document; it has no
    ''' namespace and goes after all existing children.
    ''' </summary>
    Private Function AddXMLElement(ByVal name As String, ByVal node As Xml.XmlNode) As Xml.XmlNode
        Dim newNode As Xml.XmlElement = node.OwnerDocument.CreateElement(name)
        node.AppendChild(newNode)
        Return newNode
    End Function

    '---------------------
    ' Main Items Functions
    '---------------------

    ''' <summary>
    ''' The item's Group is its first child; it is created when the item has none.
    ''' </summary>
    Private Function GetGroup(ByVal node As Xml.XmlNode) As Xml.XmlNode
        ' Relies on the rule that the only child this class gives an Item or the Menu is its
        ' Group, so the first child is taken without checking its name. For a leaf, a new Group is
        ' created and appended.
        If Not node.HasChildNodes Then Return AddXMLElement("Group", node)
        Return node.FirstChild
    End Function

    ''' <summary>
    ''' Drops a Group that no longer holds items, so its item is a leaf again.
    ''' </summary>
    Private Sub RemoveEmptyGroup(ByVal groupNode As Xml.XmlNode)
        ' Called after an item leaves the group; a group still holding any item is kept.
        If Not groupNode.HasChildNodes Then groupNode.ParentNode.RemoveChild(groupNode)
    End Sub

    ''' <summary>
    ''' parentID is an item ID or MENU_ROOT_ITEM_ID, and the new item goes last in the parent's
    ''' Group, created if the parent is a leaf. itemID is not checked for duplicates; FindNode would
    ''' return the first match in document order. An unknown parentID gives Nothing from FindNode,
    ''' and GetGroup then throws NullReferenceException.
    ''' </summary>
    Public Sub AddNewItem(ByVal parentID As String, ByVal itemID As String, ByVal itemName As String)
        Dim itemNode As Xml.XmlElement = AddXMLElement("Item", GetGroup(FindNode(parentID)))
        ' SetAttribute is used directly, not SetXMLAttribute, so an empty ID or caption is still
        ' written as an attribute.
        itemNode.SetAttribute("ID", itemID)
        itemNode.SetAttribute("Caption", itemName)
    End Sub

    ''' <summary>
    ''' Removes the item together with its whole subtree.
    ''' </summary>
    Public Sub RemoveItem(ByVal itemID As String)
        ' The item's ParentNode is its Group; removing the item takes all its nested Groups and
        ' Items along.
        Dim itemNode As Xml.XmlNode = FindNode(itemID)
        Dim groupNode As Xml.XmlNode = itemNode.ParentNode
        groupNode.RemoveChild(itemNode)
        ' Example: in Menu > Item1 (> Item2, Item3), removing Item2 keeps the group, then removing
        ' Item3 drops it and Item1 is a leaf again.
        RemoveEmptyGroup(groupNode)
    End Sub

    Public Function MoveUp(ByVal itemID As String) As Boolean
        Dim itemNode As Xml.XmlNode = FindNode(itemID)
        ' Moves stay inside the item's own Group; the first item returns False and nothing
        ' changes.
        If itemNode.PreviousSibling Is Nothing Then Return False
        ' InsertBefore first takes a node that is already in the tree out of its old place, so
        ' this swaps the item with its previous sibling: (1 2 3) with 3 moved up becomes (1 3 2).
        itemNode.ParentNode.InsertBefore(itemNode, itemNode.PreviousSibling)
        Return True
    End Function

    Public Function MoveDown(ByVal itemID As String) As Boolean
        Dim itemNode As Xml.XmlNode = FindNode(itemID)
        ' The last item returns False and nothing changes.
        If itemNode.NextSibling Is Nothing Then Return False
        ' Same mechanism as MoveUp, with InsertAfter placing the item after its next sibling.
        itemNode.ParentNode.InsertAfter(itemNode, itemNode.NextSibling)
        Return True
    End Function

    ''' <summary>
    ''' Moves an item out of its group to right after the item that owns that group.
    ''' </summary>
    Public Function MoveLeft(ByVal itemID As String) As Boolean
        Dim itemNode As Xml.XmlNode = FindNode(itemID)
        Dim groupNode As Xml.XmlNode = itemNode.ParentNode
        ' An item in the Menu's own Group is top-level and has no outer level to move to.
        If groupNode.ParentNode Is xmlMenu.DocumentElement Then Return False

        Dim parentItemNode As Xml.XmlNode = groupNode.ParentNode
        ' The subtree travels with the item. Example: Menu > Item1 (> Item2 (> Item3)) with
        ' MoveLeft(Item3) gives Menu > Item1 (> Item2, Item3), with Item3 placed right after
        ' Item2.
        parentItemNode.ParentNode.InsertAfter(itemNode, parentItemNode)
        ' If the item was the last in that group, the group is dropped so its owner becomes a
        ' leaf.
        RemoveEmptyGroup(groupNode)
        Return True
    End Function

    ''' <summary>
    ''' Moves an item to the end of its previous sibling's Group, one level deeper.
    ''' </summary>
    Public Function MoveRight(ByVal itemID As String) As Boolean
        Dim itemNode As Xml.XmlNode = FindNode(itemID)
        ' The first item in a group has no sibling to move under.
        If itemNode.PreviousSibling Is Nothing Then Return False
        ' The item is appended last in the sibling's Group, which is created if the sibling is a
        ' leaf. Example: Menu > Item1 (> Item2, Item3) with MoveRight(Item3) gives Item1 (> Item2
        ' (> Item3)). The old group still holds the sibling, so it is never emptied here.
        GetGroup(itemNode.PreviousSibling).AppendChild(itemNode)
        Return True
    End Function

    ''' <summary>
    ''' Returns the first Item whose ID matches; MENU_ROOT_ITEM_ID maps to the Menu element.
    ''' </summary>
    Public Function FindNode(ByVal itemID As String) As Xml.XmlNode
        ' An Item whose ID equals the text of MENU_ROOT_ITEM_ID can't be reached, because this
        ' test comes first.
        If itemID = MENU_ROOT_ITEM_ID Then
            Return xmlMenu.DocumentElement
        Else
            ' The XPath searches Items at any depth and compares the ID exactly. With no match
            ' SelectSingleNode returns Nothing, and callers that use the result then throw
            ' NullReferenceException.
            Return xmlMenu.DocumentElement.SelectSingleNode("//Item [@ID=""" & itemID & """]")
        End If
    End Function

    ''' <summary>
    ''' Reads from a node, not an ID; a node without an ID gives the empty default.
    ''' </summary>
    Public Function GetItemID(ByVal node As Xml.XmlNode) As String
        Return GetXMLAttribute("ID", node, "_itemID")
    End Function

    Public Function GetItemName(ByVal node As Xml.XmlNode) As String
        Return GetXMLAttribute("Caption", node, "_itemCaption")
    End Function

    '------------------------
    ' Menu Property Actions
    '------------------------
    Public Sub SetMenuProperty(ByVal name As String, ByVal value As String)
        ' Writes on the Menu element; an empty value removes the attribute so the _menu default
        ' shows again.
        SetXMLAttribute(name, value, xmlMenu.DocumentElement)
    End Sub

    Public Function GetMenuProperty(ByVal name As String) As String
        ' The plain name gets the _menu prefix: "HideTimeout" reads "_menuHideTimeout", which is
        ' "300" when unset.
        Return GetXMLAttribute(name, xmlMenu.DocumentElement, "_menu" & name)
    End Function

    '-------------------------
    ' Group Property Actions
    '-------------------------
    ''' <summary>
    ''' A group's properties are attributes of the Group element under its item.
    ''' </summary>
    Public Sub SetGroupProperty(ByVal itemID As String, ByVal name As String, ByVal value As String)
        ' Unlike AddNewItem, this takes FirstChild without creating a Group. A leaf item has none,
        ' so Nothing reaches SetXMLAttribute and it throws. With MENU_ROOT_ITEM_ID it targets the
        ' Menu's top-level Group.
        SetXMLAttribute(name, value, FindNode(itemID).FirstChild)
    End Sub

    Public Function GetGroupProperty(ByVal itemID As String, ByVal name As String) As String
        ' Example: GetGroupProperty(ROOT, "Layout") on an unset top-level Group gives "Vertical"
        ' from "_groupLayout".
        Return GetXMLAttribute(name, FindNode(itemID).FirstChild, "_group" & name)
    End Function

    '-------------------------
    ' Item Property Actions
    '-------------------------
    Public Sub SetItemProperty(ByVal itemID As String, ByVal name As String, ByVal value As String)
        ' Attributes go on the Item element itself, beside ID and Caption, so SetItemProperty(id,
        ' "Caption", "") removes the caption attribute.
        SetXMLAttribute(name, value, FindNode(itemID))
    End Sub

    Public Function GetItemProperty(ByVal itemID As String, ByVal name As String) As String
        ' Example: GetItemProperty("Item2", "SeparatorWidth") with no such attribute returns ""
        ' from "_itemSeparatorWidth".
        Return GetXMLAttribute(name, FindNode(itemID), "_item" & name)
    End Function

End Class
