Option Explicit On 

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Web.UI.WebControls
Imports Bellevia.WebControls
Imports System.Xml
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.Win32
Imports System.Web.Configuration

''' <summary>
''' PanelDesignerPage edits one panel definition across postbacks. The panel XML is kept in txtXml
''' between requests and reparsed into a new PanelDesignerCore on each postback load. Event handlers
''' change it, and SavePanelXml writes it back. The TreeView tv is rebuilt from the XML each time.
''' The node selected in it decides which property tab is filled and enabled.
''' </summary>
Public Class PanelDesignerPage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


#Region " Page Controls Reference "
    Protected WithEvents imgBellevia As Image
    Protected WithEvents lblHeader As Label
    ''' <summary>
    ''' Carries the whole panel XML from one request to the next. On postbacks, LoadPanelXml
    ''' rebuilds the panel field from this text, and SavePanelXml writes each change back into it.
    ''' PreRender also copies it into up.PanelSourceXml.
    ''' </summary>
    Protected WithEvents txtXml As TextBox
    ''' <summary>
    ''' Holds the number used by the last generated "ItemN" ID. It is set by GetHighestItemID on
    ''' each load and raised by ibAddItem_Click, so new IDs continue past every numeric item ID
    ''' already in the panel.
    ''' </summary>
    Protected WithEvents txtItemCount As TextBox
    Protected WithEvents lblPanelSource As Label
    Protected WithEvents lblStatus As Label
    Protected WithEvents lblDHTMLPanel As Label
    Protected WithEvents tv As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents ts As Microsoft.Web.UI.WebControls.TabStrip
    Protected WithEvents mp As Microsoft.Web.UI.WebControls.MultiPage
    Protected WithEvents txtPanelCss As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPanelCss As System.Web.UI.WebControls.Label
    Protected WithEvents BrowseText As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents ibAddItem As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibMoveUp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibMoveDown As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibMoveLeft As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibMoveRight As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibRefreshPanel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibSavePanel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibOpenPanel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibNewPanel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblPanelTree As System.Web.UI.WebControls.Label
    Protected WithEvents imgLblLeft2 As System.Web.UI.WebControls.Image
    Protected WithEvents imgLblLeft1 As System.Web.UI.WebControls.Image
    Protected WithEvents imgLblLeft3 As System.Web.UI.WebControls.Image
    Protected WithEvents imgLblLeft4 As System.Web.UI.WebControls.Image
    Protected WithEvents lblCopyright As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Its Visible flag is the unsaved-changes marker. A hidden label is not rendered, so the
    ''' onclick confirm scripts added in Page_Load find no element and let New/Open proceed without
    ''' asking.
    ''' </summary>
    Protected WithEvents lblPanelModified As System.Web.UI.WebControls.Label
    Protected WithEvents ibSaveDB As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ibOpenDB As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblConnStr As System.Web.UI.WebControls.Label
    Protected WithEvents imgLblLeft5 As System.Web.UI.WebControls.Image
    Protected WithEvents txtConnStr As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPanelID As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgLblLeft6 As System.Web.UI.WebControls.Image
    Protected WithEvents lblPanelProperties As System.Web.UI.WebControls.Label
    Protected WithEvents up As Bellevia.WebControls.UltimatePanel
#End Region

#Region " Private Variables "
    ''' <summary>
    ''' A new page instance, and so a new PanelDesignerCore, is created for every request. On
    ''' postbacks it is empty until LoadPanelXml refills it from txtXml during Page_Load, which runs
    ''' before any button or change handler.
    ''' </summary>
    Private panel As New PanelDesignerCore
    ''' <summary>
    ''' ID of the item being edited. On postbacks it is read from the selected tree node in
    ''' Page_Load. Handlers change it before RefreshPage, and LoadGroup selects the node whose ID
    ''' equals it.
    ''' </summary>
    Private selectedItemID As String
    ''' <summary>
    ''' Counts group rows inserted by SaveGroupToDB. Because the field starts at 0 on each request,
    ''' every database save numbers its groups Group1, Group2 and so on, in the order the XML is
    ''' walked.
    ''' </summary>
    Private groupCount As Integer = 0
#End Region

