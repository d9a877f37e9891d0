Imports System.Drawing
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Xml
Imports Microsoft.Web.UI.WebControls
''' <summary>
''' Runs a page that edits a menu held as XML in txtXml. The first request fills the dropdowns in mp
''' and picks a source. Each postback rebuilds the field menu from txtXml and rebuilds tv from it.
''' An event handler then changes menu, and SaveMenuXml writes the result back to txtXml; at
''' PreRender the XML and the CSS text in txtMenuCss are handed to um. The selection travels in
''' selectedItemID and tv.SelectedNodeIndex, and RefreshTabs uses it to choose which ts items are
''' enabled and which property fields are filled. A menu comes from a file inside the MenuFolder
''' setting, from three OleDb tables keyed by a menu ID, or starts blank, and is saved back either
''' way; lblMenuModified marks unsaved changes and gates a client-side confirmation.
''' </summary>
Public Class MenuDesignerPage
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents imgKaramasoft As System.Web.UI.WebControls.Image
    Protected WithEvents lblHeader As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the whole menu XML between requests. LoadMenuXml reads it at the start of each
    ''' postback and SaveMenuXml writes it back, so an edit that never reaches SaveMenuXml is gone
    ''' on the next request.
    ''' </summary>
    Protected WithEvents txtXml As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Keeps the last number used for new item IDs across postbacks. ibAddItem_Click increments it,
    ''' LoadBlankMenu resets it to 0, and the file and database loads set it to the highest ItemN
    ''' suffix in the loaded menu.
    ''' </summary>
    Protected WithEvents txtItemCount As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMenuSource As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents lblDHTMLMenu As System.Web.UI.WebControls.Label
    Protected WithEvents lblMenuTree As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Shown while the menu differs from what was last loaded or saved. A hidden control is not
    ''' rendered, so the client script added in Page_Load finds no element with this ID and skips
    ''' its confirmation.
    ''' </summary>
    Protected WithEvents lblMenuModified As System.Web.UI.WebControls.Label
    Protected WithEvents lblMenuProperties As System.Web.UI.WebControls.Label
    Protected WithEvents lblConnStr As System.Web.UI.WebControls.Label
    Protected WithEvents lblCopyright As System.Web.UI.WebControls.Label
    Protected WithEvents tv As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents ts As Microsoft.Web.UI.WebControls.TabStrip
    Protected WithEvents mp As Microsoft.Web.UI.WebControls.MultiPage
    Protected WithEvents txtMenuCss As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMenuCss As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Path of the menu file to open or save; SaveCssFile also uses its folder to place a CSS file
    ''' beside the menu.
    ''' </summary>
    Protected WithEvents BrowseText As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents ibAddItem As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibMoveUp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibMoveDown As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibMoveLeft As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibMoveRight As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibRefreshMenu As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibSaveMenu As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibOpenMenu As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibNewMenu As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgLblLeft2 As System.Web.UI.WebControls.Image
    Protected WithEvents imgLblLeft1 As System.Web.UI.WebControls.Image
    Protected WithEvents imgLblLeft3 As System.Web.UI.WebControls.Image
    Protected WithEvents imgLblLeft4 As System.Web.UI.WebControls.Image
    Protected WithEvents imgLblLeft5 As System.Web.UI.WebControls.Image
    Protected WithEvents imgLblLeft6 As System.Web.UI.WebControls.Image
    Protected WithEvents txtConnStr As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMenuID As System.Web.UI.WebControls.TextBox
    Protected WithEvents ibOpenDB As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibSaveDB As System.Web.UI.WebControls.ImageButton
    Protected WithEvents um As Karamasoft.WebControls.UltimateMenu

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' ID given to the root node that ClearTreeView creates. selectedItemID holds this value
    ''' whenever the root is selected, and it is also the ID ibDelete_Click reads from the parent of
    ''' a top-level item.
    ''' </summary>
    Private Const MENU_ROOT_ITEM_ID As String = "Menu Root"
    ''' <summary>
    ''' These two texts fill the PathFindingMethod list in InitializeMenuTab, so a stored
    ''' PathFindingMethod value must be one of them for LoadMenuProperties to select it.
    ''' </summary>
    Private Const MATCH_PATH_AND_QUERY As String = "MatchPathAndQuery"
    Private Const MATCH_PATH_ONLY As String = "MatchPathOnly"
    ''' <summary>
    ''' Sentinel that GetRegistryValue returns when the key or value cannot be read;
    ''' IEWebControlsInstalled compares the result against it.
    ''' </summary>
    Private Const STRING_NOT_FOUND_IN_REGISTRY As String = "StringNotFoundInRegistry"
    ''' <summary>
    ''' A new page instance is built for every request, so on a postback this object starts empty
    ''' until LoadMenuXml fills it from txtXml.
    ''' </summary>
    Dim menu As New MenuDesignerCore
    ''' <summary>
    ''' ID of the item that edits apply to. Page_Load takes it from the selected node of tv; the
    ''' load and edit methods set it before RefreshPage so LoadGroup can select the matching node.
    ''' </summary>
    Dim selectedItemID As String
    ''' <summary>
    ''' Counts the group rows inserted by SaveGroupToDB during one save. Because it starts at 0 on
    ''' each request, the groups get IDs Group1, Group2 and so on, in the depth-first order
    ''' SaveItemsToDB visits them.
    ''' </summary>
    Dim groupCount As Integer = 0

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            InitializeControls()
            If Not (Page.IsPostBack) Then
                ' Dropdown items are added only on the first request; on postbacks they come back
                ' from view state, so calling InitializeTabs again would add every choice a second
                ' time.
                If IEWebControlsInstalled() Then
                    'Microsoft IE WebControls is properly installed.
                    InitializeTabs()
                    ' The query-string values menuFile, dbConnStr and dbMenuID, when present,
                    ' prefill the three source fields before the source is chosen.
                    If Request.Item("menuFile") IsNot Nothing Then
                        BrowseText.Value = Request.Item("menuFile")
                    End If
                    If Request.Item("dbConnStr") IsNot Nothing Then
                        txtConnStr.Text = Request.Item("dbConnStr")
                    End If
                    If Request.Item("dbMenuID") IsNot Nothing Then
                        txtMenuID.Text = Request.Item("dbMenuID")
                    End If
                    ' Sources are tried in order: an existing file inside the menu folder, then
                    ' the database when both the connection string and the menu ID are filled,
                    ' otherwise a blank menu. A menuFile that does not exist or lies outside the
                    ' folder falls through to the blank branch, where ChangeCssFile may still
                    ' apply a cssFile query value.
                    If (BrowseText.Value <> "") AndAlso (IO.File.Exists(BrowseText.Value) = True) AndAlso InMenuFolder(BrowseText.Value) Then
                        'Load the menu from the file
                        LoadMenuFromFile()
                    ElseIf (txtConnStr.Text <> "") And (txtMenuID.Text <> "") Then
                        'Load the menu from the database
                        LoadMenuFromDatabase()
                    Else
                        LoadBlankMenu()
                        If (BrowseText.Value <> "") Then
                            'Change the css file if the new one is provided
                            ChangeCssFile(BrowseText.Value)
                        End If
                    End If
                Else
                    ' Reached when IEWebControlsInstalled returns False; no tabs are filled and no
                    ' menu is loaded on this request.
                    lblStatus.Text = "<A HREF=""Documents/FAQ.htm#Q2"" target=""_blank""><font color=red>Menu tree cannot be loaded. Click here to see FAQ about Microsoft IE WebControls.</font></A>"
                End If
            Else
                'Ask for confirmation before replacing the current menu
                If ibNewMenu.Attributes("onclick") Is Nothing Then
                    ' The confirm runs only when an element with ID lblMenuModified exists, that
                    ' is, while the label is visible. Returning false from onclick cancels the
                    ' button's postback. Checking for an existing onclick first stops the script
                    ' from being added twice.
                    ibNewMenu.Attributes.Add("onclick", "return (!document.getElementById('lblMenuModified') || confirm('Please make sure you saved your current menu. Are you sure you want to open a new one?'));")
                End If
                If ibOpenMenu.Attributes("onclick") Is Nothing Then
                    ibOpenMenu.Attributes.Add("onclick", "return (!document.getElementById('lblMenuModified') || confirm('Please make sure you saved your current menu. Are you sure you want to open a new one?'));")
                End If
                If ibOpenDB.Attributes("onclick") Is Nothing Then
                    ' Opening from the database uses the same gate as New and Open.
                    ibOpenDB.Attributes.Add("onclick", "return (!document.getElementById('lblMenuModified') || confirm('Please make sure you saved your current menu. Are you sure you want to open a new one?'));")
                End If

                'PostBack event - show different tabs depending on command sender
                LoadMenuXml()
                ' The index is read before LoadMenuIntoTreeView because ClearTreeView replaces the
                ' root. LoadGroup reselects only a node whose ID equals selectedItemID, and that
                ' field is still unset at this point.
                Dim i As String = tv.SelectedNodeIndex
                LoadMenuIntoTreeView()
                ' The selection is restored by position. The rebuilt tree comes from the same
                ' txtXml that the previous response was rendered from, so the same index reaches
                ' the same item.
                tv.SelectedNodeIndex = i
                ' Taking the ID from the restored node lets the handlers that run after Load act
                ' on the item the user had selected.
                selectedItemID = tv.GetNodeFromIndex(i).ID
                ' Clears the message from the previous response; a handler that runs later in this
                ' request may set a new one.
                lblStatus.Text = ""
            End If
        Catch ex As Exception
            ' Any exception in either branch reports this message, including GetNodeFromIndex
            ' finding no node for the saved index.
            lblStatus.Text = "<A HREF=""Documents/FAQ.htm#Q2"" target=""_blank""><font color=red>Menu tree cannot be loaded. Click here to see FAQ about Microsoft IE WebControls.</font></A>"
        End Try
    End Sub

    ''' <summary>
    ''' Returns True unless the IEWebControlsInstalled app setting is exactly the string False. A
    ''' missing setting reads as Nothing, fails that comparison and also returns True. Only with
    ''' False does the registry lookup decide.
    ''' </summary>
    Private Function IEWebControlsInstalled() As Boolean
        'If the IEWebControlsInstalled application setting is "False",
        'look up Microsoft IE WebControls in the registry.
        Dim keyName As String
        keyName = System.Web.Configuration.WebConfigurationManager.AppSettings("IEWebControlsInstalled")
        If (keyName = "False") Then
            Dim regValue As String
            'Retrieve value in Registry
            regValue _
                = GetRegistryValue("SOFTWARE\Microsoft\.NETFramework\AssemblyFolders\IEWebControls\", "")
            ' The lookup asks for the key's default value, named by the empty string. Any failure
            ' comes back as the sentinel, so False means the key or its default value could not be
            ' read.
            If regValue = STRING_NOT_FOUND_IN_REGISTRY Then
                'Microsoft IE WebControls is not installed.
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    '' Function to retrieve value from Windows Registry
    '' Inputs Registry key name and value name
    Private Function GetRegistryValue(ByVal sKey As String, ByVal sStr As String) As String
        ' Opens the named subkey of HKEY_LOCAL_MACHINE read-only and returns the requested value,
        ' or the sentinel when the value is absent. When the subkey is missing, OpenSubKey returns
        ' Nothing, the GetValue call throws, and the Catch returns the sentinel as well.
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing
        'Create RegistryKey object
        Try
            ' Access LOCAL_MACHINE key.
            regKey = Microsoft.Win32.Registry.LocalMachine
            'Open Registry Key
            regKey = regKey.OpenSubKey(sKey)
            'Retrieve Value
            GetRegistryValue = regKey.GetValue(sStr, STRING_NOT_FOUND_IN_REGISTRY)
            Exit Function
        Catch e As System.Exception
            GetRegistryValue = STRING_NOT_FOUND_IN_REGISTRY
            Exit Function
        Finally
            ' Finally still runs after Exit Function and closes the opened subkey; when OpenSubKey
            ' returned Nothing the variable is Nothing and nothing is closed.
            If Not (regKey Is Nothing) Then regKey.Close()
        End Try
    End Function

    ''' <summary>
    ''' PreRender comes after every postback event handler, so um receives the XML and CSS as they
    ''' stand after this request's edits.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        'Set the XML source for the menu live demo 
        'with the current menu XML in the textbox
        um.MenuSourceXml = txtXml.Text
        um.MenuCssText = txtMenuCss.Text
    End Sub

    ''' <summary>
    ''' Runs on every request, before the postback check, so the label's text, font, colours and
    ''' absolute position are set on each request.
    ''' </summary>
    Private Sub InitializeControls()
        Page.ID = "UltimateMenuDesigner"
        'Set copyright label
        lblCopyright.Text = "© 2005 Northwind Web Tools. All rights reserved."
        lblCopyright.Visible = True
        lblCopyright.Font.Name = "Verdana"
        lblCopyright.Font.Size = FontUnit.Point(8)
        lblCopyright.BackColor = Color.White
        lblCopyright.ForeColor = Color.SteelBlue
        lblCopyright.Style.Add("POSITION", "absolute")
        lblCopyright.Style.Add("LEFT", "5px")
        lblCopyright.Style.Add("TOP", "598px")
        lblCopyright.Style.Add("Z-INDEX", "999")
    End Sub

    ''' <summary>
    ''' Resets to an empty menu with the root selected and the item counter at 0, so the first added
    ''' item becomes Item1. lblMenuModified is hidden last because SaveMenuXml, inside RefreshPage,
    ''' shows it whenever the new XML differs from what txtXml held.
    ''' </summary>
    Private Sub LoadBlankMenu()
        menu.LoadBlank()
        'txtMenuCssFile is initially empty
        txtMenuCss.Text = ""
        txtItemCount.Text = "0"
        selectedItemID = MENU_ROOT_ITEM_ID
        RefreshPage()
        ' LoadMenuProperties also reloads the CSS text from the blank menu's CssFile property;
        ' txtMenuCss was cleared first, so it stays empty when no file is found.
        LoadMenuProperties()
        lblMenuModified.Visible = False
    End Sub

    Private Sub LoadMenuXml()
        ' Must run before any handler that reads or edits menu on a postback, because menu starts
        ' empty on each request.
        menu.LoadXml(txtXml.Text)
    End Sub

    ''' <summary>
    ''' Compares before overwriting, so only a real change in the XML sets the modified flag. The
    ''' assignment to txtXml is what carries the change into the next postback.
    ''' </summary>
    Private Sub SaveMenuXml()
        If txtXml.Text <> menu.GetMenu Then
            lblMenuModified.Visible = True
        End If
        txtXml.Text = menu.GetMenu
    End Sub

    ''' <summary>
    ''' Order matters. SaveMenuXml stores the current XML. LoadMenuIntoTreeView rebuilds tv from it
    ''' and selects the node whose ID equals selectedItemID. RefreshTabs then reads that selection.
    ''' </summary>
    Private Sub RefreshPage()
        SaveMenuXml()
        LoadMenuIntoTreeView()
        RefreshTabs()
    End Sub

    ''' <summary>
    ''' Chooses the tab state from the selected node. For the root (index "0"), ts item 0 is
    ''' selected and enabled while items 2 and 4 are disabled. A node with children loads group and
    ''' item properties, selects 1, disables 0 and enables 2 and 4. A leaf loads item properties
    ''' only, selects 2 and leaves only 4 enabled of the three. For example, a top-level item with
    ''' two sub-items takes the middle branch.
    ''' </summary>
    Private Sub RefreshTabs()
        Dim i As String = tv.SelectedNodeIndex
        ' GetNodeFromIndex must find a node for the current index; the child count of that node
        ' separates parents from leaves.
        Dim childCount As Integer = tv.GetNodeFromIndex(i).Nodes.Count
        If i = "0" Then
            ts.SelectedIndex = 0
            ts.Items(0).Enabled = True
            ts.Items(2).Enabled = False
            ts.Items(4).Enabled = False
        ElseIf childCount > 0 Then
            LoadGroupProperties(selectedItemID)
            LoadItemProperties(selectedItemID)
            ts.SelectedIndex = 1
            ts.Items(0).Enabled = False
            ts.Items(2).Enabled = True
            ts.Items(4).Enabled = True
        Else
            LoadItemProperties(selectedItemID)
            ts.SelectedIndex = 2
            ts.Items(0).Enabled = False
            ts.Items(2).Enabled = False
            ts.Items(4).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Fills the fixed choices of every dropdown in mp. The property loaders later select items by
    ''' text, so these texts must match the values stored in the menu exactly.
    ''' </summary>
    Private Sub InitializeTabs()
        InitializeMenuTab()
        InitializeGroupTab()
        InitializeItemTab()
    End Sub

    Private Sub InitializeMenuTab()
        Dim ddl As DropDownList
        ' The first item added to each list is the one a DropDownList shows when no other item is
        ' marked selected.
        ddl = mp.FindControl("ddlMenu_Layout")
        ddl.Items.Add("Horizontal")
        ddl.Items.Add("Vertical")
        ddl = mp.FindControl("ddlMenu_ContextMenu")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ddl = mp.FindControl("ddlMenu_OpenOnClick")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ddl = mp.FindControl("ddlMenu_HighlightPath")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ddl = mp.FindControl("ddlMenu_DisableSelectedItem")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ddl = mp.FindControl("ddlMenu_PathFindingMethod")
        ddl.Items.Add(MATCH_PATH_AND_QUERY)
        ddl.Items.Add(MATCH_PATH_ONLY)
        ddl = mp.FindControl("ddlMenu_ShowPath")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ddl = mp.FindControl("ddlMenu_TabView")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ddl = mp.FindControl("ddlMenu_MenuOverlay")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ddl = mp.FindControl("ddlMenu_UseDefaultRightIcon")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
        ddl = mp.FindControl("ddlMenu_UseArrowForNoOnClick")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
        ddl = mp.FindControl("ddlMenu_MenuItemNowrap")
        ' The Nowrap lists offer Default besides True and False, so a stored Nowrap value must be
        ' one of these three texts.
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
        ddl = mp.FindControl("ddlMenu_DefaultItemNowrap")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
    End Sub

    Private Sub InitializeGroupTab()
        Dim ddl As DropDownList
        ddl = mp.FindControl("ddlGroup_Layout")
        ' Group Layout lists Vertical first, the reverse of the menu Layout list.
        ddl.Items.Add("Vertical")
        ddl.Items.Add("Horizontal")
        ' The helpers take ddl ByRef and reassign it to their own list. Each following step looks
        ' ddl up again, so that reassignment does not change which list receives the next items.
        InitializeLayoutVerticalOpenDirection(ddl)
        InitializeLayoutVerticalAlign(ddl)
        InitializeLayoutHorizontalOpenDirection(ddl)
        InitializeLayoutHorizontalAlign(ddl)
        ddl = mp.FindControl("ddlGroup_Scrolling")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ddl = mp.FindControl("ddlGroup_AutoScrollHeight")
        ddl.Items.Add("False")
        ddl.Items.Add("True")
        ' These filter texts must match the Select Case labels in LoadGroupProperties, which
        ' decide which filter panel is shown.
        ddl = mp.FindControl("ddlGroup_Filter")
        ddl.Items.Add("None")
        ddl.Items.Add("Transparent")
        ddl.Items.Add("Rotation")
        ddl.Items.Add("DropShadow")
        ddl.Items.Add("Gradient")
        ddl.Items.Add("Shadow")
        InitializeFilterBasicImage(ddl)
        InitializeFilterGradient(ddl)
        ' The transition texts likewise match the Select Case labels in LoadGroupProperties that
        ' pick the transition panel.
        ddl = mp.FindControl("ddlGroup_Transition")
        ddl.Items.Add("None")
        ddl.Items.Add("Fade")
        ddl.Items.Add("GradientWipe")
        ddl.Items.Add("Iris")
        ddl.Items.Add("Pixelate")
        ddl.Items.Add("RandomDissolve")
        ddl.Items.Add("Wheel")
        InitializeTransitionGradientWipe(ddl)
        InitializeTransitionIris(ddl)
        ddl = mp.FindControl("ddlGroup_DefaultItemNowrap")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
    End Sub

    Private Sub InitializeLayoutVerticalOpenDirection(ByRef ddl As DropDownList)
        ' Fills the list that LoadGroupProperties shows when the parent layout is not Vertical.
        ddl = mp.FindControl("ddlGroup_VerticalOpenDirection")
        ddl.Items.Add("Auto")
        ddl.Items.Add("Up")
        ddl.Items.Add("Down")
    End Sub

    Private Sub InitializeLayoutVerticalAlign(ByRef ddl As DropDownList)
        ddl = mp.FindControl("ddlGroup_VerticalAlign")
        ddl.Items.Add("Auto")
        ddl.Items.Add("Top")
        ddl.Items.Add("Middle")
        ddl.Items.Add("Bottom")
    End Sub

    ''' <summary>
    ''' Fills the list shown under a Vertical parent layout, as chosen in LoadGroupProperties.
    ''' </summary>
    Private Sub InitializeLayoutHorizontalOpenDirection(ByRef ddl As DropDownList)
        ddl = mp.FindControl("ddlGroup_HorizontalOpenDirection")
        ddl.Items.Add("Auto")
        ddl.Items.Add("Left")
        ddl.Items.Add("Right")
    End Sub

    Private Sub InitializeLayoutHorizontalAlign(ByRef ddl As DropDownList)
        ddl = mp.FindControl("ddlGroup_HorizontalAlign")
        ddl.Items.Add("Auto")
        ddl.Items.Add("Left")
        ddl.Items.Add("Center")
        ddl.Items.Add("Right")
    End Sub

    Private Sub InitializeFilterBasicImage(ByRef ddl As DropDownList)
        ' Offers the texts 0 to 3; the stored Filter_Rotation_Rotation value must be one of them
        ' to be selected.
        ddl = mp.FindControl("ddlGroup_Filter_Rotation_Rotation")
        ddl.Items.Add("0")
        ddl.Items.Add("1")
        ddl.Items.Add("2")
        ddl.Items.Add("3")
    End Sub

    Private Sub InitializeFilterGradient(ByRef ddl As DropDownList)
        ddl = mp.FindControl("ddlGroup_Filter_Gradient_GradientType")
        ddl.Items.Add("0")
        ddl.Items.Add("1")
    End Sub

    Private Sub InitializeTransitionGradientWipe(ByRef ddl As DropDownList)
        ddl = mp.FindControl("ddlGroup_Transition_GradientWipe_WipeStyle")
        ddl.Items.Add("0")
        ddl.Items.Add("1")
        ddl = mp.FindControl("ddlGroup_Transition_GradientWipe_Motion")
        ddl.Items.Add("Forward")
        ddl.Items.Add("Reverse")
    End Sub

    Private Sub InitializeTransitionIris(ByRef ddl As DropDownList)
        ddl = mp.FindControl("ddlGroup_Transition_Iris_IrisStyle")
        ddl.Items.Add("Circle")
        ddl.Items.Add("Cross")
        ddl.Items.Add("Diamond")
        ddl.Items.Add("Plus")
        ddl.Items.Add("Square")
        ddl.Items.Add("Star")
        ddl = mp.FindControl("ddlGroup_Transition_Iris_Motion")
        ddl.Items.Add("Out")
        ddl.Items.Add("In")
    End Sub

    ''' <summary>
    ''' Item types; their texts drive the panel switch in LoadItemProperties. Text is added first,
    ''' so index 0 is the Text entry that ddlItemType_OnSelectedIndexChanged falls back to.
    ''' </summary>
    Private Sub InitializeItemTab()
        Dim ddl As DropDownList
        ddl = mp.FindControl("ddlItem_Type")
        ddl.Items.Add("Text")
        ddl.Items.Add("Image")
        ddl.Items.Add("Separator")
        ddl.Items.Add("ServerControl")
        ddl = mp.FindControl("ddlItem_ItemNowrap")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
        ddl = mp.FindControl("ddlItem_Enabled")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
        ddl = mp.FindControl("ddlItem_Visible")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
    End Sub

    Private Sub ClearTreeView()
        ' Removes the node at position 0 and adds a fresh root, so position 0 again holds a
        ' childless node whose ID is the root constant, before LoadGroup adds the items.
        tv.Nodes(0).Remove()
        Dim rootItem As New Microsoft.Web.UI.WebControls.TreeNode
        rootItem.ID = MENU_ROOT_ITEM_ID
        rootItem.Text = "Menu"
        tv.Nodes.Add(rootItem)
    End Sub

    'This method loads the menu source xml (created by MenuDesignerCore object)
    'into the treeview control
    Private Sub LoadMenuIntoTreeView()
        Dim menuXml As New XmlDocument
        ' With no XmlResolver the document does not fetch external DTDs or entities while the menu
        ' XML is parsed.
        menuXml.XmlResolver = Nothing
        ClearTreeView()
        menuXml.LoadXml(menu.GetMenu)
        'Get first item in menu
        Dim item As XmlNode = menuXml.DocumentElement.FirstChild
        If Not (item Is Nothing) Then
            LoadGroup(item, tv.Nodes(0))
        End If
    End Sub

    ''' <summary>
    ''' Adds one node per child of groupNode and recurses into an item's first child, which is taken
    ''' as that item's sub-group. For example, Menu &gt; group &gt; (Item1 &gt; group &gt; Item2)
    ''' gives root &gt; Item1 &gt; Item2.
    ''' </summary>
    Private Sub LoadGroup(ByVal groupNode As XmlNode, ByVal parent As Microsoft.Web.UI.WebControls.TreeNode)
        Dim itemNodes As XmlNodeList = groupNode.ChildNodes
        Dim itemCount, idx As Integer
        Dim itemid, itemname As String
        itemCount = itemNodes.Count
        For idx = 0 To itemCount - 1
            Dim itemnode As XmlNode = itemNodes.Item(idx)
            itemid = menu.GetItemID(itemnode)
            itemname = menu.GetItemName(itemnode)
            ' A blank name shows as [Blank] in tv but the node keeps the item's real ID, so
            ' selection and edits still reach the right item.
            If itemname = "" Then
                itemname = "[Blank]"
            End If
            Dim item As New Microsoft.Web.UI.WebControls.TreeNode
            item.ID = itemid
            item.Text = itemname
            parent.Nodes.Add(item)
            ' Selects the node whose ID equals selectedItemID. GetNodeIndex is read after Add,
            ' once the node has its place under its parent.
            If item.ID = selectedItemID Then
                tv.SelectedNodeIndex = item.GetNodeIndex()
            End If
            If itemnode.HasChildNodes Then
                ' Recursion depth follows the nesting of the menu XML, one level per item that has
                ' children.
                LoadGroup(itemnode.FirstChild, item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills txtMenuCss from a CSS file. The path is rebuilt beside the menu file when three things
    ''' hold: a menuFile query value exists, the cssFile query value is not the text null, and the
    ''' path does not map to an existing application file. The new path is the folder of menuFile
    ''' plus the part of cssFile after its last slash. Otherwise the path is mapped under the
    ''' application.
    ''' </summary>
    Private Sub InitializeMenuCssText(ByVal cssFile As String)
        Try
            If Not (Request.Item("menuFile") Is Nothing) AndAlso (Request.Item("cssFile") <> "null") AndAlso IO.File.Exists(MapPath(cssFile)) = False Then
                Dim pos1, pos2 As Integer
                ' Example: menuFile C:\menus\main.xml and cssFile styles/menu.css give pos1 8 and
                ' pos2 6, so the path becomes C:\menus\ plus menu.css. With no separator the index
                ' is -1, and the +1 keeps the whole name.
                pos1 = Request.Item("menuFile").LastIndexOf("\")
                pos2 = cssFile.LastIndexOf("/")
                cssFile = Request.Item("menuFile").Substring( _
                    0, pos1 + 1) + cssFile.Substring(pos2 + 1)
                ' A rebuilt path outside the menu folder becomes empty, so File.Exists below fails
                ' and txtMenuCss keeps its current text.
                If Not InMenuFolder(cssFile) Then cssFile = ""
            Else
                cssFile = MapPath(cssFile)
            End If
            ' Only an existing file replaces txtMenuCss. The file and database loads clear the box
            ' beforehand, so a missing file leaves it empty.
            If IO.File.Exists(cssFile) Then
                Dim srMenuCssFile As New IO.StreamReader(cssFile)
                'Read cssFile, put contents into menuCssText
                Dim menuCssText As String = srMenuCssFile.ReadToEnd
                srMenuCssFile.Close()
                'Place menuCssText into txtMenuCss textbox
                txtMenuCss.Text = menuCssText
            End If
        Catch
            ' Any exception here is reported with this message, for example from MapPath on a path
            ' it rejects; Finally still copies txtMenuCss into um.
            lblStatus.Text = "CssFile is not a valid URL."
        Finally
            'Set the CSS for the menu live demo 
            'with the current menu CSS in the textbox
            um.MenuCssText = txtMenuCss.Text
        End Try
    End Sub

    ''' <summary>
    ''' Copies each menu-level property into its control in mp. Each dropdown is cleared with
    ''' SelectedIndex -1 before FindByText marks the stored value, because a DropDownList may not
    ''' hold two selected items. The stored value must equal a text added in InitializeMenuTab;
    ''' otherwise FindByText returns Nothing and setting Selected throws.
    ''' </summary>
    Private Sub LoadMenuProperties()
        CType(mp.FindControl("txtMenu_ScriptPath"), TextBox).Text = menu.GetMenuProperty("ScriptPath")
        CType(mp.FindControl("txtMenu_ImagePath"), TextBox).Text = menu.GetMenuProperty("ImagePath")
        CType(mp.FindControl("txtMenu_CssFile"), TextBox).Text = menu.GetMenuProperty("CssFile")
        ' Reading the CssFile property here is how the load methods refill txtMenuCss after
        ' clearing it.
        InitializeMenuCssText(menu.GetMenuProperty("CssFile"))
        CType(mp.FindControl("txtMenu_BaseURL"), TextBox).Text = menu.GetMenuProperty("BaseURL")
        CType(mp.FindControl("txtMenu_CurrentUser"), TextBox).Text = menu.GetMenuProperty("CurrentUser")
        CType(mp.FindControl("txtMenu_CurrentUserSessionVar"), TextBox).Text = menu.GetMenuProperty("CurrentUserSessionVar")
        CType(mp.FindControl("txtMenu_SourceFrame"), TextBox).Text = menu.GetMenuProperty("SourceFrame")
        CType(mp.FindControl("txtMenu_TargetFrame"), TextBox).Text = menu.GetMenuProperty("TargetFrame")
        CType(mp.FindControl("txtMenu_TargetFrameOffsetX"), TextBox).Text = menu.GetMenuProperty("TargetFrameOffsetX")
        CType(mp.FindControl("txtMenu_TargetFrameOffsetY"), TextBox).Text = menu.GetMenuProperty("TargetFrameOffsetY")

        Dim ddl As DropDownList

        'Layout - DropDownList
        ddl = mp.FindControl("ddlMenu_Layout")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("Layout")).Selected = True

        'ContextMenu - DropDownList
        ddl = mp.FindControl("ddlMenu_ContextMenu")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("ContextMenu")).Selected = True
        ' The context-menu panel is shown only for True, and its two fields are filled only then.
        ' ddlMenu_ContextMenu_OnSelectedIndexChanged calls this method again so the panel follows
        ' a change.
        If ddl.SelectedItem.Text = "True" Then
            CType(mp.FindControl("pnlMenu_ContextMenu"), Panel).Visible = True
            CType(mp.FindControl("txtMenu_ContextMenuSourceID"), TextBox).Text = menu.GetMenuProperty("ContextMenuSourceID")
            CType(mp.FindControl("txtMenu_ContextMenuFadeOverlap"), TextBox).Text = menu.GetMenuProperty("ContextMenuFadeOverlap")
        Else
            CType(mp.FindControl("pnlMenu_ContextMenu"), Panel).Visible = False
        End If

        'OpenOnClick - DropDownList
        ddl = mp.FindControl("ddlMenu_OpenOnClick")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("OpenOnClick")).Selected = True

        'HighlightPath - DropDownList
        ddl = mp.FindControl("ddlMenu_HighlightPath")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("HighlightPath")).Selected = True

        'DisableSelectedItem - DropDownList
        ddl = mp.FindControl("ddlMenu_DisableSelectedItem")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("DisableSelectedItem")).Selected = True

        'PathFindingMethod - DropDownList
        ddl = mp.FindControl("ddlMenu_PathFindingMethod")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("PathFindingMethod")).Selected = True

        'ShowPath - DropDownList
        ddl = mp.FindControl("ddlMenu_ShowPath")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("ShowPath")).Selected = True

        'TabView - DropDownList
        ddl = mp.FindControl("ddlMenu_TabView")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("TabView")).Selected = True

        'MenuOverlay - DropDownList
        ddl = mp.FindControl("ddlMenu_MenuOverlay")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("MenuOverlay")).Selected = True

        'UseDefaultRightIcon - DropDownList
        ddl = mp.FindControl("ddlMenu_UseDefaultRightIcon")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("UseDefaultRightIcon")).Selected = True

        'UseArrowForNoOnClick - DropDownList
        ddl = mp.FindControl("ddlMenu_UseArrowForNoOnClick")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("UseArrowForNoOnClick")).Selected = True

        CType(mp.FindControl("txtMenu_HideTimeout"), TextBox).Text = menu.GetMenuProperty("HideTimeout")
        CType(mp.FindControl("txtMenu_ShowTimeout"), TextBox).Text = menu.GetMenuProperty("ShowTimeout")
        CType(mp.FindControl("txtMenu_ScrollTimeout"), TextBox).Text = menu.GetMenuProperty("ScrollTimeout")
        CType(mp.FindControl("txtMenu_ScrollIncrement"), TextBox).Text = menu.GetMenuProperty("ScrollIncrement")
        CType(mp.FindControl("txtMenu_DefaultOffsetX"), TextBox).Text = menu.GetMenuProperty("DefaultOffsetX")
        CType(mp.FindControl("txtMenu_DefaultOffsetY"), TextBox).Text = menu.GetMenuProperty("DefaultOffsetY")
        CType(mp.FindControl("txtMenu_SelectedItemID"), TextBox).Text = menu.GetMenuProperty("SelectedItemID")
        CType(mp.FindControl("txtMenu_MenuCssClass"), TextBox).Text = menu.GetMenuProperty("MenuCssClass")
        CType(mp.FindControl("txtMenu_MenuItemCssClass"), TextBox).Text = menu.GetMenuProperty("MenuItemCssClass")
        CType(mp.FindControl("txtMenu_MenuItemOverCssClass"), TextBox).Text = menu.GetMenuProperty("MenuItemOverCssClass")
        CType(mp.FindControl("txtMenu_MenuItemClickCssClass"), TextBox).Text = menu.GetMenuProperty("MenuItemClickCssClass")
        CType(mp.FindControl("txtMenu_MenuItemSelectCssClass"), TextBox).Text = menu.GetMenuProperty("MenuItemSelectCssClass")
        CType(mp.FindControl("txtMenu_MenuItemOnPathCssClass"), TextBox).Text = menu.GetMenuProperty("MenuItemOnPathCssClass")
        CType(mp.FindControl("txtMenu_MenuItemWidth"), TextBox).Text = menu.GetMenuProperty("MenuItemWidth")
        CType(mp.FindControl("txtMenu_MenuItemHeight"), TextBox).Text = menu.GetMenuProperty("MenuItemHeight")

        'MenuItemNowrap - DropDownList
        ddl = mp.FindControl("ddlMenu_MenuItemNowrap")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("MenuItemNowrap")).Selected = True

        CType(mp.FindControl("txtMenu_DefaultGroupCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultGroupCssClass")
        CType(mp.FindControl("txtMenu_DefaultItemCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultItemCssClass")
        CType(mp.FindControl("txtMenu_DefaultItemOverCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultItemOverCssClass")
        CType(mp.FindControl("txtMenu_DefaultItemSelectCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultItemSelectCssClass")
        CType(mp.FindControl("txtMenu_DefaultItemOnPathCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultItemOnPathCssClass")
        CType(mp.FindControl("txtMenu_DefaultItemWidth"), TextBox).Text = menu.GetMenuProperty("DefaultItemWidth")
        CType(mp.FindControl("txtMenu_DefaultItemHeight"), TextBox).Text = menu.GetMenuProperty("DefaultItemHeight")

        'DefaultItemNowrap - DropDownList
        ddl = mp.FindControl("ddlMenu_DefaultItemNowrap")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetMenuProperty("DefaultItemNowrap")).Selected = True

        CType(mp.FindControl("txtMenu_DefaultLeftIconWidth"), TextBox).Text = menu.GetMenuProperty("DefaultLeftIconWidth")
        CType(mp.FindControl("txtMenu_DefaultLeftIconHeight"), TextBox).Text = menu.GetMenuProperty("DefaultLeftIconHeight")
        CType(mp.FindControl("txtMenu_DefaultRightIconWidth"), TextBox).Text = menu.GetMenuProperty("DefaultRightIconWidth")
        CType(mp.FindControl("txtMenu_DefaultRightIconHeight"), TextBox).Text = menu.GetMenuProperty("DefaultRightIconHeight")
        CType(mp.FindControl("txtMenu_DefaultDisabledItemCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultDisabledItemCssClass")
        CType(mp.FindControl("txtMenu_DefaultScrollArrowCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultScrollArrowCssClass")
        CType(mp.FindControl("txtMenu_DefaultScrollArrowOverCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultScrollArrowOverCssClass")
        CType(mp.FindControl("txtMenu_DefaultDisabledScrollArrowCssClass"), TextBox).Text = menu.GetMenuProperty("DefaultDisabledScrollArrowCssClass")

    End Sub

    ''' <summary>
    ''' Fills the group tab for the sub-group owned by itemID. Each set of panels is hidden first
    ''' and then shown per choice, so no panel from an earlier choice stays visible. Dropdowns
    ''' follow the rule in LoadMenuProperties: the stored text must be among the items added in
    ''' InitializeGroupTab.
    ''' </summary>
    Private Sub LoadGroupProperties(ByVal itemID As String)
        Dim ddl As DropDownList
        Dim parentItemID As String

        'Layout - DropDownList
        ddl = mp.FindControl("ddlGroup_Layout")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Layout")).Selected = True

        CType(mp.FindControl("pnlGroup_VerticalOpenDirection"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_HorizontalAlign"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_HorizontalOpenDirection"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_VerticalAlign"), Panel).Visible = False

        'The open direction and alignment depend on the layout of the parent group
        Dim parentNode As XmlNode = menu.FindNode(itemID).ParentNode.ParentNode
        Dim layout As String
        If parentNode.Name = "Menu" Then
            layout = menu.GetMenuProperty("Layout")
        Else
            parentItemID = menu.GetItemID(parentNode)
            layout = menu.GetGroupProperty(parentItemID, "Layout")
        End If
        ' Under a Vertical parent the sub-group gets a horizontal open direction and a vertical
        ' alignment; under any other layout it gets a vertical open direction and a horizontal
        ' alignment.
        If layout = "Vertical" Then
            CType(mp.FindControl("pnlGroup_HorizontalOpenDirection"), Panel).Visible = True
            'HorizontalOpenDirection - DropDownList
            ddl = mp.FindControl("ddlGroup_HorizontalOpenDirection")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(menu.GetGroupProperty(itemID, "HorizontalOpenDirection")).Selected = True

            CType(mp.FindControl("pnlGroup_VerticalAlign"), Panel).Visible = True
            'VerticalAlign - DropDownList
            ddl = mp.FindControl("ddlGroup_VerticalAlign")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(menu.GetGroupProperty(itemID, "VerticalAlign")).Selected = True
        Else
            CType(mp.FindControl("pnlGroup_VerticalOpenDirection"), Panel).Visible = True
            'VerticalOpenDirection - DropDownList
            ddl = mp.FindControl("ddlGroup_VerticalOpenDirection")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(menu.GetGroupProperty(itemID, "VerticalOpenDirection")).Selected = True

            CType(mp.FindControl("pnlGroup_HorizontalAlign"), Panel).Visible = True
            'HorizontalAlign - DropDownList
            ddl = mp.FindControl("ddlGroup_HorizontalAlign")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(menu.GetGroupProperty(itemID, "HorizontalAlign")).Selected = True
        End If

        'Scrolling - DropDownList
        ddl = mp.FindControl("ddlGroup_Scrolling")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Scrolling")).Selected = True
        If ddl.SelectedItem.Text = "True" Then
            CType(mp.FindControl("pnlGroup_Scroll"), Panel).Visible = True
            ' Unlike the direction panels, the scroll panels depend on this group's own Layout:
            ' Vertical shows the height settings, anything else shows the width.
            If (menu.GetGroupProperty(itemID, "Layout") = "Vertical") Then
                CType(mp.FindControl("pnlGroup_VerticalScroll"), Panel).Visible = True
                CType(mp.FindControl("pnlGroup_HorizontalScroll"), Panel).Visible = False

                'AutoScrollHeight - DropDownList
                ddl = mp.FindControl("ddlGroup_AutoScrollHeight")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(menu.GetGroupProperty(itemID, "AutoScrollHeight")).Selected = True

                CType(mp.FindControl("txtGroup_ScrollHeight"), TextBox).Text = menu.GetGroupProperty(itemID, "ScrollHeight")
            Else
                CType(mp.FindControl("pnlGroup_VerticalScroll"), Panel).Visible = False
                CType(mp.FindControl("pnlGroup_HorizontalScroll"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_ScrollWidth"), TextBox).Text = menu.GetGroupProperty(itemID, "ScrollWidth")
            End If

            CType(mp.FindControl("txtGroup_ScrollArrowCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "ScrollArrowCssClass")
            CType(mp.FindControl("txtGroup_ScrollArrowOverCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "ScrollArrowOverCssClass")
            CType(mp.FindControl("txtGroup_DisabledScrollArrowCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "DisabledScrollArrowCssClass")
        Else
            CType(mp.FindControl("pnlGroup_Scroll"), Panel).Visible = False
        End If

        'Filter - DropDownList
        ddl = mp.FindControl("ddlGroup_Filter")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Filter")).Selected = True

        CType(mp.FindControl("pnlGroup_Filter_Transparent_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Filter_Rotation_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Filter_DropShadow_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Filter_Gradient_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Filter_Shadow_"), Panel).Visible = False
        ' None shows no filter panel, and any text not listed also leaves all five hidden.
        Select Case ddl.SelectedItem.Text
            Case "None"
            Case "Transparent"
                CType(mp.FindControl("pnlGroup_Filter_Transparent_"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_Filter_Transparent_Opacity"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_Transparent_Opacity")
            Case "Rotation"
                CType(mp.FindControl("pnlGroup_Filter_Rotation_"), Panel).Visible = True
                'Filter_Rotation_Rotation - DropDownList
                ddl = mp.FindControl("ddlGroup_Filter_Rotation_Rotation")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Filter_Rotation_Rotation")).Selected = True
            Case "DropShadow"
                CType(mp.FindControl("pnlGroup_Filter_DropShadow_"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_Filter_DropShadow_Color"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_DropShadow_Color")
                CType(mp.FindControl("txtGroup_Filter_DropShadow_OffsetX"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_DropShadow_OffsetX")
                CType(mp.FindControl("txtGroup_Filter_DropShadow_OffsetY"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_DropShadow_OffsetY")
            Case "Gradient"
                CType(mp.FindControl("pnlGroup_Filter_Gradient_"), Panel).Visible = True
                'Filter_Gradient_GradientType - DropDownList
                ddl = mp.FindControl("ddlGroup_Filter_Gradient_GradientType")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Filter_Gradient_GradientType")).Selected = True

                CType(mp.FindControl("txtGroup_Filter_Gradient_StartColor"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_Gradient_StartColor")
                CType(mp.FindControl("txtGroup_Filter_Gradient_EndColor"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_Gradient_EndColor")
            Case "Shadow"
                CType(mp.FindControl("pnlGroup_Filter_Shadow_"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_Filter_Shadow_Direction"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_Shadow_Direction")
                CType(mp.FindControl("txtGroup_Filter_Shadow_Color"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_Shadow_Color")
                CType(mp.FindControl("txtGroup_Filter_Shadow_Strength"), TextBox).Text = menu.GetGroupProperty(itemID, "Filter_Shadow_Strength")
        End Select

        'Transition - DropDownList
        ddl = mp.FindControl("ddlGroup_Transition")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Transition")).Selected = True

        CType(mp.FindControl("pnlGroup_Transition_Fade_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_GradientWipe_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_Iris_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_Pixelate_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_RandomDissolve_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_Wheel_"), Panel).Visible = False
        ' Only the panel of the chosen transition is shown and filled; None and unlisted texts
        ' leave all six hidden.
        Select Case ddl.SelectedItem.Text
            Case "None"
            Case "Fade"
                CType(mp.FindControl("pnlGroup_Transition_Fade_"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_Transition_Fade_Overlap"), TextBox).Text = menu.GetGroupProperty(itemID, "Transition_Fade_Overlap")
            Case "GradientWipe"
                CType(mp.FindControl("pnlGroup_Transition_GradientWipe_"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_Transition_GradientWipe_GradientSize"), TextBox).Text = menu.GetGroupProperty(itemID, "Transition_GradientWipe_GradientSize")

                'Transition_GradientWipe_WipeStyle - DropDownList
                ddl = mp.FindControl("ddlGroup_Transition_GradientWipe_WipeStyle")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Transition_GradientWipe_WipeStyle")).Selected = True

                'Transition_GradientWipe_Motion - DropDownList
                ddl = mp.FindControl("ddlGroup_Transition_GradientWipe_Motion")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Transition_GradientWipe_Motion")).Selected = True

                CType(mp.FindControl("txtGroup_Transition_GradientWipe_Duration"), TextBox).Text = menu.GetGroupProperty(itemID, "Transition_GradientWipe_Duration")
            Case "Iris"
                CType(mp.FindControl("pnlGroup_Transition_Iris_"), Panel).Visible = True

                'Transition_Iris_IrisStyle - DropDownList
                ddl = mp.FindControl("ddlGroup_Transition_Iris_IrisStyle")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Transition_Iris_IrisStyle")).Selected = True

                'Transition_Iris_Motion - DropDownList
                ddl = mp.FindControl("ddlGroup_Transition_Iris_Motion")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(menu.GetGroupProperty(itemID, "Transition_Iris_Motion")).Selected = True
            Case "Pixelate"
                CType(mp.FindControl("pnlGroup_Transition_Pixelate_"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_Transition_Pixelate_MaxSquare"), TextBox).Text = menu.GetGroupProperty(itemID, "Transition_Pixelate_MaxSquare")
            Case "RandomDissolve"
                CType(mp.FindControl("pnlGroup_Transition_RandomDissolve_"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_Transition_RandomDissolve_Duration"), TextBox).Text = menu.GetGroupProperty(itemID, "Transition_RandomDissolve_Duration")
            Case "Wheel"
                CType(mp.FindControl("pnlGroup_Transition_Wheel_"), Panel).Visible = True
                CType(mp.FindControl("txtGroup_Transition_Wheel_Spokes"), TextBox).Text = menu.GetGroupProperty(itemID, "Transition_Wheel_Spokes")
        End Select

        CType(mp.FindControl("txtGroup_OffsetX"), TextBox).Text = menu.GetGroupProperty(itemID, "OffsetX")
        CType(mp.FindControl("txtGroup_OffsetY"), TextBox).Text = menu.GetGroupProperty(itemID, "OffsetY")
        CType(mp.FindControl("txtGroup_GroupCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "GroupCssClass")
        CType(mp.FindControl("txtGroup_DefaultItemCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultItemCssClass")
        CType(mp.FindControl("txtGroup_DefaultItemOverCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultItemOverCssClass")
        CType(mp.FindControl("txtGroup_DefaultItemSelectCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultItemSelectCssClass")
        CType(mp.FindControl("txtGroup_DefaultItemOnPathCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultItemOnPathCssClass")
        CType(mp.FindControl("txtGroup_DefaultItemWidth"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultItemWidth")
        CType(mp.FindControl("txtGroup_DefaultItemHeight"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultItemHeight")

        'DefaultItemNowrap - DropDownList
        ddl = mp.FindControl("ddlGroup_DefaultItemNowrap")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetGroupProperty(itemID, "DefaultItemNowrap")).Selected = True

        CType(mp.FindControl("txtGroup_DefaultLeftIconWidth"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultLeftIconWidth")
        CType(mp.FindControl("txtGroup_DefaultLeftIconHeight"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultLeftIconHeight")
        CType(mp.FindControl("txtGroup_DefaultRightIconWidth"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultRightIconWidth")
        CType(mp.FindControl("txtGroup_DefaultRightIconHeight"), TextBox).Text = menu.GetGroupProperty(itemID, "DefaultRightIconHeight")
        CType(mp.FindControl("txtGroup_DisabledItemCssClass"), TextBox).Text = menu.GetGroupProperty(itemID, "DisabledItemCssClass")
    End Sub

    ''' <summary>
    ''' Fills the item tab. The Type value sets which panels are visible, and the blocks after the
    ''' Select Case read those Visible flags to decide which fields to fill, so the switch must run
    ''' first.
    ''' </summary>
    Private Sub LoadItemProperties(ByVal itemID As String)
        'Text - TextBox
        CType(mp.FindControl("txtItem_Caption"), TextBox).Text = menu.GetItemProperty(itemID, "Caption")

        'Type - DropDownList
        Dim ddl As DropDownList
        ddl = mp.FindControl("ddlItem_Type")
        ddl.SelectedIndex = -1
        ' Like the other dropdowns, the stored Type must be one of the four texts from
        ' InitializeItemTab or FindByText returns Nothing.
        ddl.Items.FindByText(menu.GetItemProperty(itemID, "Type")).Selected = True

        Dim type, SepWidth, SepHeight As String
        'AllowedUsers - TextBox
        CType(mp.FindControl("txtItem_AllowedUsers"), TextBox).Text = menu.GetItemProperty(itemID, "AllowedUsers")

        'ItemNowrap - DropDownList
        ddl = mp.FindControl("ddlItem_ItemNowrap")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetItemProperty(itemID, "ItemNowrap")).Selected = True

        type = menu.GetItemProperty(itemID, "Type")
        ' Text shows both text panels and the item CSS panel, and Image adds its image panel to
        ' those. Separator shows only its own panel. ServerControl shows its panel plus item CSS.
        Select Case type
            Case "Text"
                CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Text2"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Image"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Separator"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemCss"), Panel).Visible = True
            Case "Image"
                CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Text2"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Image"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Separator"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemCss"), Panel).Visible = True
            Case "Separator"
                CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Text2"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Image"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Separator"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemCss"), Panel).Visible = False
            Case "ServerControl"
                CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Text2"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Image"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Separator"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_ItemCss"), Panel).Visible = True
        End Select

        'Load Properties for ServerControl Panel
        If CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = True Then
            'ServerControlID - TextBox
            CType(mp.FindControl("txtItem_ServerControlID"), TextBox).Text = menu.GetItemProperty(itemID, "ServerControlID")
        End If

        'Load Properties for Text Panel
        If CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = True Then
            'HotKey - TextBox
            CType(mp.FindControl("txtItem_HotKey"), TextBox).Text = menu.GetItemProperty(itemID, "HotKey")

            'ClientCall - TextBox
            CType(mp.FindControl("txtItem_ClientCall"), TextBox).Text = menu.GetItemProperty(itemID, "ClientCall")

            'PostBackValue - TextBox
            CType(mp.FindControl("txtItem_PostBackValue"), TextBox).Text = menu.GetItemProperty(itemID, "PostBackValue")

            'URL - TextBox
            CType(mp.FindControl("txtItem_URL"), TextBox).Text = menu.GetItemProperty(itemID, "URL")

            'Target - TextBox
            CType(mp.FindControl("txtItem_Target"), TextBox).Text = menu.GetItemProperty(itemID, "Target")
        End If

        'Load Properties for ItemCSS Panel
        If CType(mp.FindControl("pnlItem_ItemCss"), Panel).Visible = True Then
            'ItemCssClass - TextBox
            CType(mp.FindControl("txtItem_ItemCssClass"), TextBox).Text = menu.GetItemProperty(itemID, "ItemCssClass")

            'ItemOverCssClass - TextBox
            CType(mp.FindControl("txtItem_ItemOverCssClass"), TextBox).Text = menu.GetItemProperty(itemID, "ItemOverCssClass")
        End If

        'Load Properties for Text Icons
        If CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = True Then
            CType(mp.FindControl("txtItem_ItemCssClass"), TextBox).Text = menu.GetItemProperty(itemID, "ItemCssClass")
            CType(mp.FindControl("txtItem_ItemOverCssClass"), TextBox).Text = menu.GetItemProperty(itemID, "ItemOverCssClass")
            CType(mp.FindControl("txtItem_ItemSelectCssClass"), TextBox).Text = menu.GetItemProperty(itemID, "ItemSelectCssClass")
            CType(mp.FindControl("txtItem_ItemOnPathCssClass"), TextBox).Text = menu.GetItemProperty(itemID, "ItemOnPathCssClass")
            CType(mp.FindControl("txtItem_ItemWidth"), TextBox).Text = menu.GetItemProperty(itemID, "ItemWidth")
            CType(mp.FindControl("txtItem_ItemHeight"), TextBox).Text = menu.GetItemProperty(itemID, "ItemHeight")
            CType(mp.FindControl("txtItem_ItemToolTip"), TextBox).Text = menu.GetItemProperty(itemID, "ItemToolTip")
            CType(mp.FindControl("txtItem_ItemStatus"), TextBox).Text = menu.GetItemProperty(itemID, "ItemStatus")
            CType(mp.FindControl("txtItem_ItemOverClientCall"), TextBox).Text = menu.GetItemProperty(itemID, "ItemOverClientCall")
            CType(mp.FindControl("txtItem_ItemOutClientCall"), TextBox).Text = menu.GetItemProperty(itemID, "ItemOutClientCall")
            CType(mp.FindControl("txtItem_LeftIcon"), TextBox).Text = menu.GetItemProperty(itemID, "LeftIcon")
            CType(mp.FindControl("txtItem_LeftIconOver"), TextBox).Text = menu.GetItemProperty(itemID, "LeftIconOver")
            CType(mp.FindControl("txtItem_LeftIconWidth"), TextBox).Text = menu.GetItemProperty(itemID, "LeftIconWidth")
            CType(mp.FindControl("txtItem_LeftIconHeight"), TextBox).Text = menu.GetItemProperty(itemID, "LeftIconHeight")
            CType(mp.FindControl("txtItem_RightIcon"), TextBox).Text = menu.GetItemProperty(itemID, "RightIcon")
            CType(mp.FindControl("txtItem_RightIconOver"), TextBox).Text = menu.GetItemProperty(itemID, "RightIconOver")
            CType(mp.FindControl("txtItem_RightIconWidth"), TextBox).Text = menu.GetItemProperty(itemID, "RightIconWidth")
            CType(mp.FindControl("txtItem_RightIconHeight"), TextBox).Text = menu.GetItemProperty(itemID, "RightIconHeight")

            'Enabled - DropDownList
            ddl = mp.FindControl("ddlItem_Enabled")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(menu.GetItemProperty(itemID, "Enabled")).Selected = True
        End If

        'Load Properties for Image Icons
        If CType(mp.FindControl("pnlItem_Image"), Panel).Visible = True Then
            'ImagePath - TextBox
            CType(mp.FindControl("txtItem_ImagePath"), TextBox).Text = menu.GetItemProperty(itemID, "ImagePath")

            'ImageOverPath - TextBox
            CType(mp.FindControl("txtItem_ImageOverPath"), TextBox).Text = menu.GetItemProperty(itemID, "ImageOverPath")

            'ImageToolTip - TextBox
            CType(mp.FindControl("txtItem_ImageToolTip"), TextBox).Text = menu.GetItemProperty(itemID, "ImageToolTip")

            'ImageWidth - TextBox
            CType(mp.FindControl("txtItem_ImageWidth"), TextBox).Text = menu.GetItemProperty(itemID, "ImageWidth")

            'ImageHeight - TextBox
            CType(mp.FindControl("txtItem_ImageHeight"), TextBox).Text = menu.GetItemProperty(itemID, "ImageHeight")
        End If

        'Load Properties for Seperator Icon
        If CType(mp.FindControl("pnlItem_Separator"), Panel).Visible = True Then
            CType(mp.FindControl("txtItem_SeparatorImage"), TextBox).Text = menu.GetItemProperty(itemID, "SeparatorImage")
            CType(mp.FindControl("txtItem_SeparatorCssClass"), TextBox).Text = menu.GetItemProperty(itemID, "SeparatorCssClass")
            ' Empty separator sizes get defaults from the menu Layout: Horizontal gives width 1
            ' and height 20, otherwise width 100 and height 1. The defaults are only written into
            ' the text boxes; nothing here stores them in menu.
            SepWidth = menu.GetItemProperty(itemID, "SeparatorWidth")
            SepHeight = menu.GetItemProperty(itemID, "SeparatorHeight")
            If (menu.GetMenuProperty("Layout") = "Horizontal") Then
                If (SepWidth = "") Then
                    SepWidth = "1"
                End If
                If (SepHeight = "") Then
                    SepHeight = "20"
                End If
            Else
                If (SepWidth = "") Then
                    SepWidth = "100"
                End If
                If (SepHeight = "") Then
                    SepHeight = "1"
                End If
            End If
            CType(mp.FindControl("txtItem_SeparatorWidth"), TextBox).Text = SepWidth
            CType(mp.FindControl("txtItem_SeparatorHeight"), TextBox).Text = SepHeight
        End If

        'Visible - DropDownList
        ddl = mp.FindControl("ddlItem_Visible")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(menu.GetItemProperty(itemID, "Visible")).Selected = True
    End Sub

    ''' <summary>
    ''' Adds a child under the selected item, or under the root when the root is selected.
    ''' ServerControl and Separator items are refused as parents. selectedItemID moves to the new
    ''' item before RefreshPage, so the rebuilt tree selects it and RefreshTabs shows its
    ''' properties.
    ''' </summary>
    Private Sub ibAddItem_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibAddItem.Click
        'Check if selected item is a ServerControl
        Dim selectedItemID_type As String = menu.GetItemProperty(selectedItemID, "Type")
        If selectedItemID_type = "ServerControl" Then
            lblStatus.Text = "ServerControl can't have items."
        ElseIf selectedItemID_type = "Separator" Then
            lblStatus.Text = "Separator can't have items."
        Else
            ' CInt needs txtItemCount to hold a number. With 7 stored, the counter becomes 8 and
            ' the new ID is Item8.
            txtItemCount.Text = CInt(txtItemCount.Text) + 1
            Dim newItemID As String = "Item" + txtItemCount.Text
            Dim newItemCaption As String = "New Item"
            menu.AddNewItem(selectedItemID, newItemID, newItemCaption)
            selectedItemID = newItemID
            RefreshPage()
        End If
    End Sub

    Private Sub ibDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibDelete.Click
        ' The root is recognised by its index "0", the position ClearTreeView gives it.
        If tv.SelectedNodeIndex = "0" Then
            lblStatus.Text = "Menu root can't be removed."
        Else
            Dim itemID As String = selectedItemID
            ' The parent is read from tv before removal and becomes the selection, so after
            ' RefreshPage the parent node is selected; for a top-level item that is the root.
            Dim parentItem As Microsoft.Web.UI.WebControls.TreeNode = tv.GetNodeFromIndex(tv.SelectedNodeIndex).Parent
            selectedItemID = parentItem.ID
            menu.RemoveItem(itemID)
            RefreshPage()
        End If
    End Sub

    Private Sub ibMoveUp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibMoveUp.Click
        If tv.SelectedNodeIndex = "0" Then
            lblStatus.Text = "Menu root can't move up."
        Else
            ' MoveUp reports whether the move was possible. Only a successful move rebuilds the
            ' page; a refused one leaves the menu as it was and sets a message.
            Dim success As Boolean = menu.MoveUp(selectedItemID)
            If success = False Then
                lblStatus.Text = "Item can't move up."
            Else
                RefreshPage()
            End If
        End If
    End Sub

    Private Sub ibMoveDown_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibMoveDown.Click
        If tv.SelectedNodeIndex = "0" Then
            lblStatus.Text = "Menu root can't move down."
        Else
            ' Same contract as MoveUp: False means nothing changed, and only True refreshes.
            Dim success As Boolean = menu.MoveDown(selectedItemID)
            If success = False Then
                lblStatus.Text = "Item can't move down."
            Else
                RefreshPage()
            End If
        End If
    End Sub

    Private Sub ibMoveLeft_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibMoveLeft.Click
        If tv.SelectedNodeIndex = "0" Then
            lblStatus.Text = "Menu root can't move left."
        Else
            ' Separators are refused before MoveLeft is called; the root was already refused by
            ' its index.
            Dim selectedItemID_type As String = menu.GetItemProperty(selectedItemID, "Type")
            If selectedItemID_type = "Separator" Then 'Check if selected item is a Separator
                lblStatus.Text = "Separator can't move left."
            Else
                Dim success As Boolean = menu.MoveLeft(selectedItemID)
                If success = False Then
                    lblStatus.Text = "Item can't move left."
                Else
                    RefreshPage()
                End If
            End If
        End If
    End Sub

    Private Sub ibMoveRight_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibMoveRight.Click
        If tv.SelectedNodeIndex = "0" Then
            lblStatus.Text = "Menu root can't move right."
        Else
            ' Separators are refused before MoveRight is called, mirroring the move-left handler.
            Dim selectedItemID_type As String = menu.GetItemProperty(selectedItemID, "Type")
            If selectedItemID_type = "Separator" Then 'Check if selected item is a Separator
                lblStatus.Text = "Separator can't move right."
            Else
                Dim success As Boolean = menu.MoveRight(selectedItemID)
                If success = False Then
                    lblStatus.Text = "Item can't move right."
                Else
                    RefreshPage()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Relies on selectedItemID having been taken from the selected node of tv in Page_Load, which
    ''' runs before this event.
    ''' </summary>
    Private Sub tv_SelectedIndexChange(ByVal sender As Object, ByVal e As Microsoft.Web.UI.WebControls.TreeViewSelectEventArgs) Handles tv.SelectedIndexChange
        'PostBack event - show different tabs depending on command sender
        RefreshTabs()
    End Sub

    ''' <summary>
    ''' Reads the new CSS file into txtMenuCss first, then stores the path in menu and refreshes, so
    ''' um gets both at PreRender. This method has no Handles clause, so the control that raises the
    ''' event must name it.
    ''' </summary>
    Public Sub txtMenu_CssFile_OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cssfile As String = (CType(sender, TextBox)).Text
        InitializeMenuCssText(cssfile)
        menu.SetMenuProperty("CssFile", cssfile)
        RefreshPage()
    End Sub

    ''' <summary>
    ''' Shared by the menu text boxes: the control ID carries the property name, so a new text box
    ''' needs only an ID of the form txtMenu_ plus the property name.
    ''' </summary>
    Public Sub Menu_OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific menu property that was changed
        Dim controlID As String = (CType(sender, TextBox)).ID
        Dim value As String = (CType(sender, TextBox)).Text
        SetMenuProperty(controlID, value)
    End Sub

    ''' <summary>
    ''' Dropdown counterpart of Menu_OnTextChanged; the selected item's text is stored, so it must
    ''' be a value LoadMenuProperties can find again.
    ''' </summary>
    Public Sub Menu_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific menu property that was changed
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        SetMenuProperty(controlID, value)
    End Sub

    ''' <summary>
    ''' Example: txtMenu_HideTimeout has 19 characters, and the rightmost 19 - 8 = 11 give
    ''' HideTimeout.
    ''' </summary>
    Private Sub SetMenuProperty(ByVal controlID As String, ByVal value As String)
        'Strip the first eight characters (txtMenu_ or ddlMenu_), the rest is the name of the menu property to be updated
        Dim name As String = Right(controlID, Len(controlID) - 8)
        menu.SetMenuProperty(name, value)
        ' Only the XML is saved; tv and the tabs stay as Page_Load built them.
        SaveMenuXml()
    End Sub

    Public Sub Group_OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific group property that was changed
        Dim controlID As String = (CType(sender, TextBox)).ID
        Dim value As String = (CType(sender, TextBox)).Text
        SetGroupProperty(controlID, value)
    End Sub

    ''' <summary>
    ''' After saving, reloads every menu property so the context-menu panel appears or hides to
    ''' match the new value.
    ''' </summary>
    Public Sub ddlMenu_ContextMenu_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific menu property that was changed
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        SetMenuProperty(controlID, value)
        LoadMenuProperties()
    End Sub

    ''' <summary>
    ''' After saving, reloads the group tab so the panels that depend on Layout are shown or hidden;
    ''' the Scrolling, Filter and Transition handlers below do the same for their panels.
    ''' </summary>
    Public Sub ddlGroup_Layout_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific group property that was changed
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        SetGroupProperty(controlID, value)
        LoadGroupProperties(selectedItemID)
    End Sub
    Public Sub ddlGroup_Scrolling_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific group property that was changed
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        SetGroupProperty(controlID, value)
        LoadGroupProperties(selectedItemID)
    End Sub

    Public Sub ddlGroup_Filter_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific group property that was changed
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        SetGroupProperty(controlID, value)
        LoadGroupProperties(selectedItemID)
    End Sub

    Public Sub ddlGroup_Transition_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific group property that was changed
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        SetGroupProperty(controlID, value)
        LoadGroupProperties(selectedItemID)
    End Sub

    ''' <summary>
    ''' Plain group dropdowns save without reloading, because no panel depends on them.
    ''' </summary>
    Public Sub Group_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific group property that was changed
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        SetGroupProperty(controlID, value)
    End Sub

    ''' <summary>
    ''' Example: ddlGroup_Filter_Rotation_Rotation loses its first nine characters and saves
    ''' Filter_Rotation_Rotation for the group of selectedItemID, the key LoadGroupProperties reads.
    ''' </summary>
    Private Sub SetGroupProperty(ByVal controlID As String, ByVal value As String)
        'Strip the first nine characters (txtGroup_ or ddlGroup_), the rest is the name of the group property to be updated
        Dim name As String = Right(controlID, Len(controlID) - 9)
        menu.SetGroupProperty(selectedItemID, name, value)
        SaveMenuXml()
    End Sub

    ''' <summary>
    ''' After Caption is saved, tv is rebuilt so the node label shows the new text; selectedItemID
    ''' keeps the same node selected.
    ''' </summary>
    Public Sub txtItem_Caption_OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the Caption property that was changed
        Dim controlID As String = (CType(sender, TextBox)).ID
        Dim value As String = (CType(sender, TextBox)).Text
        SetItemProperty(controlID, value)
        LoadMenuIntoTreeView()
    End Sub

    Public Sub Item_OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific item property that was changed
        Dim controlID As String = (CType(sender, TextBox)).ID
        Dim value As String = (CType(sender, TextBox)).Text
        SetItemProperty(controlID, value)
    End Sub

    ''' <summary>
    ''' A node that has children cannot become a ServerControl or Separator. The list goes back to
    ''' index 0, the Text entry, and menu is left untouched, so the stored Type stays as it was.
    ''' Otherwise the type is saved and the item tab reloaded so the matching panels show.
    ''' </summary>
    Public Sub ddlItemType_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        ' The child count comes from the node of tv that Page_Load rebuilt, which matches the
        ' saved XML.
        Dim childCount As Integer = tv.GetNodeFromIndex(tv.SelectedNodeIndex).Nodes.Count
        If value = "ServerControl" And childCount > 0 Then
            lblStatus.Text = "ServerControl can't have items."
            CType(sender, DropDownList).SelectedIndex = 0
        ElseIf value = "Separator" And childCount > 0 Then
            lblStatus.Text = "Separator can't have items."
            CType(sender, DropDownList).SelectedIndex = 0
        Else
            SetItemProperty(controlID, value)
            LoadItemProperties(selectedItemID)
        End If
    End Sub

    Public Sub Item_OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        'Save the specific item property that was changed
        Dim controlID As String = (CType(sender, DropDownList)).ID
        Dim value As String = (CType(sender, DropDownList)).SelectedItem.Text
        SetItemProperty(controlID, value)
    End Sub

    ''' <summary>
    ''' Example: txtItem_Caption minus its first eight characters is Caption.
    ''' </summary>
    Private Sub SetItemProperty(ByVal controlID As String, ByVal value As String)
        'Strip the first eight characters (txtItem_ or ddlItem_), the rest is the name of the item property to be updated
        Dim name As String = Right(controlID, Len(controlID) - 8)
        menu.SetItemProperty(selectedItemID, name, value)
        SaveMenuXml()
    End Sub

    Private Sub ibNewMenu_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibNewMenu.Click
        LoadBlankMenu()
    End Sub

    ''' <summary>
    ''' Loads the file named in BrowseText only if it exists and lies inside the menu folder. The
    ''' root is selected, and txtMenuCss is cleared so LoadMenuProperties can refill it from the
    ''' menu's CssFile. The item counter is set to the highest ItemN number so new items do not
    ''' reuse an ID. The modified flag is cleared after RefreshPage, which would otherwise show it.
    ''' </summary>
    Private Sub LoadMenuFromFile()
        ' load menu from file

        Dim menuFile As String = BrowseText.Value

        If menuFile = "" Then
            lblStatus.Text = "Enter filename (e.g. C:\Menu.xml) in the 'Menu Source XML File' textbox."
        Else
            If IO.File.Exists(menuFile) AndAlso InMenuFolder(menuFile) Then
                Try
                    menu.Load(menuFile)

                    txtMenuCss.Text = ""

                    selectedItemID = MENU_ROOT_ITEM_ID

                    RefreshPage()
                    LoadMenuProperties()

                    ' Must follow the load, since GetHighestItemID scans the XML menu now holds.
                    txtItemCount.Text = GetHighestItemID()
                    lblMenuModified.Visible = False
                Catch
                    ' Any exception from the load or from filling the controls ends here with this
                    ' message.
                    lblStatus.Text = "Menu XML file cannot be loaded."
                End Try
            Else
                lblStatus.Text = "Menu XML file not found."
            End If
        End If
    End Sub

    Private Sub ibOpenMenu_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibOpenMenu.Click
        LoadMenuFromFile()
    End Sub

    ''' <summary>
    ''' Saves menu to the path in BrowseText. A path outside the menu folder is raised as
    ''' UnauthorizedAccessException so it gets the same write-permission message as a real access
    ''' failure.
    ''' </summary>
    Private Sub ibSaveMenu_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibSaveMenu.Click
        'Save menu to file

        Dim menuFile As String = BrowseText.Value

        If menuFile = "" Then
            lblStatus.Text = "Enter filename (e.g. C:\Menu.xml) in the 'Menu Source XML File' textbox."
        Else
            Try
                If Not InMenuFolder(menuFile) Then Throw New UnauthorizedAccessException
                ' ChangeCssFile acts only while the target file does not exist yet, so a new file
                ' can take its CssFile from the cssFile query value before menu.Save writes it.
                ' SaveCssFile then writes txtMenuCss to the CSS path.
                ChangeCssFile(menuFile)
                menu.Save(menuFile)
                SaveCssFile()
                ' Reached only when the menu save did not throw; SaveCssFile reports its own
                ' failures in lblStatus.
                lblMenuModified.Visible = False
            Catch ex As UnauthorizedAccessException
                lblStatus.Text = "<A HREF=""Documents/FAQ.htm#Q4"" target=""_blank""><font color=red>Menu XML file cannot be saved. Click here to see FAQ about ASPNET write permissions.</font></A>"
            Catch ex2 As Exception
                lblStatus.Text = "Menu XML file cannot be saved."
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Applies a cssFile query value to menu when the target is _DB_ or a file that does not exist.
    ''' An absent value or the text null leaves menu alone. After RefreshPage the modified flag is
    ''' hidden again, so the change is not counted as an edit.
    ''' </summary>
    Private Sub ChangeCssFile(ByVal menuFile As String)
        'Change the css file if a new one is provided
        'and load the new css content
        If (menuFile = "_DB_") OrElse (IO.File.Exists(menuFile) = False) Then
            If Not (Request.Item("cssFile") Is Nothing) Then
                Dim cssFile As String = Request.Item("cssFile")
                If (cssFile <> "null") Then
                    menu.SetMenuProperty("CssFile", cssFile)
                    CType(mp.FindControl("txtMenu_CssFile"), TextBox).Text = cssFile
                    RefreshPage()
                    lblMenuModified.Visible = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the menu row, its group rows and its item rows for the given ID into one DataSet, with
    ''' items ordered by ParentItemID and SortOrder. It binds that set to um and loads menu from
    ''' um.MenuSourceXml. Everything after that mirrors LoadMenuFromFile. A provider error is shown
    ''' as its own message.
    ''' </summary>
    Private Sub LoadMenuFromDatabase()
        Dim dbConn As String = txtConnStr.Text
        If dbConn <> "" Then
            Dim menuId As String = txtMenuID.Text
            If menuId <> "" Then
                Try
                    ' Table adapters for UltimateMenu, UltimateMenuGroup and UltimateMenuItem tables.
                    Dim daMenu As New OleDb.OleDbDataAdapter("SELECT * FROM UltimateMenu WHERE (ID = ?)", dbConn)
                    ' OleDb binds ? placeholders by position, so each command carries exactly one
                    ' parameter and its name plays no part.
                    daMenu.SelectCommand.Parameters.AddWithValue("?", menuId)
                    Dim daGroup As New OleDb.OleDbDataAdapter("SELECT * FROM UltimateMenuGroup WHERE (MenuID = ?)", dbConn)
                    daGroup.SelectCommand.Parameters.AddWithValue("?", menuId)
                    Dim daItem As New OleDb.OleDbDataAdapter("SELECT * FROM UltimateMenuItem WHERE (MenuID = ?) ORDER BY ParentItemID, SortOrder", dbConn)
                    daItem.SelectCommand.Parameters.AddWithValue("?", menuId)

                    ' DataSet that has three tables: UltimateMenu, UltimateMenuGroup and UltimateMenuItem.
                    Dim ds As New DataSet("UltimateMenu")

                    ' Fill in the UltimateMenu DataSet.
                    daMenu.Fill(ds, "UltimateMenu")
                    ' Each adapter was built from the connection string and opens and closes its
                    ' own connection inside Fill.
                    daGroup.Fill(ds, "UltimateMenuGroup")
                    daItem.Fill(ds, "UltimateMenuItem")

                    um.DataSource = ds
                    um.DataBind()

                    ' Load the menu with the source XML from UltimateMenu Data Source Control that
                    ' automatically generates XML based on the three tables that have been filled.
                    menu.LoadXml(um.MenuSourceXml)

                    txtMenuCss.Text = ""

                    selectedItemID = MENU_ROOT_ITEM_ID

                    RefreshPage()
                    LoadMenuProperties()

                    ' As in LoadMenuFromFile, the counter continues after the highest ItemN found
                    ' in the loaded XML.
                    txtItemCount.Text = GetHighestItemID()
                    lblMenuModified.Visible = False
                Catch ex As Exception
                    lblStatus.Text = ex.Message
                End Try
            Else
                lblStatus.Text = "MenuID must be provided."
            End If
        Else
            lblStatus.Text = "Connection String must be provided."
        End If
    End Sub

    Private Sub ibOpenDB_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibOpenDB.Click
        'Start Open Menu from database
        LoadMenuFromDatabase()
        ' End Open Menu from database
    End Sub

    ''' <summary>
    ''' Saves in one transaction: delete all rows for the menu ID, insert the menu row, then the
    ''' groups and items depth first. The target _DB_ always takes the first branch of
    ''' ChangeCssFile, so a cssFile query value is stored in menu before its XML is read. The CSS
    ''' file is written after the commit.
    ''' </summary>
    Private Sub ibSaveDB_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibSaveDB.Click
        'Start Save Menu into database
        Dim dbConn As String = txtConnStr.Text
        If dbConn <> "" Then
            Dim menuIdStr As String = txtMenuID.Text
            If menuIdStr <> "" Then
                Try
                    Dim menuDoc As New XmlDocument
                    ' With no XmlResolver, parsing the current menu XML fetches no external DTDs
                    ' or entities.
                    menuDoc.XmlResolver = Nothing
                    Dim menuRootNode As XmlNode

                    ' Change CSS file into _DB_ which indicates that the css source is the
                    ' database table
                    ChangeCssFile("_DB_")
                    ' Load Root Node of the menu source XML into menuDoc
                    menuDoc.LoadXml(menu.GetMenu)
                    menuRootNode = menuDoc.DocumentElement()
                    If Not (menuRootNode Is Nothing) Then
                        ' The old rows are replaced in one transaction, so a failed insert keeps them.
                        Dim dbCon As New System.Data.OleDb.OleDbConnection(dbConn)
                        dbCon.Open()
                        Try
                            Dim dbTransaction As System.Data.OleDb.OleDbTransaction = dbCon.BeginTransaction()
                            ' Deleting first lets the inserts reuse the same IDs; both steps share
                            ' dbTransaction, so nothing is replaced until Commit.
                            DeleteMenuFromDB(menuIdStr, dbTransaction)
                            SaveMenuToDB(menuRootNode, menuIdStr, dbTransaction)
                            Dim groupRootNode As XmlNode
                            groupRootNode = menuRootNode.FirstChild
                            If Not (groupRootNode Is Nothing) Then
                                ' Top-level items are stored with ParentItemID MenuRoot, the text
                                ' passed here, not the root ID used in tv.
                                SaveItemsToDB(groupRootNode, menuIdStr, "MenuRoot", dbTransaction)
                            End If
                            dbTransaction.Commit()
                        Finally
                            dbCon.Close()
                        End Try
                    End If
                    ' Runs whether or not the XML had a document element, since it sits outside
                    ' that check.
                    SaveCssFile()
                    lblMenuModified.Visible = False
                Catch ex As Exception
                    lblStatus.Text = ex.Message
                End Try
            Else
                lblStatus.Text = "MenuID must be provided."
            End If
        Else
            lblStatus.Text = "Connection String must be provided."
        End If
    End Sub

    ''' <summary>
    ''' Walks one group's items in document order, numbering SortOrder from 1 within the group. For
    ''' an item with children, its first child is saved as a group first, so the item row can carry
    ''' the new group ID. The recursion then stores the sub-items with this item's ID as parent.
    ''' Example: Item1 (holding Item2) then Item3 gives Item1 sort 1, Item2 parent Item1 sort 1, and
    ''' Item3 sort 2.
    ''' </summary>
    Private Sub SaveItemsToDB(ByRef groupNode As XmlNode, ByVal menuIdStr As String, ByVal parentItemIdStr As String, ByVal dbTransaction As System.Data.OleDb.OleDbTransaction)
        Dim LocalGroupId As String
        Dim ItemNode As XmlNode
        Dim SortOrderIndx As Integer = 1

        For Each ItemNode In groupNode.ChildNodes
            If ItemNode.HasChildNodes Then
                LocalGroupId = SaveGroupToDB(ItemNode.FirstChild, menuIdStr, dbTransaction)
                SaveItemToDB(ItemNode, LocalGroupId, menuIdStr, parentItemIdStr, CStr(SortOrderIndx), dbTransaction)
                ' An item with children must have an ID attribute; its value becomes the
                ' ParentItemID of every sub-item.
                SaveItemsToDB(ItemNode.FirstChild, menuIdStr, ItemNode.Attributes("ID").Value, dbTransaction)
            Else
                SaveItemToDB(ItemNode, "", menuIdStr, parentItemIdStr, CStr(SortOrderIndx), dbTransaction)
            End If

            ' Incremented for items with and without children alike, so the sort numbers have no
            ' gaps.
            SortOrderIndx += 1
        Next
    End Sub

    ''' <summary>
    ''' The three deletes run on the caller's connection and transaction, so they take effect only
    ''' when the inserts that follow are committed with them.
    ''' </summary>
    Private Sub DeleteMenuFromDB(ByVal menuIdStr As String, ByVal dbTransaction As System.Data.OleDb.OleDbTransaction)
        Dim dbCon As System.Data.OleDb.OleDbConnection = dbTransaction.Connection
        Dim dbCmdMenu As New System.Data.OleDb.OleDbCommand("DELETE FROM UltimateMenu WHERE (ID = ?)", dbCon, dbTransaction)
        dbCmdMenu.Parameters.AddWithValue("?", menuIdStr)
        Dim dbCmdGroupMenu As New System.Data.OleDb.OleDbCommand("DELETE FROM UltimateMenuGroup WHERE (MenuID = ?)", dbCon, dbTransaction)
        dbCmdGroupMenu.Parameters.AddWithValue("?", menuIdStr)
        Dim dbCmdItemMenu As New System.Data.OleDb.OleDbCommand("DELETE FROM UltimateMenuItem WHERE (MenuID = ?)", dbCon, dbTransaction)
        dbCmdItemMenu.Parameters.AddWithValue("?", menuIdStr)

        dbCmdMenu.ExecuteNonQuery()
        dbCmdGroupMenu.ExecuteNonQuery()
        dbCmdItemMenu.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Builds the INSERT from the menu element's attributes: each attribute name becomes a
    ''' bracketed column and each value a ? parameter, with ID put in front. Example: attributes
    ''' Layout and CssFile give columns [ID],[Layout],[CssFile] and the values menu ID, layout and
    ''' CSS path. Attribute names must therefore match the table's columns.
    ''' </summary>
    Private Sub SaveMenuToDB(ByRef menuNode As XmlNode, ByVal menuIdStr As String, ByVal dbTransaction As System.Data.OleDb.OleDbTransaction)
        Dim FieldNames As String = ""
        Dim SaveDataSource As String = ""
        Dim SaveValues As New List(Of String)
        Dim attr As XmlAttribute

        For Each attr In menuNode.Attributes
            FieldNames = FieldNames + "[" + attr.Name + "],"
            SaveDataSource = SaveDataSource + "?,"
            SaveValues.Add(attr.Value)
        Next

        ' Prefixing before TrimEnd keeps the list valid with no attributes: the result is just
        ' [ID] with one ?.
        FieldNames = ("[ID]," + FieldNames).TrimEnd(","c)
        SaveDataSource = ("?," + SaveDataSource).TrimEnd(","c)
        SaveValues.Insert(0, menuIdStr)

        Dim dbCon As System.Data.OleDb.OleDbConnection = dbTransaction.Connection

        ' Insert new menu
        Dim dbCmd As New System.Data.OleDb.OleDbCommand("INSERT INTO UltimateMenu (" + FieldNames + ") values (" + SaveDataSource + ")", dbCon, dbTransaction)
        ' Parameters are added in the same order as the ? marks, as positional binding requires,
        ' and each value passes through ConvertXML before it is stored.
        For Each saveValue As String In SaveValues
            ' Convert <, >, & and " into XML correct format.
            dbCmd.Parameters.AddWithValue("?", ConvertXML(saveValue))
        Next

        dbCmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Inserts a group row only when the group element has attributes. Otherwise no row is written
    ''' and an empty ID is returned, so SaveItemToDB leaves out the GroupID column. IDs come from
    ''' groupCount, so the first group saved in a request is Group1.
    ''' </summary>
    Private Function SaveGroupToDB(ByRef groupNode As XmlNode, ByVal menuIdStr As String, ByVal dbTransaction As System.Data.OleDb.OleDbTransaction) As String
        ' Insert new groups
        Dim FieldNames As String = ""
        Dim SaveDataSource As String = ""
        Dim SaveValues As New List(Of String)
        Dim attr As XmlAttribute
        Dim LocalGroupId As String = ""

        For Each attr In groupNode.Attributes
            FieldNames = FieldNames + "[" + attr.Name + "],"
            SaveDataSource = SaveDataSource + "?,"
            SaveValues.Add(attr.Value)
        Next

        If Not (FieldNames = "") Then
            groupCount += 1
            LocalGroupId = "Group" + CStr(groupCount)
            FieldNames = "[MenuID]," + FieldNames
            SaveDataSource = "?," + SaveDataSource
            SaveValues.Insert(0, menuIdStr)
            ' Example: one attribute Layout=Vertical gives [Layout], then [MenuID],[Layout], and
            ' dropping the trailing comma with [ID] in front yields [ID],[MenuID],[Layout] against
            ' the values Group1, menu ID and Vertical.
            FieldNames = "[ID]," + Left(FieldNames, Len(FieldNames) - 1)
            SaveDataSource = "?," + Left(SaveDataSource, Len(SaveDataSource) - 1)
            SaveValues.Insert(0, LocalGroupId)

            Dim dbCon As System.Data.OleDb.OleDbConnection = dbTransaction.Connection
            Dim dbCmd As New System.Data.OleDb.OleDbCommand("INSERT INTO UltimateMenuGroup (" + FieldNames + ") values (" + SaveDataSource + ")", dbCon, dbTransaction)
            For Each saveValue As String In SaveValues
                ' Convert <, >, & and " into XML correct format.
                dbCmd.Parameters.AddWithValue("?", ConvertXML(saveValue))
            Next
            dbCmd.ExecuteNonQuery()
        End If

        Return LocalGroupId
    End Function

    ''' <summary>
    ''' Builds the item INSERT by putting fixed columns in front of the attribute columns; each
    ''' matching value is inserted at position 0 so names and values stay aligned. Example:
    ''' attributes ID=Item2 and Caption=Home, with group Group1, sort 1 and parent Item1, give
    ''' [ParentItemID],[SortOrder],[MenuID],[GroupID],[ID],[Caption] and the values Item1, 1, menu
    ''' ID, Group1, Item2, Home.
    ''' </summary>
    Private Sub SaveItemToDB(ByRef itemNode As XmlNode, ByVal groupIdStr As String, ByVal menuIdStr As String, ByVal parentItemIdStr As String, ByVal sortOrderStr As String, ByVal dbTransaction As System.Data.OleDb.OleDbTransaction)
        ' Insert new item
        Dim FieldNames As String = ""
        Dim SaveDataSource As String = ""
        Dim SaveValues As New List(Of String)
        Dim attr As XmlAttribute

        For Each attr In itemNode.Attributes
            FieldNames = FieldNames + "[" + attr.Name + "],"
            SaveDataSource = SaveDataSource + "?,"
            SaveValues.Add(attr.Value)
        Next

        ' An empty group ID means the item has no stored group row, so the GroupID column is left
        ' out rather than stored empty.
        If Not (groupIdStr = "") Then
            FieldNames = "[GroupID]," + FieldNames
            SaveDataSource = "?," + SaveDataSource
            SaveValues.Insert(0, groupIdStr)
        End If
        FieldNames = "[MenuID]," + FieldNames
        SaveDataSource = "?," + SaveDataSource
        SaveValues.Insert(0, menuIdStr)
        FieldNames = "[SortOrder]," + FieldNames
        SaveDataSource = "?," + SaveDataSource
        SaveValues.Insert(0, sortOrderStr)
        ' MenuID and SortOrder were each added with a trailing comma, so dropping the last
        ' character removes exactly one comma even when the item has no attributes.
        FieldNames = "[ParentItemID]," + Left(FieldNames, Len(FieldNames) - 1)
        SaveDataSource = "?," + Left(SaveDataSource, Len(SaveDataSource) - 1)
        SaveValues.Insert(0, parentItemIdStr)

        Dim dbCon As System.Data.OleDb.OleDbConnection = dbTransaction.Connection
        Dim dbCmd As New System.Data.OleDb.OleDbCommand("INSERT INTO UltimateMenuItem (" + FieldNames + ") values (" + SaveDataSource + ")", dbCon, dbTransaction)
        For Each saveValue As String In SaveValues
            ' Convert <, >, & and " into XML correct format.
            dbCmd.Parameters.AddWithValue("?", ConvertXML(saveValue))
        Next

        dbCmd.ExecuteNonQuery()
    End Sub

    Private Function ConvertXML(ByVal oldStr As String) As String
        Dim newStr As String = oldStr
        ' & must be replaced first; done later, it would turn the & of each &lt; into &amp;lt;.
        ' Example: a<b & c becomes a&lt;b &amp; c.
        newStr = Replace(newStr, "&", "&amp;")
        newStr = Replace(newStr, """", "&quot;")
        newStr = Replace(newStr, "<", "&lt;")
        newStr = Replace(newStr, ">", "&gt;")
        Return newStr
    End Function

    ''' <summary>
    ''' Writes txtMenuCss to the menu's CssFile path. With no CssFile and no CSS text nothing
    ''' happens, and CSS text without a CssFile only sets a prompt. A path that maps to an existing
    ''' .css file under the application is overwritten in place. Any other path is cut to its file
    ''' name and written beside the menu file in BrowseText, if that path has a backslash and lies
    ''' in the menu folder; failing those, nothing is written and no message is set.
    ''' </summary>
    Private Sub SaveCssFile()
        'Save the CSSFile file

        Dim originalCssFile As String

        originalCssFile = menu.GetMenuProperty("CssFile")

        If originalCssFile = "" And txtMenuCss.Text = "" Then
            Exit Sub
        ElseIf originalCssFile = "" And txtMenuCss.Text <> "" Then
            lblStatus.Text = "Enter MenuCssFile."
        Else
            Try
                'Only a CSS file of the application is written in place
                If IO.File.Exists(MapPath(originalCssFile)) AndAlso LCase(IO.Path.GetExtension(originalCssFile)) = ".css" Then
                    Dim cssFile As New StreamWriter(MapPath(originalCssFile))
                    cssFile.Write(txtMenuCss.Text)
                    cssFile.Close()
                Else
                    Dim menuFile As String = BrowseText.Value
                    Dim pos As Integer = menuFile.LastIndexOf("\")
                    Dim posCss As Integer
                    If (pos > -1) AndAlso InMenuFolder(menuFile) Then
                        ' Example: CssFile styles/menu.css and BrowseText C:\menus\main.xml find
                        ' no backslash in the CSS path, cut at the slash at 6, and write C:\menus\
                        ' plus menu.css.
                        posCss = originalCssFile.LastIndexOf("\")
                        If (posCss = -1) Then
                            posCss = originalCssFile.LastIndexOf("/")
                        End If
                        If (posCss > -1) Then
                            originalCssFile = originalCssFile.Substring(posCss + 1)
                        End If
                        originalCssFile = menuFile.Substring(0, pos + 1) + originalCssFile
                        Dim cssFile As New StreamWriter(originalCssFile)
                        cssFile.Write(txtMenuCss.Text)
                        cssFile.Close()
                    End If
                End If
            Catch ex As Exception
                ' Any exception here, such as missing write permission, sets this message; both
                ' callers have already saved the menu itself by then.
                lblStatus.Text = "<A HREF=""Documents/FAQ.htm#Q4"" target=""_blank""><font color=red>Menu CSS file cannot be saved. Click here to see FAQ about ASPNET write permissions.</font></A>"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns whether file resolves to a path inside the folder named by the MenuFolder app
    ''' setting, mapped under the application. GetFullPath resolves . and .. segments before the
    ''' prefix check. The folder always ends with a separator, so C:\menus does not match
    ''' C:\menus2\a.xml. Backslashes become the platform separator first, and case is ignored.
    ''' </summary>
    Private Function InMenuFolder(ByVal file As String) As Boolean
        'Menu files and the CSS files beside them are read and written only inside the folder of the MenuFolder setting
        Dim folder As String = MapPath(System.Web.Configuration.WebConfigurationManager.AppSettings("MenuFolder"))
        folder = IO.Path.GetFullPath(folder).TrimEnd(IO.Path.DirectorySeparatorChar) + IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(file.Replace("\"c, IO.Path.DirectorySeparatorChar)).StartsWith(folder, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Scans the current menu XML for IDs of the form Item plus a number and returns the largest
    ''' number as text, or 0 when there is none. The load methods store it in txtItemCount so
    ''' ibAddItem_Click continues after it.
    ''' </summary>
    Private Function GetHighestItemID() As String
        Dim menuXml As New XmlDocument
        ' With no XmlResolver, the scan parses the menu XML without fetching external DTDs or
        ' entities.
        menuXml.XmlResolver = Nothing
        Dim highestItemID As Integer = 0
        menuXml.LoadXml(menu.GetMenu)
        'Get first item in menu
        Dim item As XmlNode = menuXml.DocumentElement.FirstChild
        If Not (item Is Nothing) Then
            FindHighestItemID(item, highestItemID)
        End If
        Return CType(highestItemID, String)
    End Function

    Private Sub FindHighestItemID(ByVal groupNode As XmlNode, ByRef highestItemID As Integer)
        Dim itemNodes As XmlNodeList = groupNode.ChildNodes
        Dim itemCount, idx, newID As Integer
        Dim itemid As String
        itemCount = itemNodes.Count
        For idx = 0 To itemCount - 1
            Dim itemnode As XmlNode = itemNodes.Item(idx)
            itemid = menu.GetItemID(itemnode)
            ' An ID counts when it is longer than four characters, starts with item in any case
            ' and has a numeric rest. Example: Item3, ITEM12 and Home give 12; a bare Item fails
            ' the length check.
            If Len(itemid) > 4 Then
                If LCase(Left(itemid, 4)) = "item" And IsNumeric(Right(itemid, Len(itemid) - 4)) Then
                    newID = CInt(Right(itemid, Len(itemid) - 4))
                    If newID > highestItemID Then
                        highestItemID = newID
                    End If
                End If
            End If
            If itemnode.HasChildNodes Then
                ' Follows the same first-child nesting as LoadGroup; highestItemID is passed ByRef
                ' so every level updates one shared value.
                FindHighestItemID(itemnode.FirstChild, highestItemID)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Raised on a postback when the posted CSS text differs from the last rendered value; it marks
    ''' the menu as unsaved.
    ''' </summary>
    Private Sub txtMenuCss_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMenuCss.TextChanged
        lblMenuModified.Visible = True
    End Sub

    ''' <summary>
    ''' Sets the CSS of um directly; Page_PreRender assigns txtMenuCss and the XML to um again later
    ''' in the same request.
    ''' </summary>
    Private Sub ibRefreshMenu_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibRefreshMenu.Click
        'Refresh the menu live demo 
        um.MenuCssText = txtMenuCss.Text
    End Sub

    ''' <summary>
    ''' e is cast to the menu click-args type to read PostBackValue, which is shown in lblStatus;
    ''' any other args type would make the cast throw.
    ''' </summary>
    Private Sub um_Click(ByVal sender As Object, ByVal e As EventArgs) Handles um.Click
        'Used for client-side postback event
        lblStatus.Text = "PostBackValue: " + CType(e, Karamasoft.WebControls.MenuClickEventArgs).PostBackValue
    End Sub

End Class
