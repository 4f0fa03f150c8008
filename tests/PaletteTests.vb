Imports Autodesk.AutoCAD.Windows
Imports Xunit

Public Class PaletteTests
    Inherits DrawingTest

    ''' <summary>
    ''' The stub PaletteSet is a Form, so palettes are found among the open forms.
    ''' </summary>
    Private Function Palettes() As List(Of PaletteSet)
        Return System.Windows.Forms.Application.OpenForms.OfType(Of PaletteSet)().ToList()
    End Function

    Private Function Nodes() As String
        ' Assumes exactly one palette whose first control holds exactly one TreeView.
        Dim tree As TreeView = Palettes().Single().Controls(0).Controls.OfType(Of TreeView)().Single()
        ' Each top node gives its text and tag, followed by each child and grandchild with a "/"
        ' in front; top nodes are joined by spaces, and an empty tree gives "".
        Return String.Join(" ", tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & n.Tag & String.Concat(n.Nodes.Cast(Of TreeNode)().Select(
            Function(c) "/" & c.Text & String.Concat(c.Nodes.Cast(Of TreeNode)().Select(Function(v) "/" & v.Text))))))
    End Function

    <Fact>
    Public Sub MyPaletteShowsOneWindowWithTheControlWhoseButtonAnswers()
        ' The command is typed twice in two cases, and Single below shows that the second run
        ' opens no second palette.
        Typed("mypalette", "MYPALETTE")
        Dim palette As PaletteSet = Palettes().Single()
        Assert.Equal("My Palette", palette.Text)
        Assert.True(palette.Visible)
        palette.Controls(0).Controls.OfType(Of Button)().Single().PerformClick()
        Assert.Equal({"I am clicked!"}, Boxes)
    End Sub

    <Fact>
    Public Sub AddDBEventsAsksForThePaletteFirst()
        ' Run without mypalette first.
        Assert.Contains("Please call the 'palette' command first", Typed("addDBEvents"))
    End Sub

    <Fact>
    Public Sub TheTreeFollowsAppendEraseUndoRedoAndAddData()
        Const circle As String = "Autodesk.AutoCAD.DatabaseServices.Circle(4)"
        ' The events are hooked before the circle is added, so its append reaches the tree.
        Typed("mypalette", "addDBEvents", "addAnEnt", "c", "0,0", "5")
        Assert.Equal(circle, Nodes())
        Typed("ERASE", "4")
        Assert.Equal("", Nodes())
        ' The first U undoes the erase and brings the node back; the second undoes the addAnEnt
        ' run, removing it again.
        Typed("U")
        Assert.Equal(circle, Nodes())
        Typed("U")
        Assert.Equal("", Nodes())
        ' REDO restores the circle, and the block run cancelled with Esc leaves the tree
        ' unchanged.
        Typed("REDO", "addAnEnt", "b", "B1", ChrW(27))
        Assert.Equal(circle, Nodes())
        Typed("addData", "4")
        ' addData adds an extension dictionary under the circle, with one node per type code and
        ' value pair.
        Assert.Equal(circle & "/Extension Dictionary/(70,1)/(1,MyStockData)/(40,51.9)/(40,100)/(40,320.6)", Nodes())
    End Sub

    <Fact>
    Public Sub AddMenuAppAddsTheDrawingAreaMenuAndRemoveMenuAppTakesItAway()
        Typed("AddMenuApp")
        ' The drawing-area menu must hold exactly one top item, the plug-in's submenu.
        Dim submenu As ToolStripMenuItem = Program.DefaultContextMenu().Items.Cast(Of ToolStripMenuItem)().Single()
        Assert.Equal("Webcast_AutoCAD", submenu.Text)
        submenu.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Create Employee").PerformClick()
        Assert.Equal({"My context menu item is clicked!"}, Boxes)
        Typed("RemoveMenuApp")
        Assert.Empty(Program.DefaultContextMenu().Items)
        ' Adding again after a removal gives one item, not two, and the last RemoveMenuApp leaves
        ' the menu empty when the test ends.
        Typed("AddMenuApp")
        Assert.Single(Program.DefaultContextMenu().Items)
        Typed("RemoveMenuApp")
    End Sub
End Class