#Region " Console Constants "
    ''' <summary>
    ''' ID given to the tree's root node. It is also the selectedItemID value meaning "the panel
    ''' itself", and it is what parent checks compare against to tell a group header from a nested
    ''' item.
    ''' </summary>
    Const PANEL_ROOT_ITEM_ID As String = "Panel Root"
#End Region

#Region " Panel Constants "
    ''' <summary>
    ''' Texts of the PathFindingMethod dropdown. LoadPanelProperties selects by text, so the stored
    ''' property must equal one of these exactly.
    ''' </summary>
    Const MATCH_PATH_AND_QUERY As String = "MatchPathAndQuery"
    Const MATCH_PATH_ONLY As String = "MatchPathOnly"
#End Region

#Region " READONLY Constants "
    ''' <summary>
    ''' Sentinel returned by GetRegistryValue when the key or value cannot be read. It is compared,
    ''' never shown.
    ''' </summary>
    Const STRING_NOT_FOUND_IN_REGISTRY As String = "StringNotFoundInRegistry"
#End Region

#Region " Page Events "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Runs on every request, postback or not, so the label styling is reapplied each time
            ' and never depends on view state.
            InitializeControls()

            ' Dropdown items are added only here, on the first request, so later requests depend
            ' on the controls keeping their items between postbacks.
            If Not Page.IsPostBack Then ' Initialize Page
                If IEWebControlsInstalled() Then
                    ' The tabs are initialized only when the tree library passes the check.
                    ' Otherwise just the FAQ link is shown and nothing is loaded.
                    InitializeTabs()

                    ' Populate Default PanelFile Value
                    If Not Request("panelFile") Is Nothing Then
                        BrowseText.Value = Request("panelFile")
                    End If

                    ' Populate Default DB Connection String & PanelID
                    If Not Request("dbConnStr") Is Nothing Then
                        txtConnStr.Text = Request("dbConnStr")
                    End If
                    If Not Request("dbPanelID") Is Nothing Then
                        txtPanelID.Text = Request("dbPanelID")
                    End If

                    ' The source is chosen by precedence. An existing file inside the panel folder
                    ' wins, then a database connection string with a panel ID, then a blank panel.
                    ' For example, panelFile pointing to a missing file plus dbConnStr and
                    ' dbPanelID loads from the database.
                    If BrowseText.Value <> "" AndAlso File.Exists(BrowseText.Value) AndAlso InPanelFolder(BrowseText.Value) Then
                        LoadPanelFromFile()
                    ElseIf txtConnStr.Text <> "" And txtPanelID.Text <> "" Then
                        LoadPanelFromDatabase()
                    Else
                        LoadBlankPanel()
                        ' A blank panel started for a file that does not exist yet can still take
                        ' its CssFile from the query string. ChangeCssFile only acts when that
                        ' path is not an existing file.
                        If BrowseText.Value <> "" Then
                            ChangeCssFile(BrowseText.Value)
                        End If
                    End If
                Else
                    lblStatus.Text = "<A HREF=""Documents/FAQ.htm#Q2"" target=""_blank""><font color=red>Panel tree cannot be loaded. Click here to see FAQ about Microsoft IE WebControls.</font></A>"
                End If
            Else ' PostBack

                ' Add onClick Events
                If ibNewPanel.Attributes("onclick") Is Nothing Then
                    ' The scripts return true, letting the postback proceed, when lblPanelModified
                    ' was not rendered. Otherwise they ask before a new or opened panel replaces
                    ' unsaved edits. Each is added only if the attribute is not already present.
                    ibNewPanel.Attributes.Add("onclick", "return (!document.getElementById('lblPanelModified') || confirm('Please make sure you saved your current panel. Are you sure you want to open a new one?'));")
                End If
                If ibOpenPanel.Attributes("onclick") Is Nothing Then
                    ibOpenPanel.Attributes.Add("onclick", "return (!document.getElementById('lblPanelModified') || confirm('Please make sure you saved your current panel. Are you sure you want to open a new one?'));")
                End If
                If ibOpenDB.Attributes("onclick") Is Nothing Then
                    ibOpenDB.Attributes.Add("onclick", "return (!document.getElementById('lblPanelModified') || confirm('Please make sure you saved your current panel. Are you sure you want to open a new one?'));")
                End If

                ' Must come before the tree rebuild and before any event handler, since the tree,
                ' the tabs and every property setter read the panel rebuilt here from txtXml.
                LoadPanelXml()
                ' LoadPanelIntoTreeView clears the tree, so the posted selection is kept here and
                ' put back after the rebuild. At this point selectedItemID has no value yet, so
                ' LoadGroup does not change the selection itself.
                Dim selectedIndex As String = tv.SelectedNodeIndex

                LoadPanelIntoTreeView()

                tv.SelectedNodeIndex = selectedIndex
                ' selectedItemID is taken from the restored node, so handlers that run later in
                ' the request act on the item the user had selected.
                selectedItemID = tv.GetNodeFromIndex(selectedIndex).ID

                lblStatus.Text = ""
            End If
        Catch ex As Exception
            ' Any exception during loading, not only a missing tree library, ends here and shows
            ' the same FAQ link.
            lblStatus.Text = "<A HREF=""Documents/FAQ.htm#Q2"" target=""_blank""><font color=red>Panel tree cannot be loaded. Click here to see FAQ about Microsoft IE WebControls.</font></A>"
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when the IEWebControlsInstalled setting is exactly "False" and the
    ''' registry key's default value cannot be read. A missing setting compares unequal to "False"
    ''' and returns True without touching the registry.
    ''' </summary>
    Private Function IEWebControlsInstalled() As Boolean
        If WebConfigurationManager.AppSettings("IEWebControlsInstalled") = "False" Then
            ' The empty value name reads the key's default value. Any outcome other than the
            ' sentinel counts as installed.
            Dim path As String = GetRegistryValue("SOFTWARE\Microsoft\.NETFramework\AssemblyFolders\IEWebControls\", "")
            If path = STRING_NOT_FOUND_IN_REGISTRY Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ' FUNCTION GetRegistryValue(sKey, sStr)
    Private Function GetRegistryValue(ByVal sKey As String, ByVal sStr As String) As String
        Dim oReg As RegistryKey = Nothing
        Try
            ' If OpenSubKey finds no key it returns Nothing, GetValue then throws, and the Catch
            ' returns the sentinel. In that case oReg is Nothing, so the Finally skips Close.
            oReg = Registry.LocalMachine
            oReg = oReg.OpenSubKey(sKey)
            ' A key that exists without a default value also yields the sentinel, through
            ' GetValue's default argument.
            Return CStr(oReg.GetValue(sStr, STRING_NOT_FOUND_IN_REGISTRY))
        Catch
            Return STRING_NOT_FOUND_IN_REGISTRY
        Finally
            If Not (oReg Is Nothing) Then
                oReg.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' PreRender runs after postback event handlers, so up receives the XML and CSS text as changed
    ''' by whatever handler ran in this request.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        up.PanelSourceXml = txtXml.Text
        up.PanelCssText = txtPanelCss.Text
    End Sub

    Private Sub InitializeControls()
        Page.ID = "UltimatePanelDesigner"

        lblCopyright.Text = "© 2005 Bellevia LLC. All rights reserved."
        lblCopyright.Visible = True
        lblCopyright.Font.Name = "Verdana"
        lblCopyright.Font.Size = System.Web.UI.WebControls.FontUnit.Point(8)
        lblCopyright.BackColor = System.Drawing.Color.White
        lblCopyright.ForeColor = System.Drawing.Color.SteelBlue
        lblCopyright.Style.Add("POSITION", "absolute")
        lblCopyright.Style.Add("LEFT", "5px")
        lblCopyright.Style.Add("TOP", "598px")
        lblCopyright.Style.Add("Z-INDEX", "999")
    End Sub

    ''' <summary>
    ''' Starts an empty panel. The item counter is reset to "0", so the first added item becomes
    ''' "Item1", and the root is the selection.
    ''' </summary>
    Private Sub LoadBlankPanel()
        panel.LoadBlank()

        txtPanelCss.Text = ""
        txtItemCount.Text = "0"

        selectedItemID = PANEL_ROOT_ITEM_ID

        RefreshPage()
        ' Panel properties are loaded after RefreshPage. LoadPanelProperties also reloads the CSS
        ' text through InitializePanelCssText, which finds nothing here because txtPanelCss was
        ' just cleared.
        LoadPanelProperties()

        ' Must come last. RefreshPage calls SavePanelXml, which shows the modified marker whenever
        ' the new XML differs from the old text.
        lblPanelModified.Visible = False
    End Sub

    Private Sub LoadPanelXml()
        ' Parses the posted XML into the fresh panel object. Every later read through panel
        ' depends on this having run first in the request.
        panel.LoadXml(txtXml.Text)
    End Sub

    Private Sub SavePanelXml()
        ' The marker is only ever turned on here. Rewriting identical XML leaves it as it was, and
        ' the loaders hide it again after their own refresh.
        If txtXml.Text <> panel.GetPanel Then lblPanelModified.Visible = True
        txtXml.Text = panel.GetPanel
    End Sub

    ''' <summary>
    ''' The order matters. The XML is stored first, the tree is rebuilt so the node matching
    ''' selectedItemID becomes selected, and only then can RefreshTabs read the new selection.
    ''' </summary>
    Private Sub RefreshPage()
        SavePanelXml()
        LoadPanelIntoTreeView()
        RefreshTabs()
    End Sub

    Private Sub RefreshTabs()
        Dim selectedIndex As String = tv.SelectedNodeIndex
        ' Index "0" is the root added by ClearTreeView. Only the panel tab is enabled, and its
        ' controls are not reloaded here; LoadPanelProperties fills them on loads and ShowHide
        ' changes.
        If selectedIndex = "0" Then
            ts.SelectedIndex = 0
            ts.Items(0).Enabled = True
            ' Tab items 0, 2 and 4 are toggled while SelectedIndex is set to 0, 1 and 2. In this
            ' code, item 0 goes with the panel view, item 2 with groups, and item 4 with items.
            ts.Items(2).Enabled = False
            ts.Items(4).Enabled = False
        Else
            Dim tnParent As Microsoft.Web.UI.WebControls.TreeNode = CType(tv.GetNodeFromIndex(tv.SelectedNodeIndex).Parent, Microsoft.Web.UI.WebControls.TreeNode)

            ' A node directly under the root is a group header. It has both group settings and its
            ' own item settings, so both tabs are filled and enabled, and the group tab is shown.
            If tnParent.ID = PANEL_ROOT_ITEM_ID Then
                LoadGroupProperties(selectedItemID)
                LoadItemProperties(selectedItemID)

                ts.SelectedIndex = 1
                ts.Items(0).Enabled = False
                ts.Items(2).Enabled = True
                ts.Items(4).Enabled = True
            Else
                ' Deeper nodes are plain items or subgroups. Only the item tab is filled and
                ' enabled.
                LoadItemProperties(selectedItemID)

                ts.SelectedIndex = 2
                ts.Items(0).Enabled = False
                ts.Items(2).Enabled = False
                ts.Items(4).Enabled = True
            End If
        End If
    End Sub

#End Region

#Region " LoadTreeView "
    ''' <summary>
    ''' Fills every dropdown of the three tabs. The first item added to each list is what it shows
    ''' before a value is selected.
    ''' </summary>
    Private Sub InitializeTabs()
        InitializePanelTab()
        InitializeGroupTab()
        InitializeItemTab()
    End Sub

    Private Sub InitializePanelTab()
        Dim ddl As DropDownList

        ddl = mp.FindControl("ddlPanel_EmbedCssFile")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlPanel_HighlightPath")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlPanel_DisableSelectedItem")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlPanel_PathFindingMethod")
        ' Uses the same constants that LoadPanelProperties later matches by text.
        ddl.Items.Add(MATCH_PATH_AND_QUERY)
        ddl.Items.Add(MATCH_PATH_ONLY)

        ddl = mp.FindControl("ddlPanel_AutoScrollHorizontal")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_AutoScrollVertical")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_ClientPersistence")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlPanel_MultiGroupOpen")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlPanel_GroupDrag")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlPanel_AutoFillFrame")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlPanel_GroupSlip")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_ShowHide")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_ShowHideOnClick")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_ShowHidePosition")
        ddl.Items.Add("Left")
        ddl.Items.Add("Right")

        ddl = mp.FindControl("ddlPanel_PanelSlip")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_ShowHideItemVerticalAlign")
        ddl.Items.Add("Top")
        ddl.Items.Add("Middle")
        ddl.Items.Add("Bottom")

        ddl = mp.FindControl("ddlPanel_SubgroupInitiallyOpen")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_SubgroupExpandOnItemClick")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_PanelOverlay")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_DefaultItemApplyCaptionOnly")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_DefaultItemNowrap")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlPanel_DefaultItemAlign")
        ddl.Items.Add("Default")
        ddl.Items.Add("Left")
        ddl.Items.Add("Center")
        ddl.Items.Add("Right")

        ddl = mp.FindControl("ddlPanel_DefaultItemOver")
        ddl.Items.Add("Default")
        ddl.Items.Add("Item")
        ddl.Items.Add("Row")
    End Sub

    Private Sub InitializeGroupTab()
        Dim ddl As DropDownList

        ' These texts must match the stored Display values exactly, because LoadGroupProperties
        ' selects by text.
        ddl = mp.FindControl("ddlGroup_Display")
        ddl.Items.Add("InitiallyOpen")
        ddl.Items.Add("InitiallyClosed")
        ddl.Items.Add("AlwaysOpen")
        ddl.Items.Add("AlwaysClosed")

        ' The Filter and Transition texts also choose the sub-panel that LoadGroupProperties
        ' shows. Each text pairs with a "pnlGroup_Filter_<text>_" or "pnlGroup_Transition_<text>_"
        ' control.
        ddl = mp.FindControl("ddlGroup_Filter")
        ddl.Items.Add("None")
        ddl.Items.Add("Transparent")
        ddl.Items.Add("Rotation")
        ddl.Items.Add("DropShadow")
        ddl.Items.Add("Gradient")
        ddl.Items.Add("Shadow")

        ' ddl is passed ByRef, so after each helper call it points at the last list that helper
        ' filled. The next line of this method assigns it again before using it.
        InitializeFilterBasicImage(ddl)
        InitializeFilterGradient(ddl)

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

        ddl = mp.FindControl("ddlGroup_Marquee")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        InitializeMarquee(ddl)

        ddl = mp.FindControl("ddlGroup_HideScrollBars")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlGroup_AdjustHeightOnItemClick")
        ddl.Items.Add("False")
        ddl.Items.Add("True")

        ddl = mp.FindControl("ddlGroup_DefaultItemApplyCaptionOnly")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlGroup_DefaultItemNowrap")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlGroup_DefaultItemAlign")
        ddl.Items.Add("Default")
        ddl.Items.Add("Left")
        ddl.Items.Add("Center")
        ddl.Items.Add("Right")

        ddl = mp.FindControl("ddlGroup_DefaultItemOver")
        ddl.Items.Add("Default")
        ddl.Items.Add("Item")
        ddl.Items.Add("Row")
    End Sub

    Private Sub InitializeFilterBasicImage(ByRef ddl As DropDownList)
        ' Fills the Rotation filter's list with the values 0 to 3 as text.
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
        ' These lists are filled once even though their panels are usually hidden, so the values
        ' are ready whenever the matching transition is chosen.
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

    Private Sub InitializeMarquee(ByRef ddl As DropDownList)
        ' The marquee option lists are filled up front, in the same way, whatever the current
        ' Marquee value.
        ddl = mp.FindControl("ddlGroup_Marquee_Behavior")
        ddl.Items.Add("Scroll")
        ddl.Items.Add("Alternate")
        ddl.Items.Add("Slide")

        ddl = mp.FindControl("ddlGroup_Marquee_Dir")
        ddl.Items.Add("LTR")
        ddl.Items.Add("RTL")

        ddl = mp.FindControl("ddlGroup_Marquee_Direction")
        ddl.Items.Add("Left")
        ddl.Items.Add("Right")
        ddl.Items.Add("Down")
        ddl.Items.Add("Up")
    End Sub

    Private Sub InitializeItemTab()
        Dim ddl As DropDownList

        ' "Text" is added first, so it is index 0. ddlItemType_OnSelectedIndexChanged resets the
        ' list to this entry when it rejects ServerControl.
        ddl = mp.FindControl("ddlItem_Type")
        ddl.Items.Add("Text")
        ddl.Items.Add("Image")
        ddl.Items.Add("ServerControl")

        ddl = mp.FindControl("ddlItem_SubgroupInitiallyOpen")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlItem_SubgroupExpandOnItemClick")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlItem_ItemApplyCaptionOnly")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlItem_ItemNowrap")
        ddl.Items.Add("Default")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlItem_ItemAlign")
        ddl.Items.Add("Default")
        ddl.Items.Add("Left")
        ddl.Items.Add("Center")
        ddl.Items.Add("Right")

        ddl = mp.FindControl("ddlItem_ItemOver")
        ddl.Items.Add("Default")
        ddl.Items.Add("Item")
        ddl.Items.Add("Row")

        ddl = mp.FindControl("ddlItem_Enabled")
        ddl.Items.Add("True")
        ddl.Items.Add("False")

        ddl = mp.FindControl("ddlItem_Visible")
        ddl.Items.Add("True")
        ddl.Items.Add("False")
    End Sub
#End Region

#Region " Load & Save Panel from File "

    ''' <summary>
    ''' Replaces the first top-level node with a fresh root carrying PANEL_ROOT_ITEM_ID. A rebuild
    ''' therefore never keeps stale nodes, but a first node must exist for Remove to succeed.
    ''' </summary>
    Private Sub ClearTreeView()
        tv.Nodes(0).Remove()
        Dim tn As New Microsoft.Web.UI.WebControls.TreeNode
        tn.ID = PANEL_ROOT_ITEM_ID
        tn.Text = "Panel"
        tv.Nodes.Add(tn)
    End Sub

    Private Sub LoadPanelIntoTreeView()
        ClearTreeView()

        Dim xmlDoc As XmlDocument
        xmlDoc = New XmlDocument
        ' The tree is built from panel.GetPanel, not from txtXml, so it reflects the panel object
        ' even if SavePanelXml has not run yet.
        xmlDoc.LoadXml(panel.GetPanel)

        ' Items sit inside the document element's first child. Other children of the document
        ' element are not read.
        Dim groupNode As XmlNode = xmlDoc.DocumentElement.FirstChild
        If Not groupNode Is Nothing Then LoadGroup(groupNode, tv.Nodes(0))
    End Sub

    ''' <summary>
    ''' Adds one tree node for each child of groupNode, depth first, so sibling order and nesting
    ''' follow the XML. An item's own items are read from its first child element, the same shape
    ''' SaveItemsToDB walks.
    ''' </summary>
    Private Sub LoadGroup(ByVal groupNode As XmlNode, ByVal parent As Microsoft.Web.UI.WebControls.TreeNode)
        Dim itemID As String

        Dim childNodes As XmlNodeList = groupNode.ChildNodes
        Dim itemCount As Integer = childNodes.Count
        Dim i As Integer
        Dim itemNode As XmlNode
        Dim childItem As Microsoft.Web.UI.WebControls.TreeNode
        Dim itemName As String
        For i = 0 To itemCount - 1
            itemNode = childNodes(i)
            itemID = panel.GetItemID(itemNode)
            itemName = panel.GetItemName(itemNode)
            ' Empty names become "[Blank]" so the node still has clickable text. Only the display
            ' changes; the stored name stays empty.
            If itemName = "" Then
                itemName = "[Blank]"
            End If

            childItem = New Microsoft.Web.UI.WebControls.TreeNode
            childItem.ID = itemID
            childItem.Text = itemName
            parent.Nodes.Add(childItem)

            ' The node whose ID matches selectedItemID becomes selected. This is how add, delete
            ' and move keep or move the selection across a rebuild. If no node matches, the
            ' selection is left as it was.
            If childItem.ID = selectedItemID Then
                tv.SelectedNodeIndex = childItem.GetNodeIndex
            End If

            ' Only the first child is descended into, which holds the nested items. Further
            ' children of an item node get no tree nodes.
            If itemNode.HasChildNodes Then LoadGroup(itemNode.FirstChild, childItem)
        Next
    End Sub


    ''' <summary>
    ''' Loads CSS text into txtPanelCss from a file on disk. If no readable file is found, the box
    ''' keeps its current text. The Finally always pushes the box's text into up.PanelCssText, even
    ''' after an error.
    ''' </summary>
    Private Sub InitializePanelCssText(ByVal cssFile As String)
        Dim reader As StreamReader
        Dim cssText As String

        Try
            ' The fallback applies when the page was opened with a panelFile query value, cssFile
            ' is not "null", and the given path does not exist under the application. A missing
            ' cssFile query value also passes the "null" test.
            If Not Request("panelFile") Is Nothing AndAlso _
                Not Request("cssFile") = "null" AndAlso _
                Not File.Exists(MapPath(cssFile)) Then
                Dim IndexStartOfFilename As Integer = Request("panelFile").LastIndexOf("\")
                Dim IndexStartOfCssFile As Integer = cssFile.LastIndexOf("/")
                ' The CSS file name is taken after the last "/" and placed in the panel file's
                ' directory. For example, panelFile "C:\Panels\Menu.xml" and cssFile
                ' "styles/menu.css" give "C:\Panels\menu.css".
                cssFile = Request("panelFile").Substring(0, IndexStartOfFilename + 1) & cssFile.Substring(IndexStartOfCssFile + 1)
                ' An empty path fails File.Exists below, so a CSS file outside the panel folder is
                ' simply not read.
                If Not InPanelFolder(cssFile) Then cssFile = ""
            Else
                ' Otherwise the value is treated as an application path. MapPath throws on values
                ' it cannot map, which lands in the Catch and shows the status message.
                cssFile = MapPath(cssFile)
            End If
            If File.Exists(cssFile) Then
                reader = New StreamReader(cssFile)
                cssText = reader.ReadToEnd()
                reader.Close()
                txtPanelCss.Text = cssText
            End If
        Catch
            lblStatus.Text = "CssFile is not a valid URL."
        Finally
            up.PanelCssText = txtPanelCss.Text
        End Try
    End Sub
#End Region

#Region " Load Panel/Group/Item Properties "
    ''' <summary>
    ''' Copies every panel-level property into the panel tab's controls, which it looks up by ID
    ''' inside mp. A stored value matching no dropdown text makes FindByText return Nothing, and
    ''' setting Selected then throws to the caller.
    ''' </summary>
    Private Sub LoadPanelProperties()
        Dim ddl As DropDownList

        CType(mp.FindControl("txtPanel_ScriptPath"), TextBox).Text = panel.GetPanelProperty("ScriptPath")

        CType(mp.FindControl("txtPanel_ImagePath"), TextBox).Text = panel.GetPanelProperty("ImagePath")

        CType(mp.FindControl("txtPanel_CssFile"), TextBox).Text = panel.GetPanelProperty("CssFile")
        ' Changing CssFile here also reloads txtPanelCss from disk. Callers that clear txtPanelCss
        ' first therefore end with either the file's text or an empty box.
        Call InitializePanelCssText(panel.GetPanelProperty("CssFile"))

        ddl = mp.FindControl("ddlPanel_EmbedCssFile")
        ' Clearing the selection first is needed. A DropDownList may have only one selected item,
        ' and marking a second one fails when the list renders.
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("EmbedCssFile")).Selected = True

        CType(mp.FindControl("txtPanel_BaseURL"), TextBox).Text = panel.GetPanelProperty("BaseURL")

        CType(mp.FindControl("txtPanel_CurrentUser"), TextBox).Text = panel.GetPanelProperty("CurrentUser")

        CType(mp.FindControl("txtPanel_CurrentUserSessionVar"), TextBox).Text = panel.GetPanelProperty("CurrentUserSessionVar")

        CType(mp.FindControl("txtPanel_TargetFrame"), TextBox).Text = panel.GetPanelProperty("TargetFrame")

        ddl = mp.FindControl("ddlPanel_HighlightPath")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("HighlightPath")).Selected = True

        ddl = mp.FindControl("ddlPanel_DisableSelectedItem")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("DisableSelectedItem")).Selected = True

        ddl = mp.FindControl("ddlPanel_PathFindingMethod")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("PathFindingMethod")).Selected = True

        CType(mp.FindControl("txtPanel_SelectedItemID"), TextBox).Text = panel.GetPanelProperty("SelectedItemID")

        ddl = mp.FindControl("ddlPanel_AutoScrollHorizontal")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("AutoScrollHorizontal")).Selected = True

        ddl = mp.FindControl("ddlPanel_AutoScrollVertical")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("AutoScrollVertical")).Selected = True

        CType(mp.FindControl("txtPanel_AutoScrollTimeout"), TextBox).Text = panel.GetPanelProperty("AutoScrollTimeout")

        CType(mp.FindControl("txtPanel_SmoothTimeout"), TextBox).Text = panel.GetPanelProperty("SmoothTimeout")

        CType(mp.FindControl("txtPanel_SmoothIncrement"), TextBox).Text = panel.GetPanelProperty("SmoothIncrement")

        ddl = mp.FindControl("ddlPanel_MultiGroupOpen")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("MultiGroupOpen")).Selected = True

        ddl = mp.FindControl("ddlPanel_GroupDrag")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("GroupDrag")).Selected = True

        ddl = mp.FindControl("ddlPanel_ClientPersistence")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("ClientPersistence")).Selected = True

        ddl = mp.FindControl("ddlPanel_AutoFillFrame")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("AutoFillFrame")).Selected = True

        ddl = mp.FindControl("ddlPanel_GroupSlip")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("GroupSlip")).Selected = True

        CType(mp.FindControl("txtPanel_GroupSlipTimeout"), TextBox).Text = panel.GetPanelProperty("GroupSlipTimeout")

        CType(mp.FindControl("txtPanel_GroupSlipIncrement"), TextBox).Text = panel.GetPanelProperty("GroupSlipIncrement")

        ddl = mp.FindControl("ddlPanel_ShowHide")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("ShowHide")).Selected = True
        ' The extra ShowHide settings panel is visible only while ShowHide is "True".
        ' ddlPanel_ShowHide_OnSelectedIndexChanged calls this method again so the panel follows
        ' the new value.
        If ddl.SelectedItem.Text = "True" Then
            CType(mp.FindControl("pnlPanel_ShowHide"), Panel).Visible = True
        Else
            CType(mp.FindControl("pnlPanel_ShowHide"), Panel).Visible = False
        End If

        ddl = mp.FindControl("ddlPanel_ShowHideOnClick")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("ShowHideOnClick")).Selected = True

        ddl = mp.FindControl("ddlPanel_ShowHidePosition")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("ShowHidePosition")).Selected = True

        CType(mp.FindControl("txtPanel_ShowTimeout"), TextBox).Text = panel.GetPanelProperty("ShowTimeout")

        CType(mp.FindControl("txtPanel_HideTimeout"), TextBox).Text = panel.GetPanelProperty("HideTimeout")

        ddl = mp.FindControl("ddlPanel_PanelSlip")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("PanelSlip")).Selected = True

        CType(mp.FindControl("txtPanel_PanelSlipTimeout"), TextBox).Text = panel.GetPanelProperty("PanelSlipTimeout")

        CType(mp.FindControl("txtPanel_PanelSlipIncrement"), TextBox).Text = panel.GetPanelProperty("PanelSlipIncrement")

        ddl = mp.FindControl("ddlPanel_PanelOverlay")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("PanelOverlay")).Selected = True

        CType(mp.FindControl("txtPanel_ShowHideItemCaption"), TextBox).Text = panel.GetPanelProperty("ShowHideItemCaption")

        CType(mp.FindControl("txtPanel_ShowHideItemImage"), TextBox).Text = panel.GetPanelProperty("ShowHideItemImage")

        CType(mp.FindControl("txtPanel_ShowHideItemImageOver"), TextBox).Text = panel.GetPanelProperty("ShowHideItemImageOver")

        CType(mp.FindControl("txtPanel_ShowHideItemCssClass"), TextBox).Text = panel.GetPanelProperty("ShowHideItemCssClass")

        CType(mp.FindControl("txtPanel_ShowHideItemOverCssClass"), TextBox).Text = panel.GetPanelProperty("ShowHideItemOverCssClass")

        ddl = mp.FindControl("ddlPanel_ShowHideItemVerticalAlign")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("ShowHideItemVerticalAlign")).Selected = True

        CType(mp.FindControl("txtPanel_PanelWidth"), TextBox).Text = panel.GetPanelProperty("PanelWidth")

        CType(mp.FindControl("txtPanel_GroupHeight"), TextBox).Text = panel.GetPanelProperty("GroupHeight")

        CType(mp.FindControl("txtPanel_GroupSpacing"), TextBox).Text = panel.GetPanelProperty("GroupSpacing")

        ddl = mp.FindControl("ddlPanel_SubgroupInitiallyOpen")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("SubgroupInitiallyOpen")).Selected = True

        CType(mp.FindControl("txtPanel_SubgroupIndentLeft"), TextBox).Text = panel.GetPanelProperty("SubgroupIndentLeft")

        ddl = mp.FindControl("ddlPanel_SubgroupExpandOnItemClick")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("SubgroupExpandOnItemClick")).Selected = True

        CType(mp.FindControl("txtPanel_PanelCssClass"), TextBox).Text = panel.GetPanelProperty("PanelCssClass")

        CType(mp.FindControl("txtPanel_GroupHeaderCssClass"), TextBox).Text = panel.GetPanelProperty("GroupHeaderCssClass")

        CType(mp.FindControl("txtPanel_GroupHeaderOpenCssClass"), TextBox).Text = panel.GetPanelProperty("GroupHeaderOpenCssClass")

        CType(mp.FindControl("txtPanel_GroupHeaderSelectCssClass"), TextBox).Text = panel.GetPanelProperty("GroupHeaderSelectCssClass")

        CType(mp.FindControl("txtPanel_DisabledGroupHeaderCssClass"), TextBox).Text = panel.GetPanelProperty("DisabledGroupHeaderCssClass")

        CType(mp.FindControl("txtPanel_GroupHeaderWidth"), TextBox).Text = panel.GetPanelProperty("GroupHeaderWidth")

        CType(mp.FindControl("txtPanel_GroupHeaderHeight"), TextBox).Text = panel.GetPanelProperty("GroupHeaderHeight")

        CType(mp.FindControl("txtPanel_GroupHeaderLeftIcon"), TextBox).Text = panel.GetPanelProperty("GroupHeaderLeftIcon")

        CType(mp.FindControl("txtPanel_GroupHeaderLeftIconOpen"), TextBox).Text = panel.GetPanelProperty("GroupHeaderLeftIconOpen")

        CType(mp.FindControl("txtPanel_GroupHeaderLeftIconWidth"), TextBox).Text = panel.GetPanelProperty("GroupHeaderLeftIconWidth")

        CType(mp.FindControl("txtPanel_GroupHeaderRightIcon"), TextBox).Text = panel.GetPanelProperty("GroupHeaderRightIcon")

        CType(mp.FindControl("txtPanel_GroupHeaderRightIconOpen"), TextBox).Text = panel.GetPanelProperty("GroupHeaderRightIconOpen")

        CType(mp.FindControl("txtPanel_GroupHeaderRightIconWidth"), TextBox).Text = panel.GetPanelProperty("GroupHeaderRightIconWidth")

        CType(mp.FindControl("txtPanel_DefaultGroupCssClass"), TextBox).Text = panel.GetPanelProperty("DefaultGroupCssClass")

        CType(mp.FindControl("txtPanel_DefaultDisabledItemCssClass"), TextBox).Text = panel.GetPanelProperty("DefaultDisabledItemCssClass")

        CType(mp.FindControl("txtPanel_DefaultItemCssClass"), TextBox).Text = panel.GetPanelProperty("DefaultItemCssClass")

        CType(mp.FindControl("txtPanel_DefaultItemOverCssClass"), TextBox).Text = panel.GetPanelProperty("DefaultItemOverCssClass")

        CType(mp.FindControl("txtPanel_DefaultItemSelectCssClass"), TextBox).Text = panel.GetPanelProperty("DefaultItemSelectCssClass")

        ddl = mp.FindControl("ddlPanel_DefaultItemApplyCaptionOnly")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("DefaultItemApplyCaptionOnly")).Selected = True

        ddl = mp.FindControl("ddlPanel_DefaultItemNowrap")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("DefaultItemNowrap")).Selected = True

        ddl = mp.FindControl("ddlPanel_DefaultItemAlign")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("DefaultItemAlign")).Selected = True

        ddl = mp.FindControl("ddlPanel_DefaultItemOver")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetPanelProperty("DefaultItemOver")).Selected = True

        CType(mp.FindControl("txtPanel_DefaultItemWidth"), TextBox).Text = panel.GetPanelProperty("DefaultItemWidth")

        CType(mp.FindControl("txtPanel_DefaultItemHeight"), TextBox).Text = panel.GetPanelProperty("DefaultItemHeight")

        CType(mp.FindControl("txtPanel_DefaultLeftIcon"), TextBox).Text = panel.GetPanelProperty("DefaultLeftIcon")

        CType(mp.FindControl("txtPanel_DefaultLeftIconClosed"), TextBox).Text = panel.GetPanelProperty("DefaultLeftIconClosed")

        CType(mp.FindControl("txtPanel_DefaultLeftIconOpen"), TextBox).Text = panel.GetPanelProperty("DefaultLeftIconOpen")

        CType(mp.FindControl("txtPanel_DefaultLeftIconOver"), TextBox).Text = panel.GetPanelProperty("DefaultLeftIconOver")

        CType(mp.FindControl("txtPanel_DefaultLeftIconSelect"), TextBox).Text = panel.GetPanelProperty("DefaultLeftIconSelect")

        CType(mp.FindControl("txtPanel_DefaultLeftIconWidth"), TextBox).Text = panel.GetPanelProperty("DefaultLeftIconWidth")

        CType(mp.FindControl("txtPanel_DefaultRightIcon"), TextBox).Text = panel.GetPanelProperty("DefaultRightIcon")

        CType(mp.FindControl("txtPanel_DefaultRightIconClosed"), TextBox).Text = panel.GetPanelProperty("DefaultRightIconClosed")

        CType(mp.FindControl("txtPanel_DefaultRightIconOpen"), TextBox).Text = panel.GetPanelProperty("DefaultRightIconOpen")

        CType(mp.FindControl("txtPanel_DefaultRightIconOver"), TextBox).Text = panel.GetPanelProperty("DefaultRightIconOver")

        CType(mp.FindControl("txtPanel_DefaultRightIconSelect"), TextBox).Text = panel.GetPanelProperty("DefaultRightIconSelect")

        CType(mp.FindControl("txtPanel_DefaultRightIconWidth"), TextBox).Text = panel.GetPanelProperty("DefaultRightIconWidth")

        CType(mp.FindControl("txtPanel_DefaultAboveIcon"), TextBox).Text = panel.GetPanelProperty("DefaultAboveIcon")

        CType(mp.FindControl("txtPanel_DefaultAboveIconOver"), TextBox).Text = panel.GetPanelProperty("DefaultAboveIconOver")

        CType(mp.FindControl("txtPanel_DefaultAboveIconSelect"), TextBox).Text = panel.GetPanelProperty("DefaultAboveIconSelect")

        CType(mp.FindControl("txtPanel_DefaultAboveIconHeight"), TextBox).Text = panel.GetPanelProperty("DefaultAboveIconHeight")

        CType(mp.FindControl("txtPanel_DefaultBelowIcon"), TextBox).Text = panel.GetPanelProperty("DefaultBelowIcon")

        CType(mp.FindControl("txtPanel_DefaultBelowIconOver"), TextBox).Text = panel.GetPanelProperty("DefaultBelowIconOver")

        CType(mp.FindControl("txtPanel_DefaultBelowIconSelect"), TextBox).Text = panel.GetPanelProperty("DefaultBelowIconSelect")

        CType(mp.FindControl("txtPanel_DefaultBelowIconHeight"), TextBox).Text = panel.GetPanelProperty("DefaultBelowIconHeight")
    End Sub

    ''' <summary>
    ''' Fills the group tab for the header item itemID. Each option dropdown (Filter, Transition,
    ''' Marquee) first has all its detail panels hidden, then shows only the one matching the
    ''' selected value. The detail fields of hidden choices are not loaded.
    ''' </summary>
    Private Sub LoadGroupProperties(ByVal itemID As String)
        Dim ddl As DropDownList
        Dim selectedText As String

        ddl = mp.FindControl("ddlGroup_Display")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Display")).Selected = True


        ddl = mp.FindControl("ddlGroup_Filter")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Filter")).Selected = True

        ' All filter panels are hidden before one is shown, so switching from Gradient to Shadow
        ' never leaves both visible.
        CType(mp.FindControl("pnlGroup_Filter_Transparent_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Filter_Rotation_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Filter_DropShadow_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Filter_Gradient_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Filter_Shadow_"), Panel).Visible = False

        ' The branch follows the text just selected, so only the settings of the active filter are
        ' read from the panel. "None" shows no detail panel.
        selectedText = ddl.SelectedItem.Text
        If selectedText = "None" Then
        ElseIf selectedText = "Transparent" Then
            CType(mp.FindControl("pnlGroup_Filter_Transparent_"), Panel).Visible = True

            CType(mp.FindControl("txtGroup_Filter_Transparent_Opacity"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_Transparent_Opacity")
        ElseIf selectedText = "Rotation" Then
            CType(mp.FindControl("pnlGroup_Filter_Rotation_"), Panel).Visible = True

            ddl = mp.FindControl("ddlGroup_Filter_Rotation_Rotation")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Filter_Rotation_Rotation")).Selected = True
        ElseIf selectedText = "DropShadow" Then
            CType(mp.FindControl("pnlGroup_Filter_DropShadow_"), Panel).Visible = True

            CType(mp.FindControl("txtGroup_Filter_DropShadow_Color"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_DropShadow_Color")
            CType(mp.FindControl("txtGroup_Filter_DropShadow_OffsetX"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_DropShadow_OffsetX")
            CType(mp.FindControl("txtGroup_Filter_DropShadow_OffsetY"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_DropShadow_OffsetY")
        ElseIf selectedText = "Gradient" Then
            CType(mp.FindControl("pnlGroup_Filter_Gradient_"), Panel).Visible = True

            ddl = mp.FindControl("ddlGroup_Filter_Gradient_GradientType")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Filter_Gradient_GradientType")).Selected = True

            CType(mp.FindControl("txtGroup_Filter_Gradient_StartColor"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_Gradient_StartColor")
            CType(mp.FindControl("txtGroup_Filter_Gradient_EndColor"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_Gradient_EndColor")
        ElseIf selectedText = "Shadow" Then
            CType(mp.FindControl("pnlGroup_Filter_Shadow_"), Panel).Visible = True

            CType(mp.FindControl("txtGroup_Filter_Shadow_Direction"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_Shadow_Direction")
            CType(mp.FindControl("txtGroup_Filter_Shadow_Color"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_Shadow_Color")
            CType(mp.FindControl("txtGroup_Filter_Shadow_Strength"), TextBox).Text = panel.GetGroupProperty(itemID, "Filter_Shadow_Strength")
        End If


        ddl = mp.FindControl("ddlGroup_Transition")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Transition")).Selected = True

        CType(mp.FindControl("pnlGroup_Transition_Fade_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_GradientWipe_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_Iris_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_Pixelate_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_RandomDissolve_"), Panel).Visible = False
        CType(mp.FindControl("pnlGroup_Transition_Wheel_"), Panel).Visible = False

        ' Same pattern for transitions. For example, a stored "Iris" shows
        ' pnlGroup_Transition_Iris_ and loads its style and motion lists.
        selectedText = ddl.SelectedItem.Text
        If selectedText = "None" Then
        ElseIf selectedText = "Fade" Then
            CType(mp.FindControl("pnlGroup_Transition_Fade_"), Panel).Visible = True

            CType(mp.FindControl("txtGroup_Transition_Fade_Overlap"), TextBox).Text = panel.GetGroupProperty(itemID, "Transition_Fade_Overlap")
        ElseIf selectedText = "GradientWipe" Then
            CType(mp.FindControl("pnlGroup_Transition_GradientWipe_"), Panel).Visible = True

            CType(mp.FindControl("txtGroup_Transition_GradientWipe_GradientSize"), TextBox).Text = panel.GetGroupProperty(itemID, "Transition_GradientWipe_GradientSize")

            ddl = mp.FindControl("ddlGroup_Transition_GradientWipe_WipeStyle")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Transition_GradientWipe_WipeStyle")).Selected = True

            ddl = mp.FindControl("ddlGroup_Transition_GradientWipe_Motion")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Transition_GradientWipe_Motion")).Selected = True
        ElseIf selectedText = "Iris" Then
            CType(mp.FindControl("pnlGroup_Transition_Iris_"), Panel).Visible = True

            ddl = mp.FindControl("ddlGroup_Transition_Iris_IrisStyle")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Transition_Iris_IrisStyle")).Selected = True

            ddl = mp.FindControl("ddlGroup_Transition_Iris_Motion")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Transition_Iris_Motion")).Selected = True
        ElseIf selectedText = "Pixelate" Then
            CType(mp.FindControl("pnlGroup_Transition_Pixelate_"), Panel).Visible = True

            CType(mp.FindControl("txtGroup_Transition_Pixelate_MaxSquare"), TextBox).Text = panel.GetGroupProperty(itemID, "Transition_Pixelate_MaxSquare")
        ElseIf selectedText = "RandomDissolve" Then
            CType(mp.FindControl("pnlGroup_Transition_RandomDissolve_"), Panel).Visible = True

            CType(mp.FindControl("txtGroup_Transition_RandomDissolve_Duration"), TextBox).Text = panel.GetGroupProperty(itemID, "Transition_RandomDissolve_Duration")
        ElseIf selectedText = "Wheel" Then
            CType(mp.FindControl("pnlGroup_Transition_Wheel_"), Panel).Visible = True

            CType(mp.FindControl("txtGroup_Transition_Wheel_Spokes"), TextBox).Text = panel.GetGroupProperty(itemID, "Transition_Wheel_Spokes")
        End If


        ddl = mp.FindControl("ddlGroup_Marquee")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Marquee")).Selected = True
        ' Marquee has a single detail panel, shown and filled only when Marquee is "True".
        If ddl.SelectedItem.Text = "True" Then
            CType(mp.FindControl("pnlGroup_Marquee"), Panel).Visible = True

            ddl = mp.FindControl("ddlGroup_Marquee_Behavior")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Marquee_Behavior")).Selected = True

            ddl = mp.FindControl("ddlGroup_Marquee_Dir")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Marquee_Dir")).Selected = True

            ddl = mp.FindControl("ddlGroup_Marquee_Direction")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetGroupProperty(itemID, "Marquee_Direction")).Selected = True

            CType(mp.FindControl("txtGroup_Marquee_Loop"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_Loop")
            CType(mp.FindControl("txtGroup_Marquee_ScrollAmount"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_ScrollAmount")
            CType(mp.FindControl("txtGroup_Marquee_ScrollAmountOver"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_ScrollAmountOver")
            CType(mp.FindControl("txtGroup_Marquee_ScrollDelay"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_ScrollDelay")
            CType(mp.FindControl("txtGroup_Marquee_Hspace"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_Hspace")
            CType(mp.FindControl("txtGroup_Marquee_Vspace"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_Vspace")
            CType(mp.FindControl("txtGroup_Marquee_Width"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_Width")
            CType(mp.FindControl("txtGroup_Marquee_Height"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_Height")
            CType(mp.FindControl("txtGroup_Marquee_CssClass"), TextBox).Text = panel.GetGroupProperty(itemID, "Marquee_CssClass")
        Else
            CType(mp.FindControl("pnlGroup_Marquee"), Panel).Visible = False
        End If

        CType(mp.FindControl("txtGroup_HtmlContent"), TextBox).Text = panel.GetGroupProperty(itemID, "HtmlContent")

        CType(mp.FindControl("txtGroup_GroupHeight"), TextBox).Text = panel.GetGroupProperty(itemID, "GroupHeight")

        ddl = mp.FindControl("ddlGroup_HideScrollBars")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "HideScrollBars")).Selected = True

        ddl = mp.FindControl("ddlGroup_AdjustHeightOnItemClick")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "AdjustHeightOnItemClick")).Selected = True

        CType(mp.FindControl("txtGroup_GroupCssClass"), TextBox).Text = panel.GetGroupProperty(itemID, "GroupCssClass")

        CType(mp.FindControl("txtGroup_DisabledItemCssClass"), TextBox).Text = panel.GetGroupProperty(itemID, "DisabledItemCssClass")

        CType(mp.FindControl("txtGroup_DefaultItemCssClass"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultItemCssClass")

        CType(mp.FindControl("txtGroup_DefaultItemOverCssClass"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultItemOverCssClass")

        CType(mp.FindControl("txtGroup_DefaultItemSelectCssClass"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultItemSelectCssClass")

        ddl = mp.FindControl("ddlGroup_DefaultItemApplyCaptionOnly")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "DefaultItemApplyCaptionOnly")).Selected = True

        ddl = mp.FindControl("ddlGroup_DefaultItemNowrap")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "DefaultItemNowrap")).Selected = True

        ddl = mp.FindControl("ddlGroup_DefaultItemAlign")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "DefaultItemAlign")).Selected = True

        ddl = mp.FindControl("ddlGroup_DefaultItemOver")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetGroupProperty(itemID, "DefaultItemOver")).Selected = True

        CType(mp.FindControl("txtGroup_DefaultItemWidth"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultItemWidth")

        CType(mp.FindControl("txtGroup_DefaultItemHeight"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultItemHeight")

        CType(mp.FindControl("txtGroup_DefaultLeftIcon"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultLeftIcon")

        CType(mp.FindControl("txtGroup_DefaultLeftIconClosed"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultLeftIconClosed")

        CType(mp.FindControl("txtGroup_DefaultLeftIconOpen"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultLeftIconOpen")

        CType(mp.FindControl("txtGroup_DefaultLeftIconOver"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultLeftIconOver")

        CType(mp.FindControl("txtGroup_DefaultLeftIconSelect"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultLeftIconSelect")

        CType(mp.FindControl("txtGroup_DefaultLeftIconWidth"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultLeftIconWidth")

        CType(mp.FindControl("txtGroup_DefaultRightIcon"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultRightIcon")

        CType(mp.FindControl("txtGroup_DefaultRightIconOver"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultRightIconOver")

        CType(mp.FindControl("txtGroup_DefaultRightIconSelect"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultRightIconSelect")

        CType(mp.FindControl("txtGroup_DefaultRightIconWidth"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultRightIconWidth")

        CType(mp.FindControl("txtGroup_DefaultAboveIcon"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultAboveIcon")

        CType(mp.FindControl("txtGroup_DefaultAboveIconOver"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultAboveIconOver")

        CType(mp.FindControl("txtGroup_DefaultAboveIconSelect"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultAboveIconSelect")

        CType(mp.FindControl("txtGroup_DefaultAboveIconHeight"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultAboveIconHeight")

        CType(mp.FindControl("txtGroup_DefaultBelowIcon"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultBelowIcon")

        CType(mp.FindControl("txtGroup_DefaultBelowIconOver"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultBelowIconOver")

        CType(mp.FindControl("txtGroup_DefaultBelowIconSelect"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultBelowIconSelect")

        CType(mp.FindControl("txtGroup_DefaultBelowIconHeight"), TextBox).Text = panel.GetGroupProperty(itemID, "DefaultBelowIconHeight")
    End Sub

    ''' <summary>
    ''' Fills the item tab for itemID. The node kind comes from the current tree selection, not from
    ''' itemID, so callers must pass the ID of the selected node. The Type then decides which field
    ''' groups are shown and loaded.
    ''' </summary>
    Private Sub LoadItemProperties(ByVal itemID As String)
        Dim ddl As DropDownList
        Dim subgroup As Boolean
        Dim subgroupTopLevel As Boolean

        Dim CurrentNode As Microsoft.Web.UI.WebControls.TreeNode = tv.GetNodeFromIndex(tv.SelectedNodeIndex)

        ' A child of the root is a group header. Any deeper node with children is a subgroup. A
        ' deeper node without children is a plain item.
        If CurrentNode.Parent.ID = PANEL_ROOT_ITEM_ID Then ' Is a group
            subgroupTopLevel = True
        Else ' Is an item => See if it is subgroup or item with itemOver
            If CurrentNode.Nodes.Count > 0 Then
                subgroup = True
            End If
        End If

        CType(mp.FindControl("txtItem_Caption"), TextBox).Text = panel.GetItemProperty(itemID, "Caption")

        ddl = mp.FindControl("ddlItem_Type")
        ddl.SelectedIndex = -1
        ' ddlItem_Type only lists Text, Image and ServerControl, so an unknown stored Type throws
        ' here before reaching the Select Case below.
        ddl.Items.FindByText(panel.GetItemProperty(itemID, "Type")).Selected = True

        CType(mp.FindControl("txtItem_AllowedUsers"), TextBox).Text = panel.GetItemProperty(itemID, "AllowedUsers")

        Select Case panel.GetItemProperty(itemID, "Type")
            Case "Text"
                CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Text2"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Image"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemCss"), Panel).Visible = True
            Case "Image"
                CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Text2"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_Image"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemCss"), Panel).Visible = True
            Case "ServerControl"
                CType(mp.FindControl("pnlItem_Text1"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Text2"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_Image"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_ItemCss"), Panel).Visible = False
        End Select

        ' A ServerControl item loads only its control ID. Every caption, link, CSS and icon field
        ' below is skipped, and Visible is the one other property read for it.
        If CType(mp.FindControl("pnlItem_ServerControl"), Panel).Visible = True Then
            CType(mp.FindControl("txtItem_ServerControlID"), TextBox).Text = panel.GetItemProperty(itemID, "ServerControlID")
        Else

            If CType(mp.FindControl("pnlItem_Image"), Panel).Visible = True Then
                CType(mp.FindControl("txtItem_Image"), TextBox).Text = panel.GetItemProperty(itemID, "Image")

                ' Group headers use an open-state image, while other items use hover and selected
                ' images. Only the fields of the shown variant are filled.
                If subgroupTopLevel Then
                    CType(mp.FindControl("pnlItem_ImageOpen"), Panel).Visible = True
                    CType(mp.FindControl("pnlItem_ImageOver"), Panel).Visible = False
                    CType(mp.FindControl("pnlItem_ImageSelect"), Panel).Visible = False
                    CType(mp.FindControl("txtItem_ImageOpen"), TextBox).Text = panel.GetItemProperty(itemID, "ImageOpen")
                Else
                    CType(mp.FindControl("pnlItem_ImageOpen"), Panel).Visible = False
                    CType(mp.FindControl("pnlItem_ImageOver"), Panel).Visible = True
                    CType(mp.FindControl("pnlItem_ImageSelect"), Panel).Visible = True
                    CType(mp.FindControl("txtItem_ImageOver"), TextBox).Text = panel.GetItemProperty(itemID, "ImageOver")
                    CType(mp.FindControl("txtItem_ImageSelect"), TextBox).Text = panel.GetItemProperty(itemID, "ImageSelect")
                End If
                CType(mp.FindControl("txtItem_ImageToolTip"), TextBox).Text = panel.GetItemProperty(itemID, "ImageToolTip")

                CType(mp.FindControl("txtItem_ImageWidth"), TextBox).Text = panel.GetItemProperty(itemID, "ImageWidth")

                CType(mp.FindControl("txtItem_ImageHeight"), TextBox).Text = panel.GetItemProperty(itemID, "ImageHeight")
            End If

            CType(mp.FindControl("txtItem_HotKey"), TextBox).Text = panel.GetItemProperty(itemID, "HotKey")

            CType(mp.FindControl("txtItem_ClientCall"), TextBox).Text = panel.GetItemProperty(itemID, "ClientCall")

            CType(mp.FindControl("txtItem_PostBackValue"), TextBox).Text = panel.GetItemProperty(itemID, "PostBackValue")

            CType(mp.FindControl("txtItem_URL"), TextBox).Text = panel.GetItemProperty(itemID, "URL")

            CType(mp.FindControl("txtItem_Target"), TextBox).Text = panel.GetItemProperty(itemID, "Target")

            CType(mp.FindControl("txtItem_ItemCssClass"), TextBox).Text = panel.GetItemProperty(itemID, "ItemCssClass")

            ' The three node kinds show different CSS and icon fields. Headers get Open variants.
            ' Subgroups get Closed/Open icons plus the subgroup options. Plain items get
            ' Over/Select variants and above/below icons.
            If subgroupTopLevel Then
                CType(mp.FindControl("pnlItem_Subgroup"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemOpenCssClass"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_ItemOverCssClass"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemSelectCssClass"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_LeftIcon"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_LeftIconClosed"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_LeftIconOpen"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_LeftIconOver"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_LeftIconSelect"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_RightIcon"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_RightIconClosed"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_RightIconOpen"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_RightIconOver"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_RightIconSelect"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_AboveBelowIcons"), Panel).Visible = False

                CType(mp.FindControl("txtItem_ItemOpenCssClass"), TextBox).Text = panel.GetItemProperty(itemID, "ItemOpenCssClass")

                CType(mp.FindControl("txtItem_LeftIconOpen"), TextBox).Text = panel.GetItemProperty(itemID, "LeftIconOpen")
                CType(mp.FindControl("txtItem_RightIconOpen"), TextBox).Text = panel.GetItemProperty(itemID, "RightIconOpen")
            ElseIf subgroup Then
                CType(mp.FindControl("pnlItem_Subgroup"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_ItemOpenCssClass"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemOverCssClass"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_ItemSelectCssClass"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_LeftIcon"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_LeftIconClosed"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_LeftIconOpen"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_LeftIconOver"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_LeftIconSelect"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_RightIcon"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_RightIconClosed"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_RightIconOpen"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_RightIconOver"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_RightIconSelect"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_AboveBelowIcons"), Panel).Visible = False

                ddl = mp.FindControl("ddlItem_SubgroupInitiallyOpen")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(panel.GetItemProperty(itemID, "SubgroupInitiallyOpen")).Selected = True

                CType(mp.FindControl("txtItem_SubgroupIndentLeft"), TextBox).Text = panel.GetItemProperty(itemID, "SubgroupIndentLeft")

                ddl = mp.FindControl("ddlItem_SubgroupExpandOnItemClick")
                ddl.SelectedIndex = -1
                ddl.Items.FindByText(panel.GetItemProperty(itemID, "SubgroupExpandOnItemClick")).Selected = True

                CType(mp.FindControl("txtItem_ItemOverCssClass"), TextBox).Text = panel.GetItemProperty(itemID, "ItemOverCssClass")
                CType(mp.FindControl("txtItem_ItemSelectCssClass"), TextBox).Text = panel.GetItemProperty(itemID, "ItemSelectCssClass")

                CType(mp.FindControl("txtItem_LeftIconClosed"), TextBox).Text = panel.GetItemProperty(itemID, "LeftIconClosed")
                CType(mp.FindControl("txtItem_LeftIconOpen"), TextBox).Text = panel.GetItemProperty(itemID, "LeftIconOpen")

                CType(mp.FindControl("txtItem_RightIconClosed"), TextBox).Text = panel.GetItemProperty(itemID, "RightIconClosed")
                CType(mp.FindControl("txtItem_RightIconOpen"), TextBox).Text = panel.GetItemProperty(itemID, "RightIconOpen")
            Else
                CType(mp.FindControl("pnlItem_Subgroup"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemOpenCssClass"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_ItemOverCssClass"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_ItemSelectCssClass"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_LeftIcon"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_LeftIconClosed"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_LeftIconOpen"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_LeftIconOver"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_LeftIconSelect"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_RightIcon"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_RightIconClosed"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_RightIconOpen"), Panel).Visible = False
                CType(mp.FindControl("pnlItem_RightIconOver"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_RightIconSelect"), Panel).Visible = True
                CType(mp.FindControl("pnlItem_AboveBelowIcons"), Panel).Visible = True

                CType(mp.FindControl("txtItem_ItemOverCssClass"), TextBox).Text = panel.GetItemProperty(itemID, "ItemOverCssClass")
                CType(mp.FindControl("txtItem_ItemSelectCssClass"), TextBox).Text = panel.GetItemProperty(itemID, "ItemSelectCssClass")

                CType(mp.FindControl("txtItem_LeftIconOver"), TextBox).Text = panel.GetItemProperty(itemID, "LeftIconOver")
                CType(mp.FindControl("txtItem_RightIconOver"), TextBox).Text = panel.GetItemProperty(itemID, "RightIconOver")

                CType(mp.FindControl("txtItem_AboveIcon"), TextBox).Text = panel.GetItemProperty(itemID, "AboveIcon")
                CType(mp.FindControl("txtItem_AboveIconOver"), TextBox).Text = panel.GetItemProperty(itemID, "AboveIconOver")
                CType(mp.FindControl("txtItem_AboveIconSelect"), TextBox).Text = panel.GetItemProperty(itemID, "AboveIconSelect")
                CType(mp.FindControl("txtItem_AboveIconHeight"), TextBox).Text = panel.GetItemProperty(itemID, "AboveIconHeight")

                CType(mp.FindControl("txtItem_BelowIcon"), TextBox).Text = panel.GetItemProperty(itemID, "BelowIcon")
                CType(mp.FindControl("txtItem_BelowIconOver"), TextBox).Text = panel.GetItemProperty(itemID, "BelowIconOver")
                CType(mp.FindControl("txtItem_BelowIconSelect"), TextBox).Text = panel.GetItemProperty(itemID, "BelowIconSelect")
                CType(mp.FindControl("txtItem_BelowIconHeight"), TextBox).Text = panel.GetItemProperty(itemID, "BelowIconHeight")
            End If

            ddl = mp.FindControl("ddlItem_ItemApplyCaptionOnly")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetItemProperty(itemID, "ItemApplyCaptionOnly")).Selected = True

            ddl = mp.FindControl("ddlItem_ItemNowrap")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetItemProperty(itemID, "ItemNowrap")).Selected = True

            ddl = mp.FindControl("ddlItem_ItemAlign")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetItemProperty(itemID, "ItemAlign")).Selected = True

            ddl = mp.FindControl("ddlItem_ItemOver")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetItemProperty(itemID, "ItemOver")).Selected = True

            CType(mp.FindControl("txtItem_ItemWidth"), TextBox).Text = panel.GetItemProperty(itemID, "ItemWidth")

            CType(mp.FindControl("txtItem_ItemHeight"), TextBox).Text = panel.GetItemProperty(itemID, "ItemHeight")

            CType(mp.FindControl("txtItem_ItemToolTip"), TextBox).Text = panel.GetItemProperty(itemID, "ItemToolTip")

            ' Group headers hide ItemStatus and leave its text box untouched. All other kinds load
            ' it.
            If subgroupTopLevel Then
                CType(mp.FindControl("pnlItem_ItemStatus"), Panel).Visible = False
            Else
                CType(mp.FindControl("pnlItem_ItemStatus"), Panel).Visible = True

                CType(mp.FindControl("txtItem_ItemStatus"), TextBox).Text = panel.GetItemProperty(itemID, "ItemStatus")
            End If

            CType(mp.FindControl("txtItem_LeftIcon"), TextBox).Text = panel.GetItemProperty(itemID, "LeftIcon")

            CType(mp.FindControl("txtItem_LeftIconSelect"), TextBox).Text = panel.GetItemProperty(itemID, "LeftIconSelect")

            CType(mp.FindControl("txtItem_LeftIconWidth"), TextBox).Text = panel.GetItemProperty(itemID, "LeftIconWidth")

            CType(mp.FindControl("txtItem_RightIcon"), TextBox).Text = panel.GetItemProperty(itemID, "RightIcon")

            CType(mp.FindControl("txtItem_RightIconSelect"), TextBox).Text = panel.GetItemProperty(itemID, "RightIconSelect")

            CType(mp.FindControl("txtItem_RightIconWidth"), TextBox).Text = panel.GetItemProperty(itemID, "RightIconWidth")


            ddl = mp.FindControl("ddlItem_Enabled")
            ddl.SelectedIndex = -1
            ddl.Items.FindByText(panel.GetItemProperty(itemID, "Enabled")).Selected = True

        End If

        ' Runs for every kind, ServerControl included, because it sits outside the ServerControl
        ' test.
        ddl = mp.FindControl("ddlItem_Visible")
        ddl.SelectedIndex = -1
        ddl.Items.FindByText(panel.GetItemProperty(itemID, "Visible")).Selected = True
    End Sub

#End Region

#Region " ButtonClick Procedures "

#Region " Add/Delete/Move Procedures "
    Private Sub ibAddItem_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
        Handles ibAddItem.Click

        Dim itemType As String
        ' Items are added under the selected node, and a ServerControl node is refused as a
        ' parent. This matches the check in ddlItemType_OnSelectedIndexChanged.
        itemType = panel.GetItemProperty(selectedItemID, "Type")
        If itemType = "ServerControl" Then
            lblStatus.Text = "ServerControl can't have items."
        Else
            Dim newItemID, newItemName As String

            ' The counter is raised before the ID is built. For example, with the count at "7",
            ' the new item gets ID "Item8" and the box then holds "8".
            txtItemCount.Text = CStr(CInt(txtItemCount.Text) + 1)

            newItemID = "Item" & txtItemCount.Text
            newItemName = "New Item"
            panel.AddNewItem(selectedItemID, newItemID, newItemName)

            ' The new item becomes the selection, so the rebuild inside RefreshPage selects it and
            ' the tabs show its properties.
            selectedItemID = newItemID

            RefreshPage()
        End If
    End Sub

    Private Sub ibDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
       Handles ibDelete.Click

        Dim itemID As String

        Dim selectedIndex As String = tv.SelectedNodeIndex
        ' Index "0" is the root node, which has no stored item to remove.
        If selectedIndex = "0" Then
            lblStatus.Text = "Panel root can't be removed."
        Else
            itemID = selectedItemID

            ' The selection moves to the parent before removal, so the rebuilt tree selects the
            ' parent. For a group header, the parent is the root, and the panel tab is shown.
            Dim tnParent As Microsoft.Web.UI.WebControls.TreeNode = CType(tv.GetNodeFromIndex(tv.SelectedNodeIndex).Parent, Microsoft.Web.UI.WebControls.TreeNode)
            selectedItemID = tnParent.ID

            panel.RemoveItem(itemID)

            RefreshPage()
        End If
    End Sub

    Private Sub ibMoveUp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
        Handles ibMoveUp.Click
        Dim itemMoved As Boolean

        Dim selectedIndex As String = tv.SelectedNodeIndex
        If selectedIndex = "0" Then
            lblStatus.Text = "Panel root can't move up."
        Else
            ' The move happens in the panel object. It returns False when the item cannot go that
            ' way, and then the page is not refreshed. selectedItemID is unchanged, so after the
            ' rebuild the moved node is still selected.
            itemMoved = panel.MoveUp(selectedItemID)
            If Not itemMoved Then
                lblStatus.Text = "Item can't move up."
            Else
                RefreshPage()
            End If
        End If
    End Sub

    Private Sub ibMoveDown_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
        Handles ibMoveDown.Click
        Dim itemMoved As Boolean

        Dim selectedIndex As String = tv.SelectedNodeIndex
        If selectedIndex = "0" Then
            lblStatus.Text = "Panel root can't move down."
        Else
            itemMoved = panel.MoveDown(selectedItemID)
            If Not itemMoved Then
                lblStatus.Text = "Item can't move down."
            Else
                RefreshPage()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left and right moves change nesting depth, which can turn an item into a group header or
    ''' back. RefreshTabs then picks the tab for its new kind.
    ''' </summary>
    Private Sub ibMoveLeft_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
        Handles ibMoveLeft.Click
        Dim itemMoved As Boolean

        Dim selectedIndex As String = tv.SelectedNodeIndex
        If selectedIndex = "0" Then
            lblStatus.Text = "Panel root can't move left."
        Else
            itemMoved = panel.MoveLeft(selectedItemID)
            If Not itemMoved Then
                lblStatus.Text = "Item can't move left."
            Else
                RefreshPage()
            End If
        End If
    End Sub

    Private Sub ibMoveRight_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
        Handles ibMoveRight.Click
        Dim itemMoved As Boolean

        Dim selectedIndex As String = tv.SelectedNodeIndex
        If selectedIndex = "0" Then
            lblStatus.Text = "Panel root can't move right."
        Else
            itemMoved = panel.MoveRight(selectedItemID)
            If Not itemMoved Then
                lblStatus.Text = "Item can't move right."
            Else
                RefreshPage()
            End If
        End If
    End Sub
#End Region

#Region " Select Item From ItemTree "
    ''' <summary>
    ''' Page_Load has already restored the selection and set selectedItemID from it, so only the
    ''' tabs need updating here.
    ''' </summary>
    Private Sub tv_SelectedIndexChange(ByVal sender As Object, ByVal e As Microsoft.Web.UI.WebControls.TreeViewSelectEventArgs) _
        Handles tv.SelectedIndexChange
        RefreshTabs()
    End Sub
#End Region

#End Region

#Region " OnChanged Events "
#Region " Panel "
    ''' <summary>
    ''' The CSS text is loaded from the new path before the property is stored. RefreshPage then
    ''' rewrites the XML and rebuilds the tree.
    ''' </summary>
    Public Sub txtPanel_CssFile_OnTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlValue As String

        controlValue = CType(sender, System.Web.UI.WebControls.TextBox).Text

        Call InitializePanelCssText(controlValue)

        panel.SetPanelProperty("CssFile", controlValue)

        RefreshPage()
    End Sub

    ''' <summary>
    ''' Shared by all panel text boxes. The property name comes from the control's ID, so a new box
    ''' only needs an ID of the form "txtPanel_&lt;Property&gt;".
    ''' </summary>
    Public Sub Panel_OnTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.TextBox).ID
        controlValue = CType(sender, System.Web.UI.WebControls.TextBox).Text

        SetPanelProperty(controlID, controlValue)
    End Sub

    ''' <summary>
    ''' After storing ShowHide, the whole panel tab is reloaded so its detail panel shows or hides.
    ''' This also rereads the CSS file into txtPanelCss.
    ''' </summary>
    Public Sub ddlPanel_ShowHide_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        SetPanelProperty(controlID, controlValue)

        LoadPanelProperties()
    End Sub

    Public Sub Panel_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        SetPanelProperty(controlID, controlValue)
    End Sub

    Private Sub SetPanelProperty(ByVal controlID As String, ByVal value As String)
        Dim propName As String

        ' Drops the 9-character prefix "txtPanel_" or "ddlPanel_". For example,
        ' "ddlPanel_ShowHide" becomes "ShowHide". An ID of exactly 9 characters yields an empty
        ' name, and a shorter one makes Right throw.
        propName = Right(controlID, Len(controlID) - 9)

        Call panel.SetPanelProperty(propName, value)

        Call SavePanelXml()
    End Sub

#End Region

#Region " Group "
    Public Sub Group_OnTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.TextBox).ID
        controlValue = CType(sender, System.Web.UI.WebControls.TextBox).Text

        SetGroupProperty(controlID, controlValue)
    End Sub


    ''' <summary>
    ''' The option dropdowns reload the group tab after storing their value, so the matching detail
    ''' panel appears at once. Group_OnSelectedIndexChanged stores without reloading.
    ''' </summary>
    Public Sub ddlGroup_Scroll_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        SetGroupProperty(controlID, controlValue)

        LoadGroupProperties(selectedItemID)
    End Sub

    Public Sub ddlGroup_Filter_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        SetGroupProperty(controlID, controlValue)

        LoadGroupProperties(selectedItemID)
    End Sub

    Public Sub ddlGroup_Transition_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        SetGroupProperty(controlID, controlValue)

        LoadGroupProperties(selectedItemID)
    End Sub

    Public Sub ddlGroup_Marquee_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        SetGroupProperty(controlID, controlValue)

        LoadGroupProperties(selectedItemID)
    End Sub

    Public Sub Group_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        SetGroupProperty(controlID, controlValue)
    End Sub

    Private Sub SetGroupProperty(ByVal controlID As String, ByVal value As String)
        Dim propName As String

        ' Same 9-character prefix rule as the panel version. For example,
        ' "ddlGroup_Filter_Rotation_Rotation" becomes "Filter_Rotation_Rotation". The value is
        ' stored on the current selectedItemID.
        propName = Right(controlID, Len(controlID) - 9)

        panel.SetGroupProperty(selectedItemID, propName, value)

        SavePanelXml()
    End Sub
#End Region

#Region " Item "
    Public Sub txtItem_Caption_OnTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.TextBox).ID
        controlValue = CType(sender, System.Web.UI.WebControls.TextBox).Text

        SetItemProperty(controlID, controlValue)

        ' The caption is also the tree node's text, so the tree is rebuilt. selectedItemID still
        ' matches the edited item, so it stays selected.
        LoadPanelIntoTreeView()
    End Sub

    Public Sub Item_OnTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.TextBox).ID
        controlValue = CType(sender, System.Web.UI.WebControls.TextBox).Text

        SetItemProperty(controlID, controlValue)
    End Sub

    Public Sub ddlItemType_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue, parentItemID As String

        Dim numberChildren As Integer

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        Dim tnChild As Microsoft.Web.UI.WebControls.TreeNode = tv.GetNodeFromIndex(tv.SelectedNodeIndex)

        parentItemID = tnChild.Parent.ID
        numberChildren = tnChild.Nodes.Count
        ' ServerControl is refused for group headers and for items that already have children. The
        ' list goes back to index 0 ("Text") and nothing is stored, so the saved Type is left as
        ' it was.
        If controlValue = "ServerControl" And parentItemID = PANEL_ROOT_ITEM_ID Then
            lblStatus.Text = "GroupHeader can't be a ServerControl."
            CType(sender, System.Web.UI.WebControls.DropDownList).SelectedIndex = 0
        ElseIf controlValue = "ServerControl" And numberChildren > 0 Then
            lblStatus.Text = "ServerControl can't have items."
            CType(sender, System.Web.UI.WebControls.DropDownList).SelectedIndex = 0
        Else
            SetItemProperty(controlID, controlValue)

            ' A new Type changes which field groups apply, so the item tab is reloaded after the
            ' value is stored.
            LoadItemProperties(selectedItemID)
        End If
    End Sub

    Public Sub Item_OnSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim controlID, controlValue As String

        controlID = CType(sender, System.Web.UI.WebControls.DropDownList).ID
        controlValue = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Text

        SetItemProperty(controlID, controlValue)
    End Sub

    Private Sub SetItemProperty(ByVal controlID As String, ByVal value As String)
        Dim propName As String

        ' Drops the 8-character prefix "txtItem_" or "ddlItem_". For example, "txtItem_Caption"
        ' becomes "Caption" and "ddlItem_Type" becomes "Type".
        propName = Right(controlID, Len(controlID) - 8)

        Call panel.SetItemProperty(selectedItemID, propName, value)

        SavePanelXml()
    End Sub
