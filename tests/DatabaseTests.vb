Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

Public Class DatabaseTests
    Inherits DrawingTest

    ''' <summary>
    ''' Opened takes a list of IDs, so the block table ID is wrapped in a one-element array and its
    ''' single object is taken.
    ''' </summary>
    Private Function Blocks() As BlockTable
        Return Opened({Db.BlockTableId})(0)
    End Function

    <Fact>
    Public Sub AddAnEntCircleAddsItRegensAndShowsTheBox()
        ' Each string is one line of command input, and the two runs go in order: the first uses
        ' the short option "c", the second the full "CIRCLE" with a point on the circle, so (0,0)
        ' to (3,4) gives radius 5.
        Dim output As String = Typed("addAnEnt", "c", "10,5", "7", "addAnEnt", "CIRCLE", "0,0", "3,4")
        ' The first circle regenerates as a diamond whose points lie radius plus 40 from its
        ' centre: 7+40=47, so x 10-47=-37 and 10+47=57, y 5+47=52 and 5-47=-42.
        Assert.Contains("(4) Polyline (-37,5,0) (10,52,0) (57,5,0) (10,-42,0) (-37,5,0)", output)
        ' One "dasd" box is shown for each addAnEnt run.
        Assert.Equal({"dasd", "dasd"}, Boxes)
        ' Cast(Of Circle) fails if model space holds anything else, so this also checks that only
        ' the two circles were added.
        Dim circles As List(Of Circle) = Opened(ModelSpace()).Cast(Of Circle)().ToList()
        Assert.Equal("(10,5,0) 7 (0,0,0) 5", String.Join(" ", circles.Select(Function(c) c.Center.ToString() & " " & c.Radius)))
    End Sub

    <Fact>
    Public Sub AddAnEntBlockDefinesFiveCirclesAndInsertsAReference()
        Typed("addAnEnt", "b", "B1", "100,100")
        Dim block As BlockTableRecord = Opened(Blocks()).Cast(Of BlockTableRecord)().Single(Function(r) r.Name = "B1")
        ' Only radius-10 circles are kept, so other circles in the definition are ignored; their
        ' centres step by (20,10) from the origin.
        Assert.Equal("(0,0,0) (20,10,0) (40,20,0) (60,30,0) (80,40,0)",
                     String.Join(" ", Opened(block).Cast(Of Circle)().Where(Function(c) c.Radius = 10).Select(Function(c) c.Center.ToString())))
        ' Single needs exactly one entity in model space, so the block's circles went into the
        ' definition and only the reference was placed, at the typed point.
        Assert.Equal("(100,100,0)", CType(Opened(ModelSpace()).Single(), BlockReference).Position.ToString())
        Assert.Equal({"dasd"}, Boxes)
    End Sub

    <Fact>
    Public Sub ABlockNameStopsAtASpaceAndAnExistingNameCreatesNothing()
        ' The second run gets "MY", which differs from the existing "My" only in case, and the
        ' counts below show it adds no block and no reference.
        Typed("addAnEnt", "b", "My Block", "0,0", "addAnEnt", "b", "MY")
        Assert.True(Blocks().Has("My"))
        ' Two records in total: the first run adds one block and the second adds none.
        Assert.Equal(2, Opened(Blocks()).Count)
        Assert.Single(Opened(ModelSpace()))
    End Sub

    <Fact>
    Public Sub EscAtTheInsertionPointRollsTheBlockBack()
        ' ChrW(27) stands for Esc, typed at the insertion-point prompt after the name.
        Typed("addAnEnt", "b", "B1", ChrW(27))
        Assert.False(Blocks().Has("B1"))
        Assert.Empty(Opened(ModelSpace()))
        ' No box either, so the cancelled run shows nothing.
        Assert.Empty(Boxes)
    End Sub

    <Fact>
    Public Sub ModEntColoursOnlyTheSelectedCircles()
        Typed("addAnEnt", "c", "0,0", "5", "addAnEnt", "b", "B1", "0,0", "ModEnt", "all")
        ' The circle is coloured 3, while the block reference keeps 256, the ByLayer colour index,
        ' though "all" selected both.
        Assert.Equal({3, 256}, Opened(ModelSpace()).Cast(Of Entity)().Select(Function(e) e.ColorIndex))
    End Sub

    <Fact>
    Public Sub AddDataStoresTheXrecordAndTheSecondRunReadsItBack()
        Typed("addAnEnt", "c", "0,0", "5")
        ' The first run on entity 4 finds no data and stores it.
        Assert.DoesNotContain("already", Typed("addData", "4"))
        ' The second run selects entity 4 written as "(4)" and ends with the stored xrecord, one
        ' type code and value per line.
        Assert.EndsWith("This entity already has data..." & vbLf & "70 . 1" & vbLf & "1 . MyStockData" & vbLf & "40 . 51.9" &
                        vbLf & "40 . 100" & vbLf & "40 . 320.6", Typed("addData", "(4)"))
    End Sub

    <Fact>
    Public Sub AddDataToNODStoresTheXrecordAndTheSecondRunReadsItBack()
        ' Needs no entity: the first run writes the data and the second reports what it finds.
        Assert.DoesNotContain("already", Typed("addDataToNOD"))
        Assert.Contains("already has data..." & vbLf & "70 . 1" & vbLf & "1 . MyCompanyDefaultSettings" & vbLf & "40 . 51.9",
                        Typed("addDataToNOD"))
    End Sub
End Class
