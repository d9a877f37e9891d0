''' <summary>
''' Core Function for Panel Designer
''' </summary>
Public Class PanelDesignerCore

    ''' <summary>
    ''' Holds the one panel document that every public method reads and edits. The root Panel
    ''' element holds Group elements, each Group holds Item elements, and an item that can take
    ''' sub-items holds a Group as its first child. Call LoadBlank, LoadXml or Load first, because
    ''' until then DocumentElement is Nothing and the tree methods fail.
    ''' </summary>
    Dim xmlPanel As New Xml.XmlDocument
    ''' <summary>
    ''' Maps a prefixed key to the text returned when an attribute is missing. The key is "_panel",
    ''' "_group" or "_item" followed by the attribute name, so GetPanelProperty("GroupSpacing")
    ''' reads the "_panelGroupSpacing" entry. Hashtable string keys are case-sensitive, so the
    ''' attribute name must match the casing used here.
    ''' </summary>
    Dim DefaultValue As New Hashtable
    ''' <summary>
    ''' Sentinel ID that means the root Panel element, not an item. FindNode returns the root for
    ''' this string, so an Item whose ID equals it can never be reached by ID.
    ''' </summary>
    Const PANEL_ROOT_ITEM_ID As String = "Panel Root"
    ''' <summary>
    ''' Text values for the path-finding option. The "_panelPathFindingMethod" default uses the
    ''' first one, so that default stays the same string as the constant.
    ''' </summary>
    Const MATCH_PATH_AND_QUERY As String = "MatchPathAndQuery"
    Const MATCH_PATH_ONLY As String = "MatchPathOnly"

    ''' <summary>
    ''' Only the defaults table is filled here; the panel document stays empty until one of the load
    ''' methods runs.
    ''' </summary>
    Sub New()
        InitializeDefaultValues()
    End Sub

    ''' <summary>
    ''' Hashtable.Add throws on a repeated key, so each key may appear only once here or the
    ''' constructor fails. Every value is stored as text, so booleans are "True" or "False" and
    ''' numbers are digit strings that callers must parse.
    ''' </summary>
    Private Sub InitializeDefaultValues()
        'Panel Properties
        DefaultValue.Add("_panelScriptPath", "~/Scripts")
        DefaultValue.Add("_panelImagePath", "~/Images/UltimatePanel")
        DefaultValue.Add("_panelCssFile", "~/UltimatePanel.css")
        DefaultValue.Add("_panelEmbedCssFile", "False")
        DefaultValue.Add("_panelBaseURL", "")
        DefaultValue.Add("_panelCurrentUser", "")
        DefaultValue.Add("_panelCurrentUserSessionVar", "")
        DefaultValue.Add("_panelTargetFrame", "")
        DefaultValue.Add("_panelHighlightPath", "False")
        ' Uses the constant so the default matches the value the designer writes for this option.
        DefaultValue.Add("_panelPathFindingMethod", MATCH_PATH_AND_QUERY)
        DefaultValue.Add("_panelSelectedItemID", "")
        DefaultValue.Add("_panelDisableSelectedItem", "True")
        DefaultValue.Add("_panelAutoScrollHorizontal", "False")
        DefaultValue.Add("_panelAutoScrollVertical", "False")
        DefaultValue.Add("_panelAutoScrollTimeout", "300")
        DefaultValue.Add("_panelSmoothTimeout", "2")
        DefaultValue.Add("_panelSmoothIncrement", "20")
        DefaultValue.Add("_panelMultiGroupOpen", "True")
        DefaultValue.Add("_panelGroupDrag", "False")
        DefaultValue.Add("_panelClientPersistence", "False")
        DefaultValue.Add("_panelAutoFillFrame", "False")
        DefaultValue.Add("_panelGroupSlip", "False")
        DefaultValue.Add("_panelGroupSlipTimeout", "2")
        DefaultValue.Add("_panelGroupSlipIncrement", "20")
        DefaultValue.Add("_panelShowHide", "False")
        DefaultValue.Add("_panelShowHideOnClick", "False")
        DefaultValue.Add("_panelShowHidePosition", "Left")
        DefaultValue.Add("_panelShowTimeout", "300")
        DefaultValue.Add("_panelHideTimeout", "300")
        DefaultValue.Add("_panelPanelSlip", "False")
        DefaultValue.Add("_panelPanelSlipTimeout", "2")
        DefaultValue.Add("_panelPanelSlipIncrement", "20")
        DefaultValue.Add("_panelPanelOverlay", "False")
        DefaultValue.Add("_panelShowHideItemCaption", "Panel")
        DefaultValue.Add("_panelShowHideItemImage", "")
        DefaultValue.Add("_panelShowHideItemImageOver", "")
        DefaultValue.Add("_panelShowHideItemCssClass", "")
        DefaultValue.Add("_panelShowHideItemOverCssClass", "")
        DefaultValue.Add("_panelShowHideItemVerticalAlign", "Middle")
        DefaultValue.Add("_panelPanelWidth", "100")
        DefaultValue.Add("_panelGroupHeight", "")
        DefaultValue.Add("_panelGroupSpacing", "10")
        ' Some options use the literal text "Default" as their fallback, not an empty string, so a
        ' caller has to test for that exact text.
        DefaultValue.Add("_panelSubgroupInitiallyOpen", "Default")
        DefaultValue.Add("_panelSubgroupIndentLeft", "10")
        DefaultValue.Add("_panelSubgroupExpandOnItemClick", "Default")
        DefaultValue.Add("_panelPanelCssClass", "")
        DefaultValue.Add("_panelGroupHeaderCssClass", "")
        DefaultValue.Add("_panelGroupHeaderOpenCssClass", "")
        DefaultValue.Add("_panelGroupHeaderSelectCssClass", "")
        DefaultValue.Add("_panelDisabledGroupHeaderCssClass", "")
        DefaultValue.Add("_panelGroupHeaderWidth", "")
        DefaultValue.Add("_panelGroupHeaderHeight", "")
        DefaultValue.Add("_panelGroupHeaderLeftIcon", "")
        DefaultValue.Add("_panelGroupHeaderLeftIconOpen", "")
        DefaultValue.Add("_panelGroupHeaderLeftIconWidth", "")
        DefaultValue.Add("_panelGroupHeaderRightIcon", "")
        DefaultValue.Add("_panelGroupHeaderRightIconOpen", "")
        DefaultValue.Add("_panelGroupHeaderRightIconWidth", "")
        DefaultValue.Add("_panelDefaultGroupCssClass", "")
        DefaultValue.Add("_panelDefaultDisabledItemCssClass", "")
        DefaultValue.Add("_panelDefaultItemCssClass", "")
        DefaultValue.Add("_panelDefaultItemOverCssClass", "")
        DefaultValue.Add("_panelDefaultItemSelectCssClass", "")
        DefaultValue.Add("_panelDefaultItemApplyCaptionOnly", "Default")
        DefaultValue.Add("_panelDefaultItemNowrap", "Default")
        DefaultValue.Add("_panelDefaultItemAlign", "Default")
        DefaultValue.Add("_panelDefaultItemOver", "Default")
        DefaultValue.Add("_panelDefaultItemWidth", "")
        DefaultValue.Add("_panelDefaultItemHeight", "")
        DefaultValue.Add("_panelDefaultLeftIcon", "")
        DefaultValue.Add("_panelDefaultLeftIconClosed", "")
        DefaultValue.Add("_panelDefaultLeftIconOpen", "")
        DefaultValue.Add("_panelDefaultLeftIconOver", "")
        DefaultValue.Add("_panelDefaultLeftIconSelect", "")
        DefaultValue.Add("_panelDefaultLeftIconWidth", "")
        DefaultValue.Add("_panelDefaultRightIcon", "")
        DefaultValue.Add("_panelDefaultRightIconClosed", "")
        DefaultValue.Add("_panelDefaultRightIconOpen", "")
        DefaultValue.Add("_panelDefaultRightIconOver", "")
        DefaultValue.Add("_panelDefaultRightIconSelect", "")
        DefaultValue.Add("_panelDefaultRightIconWidth", "")
        DefaultValue.Add("_panelDefaultAboveIcon", "")
        DefaultValue.Add("_panelDefaultAboveIconOver", "")
        DefaultValue.Add("_panelDefaultAboveIconSelect", "")
        DefaultValue.Add("_panelDefaultAboveIconHeight", "")
        DefaultValue.Add("_panelDefaultBelowIcon", "")
        DefaultValue.Add("_panelDefaultBelowIconOver", "")
        DefaultValue.Add("_panelDefaultBelowIconSelect", "")
        DefaultValue.Add("_panelDefaultBelowIconHeight", "")

        'Group Properties
        DefaultValue.Add("_groupDisplay", "InitiallyOpen")
        DefaultValue.Add("_groupFilter", "None")
        DefaultValue.Add("_groupTransition", "None")
        DefaultValue.Add("_groupMarquee", "False")
        DefaultValue.Add("_groupHtmlContent", "")
        DefaultValue.Add("_groupGroupHeight", "")
        DefaultValue.Add("_groupHideScrollBars", "False")
        DefaultValue.Add("_groupAdjustHeightOnItemClick", "False")
        DefaultValue.Add("_groupGroupCssClass", "")
        DefaultValue.Add("_groupDisabledItemCssClass", "")
        DefaultValue.Add("_groupDefaultItemCssClass", "")
        DefaultValue.Add("_groupDefaultItemOverCssClass", "")
        DefaultValue.Add("_groupDefaultItemSelectCssClass", "")
        DefaultValue.Add("_groupDefaultItemApplyCaptionOnly", "Default")
        DefaultValue.Add("_groupDefaultItemNowrap", "Default")
        DefaultValue.Add("_groupDefaultItemAlign", "Default")
        DefaultValue.Add("_groupDefaultItemOver", "Default")
        DefaultValue.Add("_groupDefaultItemWidth", "")
        DefaultValue.Add("_groupDefaultItemHeight", "")
        DefaultValue.Add("_groupDefaultLeftIcon", "")
        DefaultValue.Add("_groupDefaultLeftIconClosed", "")
        DefaultValue.Add("_groupDefaultLeftIconOpen", "")
        DefaultValue.Add("_groupDefaultLeftIconOver", "")
        DefaultValue.Add("_groupDefaultLeftIconSelect", "")
        DefaultValue.Add("_groupDefaultLeftIconWidth", "")
        DefaultValue.Add("_groupDefaultRightIcon", "")
        DefaultValue.Add("_groupDefaultRightIconClosed", "")
        DefaultValue.Add("_groupDefaultRightIconOpen", "")
        DefaultValue.Add("_groupDefaultRightIconOver", "")
        DefaultValue.Add("_groupDefaultRightIconSelect", "")
        DefaultValue.Add("_groupDefaultRightIconWidth", "")
        DefaultValue.Add("_groupDefaultAboveIcon", "")
        DefaultValue.Add("_groupDefaultAboveIconOver", "")
        DefaultValue.Add("_groupDefaultAboveIconSelect", "")
        DefaultValue.Add("_groupDefaultAboveIconHeight", "")
        DefaultValue.Add("_groupDefaultBelowIcon", "")
        DefaultValue.Add("_groupDefaultBelowIconOver", "")
        DefaultValue.Add("_groupDefaultBelowIconSelect", "")
        DefaultValue.Add("_groupDefaultBelowIconHeight", "")

        'Filter properties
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

        'Transition properties
        DefaultValue.Add("_groupTransition_Fade_Overlap", "0.50")
        DefaultValue.Add("_groupTransition_GradientWipe_GradientSize", "0.50")
        DefaultValue.Add("_groupTransition_GradientWipe_WipeStyle", "0")
        DefaultValue.Add("_groupTransition_GradientWipe_Motion", "Forward")
        DefaultValue.Add("_groupTransition_Iris_IrisStyle", "Circle")
        DefaultValue.Add("_groupTransition_Iris_Motion", "Out")
        DefaultValue.Add("_groupTransition_Pixelate_MaxSquare", "5")
        DefaultValue.Add("_groupTransition_RandomDissolve_Duration", "0.50")
        DefaultValue.Add("_groupTransition_Wheel_Spokes", "2")

        'Marquee properties
        DefaultValue.Add("_groupMarquee_Behavior", "Scroll")
        DefaultValue.Add("_groupMarquee_Dir", "LTR")
        DefaultValue.Add("_groupMarquee_Direction", "Left")
        DefaultValue.Add("_groupMarquee_Loop", "-1")
        DefaultValue.Add("_groupMarquee_ScrollAmount", "6")
        DefaultValue.Add("_groupMarquee_ScrollAmountOver", "0")
        DefaultValue.Add("_groupMarquee_ScrollDelay", "85")
        DefaultValue.Add("_groupMarquee_Hspace", "0")
        DefaultValue.Add("_groupMarquee_Vspace", "0")
        DefaultValue.Add("_groupMarquee_Width", "")
        DefaultValue.Add("_groupMarquee_Height", "")
        DefaultValue.Add("_groupMarquee_CssClass", "")


        'Item properties
        DefaultValue.Add("_itemID", "")
        DefaultValue.Add("_itemCaption", "")
        DefaultValue.Add("_itemType", "Text")
        DefaultValue.Add("_itemAllowedUsers", "")
        DefaultValue.Add("_itemServerControlID", "")
        DefaultValue.Add("_itemImage", "")
        DefaultValue.Add("_itemImageOpen", "")
        DefaultValue.Add("_itemImageOver", "")
        DefaultValue.Add("_itemImageSelect", "")
        DefaultValue.Add("_itemImageToolTip", "")
        DefaultValue.Add("_itemItemApplyCaptionOnly", "Default")
        DefaultValue.Add("_itemItemNowrap", "Default")
        DefaultValue.Add("_itemItemAlign", "Default")
        DefaultValue.Add("_itemItemOver", "Default")
        DefaultValue.Add("_itemImageWidth", "")
        DefaultValue.Add("_itemImageHeight", "")
        DefaultValue.Add("_itemHotKey", "")
        DefaultValue.Add("_itemClientCall", "")
        DefaultValue.Add("_itemPostBackValue", "")
        DefaultValue.Add("_itemURL", "")
        DefaultValue.Add("_itemTarget", "")
        DefaultValue.Add("_itemSubgroupInitiallyOpen", "Default")
        DefaultValue.Add("_itemSubgroupIndentLeft", "")
        DefaultValue.Add("_itemSubgroupExpandOnItemClick", "Default")
        DefaultValue.Add("_itemItemCssClass", "")
        DefaultValue.Add("_itemItemOpenCssClass", "")
        DefaultValue.Add("_itemItemOverCssClass", "")
        DefaultValue.Add("_itemItemSelectCssClass", "")
        DefaultValue.Add("_itemItemWidth", "")
        DefaultValue.Add("_itemItemHeight", "")
        DefaultValue.Add("_itemItemToolTip", "")
        DefaultValue.Add("_itemItemStatus", "")
        DefaultValue.Add("_itemLeftIcon", "")
        DefaultValue.Add("_itemLeftIconClosed", "")
        DefaultValue.Add("_itemLeftIconOpen", "")
        DefaultValue.Add("_itemLeftIconOver", "")
        DefaultValue.Add("_itemLeftIconSelect", "")
        DefaultValue.Add("_itemLeftIconWidth", "")
        DefaultValue.Add("_itemRightIcon", "")
        DefaultValue.Add("_itemRightIconClosed", "")
        DefaultValue.Add("_itemRightIconOpen", "")
        DefaultValue.Add("_itemRightIconOver", "")
        DefaultValue.Add("_itemRightIconSelect", "")
        DefaultValue.Add("_itemRightIconWidth", "")
        DefaultValue.Add("_itemAboveIcon", "")
        DefaultValue.Add("_itemAboveIconOver", "")
        DefaultValue.Add("_itemAboveIconSelect", "")
        DefaultValue.Add("_itemAboveIconHeight", "")
        DefaultValue.Add("_itemBelowIcon", "")
        DefaultValue.Add("_itemBelowIconOver", "")
        DefaultValue.Add("_itemBelowIconSelect", "")
        DefaultValue.Add("_itemBelowIconHeight", "")
        ' An item with no Enabled or Visible attribute reads as "True" for both.
        DefaultValue.Add("_itemEnabled", "True")
        DefaultValue.Add("_itemVisible", "True")

    End Sub

    ''' <summary>
    ''' Replaces the whole current document with an empty Panel root that declares a default
    ''' namespace. Any unsaved edits are lost.
    ''' </summary>
    Public Sub LoadBlank()
        xmlPanel.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?><Panel xmlns=""http://schemas.bellevia.com/WebControls/UltimatePanel""></Panel>")
    End Sub

    ''' <summary>
    ''' Replaces the current document with the given markup; malformed text raises an XmlException.
    ''' </summary>
    Public Sub LoadXml(ByVal PanelSource As String)
        xmlPanel.LoadXml(PanelSource)
    End Sub

    ''' <summary>
    ''' Replaces the current document with the contents of the given file.
    ''' </summary>
    Public Sub Load(ByVal filename As String)
        xmlPanel.Load(filename)
    End Sub

    ''' <summary>
    ''' Writes the current document, including any tree edits and attribute changes made through
    ''' this class.
    ''' </summary>
    Public Sub Save(ByVal filename As String)
        xmlPanel.Save(filename)
    End Sub

    ''' <summary>
    ''' Returns the serialized markup of the current document, including its XML declaration.
    ''' </summary>
    Public Function GetPanel() As String
        Return xmlPanel.OuterXml
    End Function


    '-------------------------
    ' XML ATTRIBUTE OPERATIONS
    '-------------------------
    Private Function GetXMLAttribute(ByVal name As String, ByVal node As Xml.XmlNode, ByVal defaultName As String) As String
        ' Looks the attribute up by its plain name on the given node.
        Dim attr As Xml.XmlNode = node.Attributes.GetNamedItem(name)
        If Not attr Is Nothing Then
            Return (attr.InnerText)
        End If
        ' Used only when the attribute is absent. A key missing from the table gives no default.
        Return CStr(DefaultValue(defaultName))
    End Function

    ''' <summary>
    ''' An empty value removes the attribute, so the property then reads back as its default, not as
    ''' an empty string. For example, SetPanelProperty("GroupSpacing", "") followed by
    ''' GetPanelProperty("GroupSpacing") returns "10". Nothing compares equal to "" in VB string
    ''' comparison, so it removes the attribute as well. A non-empty value updates an existing
    ''' attribute or creates a new one.
    ''' </summary>
    Private Sub SetXMLAttribute(ByVal name As String, ByVal value As String, ByVal node As Xml.XmlNode)
        Dim attr As Xml.XmlNode = node.Attributes.GetNamedItem(name)
        If Not attr Is Nothing Then
            If value = "" Then
                node.Attributes.RemoveNamedItem(name)
            Else
                attr.InnerText = value
            End If
        Else
            If value <> "" Then
                attr = node.OwnerDocument.CreateAttribute(name)
                attr.InnerText = value
                node.Attributes.SetNamedItem(attr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the attribute even when the value is empty. SetNamedItem replaces any attribute that
    ''' already has the same name.
    ''' </summary>
    Private Sub AddXMLAttribute(ByVal name As String, ByVal value As String, ByVal node As Xml.XmlNode)
        Dim attr As Xml.XmlAttribute = node.OwnerDocument.CreateAttribute(name)
        attr.InnerText = value
        node.Attributes.SetNamedItem(attr)
    End Sub

    ''' <summary>
    ''' Creates the element through the node's owner document and appends it as the last child. It
    ''' returns the new element so callers can nest further content under it.
    ''' </summary>
    Private Function AddXMLElement(ByVal name As String, ByVal node As Xml.XmlNode) As Xml.XmlNode
        Dim newNode As Xml.XmlElement = node.OwnerDocument.CreateElement(name)
        node.AppendChild(newNode)
        Return newNode
    End Function

    '---------------------
    ' Main Items Functions
    '---------------------

    Private Function AddNewGroup(ByVal node As Xml.XmlNode) As Xml.XmlNode
        ' A Group is the container element that holds Item elements.
        Return AddXMLElement("Group", node)
    End Function

    ''' <summary>
    ''' Resolves the parent, takes its first child as the Group (creating one if the parent has no
    ''' children) and appends the new item to the end of that Group. A parentID that matches no item
    ''' makes FindNode return Nothing, and the HasChildNodes call then throws. The ID is not checked
    ''' for duplicates; lookups by ID always hit the first match in document order.
    ''' </summary>
    Public Sub AddNewItem(ByVal parentID As String, ByVal itemID As String, ByVal itemName As String)
        Dim parentNode As Xml.XmlNode
        Dim itemNode As Xml.XmlNode

        If parentID = PANEL_ROOT_ITEM_ID Then
            parentNode = xmlPanel.DocumentElement
        Else
            parentNode = FindNode(parentID)
        End If

        ' Create group if not exist
        If Not parentNode.HasChildNodes Then
            parentNode = AddNewGroup(parentNode)
        Else
            ' Relies on the Group being the parent's first child.
            parentNode = parentNode.FirstChild
        End If

        ' Create new item
        itemNode = AddXMLElement("Item", parentNode)
        ' ID and Caption are always written, even if empty, unlike SetXMLAttribute, which would
        ' skip an empty value.
        AddXMLAttribute("ID", itemID, itemNode)
        AddXMLAttribute("Caption", itemName, itemNode)

        ' if panel root level, then add more group
        If parentID = PANEL_ROOT_ITEM_ID Then
            ' Only top-level items get their own empty Group at creation. Nested items get one the
            ' first time a child is added to them.
            AddNewGroup(itemNode)
        End If

    End Sub


    ''' <summary>
    ''' Removes the item together with its whole subtree. If the item sat in a top-level Group, one
    ''' whose parent is the root, and that Group is now empty, the Group is removed too. An empty
    ''' nested Group stays under its parent item, so later adds, MoveRight and group-property calls
    ''' still find a first child there.
    ''' </summary>
    Public Sub RemoveItem(ByVal itemID As String)
        Dim itemNode As Xml.XmlNode = FindNode(itemID)
        Dim parentNode As Xml.XmlNode = itemNode.ParentNode

        parentNode.RemoveChild(itemNode)

        If parentNode.ParentNode Is xmlPanel.DocumentElement AndAlso Not parentNode.HasChildNodes Then
            parentNode.ParentNode.RemoveChild(parentNode)

        End If

    End Sub

    ''' <summary>
    ''' Moves the item one place earlier within its own Group. It returns False if the item is
    ''' already first. InsertBefore on a node already in the tree first detaches it, so this is a
    ''' swap. For example, A,B,C with MoveUp("C") gives A,C,B.
    ''' </summary>
    Public Function MoveUp(ByVal itemID As String) As Boolean
        Dim itemNode As Xml.XmlNode = FindNode(itemID)

        If itemNode.PreviousSibling Is Nothing Then Return False

        Dim parentNode As Xml.XmlNode = itemNode.ParentNode
        Dim prevItemNode As Xml.XmlNode = itemNode.PreviousSibling
        parentNode.InsertBefore(itemNode, prevItemNode)

        Return True
    End Function

    ''' <summary>
    ''' Mirror of MoveUp. InsertAfter detaches the item and places it after its next sibling, so
    ''' A,B,C with MoveDown("A") gives B,A,C. It returns False when the item is already last.
    ''' </summary>
    Public Function MoveDown(ByVal itemID As String) As Boolean
        Dim itemNode As Xml.XmlNode = FindNode(itemID)

        If itemNode.NextSibling Is Nothing Then Return False

        Dim parentNode As Xml.XmlNode = itemNode.ParentNode
        Dim nextItemNode As Xml.XmlNode = itemNode.NextSibling
        parentNode.InsertAfter(itemNode, nextItemNode)

        Return True
    End Function

    ''' <summary>
    ''' Outdents the item one level. The chain is item → Group → parent item → outer Group, and the
    ''' item is placed in the outer Group directly after its former parent item. Top-level items,
    ''' whose Group sits under the root, return False. For example, [P[X,Y]] with MoveLeft("X")
    ''' gives [P[Y], X]. P keeps its Group even if it is now empty.
    ''' </summary>
    Public Function MoveLeft(ByVal itemID As String) As Boolean
        Dim itemNode As Xml.XmlNode = FindNode(itemID)

        If itemNode.ParentNode.ParentNode Is xmlPanel.DocumentElement Then Return False

        Dim outerGroupNode As Xml.XmlNode = itemNode.ParentNode.ParentNode.ParentNode
        Dim parentItemNode As Xml.XmlNode = itemNode.ParentNode.ParentNode
        outerGroupNode.InsertAfter(itemNode, parentItemNode)

        ' The moved item gets a new empty Group appended if it has none, so it can take children
        ' and can later move right again.
        If Not itemNode.HasChildNodes Then AddNewGroup(itemNode)

        Return True
    End Function

    ''' <summary>
    ''' Indents the item under its previous sibling. It needs a previous sibling, and the item's own
    ''' Group must exist and be empty, so an item that already has sub-items cannot be indented. The
    ''' item's empty Group is dropped, and the item is appended as the last child of the previous
    ''' sibling's first child. That first child must already exist, or the AppendChild call fails.
    ''' </summary>
    Public Function MoveRight(ByVal itemID As String) As Boolean
        Dim itemNode As Xml.XmlNode = FindNode(itemID)

        If itemNode.PreviousSibling Is Nothing Or Not itemNode.HasChildNodes Then Return False
        If itemNode.FirstChild.HasChildNodes Then Return False

        Dim prevItemNode As Xml.XmlNode = itemNode.PreviousSibling
        Dim firstChildNode As Xml.XmlNode = itemNode.FirstChild
        itemNode.RemoveChild(firstChildNode)

        ' From here on the variable refers to the previous sibling's Group, not the sibling
        ' itself.
        prevItemNode = prevItemNode.FirstChild
        prevItemNode.AppendChild(itemNode)

        Return True
    End Function

    ''' <summary>
    ''' Returns the root for the sentinel ID. For any other ID it returns the first Item anywhere in
    ''' the document whose ID attribute matches, or Nothing when none does.
    ''' </summary>
    Private Function FindNode(ByVal itemID As String) As Xml.XmlNode
        If itemID = PANEL_ROOT_ITEM_ID Then
            Return xmlPanel.DocumentElement
        Else
            ' Find node in XML structure
            Dim xpath As String = "//Item [@ID=""" & itemID & """]"
            Return xmlPanel.DocumentElement.SelectSingleNode(xpath)
        End If
    End Function

    ''' <summary>
    ''' Return an Item's ID from a XML Node
    ''' </summary>
    ''' <param name="node">XML Node</param>
    Public Function GetItemID(ByVal node As Xml.XmlNode) As String
        ' Reads the ID attribute, falling back to the "_itemID" default when the attribute is
        ' absent.
        Return GetXMLAttribute("ID", node, "_itemID")
    End Function

    ''' <summary>
    ''' Return an Item's Name from a XML Node
    ''' </summary>
    ''' <param name="node">XML Node</param>
    Public Function GetItemName(ByVal node As Xml.XmlNode) As String
        ' Reads the Caption attribute, falling back to the "_itemCaption" default when the
        ' attribute is absent.
        Return GetXMLAttribute("Caption", node, "_itemCaption")
    End Function

    '------------------------
    ' Panel Property Actions
    '------------------------
    Public Sub SetPanelProperty(ByVal name As String, ByVal value As String)
        ' Panel properties live as attributes on the root element. An empty value removes the
        ' attribute, which restores the default.
        Dim node As Xml.XmlNode = xmlPanel.DocumentElement
        SetXMLAttribute(name, value, node)
    End Sub

    Public Function GetPanelProperty(ByVal name As String) As String
        Dim node As Xml.XmlNode = xmlPanel.DocumentElement
        ' The default key is "_panel" plus the name, so the name must be given without that
        ' prefix.
        Return GetXMLAttribute(name, node, "_panel" & name)
    End Function

    '-------------------------
    ' Group Property Actions
    '-------------------------
    Public Sub SetGroupProperty(ByVal itemID As String, ByVal name As String, ByVal value As String)
        ' First child is group element
        Dim node As Xml.XmlNode = FindNode(itemID).FirstChild
        ' For the root sentinel, FindNode returns the root itself, so this writes to the root's
        ' first Group, not to an item's Group.
        SetXMLAttribute(name, value, node)
    End Sub

    Public Function GetGroupProperty(ByVal itemID As String, ByVal name As String) As String
        ' First child is group element
        Dim node As Xml.XmlNode = FindNode(itemID).FirstChild
        ' Defaults come from "_group" plus the name. For example, "Display" falls back to
        ' "InitiallyOpen" when the attribute is absent.
        Return GetXMLAttribute(name, node, "_group" & name)
    End Function

    '-------------------------
    ' Item Property Actions
    '-------------------------
    Public Sub SetItemProperty(ByVal itemID As String, ByVal name As String, ByVal value As String)
        Dim node As Xml.XmlNode = FindNode(itemID)
        ' Writes directly on the Item element. An unknown ID gives Nothing here and the call
        ' fails.
        SetXMLAttribute(name, value, node)
    End Sub

    Public Function GetItemProperty(ByVal itemID As String, ByVal name As String) As String
        Dim node As Xml.XmlNode = FindNode(itemID)
        ' Defaults come from "_item" plus the name. For example, "Type" falls back to "Text" when
        ' the attribute is absent.
        Return GetXMLAttribute(name, node, "_item" & name)
    End Function

End Class