#End Region
#End Region

#Region " Page ToolBar Item Events "

    Private Sub ibNewPanel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibNewPanel.Click
        LoadBlankPanel()
    End Sub

    Private Sub LoadPanelFromFile()
        Dim sourceFile As String
        sourceFile = BrowseText.Value

        If sourceFile = "" Then
            lblStatus.Text = "Enter filename (e.g. C:\Panel.xml) in the 'Panel Source XML File' textbox."
        ElseIf File.Exists(sourceFile) AndAlso InPanelFolder(sourceFile) Then
            Try
                panel.Load(sourceFile)

                txtPanelCss.Text = ""
                ' Clearing the CSS box and selecting the root come before the refresh.
                ' LoadPanelProperties then refills the CSS text from the panel's CssFile, and the
                ' panel tab is shown.
                selectedItemID = PANEL_ROOT_ITEM_ID

                RefreshPage()
                LoadPanelProperties()

                ' Rescans the loaded XML so new IDs continue after the largest numeric one. For
                ' example, IDs "Item3", "Item10" and "Header" set the counter to 10, so the next
                ' new item is "Item11".
                txtItemCount.Text = GetHighestItemID()

                ' Comes after RefreshPage because its SavePanelXml shows the marker whenever the
                ' XML text changed, and after a load it always has.
                lblPanelModified.Visible = False
            Catch
                lblStatus.Text = "Panel XML file cannot be loaded."
            End Try
        Else
            lblStatus.Text = "Panel XML file not found."
        End If
    End Sub

    Private Sub LoadPanelFile()
        LoadPanelFromFile()
    End Sub

    Private Sub ibOpenPanel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibOpenPanel.Click
        LoadPanelFile()
    End Sub

    Private Sub ibSavePanel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibSavePanel.Click
        Dim sourceFile As String
        sourceFile = BrowseText.Value

        If sourceFile = "" Then
            lblStatus.Text = "Enter filename (e.g. C:\Panel.xml) in the 'Panel Source XML File' textbox."
        Else
            Try
                ' A path outside the panel folder throws the same exception type as a denied
                ' write, so both show the write-permission FAQ link.
                If Not InPanelFolder(sourceFile) Then Throw New UnauthorizedAccessException
                ' For a file that does not exist yet, this first copies the query-string cssFile
                ' into the panel. That way the saved XML and the CSS written next use that name.
                ChangeCssFile(sourceFile)
                panel.Save(sourceFile)
                ' The CSS text is written after the XML. A CSS failure only sets the status text
                ' and does not undo the saved XML.
                SaveCssFile()

                lblPanelModified.Visible = False
            Catch ex2 As UnauthorizedAccessException
                lblStatus.Text = "<A HREF=""Documents/FAQ.htm#Q4"" target=""_blank""><font color=red>Panel XML file cannot be saved. Click here to see FAQ about ASPNET write permissions.</font></A>"
            Catch ex As Exception
                lblStatus.Text = "Panel XML file cannot be saved."
            End Try
        End If
    End Sub
