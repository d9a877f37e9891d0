Imports System.IO
Imports Xunit

''' <summary>
''' Same fixture pattern as MenuHost, for the panel designer page.
''' </summary>
Public Class PanelHost
    Inherits PageHost

    Public Sub New()
        MyBase.New("002_PanelDesigner/src", "PanelDesignerPage.aspx")
    End Sub
End Class

Public Class PanelDesignerPageTests
    Implements IClassFixture(Of PanelHost), IDisposable

    Private ReadOnly host As PanelHost
    Private ReadOnly folder As String = Path.GetFullPath(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    ' Inside the folder of the PanelFolder setting.
    Private ReadOnly panelFolder As String = Path.Combine(PageHost.RepositoryFolder(), "002_PanelDesigner", "src", "App_Data", Path.GetRandomFileName())

    ''' <summary>
    ''' Created anew for each test, so every test gets its own fresh folders, which Dispose deletes.
    ''' </summary>
    Public Sub New(ByVal host As PanelHost)
        Me.host = host
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(panelFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
        Directory.Delete(panelFolder, True)
    End Sub

    ' A panel with two group headers, Item1 (with Item3 under it) and Item2; Item2 stays selected.
    Private Function TwoGroups() As WebPage
        ' On first load the Panel is selected, so the first click adds Item1 as a group header at
        ' 0.0.
        Dim page As New WebPage(host.Url)
        page.Click("ibAddItem")
        page.SelectNode("0")
        page.Click("ibAddItem")
        ' Item3 goes under Item1, at 0.0.0.
        page.SelectNode("0.0")
        page.Click("ibAddItem")
        page.SelectNode("0.1")
        Return page
    End Function

    <Fact>
    Public Sub FirstLoadShowsBlankPanel()
        Dim page As New WebPage(host.Url)
        Assert.Contains(">Panel</b></a>", page.Html)
        Assert.Equal("*Panel Group Item ", page.Tabs)
        Assert.Equal("~/UltimatePanel.css", page.Fields("txtPanel_CssFile"))
        Assert.Equal("MatchPathAndQuery", page.Fields("ddlPanel_PathFindingMethod"))
        ' Unlike the menu, the panel root carries a default namespace.
        Assert.Contains("<Panel xmlns=""http://schemas.bellevia.com/WebControls/UltimatePanel""", page.Xml)
        Assert.Equal("", page.Status)
    End Sub

    <Fact>
    Public Sub AddItemAddsGroupHeadersAndItems()
        Dim page As New WebPage(host.Url)
        page.Click("ibAddItem")
        ' A group header gets an empty Group at once and is selected at 0.0. The outer Group shows
        ' xmlns="" because it was created without a namespace under the namespaced Panel; the
        ' inner Group is already in no namespace and needs no declaration.
        Assert.Contains("<Group xmlns=""""><Item ID=""Item1"" Caption=""New Item""><Group /></Item></Group>", page.Xml)
        Assert.Equal("0.0", page.Fields("tv"))
        page.Click("ibAddItem")
        ' With Item1 selected, the next item goes into its Group and gets no Group of its own.
        Assert.Contains("<Item ID=""Item1"" Caption=""New Item""><Group><Item ID=""Item2"" Caption=""New Item"" /></Group></Item>", page.Xml)
        Assert.Equal("0.0.0", page.Fields("tv"))
        page.Change("ddlItem_Type", "ServerControl")
        page.Click("ibAddItem")
        Assert.Equal("ServerControl can't have items.", page.Status)
    End Sub

    <Fact>
    Public Sub SelectingANodeShowsItsTabs()
        Dim page As WebPage = TwoGroups()
        ' A selected group header opens the Group tab.
        Assert.Equal("Panel *Group Item+ ", page.Tabs)
        page.SelectNode("0.0.0")
        ' Item3, under a header, opens the Item tab.
        Assert.Equal("Panel Group *Item ", page.Tabs)
        page.SelectNode("0")
        Assert.Equal("*Panel Group Item ", page.Tabs)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSubtreeAndSelectsTheParent()
        Dim page As WebPage = TwoGroups()
        page.SelectNode("0.0")
        page.Click("ibDelete")
        ' Deleting the header takes Item3 with it and selects the Panel.
        Assert.DoesNotContain("Item1", page.Xml)
        Assert.DoesNotContain("Item3", page.Xml)
        Assert.Equal("0", page.Fields("tv"))
        Assert.Equal("*Panel Group Item ", page.Tabs)
        page.Click("ibDelete")
        Assert.Equal("Panel root can't be removed.", page.Status)
        ' The refused delete leaves the XML unchanged.
        Assert.Contains("Item2", page.Xml)
    End Sub

    <Fact>
    Public Sub MovesChangeTheXmlOrSayWhyNot()
        Dim page As WebPage = TwoGroups()
        page.Click("ibMoveDown")
        Assert.Equal("Item can't move down.", page.Status)
        page.Click("ibMoveUp")
        ' Item2 now comes before Item1 and stays selected at 0.0.
        Assert.True(page.Xml.IndexOf("Item2") < page.Xml.IndexOf("Item1"))
        Assert.Equal("0.0", page.Fields("tv"))
        page.Click("ibMoveUp")
        Assert.Equal("Item can't move up.", page.Status)
        page.Click("ibMoveRight")
        ' Item2 is first among the headers, so there is no sibling to move under.
        Assert.Equal("Item can't move right.", page.Status)
        ' Down returns Item2 to 0.1, after Item1, so that it can then move under Item1.
        page.Click("ibMoveDown")
        page.Click("ibMoveRight")
        ' Moved in as a plain item, Item2 has lost its empty Group and is written with an end tag.
        Assert.Contains("<Item ID=""Item3"" Caption=""New Item"" /><Item ID=""Item2"" Caption=""New Item""></Item></Group></Item>", page.Xml)
        Assert.Equal("0.0.1", page.Fields("tv"))
        page.Click("ibMoveLeft")
        ' Moved back out to the top level, Item2 is a header again and gets a new empty Group.
        Assert.Contains("</Item><Item ID=""Item2"" Caption=""New Item""><Group /></Item></Group>", page.Xml)
        page.Click("ibMoveLeft")
        Assert.Equal("Item can't move left.", page.Status)
        page.SelectNode("0.0.0")
        page.Click("ibAddItem")
        page.SelectNode("0.0.0")
        ' Item3 carries Item4 along when it moves.
        page.Click("ibMoveLeft")
        Assert.Contains("<Item ID=""Item3"" Caption=""New Item""><Group><Item ID=""Item4"" Caption=""New Item"" /></Group></Item>", page.Xml)
        page.SelectNode("0")
        For Each move As String In {"Up", "Down", "Left", "Right"}
            page.Click("ibMove" & move)
            ' Same per-direction refusal message as on the menu page.
            Assert.Equal("Panel root can't move " & move.ToLower() & ".", page.Status)
        Next
    End Sub

    <Fact>
    Public Sub PanelPropertiesAreWrittenAndMarkedModified()
        Dim page As New WebPage(host.Url)
        ' The modified marker is absent until a property changes.
        Assert.DoesNotContain("lblPanelModified", page.Html)
        page.Change("txtPanel_ScriptPath", "~/js")
        Assert.Contains("ScriptPath=""~/js""", page.Xml)
        Assert.Contains("id=""lblPanelModified""", page.Html)
        Assert.False(page.HasField("txtPanel_ShowTimeout"))
        page.Change("ddlPanel_ShowHide", "True")
        Assert.Contains("ShowHide=""True""", page.Xml)
        ' ShowTimeout appears once ShowHide is True, holding the default 300.
        Assert.Equal("300", page.Fields("txtPanel_ShowTimeout"))
        page.Change("ddlPanel_GroupDrag", "True")
        Assert.Contains("GroupDrag=""True""", page.Xml)
        Dim css As String = Path.Combine(PageHost.RepositoryFolder(), "002_PanelDesigner", "src", "TestPanel.css")
        File.WriteAllText(css, ".panel { color: red }")
        Try
            page.Change("txtPanel_CssFile", "~/TestPanel.css")
            Assert.Equal(".panel { color: red }", page.Fields("txtPanelCss"))
            ' Changing CssFile both loads the file's text and writes the CssFile attribute.
            Assert.Contains("CssFile=""~/TestPanel.css""", page.Xml)
        Finally
            File.Delete(css)
        End Try
    End Sub

    <Fact>
    Public Sub GroupPropertiesShowTheirSubProperties()
        Dim page As WebPage = TwoGroups()
        ' Filter sub-fields are hidden while no filter is chosen.
        Assert.False(page.HasField("txtGroup_Filter_Transparent_Opacity"))
        page.Change("ddlGroup_Filter", "Transparent")
        Assert.Equal("50", page.Fields("txtGroup_Filter_Transparent_Opacity"))
        page.Change("txtGroup_Filter_Transparent_Opacity", "70")
        ' Item2's Group is still empty, so it stays self-closing, with both attributes in the
        ' order they were set.
        Assert.Contains("<Group Filter=""Transparent"" Filter_Transparent_Opacity=""70"" />", page.Xml)
        page.Change("ddlGroup_Transition", "Iris")
        ' Each new sub-field shows its default: Circle for Iris, and Scroll for the marquee
        ' behaviour.
        Assert.Equal("Circle", page.Fields("ddlGroup_Transition_Iris_IrisStyle"))
        page.Change("ddlGroup_Marquee", "True")
        Assert.Equal("Scroll", page.Fields("ddlGroup_Marquee_Behavior"))
        page.Change("ddlGroup_Display", "AlwaysOpen")
        Assert.Contains("Display=""AlwaysOpen""", page.Xml)
    End Sub

    <Fact>
    Public Sub ItemPropertiesCaptionTypeAndRefusals()
        Dim page As WebPage = TwoGroups()
        page.ShowTab(2)
        page.Change("txtItem_Caption", "Products")
        Assert.Contains(">Products</b></a>", page.Html)
        page.Change("ddlItem_Type", "ServerControl")
        ' Item2 is a group header, and a header can't be a ServerControl.
        Assert.Equal("GroupHeader can't be a ServerControl.", page.Status)
        page.SelectNode("0.0.0")
        page.Click("ibAddItem")
        page.SelectNode("0.0.0")
        page.Change("ddlItem_Type", "ServerControl")
        ' Item3 now holds Item4, so it can't become a ServerControl.
        Assert.Equal("ServerControl can't have items.", page.Status)
        page.SelectNode("0.0.0.0")
        Assert.False(page.HasField("txtItem_Image"))
        page.Change("ddlItem_Type", "Image")
        ' The image field appears empty once the type is Image.
        Assert.Equal("", page.Fields("txtItem_Image"))
        page.Change("txtItem_Image", "a.gif")
        ' Type and Image are written on the item in the order they were set.
        Assert.Contains("<Item ID=""Item4"" Caption=""New Item"" Type=""Image"" Image=""a.gif"" />", page.Xml)
        page.Change("ddlItem_Type", "ServerControl")
        Assert.True(page.HasField("txtItem_ServerControlID"))
        ' A ServerControl offers its control ID and no URL.
        Assert.False(page.HasField("txtItem_URL"))
    End Sub

    <Fact>
    Public Sub SaveOpenAndNewPanel()
        Dim file As String = panelFolder.Replace("/", "\") & "\Panel.xml"
        Dim page As WebPage = TwoGroups()
        page.Click("ibSavePanel")
        Assert.Equal("Enter filename (e.g. C:\Panel.xml) in the 'Panel Source XML File' textbox.", page.Status)
        page.Fields("BrowseText") = file
        page.Click("ibSavePanel")
        Assert.Equal("", page.Status)
        Assert.Contains("Item3", IO.File.ReadAllText(Path.Combine(panelFolder, "Panel.xml")))
        ' Saving also writes UltimatePanel.css next to the XML file.
        Assert.True(IO.File.Exists(Path.Combine(panelFolder, "UltimatePanel.css")))
        Dim savedUrl As String = host.Url.Replace("PanelDesignerPage.aspx", "App_Data/" & Path.GetFileName(panelFolder) & "/Panel.xml")
        ' The saved file under App_Data is not served over HTTP, so the download fails with a
        ' WebException.
        Assert.Throws(Of System.Net.WebException)(Function() New System.Net.WebClient().DownloadString(savedUrl))
        page.Click("ibNewPanel")
        ' New Panel drops the items.
        Assert.DoesNotContain("Item1", page.Xml)
        page.Click("ibOpenPanel")
        Assert.Contains("Item3", page.Xml)
        page.Click("ibAddItem")
        Assert.Contains("Item4", page.Xml)

        Dim opened As New WebPage(host.Url & "?panelFile=" & Uri.EscapeDataString(file))
        ' Opened from the query string, the demo shows the saved item captions.
        Assert.Contains(">New Item</a>", opened.Html)
        opened.Fields("BrowseText") = file & ".missing"
        opened.Click("ibOpenPanel")
        Assert.Equal("Panel XML file not found.", opened.Status)
    End Sub

    <Fact>
    Public Sub FilesOutsideThePanelFolderAreNeitherReadNorWritten()
        Dim outside As String = folder.Replace("/", "\") & "\Panel.xml"
        File.WriteAllText(Path.Combine(folder, "Panel.xml"), "<Panel><Group><Item ID=""Item7"" Caption=""Outside"" /></Group></Panel>")
        File.WriteAllText(Path.Combine(folder, "Outside.css"), ".outside { color: red }")
        Dim page As New WebPage(host.Url & "?panelFile=" & Uri.EscapeDataString(outside))
        ' The file exists outside the panel folder, and the query string does not load it.
        Assert.DoesNotContain("Item7", page.Xml)
        page.Click("ibOpenPanel")
        Assert.Equal("Panel XML file not found.", page.Status)
        page.Change("txtPanel_CssFile", "Outside.css")
        ' A CSS file outside the application is not read.
        Assert.Equal("", page.Fields("txtPanelCss"))
        page.Fields("BrowseText") = outside & ".new"
        page.Click("ibSavePanel")
        Assert.Contains("Panel XML file cannot be saved.", page.Status)
        ' The refused save creates no file.
        Assert.False(File.Exists(Path.Combine(folder, "Panel.xml.new")))

        ' A page of the application named as the CSS file is not overwritten.
        Dim aspx As String = Path.Combine(PageHost.RepositoryFolder(), "002_PanelDesigner", "src", "TestPanel.aspx")
        File.WriteAllText(aspx, "page")
        Try
            Dim saved As New WebPage(host.Url)
            saved.Change("txtPanel_CssFile", "~/TestPanel.aspx")
            saved.Fields("txtPanelCss") = ".panel { color: red }"
            saved.Fields("BrowseText") = panelFolder.Replace("/", "\") & "\Panel.xml"
            saved.Click("ibSavePanel")
            ' The CSS text is not written over the .aspx page named as the CSS file.
            Assert.Equal("page", File.ReadAllText(aspx))
        Finally
            File.Delete(aspx)
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseNeedsConnectionStringAndPanelID()
        Dim page As New WebPage(host.Url)
        page.Click("ibOpenDB")
        ' Here the open button is checked first; the connection string still comes before PanelID.
        Assert.Equal("Connection String must be provided.", page.Status)
        page.Fields("txtConnStr") = "Provider=none"
        page.Click("ibSaveDB")
        Assert.Equal("PanelID must be provided.", page.Status)
    End Sub

    <Fact>
    Public Sub LiveDemoShowsThePanelAndRaisesClick()
        Dim page As WebPage = TwoGroups()
        page.ShowTab(2)
        page.Change("txtItem_Caption", "News")
        page.Change("txtItem_PostBackValue", "news")
        ' Replace strips the postback anchor, so the caption follows the list tag directly only
        ' when the link carries this item's value.
        Assert.Contains("<li>News</a>", page.Html.Replace("<li><a href=""javascript:__doPostBack(&#39;up&#39;,&#39;news&#39;)"">", "<li>"))
        page.PostBack("up", "news")
        ' Posting the value back shows it in the status line.
        Assert.Equal("PostBackValue: news", page.Status)
        page.Fields("txtPanelCss") = ".demo { color: blue }"
        page.Click("ibRefreshPanel")
        ' Refresh puts the edited CSS into a style element of the demo.
        Assert.Contains("<style type=""text/css"">.demo { color: blue }</style>", page.Html)
    End Sub

    <Fact>
    Public Sub MalformedXmlIsReportedAndTheDemoIsEmpty()
        Dim page As New WebPage(host.Url)
        page.Click("ibAddItem")
        ' The XML box gets text that breaks off inside an element.
        page.Fields("txtXml") = "<Panel><Group><Item ID=""Item1"""
        page.Click("ibRefreshPanel")
        ' The parse error is reported in the status line.
        Assert.Contains("Panel tree cannot be loaded.", page.Status)
        ' The demo then renders only its style element, with no panel items.
        Assert.Matches("<div id=""up""><style type=""text/css"">[^<]*</style></div>", page.Html)
    End Sub
End Class
