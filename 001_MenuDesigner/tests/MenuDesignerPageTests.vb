Imports System.IO
Imports Xunit

''' <summary>
''' Fixture naming the folder and page that the PageHost base serves; xUnit shares one instance
''' among the tests of this class.
''' </summary>
Public Class MenuHost
    Inherits PageHost

    Public Sub New()
        MyBase.New("001_MenuDesigner/src", "MenuDesignerPage.aspx")
    End Sub
End Class

Public Class MenuDesignerPageTests
    Implements IClassFixture(Of MenuHost), IDisposable

    Private ReadOnly host As MenuHost
    ''' <summary>
    ''' A random temporary folder outside the application, for files the page must not reach.
    ''' </summary>
    Private ReadOnly folder As String = Path.GetFullPath(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    ' Inside the folder of the MenuFolder setting.
    Private ReadOnly menuFolder As String = Path.Combine(PageHost.RepositoryFolder(), "001_MenuDesigner", "src", "App_Data", Path.GetRandomFileName())

    ''' <summary>
    ''' xUnit creates this class anew for each test, so every test gets its own fresh folders, which
    ''' Dispose deletes again.
    ''' </summary>
    Public Sub New(ByVal host As MenuHost)
        Me.host = host
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(menuFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive deletion also removes whatever a test saved there.
        Directory.Delete(folder, True)
        Directory.Delete(menuFolder, True)
    End Sub

    ' Menu > Item1 (> Item3), Item2; Item2 stays selected.
    Private Function TwoItems() As WebPage
        ' Node paths are dotted child indexes counted from the Menu at "0": after these steps
        ' "0.0" is Item1, "0.0.0" is Item3 and "0.1" is Item2.
        Dim page As New WebPage(host.Url)
        ' With the Menu selected on first load, this adds Item1 at the top level.
        page.Click("ibAddItem")
        page.SelectNode("0")
        page.Click("ibAddItem")
        page.SelectNode("0.0")
        page.Click("ibAddItem")
        page.SelectNode("0.1")
        Return page
    End Function

    <Fact>
    Public Sub FirstLoadShowsBlankMenu()
        Dim page As New WebPage(host.Url)
        ' The tree shows the root as Menu, the starred Menu tab is open, and the fields hold the
        ' _menuCssFile and _menuLayout defaults of MenuDesignerCore.
        Assert.Contains(">Menu</b></a>", page.Html)
        Assert.Equal("*Menu Group Item ", page.Tabs)
        Assert.Equal("~/UltimateMenu.css", page.Fields("txtMenu_CssFile"))
        Assert.Equal("Horizontal", page.Fields("ddlMenu_Layout"))
        Assert.Contains("<Menu>", page.Xml)
        Assert.Equal("", page.Status)
    End Sub

    <Fact>
    Public Sub AddItemOnRootAndItemsButNotOnServerControlOrSeparator()
        Dim page As WebPage = TwoItems()
        ' Each new item gets the caption New Item, and IDs count up in order of creation.
        Assert.Contains("<Group><Item ID=""Item1"" Caption=""New Item""><Group><Item ID=""Item3"" Caption=""New Item"" /></Group></Item><Item ID=""Item2"" Caption=""New Item"" /></Group>", page.Xml)
        page.Click("ibAddItem")
        ' The new Item4 becomes the first child of Item2 and is selected.
        Assert.Equal("0.1.0", page.Fields("tv"))
        Assert.Contains("<Item ID=""Item4""", page.Xml)
        ' Once Item4's type is Separator or ServerControl, the page refuses to add children to it.
        page.Change("ddlItem_Type", "Separator")
        page.Click("ibAddItem")
        Assert.Equal("Separator can't have items.", page.Status)
        page.Change("ddlItem_Type", "ServerControl")
        page.Click("ibAddItem")
        Assert.Equal("ServerControl can't have items.", page.Status)
    End Sub

    <Fact>
    Public Sub SelectingANodeShowsItsTabs()
        Dim page As WebPage = TwoItems()
        Assert.Equal("Menu Group *Item ", page.Tabs)
        page.SelectNode("0.0")
        ' Selecting Item1, which owns a group, opens its Group tab.
        Assert.Equal("Menu *Group Item+ ", page.Tabs)
        page.ShowTab(2)
        Assert.Equal("New Item", page.Fields("txtItem_Caption"))
        page.SelectNode("0")
        Assert.Equal("*Menu Group Item ", page.Tabs)
        Assert.Equal("", page.Status)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSubtreeAndSelectsTheParent()
        Dim page As WebPage = TwoItems()
        page.SelectNode("0.0.0")
        page.Click("ibDelete")
        ' After Item3 is deleted the selection goes to its parent, Item1.
        Assert.Equal("0.0", page.Fields("tv"))
        Assert.Equal("Menu Group *Item ", page.Tabs)
        ' Item1's emptied Group is gone, and the element is written with an end tag rather than
        ' self-closing.
        Assert.Contains("<Item ID=""Item1"" Caption=""New Item""></Item>", page.Xml)
        page.Click("ibDelete")
        ' Deleting Item1 leaves the Menu selected, so the next delete targets the root.
        Assert.Equal("0", page.Fields("tv"))
        page.Click("ibDelete")
        Assert.Equal("Menu root can't be removed.", page.Status)
    End Sub

    <Fact>
    Public Sub MovesChangeTheXmlOrSayWhyNot()
        Dim page As WebPage = TwoItems()
        ' Item2 is the last top-level item.
        page.Click("ibMoveDown")
        Assert.Equal("Item can't move down.", page.Status)
        ' Item2 moves into Item1's group behind Item3, and the selection follows it to 0.0.1.
        page.Click("ibMoveRight")
        Assert.Contains("<Item ID=""Item3"" Caption=""New Item"" /><Item ID=""Item2"" Caption=""New Item"" /></Group></Item></Group>", page.Xml)
        Assert.Equal("0.0.1", page.Fields("tv"))
        page.Click("ibMoveUp")
        Assert.Equal("0.0.0", page.Fields("tv"))
        page.Click("ibMoveUp")
        Assert.Equal("Item can't move up.", page.Status)
        ' Item2 is now first in its group, so there is no sibling to move under.
        page.Click("ibMoveRight")
        Assert.Equal("Item can't move right.", page.Status)
        page.Click("ibMoveLeft")
        ' Item2 is back at the top level, after Item1.
        Assert.Equal("0.1", page.Fields("tv"))
        page.Click("ibMoveLeft")
        Assert.Equal("Item can't move left.", page.Status)
        ' The Separator refusals come before any position check: Item2 has Item1 before it, so on
        ' position alone it could move right.
        page.Change("ddlItem_Type", "Separator")
        page.Click("ibMoveRight")
        Assert.Equal("Separator can't move right.", page.Status)
        page.Click("ibMoveLeft")
        Assert.Equal("Separator can't move left.", page.Status)
        page.SelectNode("0")
        ' The root refuses every direction, with the direction lower-cased in the message.
        For Each move As String In {"Up", "Down", "Left", "Right"}
            page.Click("ibMove" & move)
            Assert.Equal("Menu root can't move " & move.ToLower() & ".", page.Status)
        Next
    End Sub

    <Fact>
    Public Sub MenuPropertiesAreWrittenAndMarkedModified()
        Dim page As New WebPage(host.Url)
        page.Change("txtMenu_ScriptPath", "~/js")
        ' A change is written to the XML right away.
        Assert.Contains("ScriptPath=""~/js""", page.Xml)
        Assert.Contains("id=""lblMenuModified""", page.Html)
        ' The context-menu source ID field appears only once ContextMenu is True.
        Assert.False(page.HasField("txtMenu_ContextMenuSourceID"))
        page.Change("ddlMenu_ContextMenu", "True")
        Assert.Equal("", page.Fields("txtMenu_ContextMenuSourceID"))
        page.Change("ddlMenu_TabView", "True")
        Assert.Contains("TabView=""True""", page.Xml)
        ' The CSS file is created inside the application folder so that ~/TestMenu.css resolves;
        ' Finally removes it even when an assertion fails.
        Dim css As String = Path.Combine(PageHost.RepositoryFolder(), "001_MenuDesigner", "src", "TestMenu.css")
        File.WriteAllText(css, ".menu { color: red }")
        Try
            page.Change("txtMenu_CssFile", "~/TestMenu.css")
            ' Changing CssFile loads that file's text into the CSS box.
            Assert.Equal(".menu { color: red }", page.Fields("txtMenuCss"))
        Finally
            File.Delete(css)
        End Try
    End Sub

    <Fact>
    Public Sub GroupFieldsFollowTheLayouts()
        Dim page As WebPage = TwoItems()
        ' Item1's group opens from a horizontal menu, so the vertical open direction is offered
        ' and the horizontal one is not.
        page.SelectNode("0.0")
        Assert.True(page.HasField("ddlGroup_VerticalOpenDirection"))
        Assert.False(page.HasField("ddlGroup_HorizontalOpenDirection"))
        page.Change("ddlGroup_Scrolling", "True")
        ' Scrolling shows the scroll height while the group is vertical; switching the group to
        ' Horizontal swaps it for the width.
        Assert.True(page.HasField("txtGroup_ScrollHeight"))
        page.Change("ddlGroup_Layout", "Horizontal")
        Assert.True(page.HasField("txtGroup_ScrollWidth"))
        Assert.False(page.HasField("txtGroup_ScrollHeight"))
        page.SelectNode("0.0.0")
        page.Click("ibAddItem")
        page.SelectNode("0.0.0")
        ' Item3's group lies inside Item1's group, which is now horizontal, so it offers the
        ' vertical direction.
        Assert.True(page.HasField("ddlGroup_VerticalOpenDirection"))
        page.SelectNode("0")
        page.Change("ddlMenu_Layout", "Vertical")
        page.SelectNode("0.0")
        ' With a vertical menu, the top-level item's group offers the horizontal direction
        ' instead.
        Assert.True(page.HasField("ddlGroup_HorizontalOpenDirection"))
        page.Change("ddlGroup_Filter", "Transparent")
        ' Sub-fields appear holding the MenuDesignerCore defaults, here
        ' _groupFilter_Transparent_Opacity and _groupTransition_GradientWipe_Motion.
        Assert.Equal("50", page.Fields("txtGroup_Filter_Transparent_Opacity"))
        page.Change("ddlGroup_Transition", "GradientWipe")
        Assert.Equal("Forward", page.Fields("ddlGroup_Transition_GradientWipe_Motion"))
        ' Attributes appear in the order they were first set.
        Assert.Contains("<Group Scrolling=""True"" Layout=""Horizontal"" Filter=""Transparent"" Transition=""GradientWipe"">", page.Xml)
    End Sub

    <Fact>
    Public Sub ItemTypesShowTheirFieldsAndRefusals()
        Dim page As WebPage = TwoItems()
        page.Change("txtItem_Caption", "Home")
        ' The tree shows the new caption at once.
        Assert.Contains(">Home</b></a>", page.Html)
        page.Change("ddlItem_Type", "Image")
        Assert.True(page.HasField("txtItem_ImagePath"))
        page.Change("ddlItem_Type", "Separator")
        ' The separator size comes from the page, not from the empty defaults: 1 by 20 in a
        ' horizontal menu, and 100 by 1 once the menu is vertical.
        Assert.Equal("1", page.Fields("txtItem_SeparatorWidth"))
        Assert.Equal("20", page.Fields("txtItem_SeparatorHeight"))
        Assert.False(page.HasField("txtItem_URL"))
        page.Change("ddlItem_Type", "ServerControl")
        Assert.True(page.HasField("txtItem_ServerControlID"))
        page.SelectNode("0")
        page.Change("ddlMenu_Layout", "Vertical")
        page.SelectNode("0.1")
        page.Change("ddlItem_Type", "Separator")
        Assert.Equal("100", page.Fields("txtItem_SeparatorWidth"))
        Assert.Equal("1", page.Fields("txtItem_SeparatorHeight"))
        page.SelectNode("0.0")
        page.ShowTab(2)
        ' Item1 owns a group, so both types are refused and no Type attribute is written.
        page.Change("ddlItem_Type", "Separator")
        Assert.Equal("Separator can't have items.", page.Status)
        page.Change("ddlItem_Type", "ServerControl")
        Assert.Equal("ServerControl can't have items.", page.Status)
        Assert.DoesNotContain("<Item ID=""Item1"" Caption=""New Item"" Type=", page.Xml)
    End Sub

    <Fact>
    Public Sub SaveOpenAndNewMenu()
        ' The page is given a Windows-style path.
        Dim file As String = menuFolder.Replace("/", "\") & "\Menu.xml"
        Dim page As WebPage = TwoItems()
        page.Click("ibSaveMenu")
        ' Saving with an empty filename only reports what to enter.
        Assert.Equal("Enter filename (e.g. C:\Menu.xml) in the 'Menu Source XML File' textbox.", page.Status)
        page.Fields("BrowseText") = file
        page.Click("ibSaveMenu")
        Assert.Equal("", page.Status)
        Assert.Contains("Item3", IO.File.ReadAllText(Path.Combine(menuFolder, "Menu.xml")))
        page.Click("ibNewMenu")
        ' New Menu resets to exactly the text that LoadBlank parses.
        Assert.Equal("<?xml version=""1.0"" encoding=""utf-8""?><Menu></Menu>", page.Xml)
        ' Open reads the filename still left in BrowseText.
        page.Click("ibOpenMenu")
        Assert.Contains("Item3", page.Xml)
        page.Click("ibAddItem")
        Assert.Contains("Item4", page.Xml)

        ' The menuFile query string opens a file on the first request.
        Dim opened As New WebPage(host.Url & "?menuFile=" & Uri.EscapeDataString(file))
        Assert.Contains("Item3", opened.Xml)
        opened.Fields("BrowseText") = file & ".missing"
        opened.Click("ibOpenMenu")
        ' A file that does not exist is reported in the status line.
        Assert.Equal("Menu XML file not found.", opened.Status)
    End Sub

    <Fact>
    Public Sub FilesOutsideTheMenuFolderAreNeitherReadNorWritten()
        Dim outside As String = folder.Replace("/", "\") & "\Menu.xml"
        File.WriteAllText(Path.Combine(folder, "Menu.xml"), "<Menu><Group><Item ID=""Item7"" Caption=""Outside"" /></Group></Menu>")
        File.WriteAllText(Path.Combine(folder, "Outside.css"), ".outside { color: red }")
        ' The file exists, yet the query string is ignored for a path outside the menu folder and
        ' a blank menu loads.
        Dim page As New WebPage(host.Url & "?menuFile=" & Uri.EscapeDataString(outside))
        Assert.Equal("<?xml version=""1.0"" encoding=""utf-8""?><Menu></Menu>", page.Xml)
        page.Click("ibOpenMenu")
        ' Opening it reports not found, the same as for a file that does not exist.
        Assert.Equal("Menu XML file not found.", page.Status)
        page.Change("txtMenu_CssFile", "Outside.css")
        ' A CSS file outside the application is not read.
        Assert.Equal("", page.Fields("txtMenuCss"))
        page.Fields("BrowseText") = outside & ".new"
        page.Click("ibSaveMenu")
        Assert.Contains("Menu XML file cannot be saved.", page.Status)
        ' The refused save creates no file.
        Assert.False(File.Exists(Path.Combine(folder, "Menu.xml.new")))

        ' A page of the application named as the CSS file is not overwritten.
        Dim aspx As String = Path.Combine(PageHost.RepositoryFolder(), "001_MenuDesigner", "src", "TestMenu.aspx")
        File.WriteAllText(aspx, "page")
        Try
            Dim saved As New WebPage(host.Url)
            saved.Change("txtMenu_CssFile", "~/TestMenu.aspx")
            saved.Fields("txtMenuCss") = ".menu { color: red }"
            saved.Fields("BrowseText") = menuFolder.Replace("/", "\") & "\Menu.xml"
            saved.Click("ibSaveMenu")
            ' The CSS text is not written over the .aspx page named as the CSS file.
            Assert.Equal("page", File.ReadAllText(aspx))
        Finally
            File.Delete(aspx)
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseNeedsConnectionStringAndMenuID()
        Dim page As New WebPage(host.Url)
        page.Click("ibSaveDB")
        ' The connection string is checked before the MenuID.
        Assert.Equal("Connection String must be provided.", page.Status)
        page.Fields("txtConnStr") = "Provider=none"
        page.Click("ibOpenDB")
        Assert.Equal("MenuID must be provided.", page.Status)
    End Sub

    <Fact>
    Public Sub LiveDemoShowsTheMenuAndRaisesClick()
        Dim page As WebPage = TwoItems()
        page.Change("txtItem_Caption", "News")
        page.Change("txtItem_PostBackValue", "news")
        ' The demo renders the caption as a postback link carrying the item's PostBackValue.
        Assert.Contains("__doPostBack(&#39;um&#39;,&#39;news&#39;)"">News</a>", page.Html)
        page.PostBack("um", "news")
        ' Posting that value back is reported in the status line.
        Assert.Equal("PostBackValue: news", page.Status)
        page.Fields("txtMenuCss") = ".demo { color: blue }"
        page.Click("ibRefreshMenu")
        ' Refresh puts the edited CSS into a style element of the demo.
        Assert.Contains("<style type=""text/css"">.demo { color: blue }</style>", page.Html)
    End Sub
End Class