#End Region

#Region " Page ToolBar Item Events For DB "
    ''' <summary>
    ''' For "_DB_" or a panel path that is not an existing file, a cssFile query value other than
    ''' "null" becomes the CssFile property and the text box value. The page refreshes, and the
    ''' modified marker is cleared.
    ''' </summary>
    Private Sub ChangeCssFile(ByVal panelFile As String)
        ' Use cssFile in qs if able
        If panelFile = "_DB_" OrElse Not File.Exists(panelFile) Then
            If Not Request("cssFile") Is Nothing Then
                Dim cssFile As String = Request("cssFile")
                If cssFile <> "null" Then
                    panel.SetPanelProperty("CssFile", cssFile)
                    CType(mp.FindControl("txtPanel_CssFile"), TextBox).Text = cssFile
                    RefreshPage()
                    lblPanelModified.Visible = False
                End If
            End If
        End If
    End Sub

    Private Sub LoadPanelFromDatabase()
        Dim connString As String
        connString = txtConnStr.Text
        If connString = "" Then
            lblStatus.Text = "Connection String must be provided."
        Else
            Dim panelIDStr As String
            panelIDStr = txtPanelID.Text
            If panelIDStr = "" Then
                lblStatus.Text = "PanelID must be provided."
            Else
                Try
                    ' Open Connection
                    Dim daPanel As New OleDbDataAdapter("SELECT * FROM UltimatePanel WHERE (ID = ?)", connString)
                    ' OLE DB uses positional "?" markers, so each command gets exactly one
                    ' parameter, bound in order. The "@ID" name is not used for matching.
                    daPanel.SelectCommand.Parameters.AddWithValue("@ID", panelIDStr)
                    Dim daGroup As New OleDbDataAdapter("SELECT * FROM UltimatePanelGroup WHERE (PanelID = ?)", connString)
                    daGroup.SelectCommand.Parameters.AddWithValue("@PanelID", panelIDStr)
                    ' Items come back ordered by parent and then SortOrder, the order
                    ' SaveItemsToDB assigned.
                    Dim daItem As New OleDbDataAdapter("SELECT * FROM UltimatePanelItem WHERE (PanelID = ?) ORDER BY ParentItemID, SortOrder", connString)
                    daItem.SelectCommand.Parameters.AddWithValue("@PanelID", panelIDStr)
                    Dim ds As New DataSet("UltimatePanel")

                    ' Each table name in the DataSet matches its source table, and all three are
                    ' filled into the same set before binding.
                    daPanel.Fill(ds, "UltimatePanel")
                    daGroup.Fill(ds, "UltimatePanelGroup")
                    daItem.Fill(ds, "UltimatePanelItem")

                    up.DataSource = ds
                    up.DataBind()
                    ' The panel is not built from the rows directly. It is bound to up, and the
                    ' XML read back from up.PanelSourceXml is then parsed into the panel object.
                    panel.LoadXml(up.PanelSourceXml)

                    txtPanelCss.Text = ""
                    selectedItemID = PANEL_ROOT_ITEM_ID

                    RefreshPage()
                    LoadPanelProperties()

                    ' Like the file loader, the counter is recomputed from the loaded XML and the
                    ' modified marker is hidden after the refresh.
                    txtItemCount.Text = GetHighestItemID()

                    lblPanelModified.Visible = False
                Catch ex As Exception
                    ' Any error, from connection to binding, is shown as its raw message. The
                    ' previous panel stays in place if the failure came before LoadXml.
                    lblStatus.Text = ex.Message
                End Try
            End If
        End If
    End Sub

    Private Sub ibOpenDB_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibOpenDB.Click
        LoadPanelFromDatabase()
    End Sub

    Private Sub ibSaveDB_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibSaveDB.Click
        Dim connString As String
        connString = txtConnStr.Text
        If connString = "" Then
            lblStatus.Text = "Connection String must be provided."
        Else
            Dim panelIDStr As String
            panelIDStr = txtPanelID.Text
            If panelIDStr = "" Then
                lblStatus.Text = "PanelID must be provided."
            Else
                Try
                    Dim xmlDoc As New XmlDocument()
                    ' "_DB_" always takes the first branch of ChangeCssFile, so a cssFile query
                    ' value is written into the panel before its XML is read below.
                    ChangeCssFile("_DB_")

                    xmlDoc.LoadXml(panel.GetPanel)

                    Dim panelNode As XmlNode = xmlDoc.DocumentElement
                    If Not panelNode Is Nothing Then
                        ' The old rows are replaced in one transaction, so a failed insert keeps them.
                        Dim conn As OleDbConnection = New OleDbConnection(connString)
                        conn.Open()
                        Try
                            ' Delete and inserts share this transaction. If any step throws,
                            ' Commit is skipped and the Finally closes the connection without
                            ' committing.
                            Dim transaction As OleDbTransaction = conn.BeginTransaction()
                            DeletePanelFromDB(panelIDStr, transaction)
                            SavePanelToDB(panelNode, panelIDStr, transaction)
                            ' Items are read from the document element's first child, the same
                            ' node LoadPanelIntoTreeView starts from. "PanelRoot" is stored as
                            ' ParentItemID for top-level items.
                            Dim groupNode As XmlNode = panelNode.FirstChild
                            If Not groupNode Is Nothing Then
                                SaveItemsToDB(groupNode, panelIDStr, "PanelRoot", transaction)
                            End If
                            transaction.Commit()
                        Finally
                            conn.Close()
                        End Try
                    End If

                    ' Runs only after the database work succeeded. An exception above skips it and
                    ' goes to the status message.
                    SaveCssFile()

                    lblPanelModified.Visible = False
                Catch ex As Exception
                    lblStatus.Text = ex.Message
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one row per child item, numbering siblings from 1 in XML order. An item with children
    ''' first gets a group row made from its first child's attributes, then its own row, then its
    ''' nested items with its ID attribute as their parent.
    ''' </summary>
    Private Sub SaveItemsToDB(ByRef groupNode As XmlNode, ByVal panelIdStr As String, ByVal parentItemIdStr As String, ByVal transaction As OleDbTransaction)
        Dim itemNode As XmlNode
        Dim groupIdStr As String
        Dim sortOrder As Integer = 1
        For Each itemNode In groupNode.ChildNodes
            If itemNode.HasChildNodes Then
                ' The group row is inserted first so its generated ID can be stored on the header
                ' item's row. For example, the first header saved in a request gets GroupID
                ' "Group1".
                groupIdStr = SaveGroupToDB(itemNode.FirstChild, panelIdStr, transaction)
                SaveItemToDB(itemNode, groupIdStr, panelIdStr, parentItemIdStr, sortOrder, transaction)
                ' Nested items take the ID attribute of this item as ParentItemID, and their
                ' SortOrder restarts at 1 under it.
                SaveItemsToDB(itemNode.FirstChild, panelIdStr, itemNode.Attributes("ID").Value, transaction)
            Else
                SaveItemToDB(itemNode, "", panelIdStr, parentItemIdStr, sortOrder, transaction)
            End If
            sortOrder += 1
        Next
    End Sub

    ''' <summary>
    ''' Removes the panel's rows from all three tables inside the caller's transaction, so the
    ''' inserts that follow replace rather than add to them.
    ''' </summary>
    Private Sub DeletePanelFromDB(ByVal panelIdStr As String, ByVal transaction As OleDbTransaction)
        Dim conn As OleDbConnection = transaction.Connection

        Dim cmdPanel As OleDbCommand = New OleDbCommand("DELETE FROM UltimatePanel WHERE (ID = ?)", conn, transaction)
        cmdPanel.Parameters.AddWithValue("@ID", panelIdStr)
        Dim cmdGroup As OleDbCommand = New OleDbCommand("DELETE FROM UltimatePanelGroup WHERE (PanelID = ?)", conn, transaction)
        cmdGroup.Parameters.AddWithValue("@PanelID", panelIdStr)
        Dim cmdItem As OleDbCommand = New OleDbCommand("DELETE FROM UltimatePanelItem WHERE (PanelID = ?)", conn, transaction)
        cmdItem.Parameters.AddWithValue("@PanelID", panelIdStr)

        cmdPanel.ExecuteNonQuery()
        cmdGroup.ExecuteNonQuery()
        cmdItem.ExecuteNonQuery()
    End Sub


    ''' <summary>
    ''' Builds the INSERT from the panel element's attributes, one column per attribute name, with
    ''' the given panel ID prepended as [ID]. For example, attributes A="1" and B="2" give
    ''' "[ID],[A],[B]" with values id, "1", "2".
    ''' </summary>
    Private Sub SavePanelToDB(ByRef panelNode As XmlNode, ByVal panelIdStr As String, ByVal transaction As OleDbTransaction)
        Dim attrNode As XmlAttribute
        Dim columns As String = ""
        Dim values As String = ""
        Dim valueList As New List(Of String)
        For Each attrNode In panelNode.Attributes
            columns = columns + "[" + attrNode.Name + "],"
            values = values + "?,"
            valueList.Add(ConvertXML(attrNode.Value))
        Next
        ' Left trims the trailing comma. With no attributes Len is 0, Left gets -1 and throws, and
        ' the save fails inside the transaction.
        columns = "[ID]," + Left(columns, Len(columns) - 1)
        values = "?," + Left(values, Len(values) - 1)
        ' Inserting at index 0 keeps the value list in the same order as the column list, which
        ' the positional "?" markers require.
        valueList.Insert(0, ConvertXML(panelIdStr))

        Dim conn As OleDbConnection = transaction.Connection
        Dim cmd As OleDbCommand = New OleDbCommand("INSERT INTO UltimatePanel (" & columns & ") values (" & values & ")", conn, transaction)
        AddParameters(cmd, valueList)

        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Returns the generated group ID, or "" when groupNode has no attributes. In that case no row
    ''' is written, and the caller's item row is saved without a GroupID.
    ''' </summary>
    Private Function SaveGroupToDB(ByRef groupNode As XmlNode, ByVal panelIdStr As String, ByVal transaction As OleDbTransaction) As String
        Dim attrNode As XmlAttribute
        Dim columns As String = ""
        Dim values As String = ""
        Dim valueList As New List(Of String)
        Dim groupIdStr As String = ""
        For Each attrNode In groupNode.Attributes
            columns = columns + "[" + attrNode.Name + "],"
            values = values + "?,"
            valueList.Add(ConvertXML(attrNode.Value))
        Next
        If columns <> "" Then
            ' The counter rises only when a row is actually written, so IDs have no gaps. Because
            ' it lives on the page instance, numbering restarts at Group1 on every save request.
            groupCount = groupCount + 1
            groupIdStr = "Group" & CStr(groupCount)

            columns = "[PanelID]," + columns
            values = "?," + values
            valueList.Insert(0, ConvertXML(panelIdStr))

            ' Two prepends give the order [ID],[PanelID],attributes. For example, attributes X and
            ' Y with group 2 of panel "5" give values "Group2", "5", X, Y.
            columns = "[ID]," + Left(columns, Len(columns) - 1)
            values = "?," + Left(values, Len(values) - 1)
            valueList.Insert(0, ConvertXML(groupIdStr))

            Dim conn As OleDbConnection = transaction.Connection
            Dim cmd As OleDbCommand = New OleDbCommand("INSERT INTO UltimatePanelGroup (" & columns & ") values (" & values & ")", conn, transaction)
            AddParameters(cmd, valueList)

            cmd.ExecuteNonQuery()
        End If
        Return groupIdStr
    End Function

    ''' <summary>
    ''' Each prepend adds a column and its value at the front. The final order is ParentItemID,
    ''' SortOrder, PanelID, optional GroupID, then the item's own attributes. For example, this
    ''' yields "PanelRoot", "2", "5", "Group2", "Item3".
    ''' </summary>
    Private Sub SaveItemToDB(ByRef itemNode As XmlNode, ByVal groupIdStr As String, ByVal panelIdStr As String, ByVal parentItemIdStr As String, ByVal sortOrderStr As String, ByVal transaction As OleDbTransaction)
        Dim attrNode As XmlAttribute
        Dim columns As String = ""
        Dim values As String = ""
        Dim valueList As New List(Of String)
        For Each attrNode In itemNode.Attributes
            columns = columns + "[" + attrNode.Name + "],"
            values = values + "?,"
            valueList.Add(ConvertXML(attrNode.Value))
        Next
        ' GroupID is added only for group headers that got a group row, and stays absent for plain
        ' items.
        If groupIdStr <> "" Then
            columns = "[GroupID]," + columns
            values = "?," + values
            valueList.Insert(0, ConvertXML(groupIdStr))
        End If
        columns = "[PanelID]," + columns
        values = "?," + values
        valueList.Insert(0, ConvertXML(panelIdStr))

        columns = "[SortOrder]," + columns
        values = "?," + values
        valueList.Insert(0, ConvertXML(sortOrderStr))

        ' Left removes the last comma, whether it ends the attribute list or, for an item with no
        ' attributes, follows "[PanelID]".
        columns = "[ParentItemID]," + Left(columns, Len(columns) - 1)
        values = "?," + Left(values, Len(values) - 1)
        valueList.Insert(0, ConvertXML(parentItemIdStr))

        Dim conn As OleDbConnection = transaction.Connection
        Dim cmd As OleDbCommand = New OleDbCommand("INSERT INTO UltimatePanelItem (" & columns & ") values (" & values & ")", conn, transaction)
        AddParameters(cmd, valueList)

        cmd.ExecuteNonQuery()
    End Sub

    Private Sub AddParameters(ByVal cmd As OleDbCommand, ByVal valueList As List(Of String))
        Dim i As Integer
        For i = 0 To valueList.Count - 1
            cmd.Parameters.AddWithValue("@p" & CStr(i), valueList(i))
        Next
    End Sub

    ''' <summary>
    ''' Escapes the four characters before values are stored. For example, a&lt;b &amp; "c" becomes
    ''' a&amp;lt;b &amp;amp; &amp;quot;c&amp;quot;.
    ''' </summary>
    Private Function ConvertXML(ByVal oldStr As String) As String
        Dim newStr As String

        newStr = oldStr
        ' "&" must be replaced first. Done later, it would also rewrite the "&" of the entities
        ' produced by the other replacements.
        newStr = Replace(newStr, "&", "&amp;")	' ampersands
        newStr = Replace(newStr, """", "&quot;")	' double-quotes
        newStr = Replace(newStr, "<", "&lt;")		' less-than
        newStr = Replace(newStr, ">", "&gt;")       ' greater-than

        ConvertXML = newStr
    End Function

    Private Sub SaveCssFile()
        Dim cssFile As String
        cssFile = panel.GetPanelProperty("CssFile")

        ' Both blank means there is nothing to write. CSS text with no CssFile name is refused,
        ' because there would be no file name to write it under.
        If cssFile = "" And txtPanelCss.Text = "" Then
            ' Dont save if Css input is blank
        ElseIf cssFile = "" And txtPanelCss.Text <> "" Then
            lblStatus.Text = "PanelCssFile cannot be blank."
        Else
            ' An existing .css file of the application is overwritten in place. Any other name is
            ' written beside the panel file, using only its last path part.
            Try
                ' Only a CSS file of the application is written in place
                If File.Exists(MapPath(cssFile)) AndAlso LCase(Path.GetExtension(cssFile)) = ".css" Then
                    Dim writer As StreamWriter
                    writer = New StreamWriter(MapPath(cssFile))
                    writer.Write(txtPanelCss.Text)
                    writer.Close()
                Else
                    Dim panelFileDir, absoluteFilePath As String
                    Dim directoryIndex As Integer
                    panelFileDir = BrowseText.Value
                    directoryIndex = panelFileDir.LastIndexOf("\")


                    ' The panel path must contain a backslash and lie in the panel folder.
                    ' Otherwise no CSS file is written and no message is shown.
                    If directoryIndex > -1 AndAlso InPanelFolder(panelFileDir) Then
                        Dim cssFileIndex As Integer
                        ' Either separator is accepted. For example, "styles/menu.css" and
                        ' "styles\menu.css" both reduce to "menu.css".
                        cssFileIndex = cssFile.LastIndexOf("\")

                        If cssFileIndex = -1 Then
                            cssFileIndex = cssFile.LastIndexOf("/")
                        End If
                        If cssFileIndex > -1 Then
                            cssFile = cssFile.Substring(cssFileIndex + 1)
                        End If

                        ' For example, BrowseText "C:\Panels\Menu.xml" and CssFile
                        ' "styles/menu.css" give "C:\Panels\menu.css".
                        absoluteFilePath = panelFileDir.Substring(0, directoryIndex + 1) + cssFile

                        Dim writer As New StreamWriter(absoluteFilePath)
                        writer.Write(txtPanelCss.Text)
                        writer.Close()
                    End If
                End If
            Catch ex As Exception
                lblStatus.Text = "<A HREF=""Documents/FAQ.htm#Q4"" target=""_blank""><font color=red>Panel CSS file cannot be saved. Click here to see FAQ about ASPNET write permissions.</font></A>"
            End Try
        End If
    End Sub

    Private Function InPanelFolder(ByVal file As String) As Boolean
        ' Panel files and the CSS files beside them are read and written only inside the folder of the PanelFolder setting
        Dim folder As String = MapPath(WebConfigurationManager.AppSettings("PanelFolder"))
        ' The folder gets exactly one trailing separator. Without it, a sibling such as
        ' "C:\Site\PanelsOld\a.xml" would pass the prefix test for "C:\Site\Panels".
        folder = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar
        ' GetFullPath resolves ".." before the comparison, so "C:\Site\Panels\..\web.config"
        ' becomes "C:\Site\web.config" and fails. Backslashes are turned into the platform
        ' separator first, and case is ignored. An invalid path makes GetFullPath throw to the
        ' caller.
        Return Path.GetFullPath(file.Replace("\"c, Path.DirectorySeparatorChar)).StartsWith(folder, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

#Region " Find Next Group ID/Item ID "
    ''' <summary>
    ''' Parses the panel's current XML and returns the largest number N found in an item ID of the
    ''' form "ItemN", or 0 when there is none. The Integer result is converted to text when assigned
    ''' to txtItemCount.
    ''' </summary>
    Private Function GetHighestItemID() As String
        Dim highestItemID As Integer = 0

        Dim xmlDoc As XmlDocument
        xmlDoc = New XmlDocument
        xmlDoc.LoadXml(panel.GetPanel)

        Dim groupNode As XmlNode = xmlDoc.DocumentElement.FirstChild
        If Not groupNode Is Nothing Then FindHighestItemID(groupNode, highestItemID)

        Return highestItemID
    End Function

    ''' <summary>
    ''' Walks the same structure as LoadGroup, through each item's first child, and updates
    ''' highestItemID by reference while it recurses.
    ''' </summary>
    Private Sub FindHighestItemID(ByVal groupNode As XmlNode, ByRef highestItemID As Integer)
        Dim itemID As String
        Dim numbers As String
        Dim numbersI As Integer

        Dim childNodes As XmlNodeList = groupNode.ChildNodes
        Dim itemCount As Integer = childNodes.Count
        Dim i As Integer
        Dim itemNode As XmlNode
        For i = 0 To itemCount - 1
            itemNode = childNodes(i)
            itemID = panel.GetItemID(itemNode)

            ' The prefix test ignores case, and the rest must be numeric. "ITEM12" counts as 12,
            ' while "Item", "ItemX" and "Header" are skipped. The length test runs first, so Right
            ' never gets a negative length.
            If Len(itemID) > 4 _
            AndAlso (LCase(Left(itemID, 4)) = "item" _
            And IsNumeric(Right(itemID, Len(itemID) - 4))) Then
                numbers = Right(itemID, Len(itemID) - 4)
                numbersI = CInt(numbers)
                If numbersI > highestItemID Then highestItemID = numbersI
            End If

            If itemNode.HasChildNodes Then FindHighestItemID(itemNode.FirstChild, highestItemID)
        Next
    End Sub

    ''' <summary>
    ''' Edits made straight in the CSS box mark the panel as modified, because this text is written
    ''' out by SaveCssFile on the next save.
    ''' </summary>
    Private Sub txtPanelCss_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPanelCss.TextChanged
        lblPanelModified.Visible = True
    End Sub
#Region " Refresh Panel "
#End Region

    ''' <summary>
    ''' Pushes the edited CSS text to up without saving anything. PreRender copies the same text
    ''' again later in the request.
    ''' </summary>
    Private Sub ibRefreshPanel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibRefreshPanel.Click
        up.PanelCssText = txtPanelCss.Text
    End Sub
#End Region

    ''' <summary>
    ''' Shows the PostBackValue carried by the event arguments, which are cast to
    ''' PanelClickEventArgs.
    ''' </summary>
    Private Sub up_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles up.Click
        lblStatus.Text = "PostBackValue: " & DirectCast(e, PanelClickEventArgs).PostBackValue
    End Sub
End Class
