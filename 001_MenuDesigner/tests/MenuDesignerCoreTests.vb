Imports Xunit

Public Class MenuDesignerCoreTests
    ''' <summary>
    ''' Must be the same text as MenuDesignerCore's private MENU_ROOT_ITEM_ID to address the Menu
    ''' element.
    ''' </summary>
    Const ROOT As String = "Menu Root"

    ' Menu > Item1 (> Item2, Item3), Item4
    Private Function Sample() As MenuDesignerCore
        Dim menu As New MenuDesignerCore
        menu.LoadBlank()
        menu.AddNewItem(ROOT, "Item1", "One")
        ' Item2 and Item3 both go into the one Group that this first call on Item1 creates.
        menu.AddNewItem("Item1", "Item2", "Two")
        menu.AddNewItem("Item1", "Item3", "Three")
        menu.AddNewItem(ROOT, "Item4", "Four")
        Return menu
    End Function

    ' Items by number, each Group in parentheses: Menu > Item1 (> Item2) is "(1(2))".
    Private Function Shape(ByVal node As Xml.XmlNode) As String
        Dim text As String = ""
        For Each child As Xml.XmlNode In node.ChildNodes
            If child.Name = "Group" Then
                text &= "(" & Shape(child) & ")"
            Else
                ' Substring(4) drops the "Item" prefix, so test IDs must be "Item" followed by
                ' their number. The recursive call then appends the item's own Group, if it has
                ' one.
                text &= child.Attributes("ID").Value.Substring(4) & Shape(child)
            End If
        Next
        Return text
    End Function

    Private Function Shape(ByVal menu As MenuDesignerCore) As String
        ' Starting at the Menu element makes the outer parentheses its top-level Group.
        Return Shape(menu.FindNode(ROOT))
    End Function

    <Fact>
    Public Sub GroupIsCreatedOnceAndDroppedWhenEmpty()
        Dim menu As MenuDesignerCore = Sample()
        Assert.Equal("(1(23)4)", Shape(menu))
        menu.RemoveItem("Item2")
        menu.RemoveItem("Item3")
        Assert.Equal("(14)", Shape(menu))
        ' The emptied Group is removed, not just left without children.
        Assert.False(menu.FindNode("Item1").HasChildNodes)
    End Sub

    <Fact>
    Public Sub MovesRefuseAtTheEdges()
        Dim menu As MenuDesignerCore = Sample()
        Assert.False(menu.MoveUp("Item1"))
        Assert.False(menu.MoveDown("Item4"))
        Assert.False(menu.MoveLeft("Item4"))
        ' Item2 is first in Item1's group, so it has no previous sibling to go under.
        Assert.False(menu.MoveRight("Item2"))
        Assert.True(menu.MoveRight("Item3"))
        Assert.Equal("(1(2(3))4)", Shape(menu))
        Assert.True(menu.MoveLeft("Item3"))
        Assert.True(menu.MoveLeft("Item2"))
        ' Item2 leaves Item1's group and lands right after Item1, while Item3 stays in that group:
        ' (1(23)4) becomes (1(3)24).
        Assert.Equal("(1(3)24)", Shape(menu))
        Assert.True(menu.MoveDown("Item1"))
        Assert.True(menu.MoveUp("Item4"))
        ' From (1(3)24), MoveDown(Item1) gives (21(3)4), then MoveUp(Item4) gives (241(3)).
        Assert.Equal("(241(3))", Shape(menu))
    End Sub

    <Fact>
    Public Sub GroupPropertiesLiveOnTheItemsGroupAndDefaultsFillTheRest()
        Dim menu As MenuDesignerCore = Sample()
        menu.SetGroupProperty("Item1", "Layout", "Horizontal")
        Assert.Contains("<Group Layout=""Horizontal"">", menu.GetMenu())
        ' The root's Group has no Layout attribute, so the group default Vertical applies.
        Assert.Equal("Vertical", menu.GetGroupProperty(ROOT, "Layout"))
        menu.SetGroupProperty("Item1", "Layout", "")
        ' Clearing removed the attribute, so the default shows again.
        Assert.Equal("Vertical", menu.GetGroupProperty("Item1", "Layout"))
        Assert.Equal("", menu.GetItemProperty("Item2", "SeparatorWidth"))
    End Sub
End Class
