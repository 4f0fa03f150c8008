' Defines AutoCAD commands that prompt for integers, selections and points, create circles and a
' block, recolour selected circles, and attach Xrecord data to an entity's extension dictionary or
' to the drawing's named objects dictionary. Commands that write to the drawing open a
' transaction, open objects for write, append new objects to an owner, register them with the
' transaction and commit; disposing without a commit discards the changes. Once the palette
' command and the database-event command have run, a palette's tree view mirrors entities as they
' are appended, erased, unappended or reappended in the active drawing, and addData adds child
' nodes to the matching tree entry. Loading registers a draw overrule on circles, TOGGLEOVERRULE
' switches overruling on and off globally, and unloading removes the overrule; a separate pair of
' commands adds and removes an application context menu.
Imports Autodesk.AutoCAD.EditorInput
Imports System.Drawing
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime


''' <summary>
''' Because the class implements IExtensionApplication, AutoCAD calls Initialize when the assembly
''' loads and Terminate when AutoCAD shuts down; each CommandMethod attribute registers the Sub
''' below it as a command under the quoted name.
''' </summary>
Public Class adskClass
    Implements IExtensionApplication

    ''' <summary>
    ''' Holds the application context menu between AddMenuApp and RemoveMenuApp; Nothing means no
    ''' menu is registered, and both commands test for that.
    ''' </summary>
    Public m_ContextMenuApp As ContextMenuExtension

    Public m_ContextMenuObj As ContextMenuExtension

    <CommandMethod("helloworld")> _
    Public Sub helloworld()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' vbCr returns to the start of the command line before the text is written.
        ed.WriteMessage(vbCr + "Hello World")

    End Sub
    '====================================================================================

    <CommandMethod("getInt")> _
    Public Sub getInt()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Try
            Dim opts As New PromptIntegerOptions("enter a integer")

            Dim result As PromptIntegerResult = ed.GetInteger(opts)
            ' Any status other than OK, such as Cancel when the user presses Esc, ends the command
            ' without a message.
            If result.Status <> PromptStatus.OK Then
                Return
            End If
            ' The {0} placeholder is replaced by result.Value, so entering 42 prints "You enter
            ' 42".
            ed.WriteMessage("You enter {0} ", result.Value)
        Catch ex As System.Exception
            ed.WriteMessage("Error in entering" + ex.Message)
        End Try

    End Sub

    <CommandMethod("getInt1")> _
    Public Sub getInt1()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Try
            ' Accepts only values from -100 through 100 and offers First and Second as keywords;
            ' typing either keyword returns a Keyword status instead of a number.
            Dim opts As New PromptIntegerOptions("enter a integer[First/Second ]", "First Second", -100, 100)

            Dim result As PromptIntegerResult = ed.GetInteger(opts)
            If result.Status = PromptStatus.OK Then
                ed.WriteMessage("You enter {0} ", result.Value)
            ElseIf result.Status = PromptStatus.Keyword Then
                If result.StringResult = "First" Then
                    MsgBox("First option!")
                ElseIf result.StringResult = "Second" Then
                    MsgBox("Second options!")
                Else
                End If
            Else
                Return
            End If
        Catch ex As System.Exception
            ed.WriteMessage("Error in entering" + ex.Message)
        End Try

    End Sub

    <CommandMethod("getEnt")> _
    Public Sub getEnt()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Try
            Dim opts As New PromptSelectionOptions()

            ' With no filter, the user may pick entities of any type; result.Value is the
            ' selection set, and its Count is what gets reported.
            Dim result As PromptSelectionResult = ed.GetSelection(opts)
            If result.Status <> PromptStatus.OK Then
                Return
            End If
            ed.WriteMessage("You selected {0} entities ", result.Value.Count)
        Catch ex As System.Exception
            ed.WriteMessage("Error in Selecting Points" + ex.Message)
        End Try

    End Sub

    <CommandMethod("getEnt1")> _
    Public Sub getEnt1()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Try
            Dim opts As New PromptSelectionOptions()

            ' DXF group code 0 is the entity type, so the filter admits only circles; picking one
            ' line and two circles yields a count of 2.
            Dim values() As TypedValue = New TypedValue() {New TypedValue(0, "CIRCLE")}
            Dim filter As New SelectionFilter(values)
            Dim result As PromptSelectionResult = ed.GetSelection(opts, filter)
            If result.Status <> PromptStatus.OK Then
                Return
            End If
            ed.WriteMessage("You selected {0} circles ", result.Value.Count)
        Catch ex As System.Exception
            ed.WriteMessage("Error in Selecting circle" + ex.Message)
        End Try

    End Sub

    <CommandMethod("addAnEnt")> _
    Public Sub AddAnEnt()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        ' On OK, StringResult is the global keyword name, Circle or Block, and that name chooses
        ' the Select Case branch.
        Dim opts As New PromptKeywordOptions("Which entity do you want to create? [Circle/Block] : ", "Circle Block")
        Dim result As PromptResult = ed.GetKeywords(opts)

        If result.Status = PromptStatus.OK Then
            Select Case result.StringResult
                Case "Circle"
                    Dim optCircle As New PromptPointOptions("Pick Center Point : ")

                    Dim resultCircle As PromptPointResult = ed.GetPoint(optCircle)
                    If resultCircle.Status = PromptStatus.OK Then
                        Dim optDist As New PromptDistanceOptions("Pick Radius : ")
                        ' Using the centre as the base point draws a rubber-band line from it.
                        ' GetDistance then returns the distance from the centre to the second
                        ' pick, which becomes the radius; a pick 5 units away gives a radius of 5.
                        optDist.BasePoint = resultCircle.Value
                        optDist.UseBasePoint = True

                        Dim resultDist As PromptDoubleResult = ed.GetDistance(optDist)
                        If resultDist.Status = PromptStatus.OK Then
                            Dim acCurDb As Database = ed.Document.Database

                            ' The transaction owns every object opened through it. Commit writes
                            ' the new circle, and the Dispose in Finally closes the objects and
                            ' rolls back any change if Commit was not reached.
                            Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                            Try
                                ' Vector3d.ZAxis as the normal puts the circle in a plane parallel
                                ' to the world XY plane.
                                Dim cir As New Circle(resultCircle.Value, Vector3d.ZAxis, resultDist.Value)
                                ' CurrentSpaceId is the space the user is working in, and it must
                                ' be open for write before AppendEntity can add to it.
                                Dim btr As BlockTableRecord = _
                                    acTrans.GetObject(acCurDb.CurrentSpaceId, _
                                                        OpenMode.ForWrite)

                                ' Add the new object to the block table record and the transaction
                                '
                                btr.AppendEntity(cir)
                                ' AppendEntity gives the circle its database id and owner;
                                ' AddNewlyCreatedDBObject hands it to the transaction so Commit
                                ' saves it.
                                acTrans.AddNewlyCreatedDBObject(cir, True)
                                acTrans.Commit()
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                ed.WriteMessage("problem due to " + ex.Message)
                            Finally
                                acTrans.Dispose()
                            End Try
                        End If
                    End If

                Case "Block"
                    Dim opt As New PromptStringOptions("Enter name of the Block to create : ")
                    ' With spaces disallowed, a space ends the input like Enter, so the block name
                    ' is a single word.
                    opt.AllowSpaces = False
                    Dim resultString As PromptResult = ed.GetString(opt)
                    If resultString.Status = PromptStatus.OK Then
                        Dim acCurDb As Database = ed.Document.Database
                        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                        Try
                            Dim acBlkTbl As BlockTable
                            ' The table is opened for read and upgraded only when a block is
                            ' actually added. If the name already exists, nothing is created and
                            ' the transaction is disposed without a commit, so the drawing is
                            ' unchanged.
                            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                            ' Check that a block with this name doesn't exist
                            '
                            If Not (acBlkTbl.Has(resultString.StringResult)) Then

                                ' Specify a name for the new block
                                '
                                Dim acBlkTblRec As New BlockTableRecord()
                                acBlkTblRec.Name = resultString.StringResult

                                ' Open the Block table for write
                                '
                                acBlkTbl.UpgradeOpen()

                                ' Add the new block to the block table
                                '
                                acBlkTbl.Add(acBlkTblRec)
                                ' The new record must be registered with the transaction once the
                                ' table owns it, just as the entities are below.
                                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                                ' Add geometry to the referenced block
                                '
                                Dim p As Point3d = New Point3d(0.0, 0.0, 0.0)
                                ' Five circles of radius 10 with centres stepping by (20,10), from
                                ' (0,0) to (80,40). Adjacent centres are about 22.36 apart, more
                                ' than the 20 of two radii, so neighbouring circles do not
                                ' overlap. The block's base point is the origin.
                                Dim acCirc1 As New Circle(p, Vector3d.ZAxis, 10.0)
                                p = New Point3d(20, 10, 0.0)
                                Dim acCirc2 As New Circle(p, Vector3d.ZAxis, 10.0)
                                p = New Point3d(40, 20, 0.0)
                                Dim acCirc3 As New Circle(p, Vector3d.ZAxis, 10.0)
                                p = New Point3d(60, 30, 0.0)
                                Dim acCirc4 As New Circle(p, Vector3d.ZAxis, 10.0)
                                p = New Point3d(80, 40, 0.0)
                                Dim acCirc5 As New Circle(p, Vector3d.ZAxis, 10.0)

                                ' Entities appended to acBlkTblRec become the geometry of the
                                ' block definition, not separate objects in the drawing's space.
                                acBlkTblRec.AppendEntity(acCirc1)
                                acBlkTblRec.AppendEntity(acCirc2)
                                acBlkTblRec.AppendEntity(acCirc3)
                                acBlkTblRec.AppendEntity(acCirc4)
                                acBlkTblRec.AppendEntity(acCirc5)

                                acTrans.AddNewlyCreatedDBObject(acCirc1, True)
                                acTrans.AddNewlyCreatedDBObject(acCirc2, True)
                                acTrans.AddNewlyCreatedDBObject(acCirc3, True)
                                acTrans.AddNewlyCreatedDBObject(acCirc4, True)
                                acTrans.AddNewlyCreatedDBObject(acCirc5, True)

                                ' Insert a block reference to the block definition 
                                ' in model space
                                Dim resultPoint As PromptPointResult = ed.GetPoint(New PromptPointOptions("Pick insertion point of Block : "))
                                ' Cancelling the insertion point leaves before Commit, so the new
                                ' block definition and its circles are discarded along with the
                                ' transaction.
                                If resultPoint.Status <> PromptStatus.OK Then
                                    acTrans.Dispose()
                                    Return
                                End If

                                ' The block origin lands on the picked point, so a pick at
                                ' (100,50,0) puts the first circle's centre there and the last one
                                ' at (180,90,0).
                                Dim acBlkRef As New BlockReference(resultPoint.Value, _
                                    acBlkTblRec.ObjectId)
                                Dim acCurSpace As BlockTableRecord
                                ' Opened for write because AppendEntity modifies the record.
                                acCurSpace = acTrans.GetObject(acCurDb.CurrentSpaceId, _
                                    OpenMode.ForWrite)

                                ' Add the new block reference to model space
                                '
                                acCurSpace.AppendEntity(acBlkRef)
                                acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
                                acTrans.Commit()
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            ed.WriteMessage("a problem occured because " + ex.Message)
                        Finally
                            acTrans.Dispose()
                        End Try
                    End If
                ' Any other keyword string is ignored.
                Case Else
            End Select

            ' The trailing space ends the REGEN command. The string runs after this command
            ' returns, with the document activated and no command echo. It is queued for every OK
            ' keyword result, including when a later prompt was cancelled.
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_.REGEN ", True, False, False)
            MsgBox("dasd")
        End If

    End Sub

    <CommandMethod("ModEnt")> _
    Public Sub ModEnt()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim acCurDb As Database = ed.Document.Database
        Dim opts As New PromptSelectionOptions
        Dim result As PromptSelectionResult = ed.GetSelection(opts)
        If result.Status <> PromptStatus.OK Then
            Return
        End If

        Dim myTrans As Transaction = acCurDb.TransactionManager.StartTransaction
        Try
            Dim objId As ObjectId
            Dim dbObj As DBObject
            ' Every selected object is opened for write, circles or not. An object on a locked
            ' layer fails to open, the exception goes to the Catch, and Commit is skipped, so no
            ' circle is recoloured.
            For Each obj As SelectedObject In result.Value
                objId = obj.ObjectId
                dbObj = myTrans.GetObject(objId, OpenMode.ForWrite)

                If TypeOf dbObj Is Circle Then
                    Dim circ As Circle = dbObj
                    ' ColorIndex 3 is AutoCAD Color Index green; the other entity types keep their
                    ' colour.
                    circ.ColorIndex = 3
                End If
            Next
            myTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage("a problem occured because " + ex.Message)
        Finally
            myTrans.Dispose()
        End Try
    End Sub

    <CommandMethod("addData")> _
    Public Sub addData()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Called with only a prompt string, GetEntity accepts a single entity of any type.
        Dim acResult As PromptEntityResult = ed.GetEntity("Pick an entity to add an Extension Dictionary to : ")

        If acResult.Status = PromptStatus.OK Then
            Dim acTrans As Transaction = ed.Document.Database.TransactionManager.StartTransaction()

            Try
                Dim acEnt As Entity
                acEnt = acTrans.GetObject(acResult.ObjectId, OpenMode.ForRead)

                ' ExtensionDictionary is a null ObjectId when the entity has none yet.
                Dim DictId As ObjectId = acEnt.ExtensionDictionary

                If DictId.IsNull Then
                    ' The entity was opened for read, so it must be upgraded to write before
                    ' CreateExtensionDictionary can change it.
                    acEnt.UpgradeOpen()
                    acEnt.CreateExtensionDictionary()
                End If

                Dim DictEnt As DBDictionary
                ' The property is read again because CreateExtensionDictionary has just set it
                ' when it was null.
                DictEnt = acTrans.GetObject(acEnt.ExtensionDictionary, OpenMode.ForRead)

                Try
                    Dim XrecID As ObjectId
                    ' GetAt throws when the key is absent. The untyped Catch below treats any
                    ' exception here as "no data yet" and creates the record, so a second run on
                    ' the same entity only lists the stored values.
                    XrecID = DictEnt.GetAt("MyData")

                    ed.WriteMessage(vbLf & "This entity already has data...")
                    Dim XRecEnt As Xrecord
                    XRecEnt = acTrans.GetObject(XrecID, OpenMode.ForRead)

                    ' Each stored value prints as its group code and value, for example "70 . 1"
                    ' for the first entry.
                    For Each typVal As TypedValue In XRecEnt.Data
                        ed.WriteMessage(vbLf & typVal.TypeCode.ToString() & " . " & typVal.Value.ToString())
                    Next
                Catch

                    DictEnt.UpgradeOpen()

                    Dim xRec As Xrecord = New Xrecord()
                    ' An upper bound of 4 gives five elements, indices 0 to 4. In DXF, group code
                    ' 70 holds a 16-bit integer, 1 a string and 40 a real.
                    Dim typValArray(4) As TypedValue
                    typValArray(0) = New TypedValue(70, 1)
                    typValArray(1) = New TypedValue(1, "MyStockData")
                    typValArray(2) = New TypedValue(40, 51.9)
                    typValArray(3) = New TypedValue(40, 100.0)
                    typValArray(4) = New TypedValue(40, 320.6)
                    Dim rb As ResultBuffer = New ResultBuffer(typValArray)

                    xRec.Data = rb

                    ' SetAt stores the Xrecord under the key MyData and makes the dictionary its
                    ' owner; the transaction then takes it like any new object.
                    DictEnt.SetAt("MyData", xRec)
                    acTrans.AddNewlyCreatedDBObject(xRec, True)

                    ' Tree nodes exist only for entities reported by callback_ObjectAppended,
                    ' which tags each node with the ObjectId string. Only the first matching
                    ' top-level node gets a child holding one node per TypedValue.
                    If Not (myPalette Is Nothing) Then
                        For Each node As TreeNode In myPalette.TreeView1.Nodes
                            If node.Tag = acEnt.ObjectId.ToString Then
                                Dim newNode As TreeNode = node.Nodes.Add("Extension Dictionary")
                                For Each typVal As TypedValue In xRec.Data
                                    newNode.Nodes.Add(typVal.ToString())
                                Next
                                Exit For
                            End If
                        Next
                    End If

                End Try

                ' Commit runs on both paths: it persists the new dictionary and Xrecord, or
                ' nothing new when the data already existed.
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage("a problem occured because " + ex.Message)
            Finally
                acTrans.Dispose()
            End Try
        End If
    End Sub

    <CommandMethod("addDataToNOD")> _
    Public Sub addDataToNOD()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Using disposes the transaction at End Using, so no Finally is needed; an exception
        ' before Commit leaves every change uncommitted.
        Using acTrans As Transaction = ed.Document.Database.TransactionManager.StartTransaction()
            Try
                Dim DictEnt As DBDictionary
                ' The named objects dictionary belongs to the drawing rather than to an entity, so
                ' a record stored there applies to the whole drawing.
                DictEnt = acTrans.GetObject(ed.Document.Database.NamedObjectsDictionaryId, OpenMode.ForRead)

                Try
                    Dim XrecID As ObjectId
                    ' As in addData, an absent key makes GetAt throw, and the Catch then creates
                    ' the record.
                    XrecID = DictEnt.GetAt("MyData")

                    ed.WriteMessage(vbLf & "This entity already has data...")
                    Dim XRecEnt As Xrecord
                    XRecEnt = acTrans.GetObject(XrecID, OpenMode.ForRead)

                    For Each typVal As TypedValue In XRecEnt.Data
                        ed.WriteMessage(vbLf & typVal.TypeCode.ToString() & " . " & typVal.Value.ToString())
                    Next
                Catch
                    DictEnt.UpgradeOpen()

                    Dim xRec As Xrecord = New Xrecord()
                    Dim typValArray(4) As TypedValue
                    typValArray(0) = New TypedValue(70, 1)
                    typValArray(1) = New TypedValue(1, "MyCompanyDefaultSettings")
                    typValArray(2) = New TypedValue(40, 51.9)
                    typValArray(3) = New TypedValue(40, 100.0)
                    typValArray(4) = New TypedValue(40, 320.6)
                    Dim rb As ResultBuffer = New ResultBuffer(typValArray)

                    xRec.Data = rb

                    DictEnt.SetAt("MyData", xRec)
                    acTrans.AddNewlyCreatedDBObject(xRec, True)
                End Try

                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage("a problem occurred because " + ex.Message)
            End Try
        End Using
    End Sub


    '==============================================================================
    Private Shared mDrawOverrule As MyDrawOverrule
    Private Shared mDrawOverrule1 As MyDrawOverrule1
    Private Shared mDrawOverrule2 As MyDrawOverrule2

    <CommandMethod("TOGGLEOVERRULE")> _
     Public Sub ToggleOverrule()
        ' Overrule.Overruling is a single global switch for every registered overrule, not just
        ' the circle one; the new state is echoed to the command line.
        Overrule.Overruling = Not Overrule.Overruling
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ed.WriteMessage( _
            ControlChars.CrLf + "*** Overrule is now " _
                    + Overrule.Overruling.ToString + " ***" + ControlChars.CrLf)

        ' Regen redraws the objects already in the drawing, so the new state shows at once.
        ed.Regen()
    End Sub

    '==============================================================================

    <CommandMethod("AddMenuApp")> _
    Public Sub AddMenuApp()
        ' The menu is only built and added when it does not yet exist.
        If m_ContextMenuApp Is Nothing Then
            ' createMenuApp assigns m_ContextMenuApp, and that assignment has to happen before the
            ' menu can be passed to AddDefaultContextMenuExtension.
            createMenuApp()
            ' Add an application-level context menu to the drawing area
            Application.AddDefaultContextMenuExtension(m_ContextMenuApp)
        End If
    End Sub

    <CommandMethod("RemoveMenuApp")> _
    Public Sub RemoveMenuApp()
        ' Resetting the field to Nothing after removal lets AddMenuApp build and register a fresh
        ' menu later.
        If Not m_ContextMenuApp Is Nothing Then
            Application.RemoveDefaultContextMenuExtension(m_ContextMenuApp)
            m_ContextMenuApp = Nothing
        End If
    End Sub

    Public Sub createMenuApp()
        m_ContextMenuApp = New ContextMenuExtension()
        m_ContextMenuApp.Title = "Webcast_AutoCAD"

        ' Create a menu item
        Dim cmItem As New MenuItem("Create Employee")
        ' Clicking the item runs the handler, which only shows a message box.
        AddHandler cmItem.Click, AddressOf _
                                    Callback_ContextMenuApp_OnClick

        '' Add the menu item to the context menu
        m_ContextMenuApp.MenuItems.Add(cmItem)
    End Sub

    Public Sub Callback_ContextMenuApp_OnClick(ByVal sender As Object, _
                                               ByVal e As EventArgs)
        MsgBox("My context menu item is clicked!")
        Return
    End Sub
    '==============================================================================
    Public myPaletteSet As PaletteSet
    Public myPalette As UserControl1

    <CommandMethod("mypalette")> _
    Public Sub palette()
        If myPaletteSet Is Nothing Then
            ' The set is created only on the first call, and the fixed Guid identifies it to
            ' AutoCAD. Later calls only make the existing set visible again, even after the user
            ' has closed it.
            myPaletteSet = New PaletteSet("My Palette", New System.Guid("D61D0875-A507-4b73-8B5F-9266BEACD596"))
            ' myPalette is kept in a field so the database-event callbacks and addData can reach
            ' its TreeView1.
            myPalette = New UserControl1()
            myPaletteSet.Add("Palette1", myPalette)
        End If

        myPaletteSet.Visible = True
    End Sub

    <CommandMethod("addDBEvents")> _
    Public Sub addDBEvents()
        ' The callbacks write into myPalette.TreeView1, so they are not attached until the palette
        ' exists.
        If myPalette Is Nothing Then
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ed.WriteMessage(vbCr & "Please call the 'palette' command first")
            Return
        End If
        ' Only the active drawing's database is watched; other open drawings do not feed the tree.
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        ' Removing each handler before adding it keeps a repeated run from attaching it twice.
        ' Delegates to the same method on the same instance compare equal, and removing one that
        ' is not attached does nothing.
        RemoveHandler db.ObjectAppended, New ObjectEventHandler(AddressOf Me.callback_ObjectAppended)
        AddHandler db.ObjectAppended, New ObjectEventHandler(AddressOf Me.callback_ObjectAppended)

        RemoveHandler db.ObjectErased, New ObjectErasedEventHandler(AddressOf Me.callback_ObjectErased)
        AddHandler db.ObjectErased, New ObjectErasedEventHandler(AddressOf Me.callback_ObjectErased)

        RemoveHandler db.ObjectReappended, New ObjectEventHandler(AddressOf Me.callback_ObjectReappended)
        AddHandler db.ObjectReappended, New ObjectEventHandler(AddressOf Me.callback_ObjectReappended)

        RemoveHandler db.ObjectUnappended, New ObjectEventHandler(AddressOf Me.callback_ObjectUnappended)
        AddHandler db.ObjectUnappended, New ObjectEventHandler(AddressOf Me.callback_ObjectUnappended)
    End Sub

    Private Sub callback_ObjectAppended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        ' Non-entity objects such as dictionaries and Xrecords are ignored, so the tree lists only
        ' entities.
        Dim ent As Entity = TryCast(e.DBObject, Entity)
        If Not ent Is Nothing Then

            ' The node text is the .NET type name, such as
            ' Autodesk.AutoCAD.DatabaseServices.Circle. The Tag holds the ObjectId string that the
            ' removal callbacks and addData compare against.
            Dim node As TreeNode = myPalette.TreeView1.Nodes.Add(e.DBObject.GetType().ToString())
            node.Tag = e.DBObject.ObjectId.ToString()
        End If
    End Sub

    Private Sub callback_ObjectErased(ByVal sender As Object, ByVal e As ObjectErasedEventArgs)
        Dim ent As Entity = TryCast(e.DBObject, Entity)
        If Not ent Is Nothing Then
            ' Erased is False when an erase is reversed, for example by undo, so the entity is
            ' listed again.
            If e.Erased Then
                ' Only top-level nodes are searched, and the first match is removed; Exit For also
                ' stops enumerating a collection that Remove has just changed.
                For Each node As TreeNode In myPalette.TreeView1.Nodes
                    If node.Tag = e.DBObject.ObjectId.ToString Then
                        node.Remove()
                        Exit For
                    End If
                Next
            Else
                Dim node As TreeNode = myPalette.TreeView1.Nodes.Add(e.DBObject.GetType().ToString())
                node.Tag = e.DBObject.ObjectId.ToString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A reappended object is back in the database, so it is listed again just as on a first
    ''' append.
    ''' </summary>
    Private Sub callback_ObjectReappended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        Dim ent As Entity = TryCast(e.DBObject, Entity)
        If Not ent Is Nothing Then
            Dim node As TreeNode = myPalette.TreeView1.Nodes.Add(e.DBObject.GetType().ToString())
            node.Tag = e.DBObject.ObjectId.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Unappending takes the object out of the database, so its node is removed with the same tag
    ''' lookup used for erasure.
    ''' </summary>
    Private Sub callback_ObjectUnappended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        Dim ent As Entity = TryCast(e.DBObject, Entity)
        If Not ent Is Nothing Then
            For Each node As TreeNode In myPalette.TreeView1.Nodes
                If node.Tag = e.DBObject.ObjectId.ToString Then
                    node.Remove()
                    Exit For
                End If
            Next
        End If
    End Sub

#Region "IExtensionApplication Members"

    ''' <summary>
    ''' Runs when the assembly loads. Registering mDrawOverrule on the Circle class routes circle
    ''' drawing through it, but only while Overrule.Overruling is True.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        ' Add the overrule whenever there are circles in the drawing
        mDrawOverrule = New MyDrawOverrule()
        Overrule.AddOverrule( _
            RXObject.GetClass( _
                GetType(Circle)), mDrawOverrule, False)

        ' With a drawing open at load time, the regen redraws circles already in it through the
        ' overrule.
        If Not Application.DocumentManager.MdiActiveDocument Is Nothing Then
            Application.DocumentManager.MdiActiveDocument.Editor.Regen()
        End If
    End Sub

    ''' <summary>
    ''' Removal must name the same class and the same instance that were passed to AddOverrule;
    ''' clearing the field afterwards drops the reference.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate
        ' Remove the overrule from the circle class upon unloading
        Overrule.RemoveOverrule( _
            RXObject.GetClass( _
                GetType(Circle)), mDrawOverrule)
        mDrawOverrule = Nothing
    End Sub

#End Region
End Class
