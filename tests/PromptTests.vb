Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Webcast_AutoCAD_20090522_Sample
Imports Xunit

Public Class PromptTests
    Inherits DrawingTest

    ''' <summary>
    ''' A radius-5 circle at the origin drawn by the plug-in's overrule: points lie 5+40=45 from the
    ''' centre.
    ''' </summary>
    Private Const Diamond As String = "Polyline (-45,0,0) (0,45,0) (45,0,0) (0,-45,0) (-45,0,0)"

    <Fact>
    Public Sub InitializeDrawsCirclesAsDiamondsOnRegenAndTerminateRemovesTheOverrule()
        ' No command turns the overrule on here, so it is active from the drawing's start and
        ' REGEN draws the diamond.
        Assert.Contains("(4) " & Diamond, Typed("addAnEnt", "c", "0,0", "5", "REGEN"))
        Program.EndDrawing()
        ' After EndDrawing the same circle regenerates as a plain Circle, so the overrule no
        ' longer applies.
        Assert.Contains("(4) Circle (0,0,0) 5", Typed("REGEN"))
    End Sub

    <Fact>
    Public Sub ToggleOverruleSwitchesBetweenCirclesAndDiamonds()
        Typed("addAnEnt", "c", "0,0", "5")
        ' Overruling starts on, so the first toggle turns it off and the regen shows the circle
        ' itself.
        Dim output As String = Typed("TOGGLEOVERRULE")
        Assert.Contains("*** Overrule is now False ***", output)
        Assert.Contains("(4) Circle (0,0,0) 5", output)
        ' The command name works in lower case too.
        output = Typed("toggleoverrule")
        Assert.Contains("*** Overrule is now True ***", output)
        Assert.Contains(Diamond, output)
    End Sub

    <Fact>
    Public Sub OverrulesThatACallerRegistersDrawTheirDiamonds()
        ' GetClass gives the same RXClass for a type on every call, so the removals below match
        ' the registrations.
        Dim circles As RXClass = RXObject.GetClass(GetType(Circle)), lines As RXClass = RXObject.GetClass(GetType(Line))
        Dim small As New MyDrawOverrule1(), atStart As New MyDrawOverrule2()
        Typed("addAnEnt", "c", "0,0", "5")
        ' The line is appended straight to model space, outside any command, and becomes entity 5.
        ModelSpace().AppendEntity(New Line(New Point3d(1, 2, 0), New Point3d(50, 50, 0)))
        Overrule.AddOverrule(circles, small, False)
        ' With addAtLast False each overrule goes to the front of its class's list.
        Overrule.AddOverrule(lines, atStart, False)
        Dim output As String = Typed("REGEN")
        ' Removed right after the regen, since the registrations are shared and would otherwise
        ' carry into later tests.
        Overrule.RemoveOverrule(circles, small)
        Overrule.RemoveOverrule(lines, atStart)
        ' This overrule draws the radius-5 circle with points 5+10=15 from its centre.
        Assert.Contains("(4) Polyline (-15,0,0) (0,15,0) (15,0,0) (0,-15,0) (-15,0,0)", output)
        ' The line from (1,2) is drawn as a diamond centred on its start point with points 20
        ' away: 1-20=-19, 2+20=22.
        Assert.Contains("(5) Polyline (-19,2,0) (1,22,0) (21,2,0) (1,-18,0) (-19,2,0)", output)
    End Sub

    <Fact>
    Public Sub HelloWorld()
        Assert.Contains("Hello World", Typed("helloworld"))
    End Sub

    <Fact>
    Public Sub GetIntWritesTheValueAndEscCancels()
        Assert.Contains("You enter 42", Typed("getInt", "42"))
        ' Esc cancels the prompt, so no value is written.
        Assert.DoesNotContain("You enter", Typed("getInt", ChrW(27)))
    End Sub

    <Fact>
    Public Sub GetInt1RefusesAValueOutsideItsLimitsAndAsksAgain()
        ' 500 is out of range, so the message is shown and the prompt repeats; -7 is then
        ' accepted.
        Dim output As String = Typed("getInt1", "500", "-7")
        Assert.Contains("Value must be between -100 and 100.", output)
        Assert.Contains("You enter -7", output)
    End Sub

    <Fact>
    Public Sub GetInt1TakesAKeywordByAnyUniquePrefix()
        ' "f" and "SEC" each match one keyword by a unique prefix in any case; the box texts are
        ' spelt as the program shows them.
        Typed("getInt1", "f", "getInt1", "SEC")
        Assert.Equal({"First option!", "Second options!"}, Boxes)
    End Sub

    <Fact>
    Public Sub GetEntCountsTheSelectionAndGetEnt1OnlyCircles()
        ' Three entities: two circles and one block reference, this time with the full keyword
        ' "Block".
        Typed("addAnEnt", "c", "0,0", "5", "addAnEnt", "c", "9,9", "1", "addAnEnt", "Block", "B1", "100,100")
        Assert.Contains("You selected 3 entities", Typed("getEnt", "all"))
        ' "(4) 5" picks two entities by their numbers, in either written form.
        Assert.Contains("You selected 2 entities", Typed("getEnt", "(4) 5"))
        ' getEnt1 keeps only circles, so "all" gives 2 of the 3 and drops the block reference.
        Assert.Contains("You selected 2 circles", Typed("getEnt1", "all"))
    End Sub
End Class
