' Stand-in for AutoCAD: the program. `AutoCAD.exe <plug-in.dll>` makes a new drawing, opens the drawing-area
' window, loads the plug-in and calls Initialize, then runs the commands typed on standard input on the
' window's thread, each followed by the strings it queued; at the end of input it calls Terminate.
Imports System.Reflection
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Public Module Program
    Private ReadOnly extensions As New List(Of IExtensionApplication)
    Private ReadOnly commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly commandObjects As New Dictionary(Of Type, Object)
    ''' <summary>What each command appended and erased, for U and REDO.</summary>
    Private ReadOnly undoable, redoable As New Stack(Of Tuple(Of List(Of DBObject), List(Of DBObject)))

    <STAThread>
    Public Sub Main(ByVal args() As String)
        ' Lines as the terminal gives them, so that Esc comes through as a character.
        Console.SetIn(IO.TextReader.Synchronized(New IO.StreamReader(Console.OpenStandardInput())))
        Dim drawingArea As New Form With {.Text = "Drawing1 - AutoCAD stand-in", .Width = 640, .Height = 480}
        AddHandler drawingArea.MouseUp,
            Sub(sender, e)
                If e.Button = MouseButtons.Right Then DefaultContextMenu().Show(drawingArea, e.Location)
            End Sub
        Dim reader As New Thread(Sub() ReadCommands(drawingArea)) With {.IsBackground = True}
        AddHandler drawingArea.Shown, Sub() reader.Start()
        StartDrawing(Assembly.LoadFrom(args(0)))
        System.Windows.Forms.Application.Run(drawingArea)
        EndDrawing()
    End Sub

    Private Sub ReadCommands(ByVal drawingArea As Form)
        Do
            Console.Out.Write(vbLf & "Command: ")
            Dim line As String = Console.In.ReadLine()
            If line Is Nothing Then Exit Do
            If line.Trim() <> "" Then drawingArea.Invoke(Sub() RunCommand(line.Trim()))
        Loop
        drawingArea.Invoke(Sub() drawingArea.Close())
    End Sub

    ''' <summary>Makes a new drawing, finds the plug-in's commands, and creates and initializes its extension application.</summary>
    Public Sub StartDrawing(ByVal plugin As Assembly)
        Application.DocumentManager.MdiActiveDocument = New Document()
        extensions.Clear() : commands.Clear() : commandObjects.Clear() : undoable.Clear() : redoable.Clear()
        For Each type As Type In plugin.GetTypes()
            For Each method As MethodInfo In type.GetMethods()
                Dim attribute As CommandMethodAttribute = method.GetCustomAttribute(Of CommandMethodAttribute)()
                If attribute IsNot Nothing Then commands(attribute.GlobalName) = method
            Next
            If GetType(IExtensionApplication).IsAssignableFrom(type) Then extensions.Add(Activator.CreateInstance(type))
        Next
        For Each extension As IExtensionApplication In extensions
            extension.Initialize()
        Next
    End Sub

    Public Sub EndDrawing()
        For Each extension As IExtensionApplication In extensions
            extension.Terminate()
        Next
        extensions.Clear()
    End Sub

    ''' <summary>Runs a command by its global name, in any case, a leading _ or . ignored; then what it queued.</summary>
    Public Sub RunCommand(ByVal name As String)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        name = name.TrimStart("_"c, "."c).ToUpperInvariant()
        doc.Database.Appended = New List(Of DBObject)
        doc.Database.Erased = New List(Of DBObject)
        Select Case name
            Case "REGEN"
                doc.Editor.Regen()
            Case "ERASE"
                Dim result As PromptSelectionResult = doc.Editor.GetSelection(New PromptSelectionOptions())
                If result.Status = PromptStatus.OK Then
                    For Each selected As SelectedObject In result.Value
                        selected.ObjectId.Target.Erase()
                    Next
                End If
            Case "U"
                Undo(undoable, redoable, False)
            Case "REDO"
                Undo(redoable, undoable, True)
            Case Else
                Dim method As MethodInfo = Nothing
                If Not commands.TryGetValue(name, method) Then
                    Console.Out.Write(vbLf & "Unknown command """ & name & """.")
                    Return
                End If
                If Not commandObjects.ContainsKey(method.DeclaringType) Then
                    commandObjects(method.DeclaringType) = Activator.CreateInstance(method.DeclaringType)
                End If
                Try
                    method.Invoke(If(method.IsStatic, Nothing, commandObjects(method.DeclaringType)), Nothing)
                Catch ex As TargetInvocationException
                    Console.Out.Write(vbLf & "Error: " & ex.InnerException.Message)
                End Try
        End Select
        If name <> "U" AndAlso name <> "REDO" AndAlso doc.Database.Appended.Count + doc.Database.Erased.Count > 0 Then
            undoable.Push(Tuple.Create(doc.Database.Appended, doc.Database.Erased))
            redoable.Clear()
        End If
        While doc.Queued.Count > 0
            RunCommand(doc.Queued.Dequeue().Trim())
        End While
    End Sub

    ''' <summary>U unappends what the last command appended and unerases what it erased; REDO does both again.</summary>
    Private Sub Undo(ByVal from As Stack(Of Tuple(Of List(Of DBObject), List(Of DBObject))),
                     ByVal onto As Stack(Of Tuple(Of List(Of DBObject), List(Of DBObject))), ByVal redo As Boolean)
        If from.Count = 0 Then
            Console.Out.Write(vbLf & "Everything has been " & If(redo, "redone", "undone"))
            Return
        End If
        Dim record As Tuple(Of List(Of DBObject), List(Of DBObject)) = from.Pop()
        For Each obj As DBObject In record.Item1
            If redo Then obj.Database.Reappend(obj) Else obj.Database.Unappend(obj)
        Next
        For Each obj As DBObject In record.Item2
            obj.Database.SetErased(obj, redo)
        Next
        onto.Push(record)
    End Sub

    ''' <summary>The drawing area's default context menu: each extension a submenu named by its Title.</summary>
    Public Function DefaultContextMenu() As ContextMenuStrip
        Dim menu As New ContextMenuStrip()
        For Each extension As Autodesk.AutoCAD.Windows.ContextMenuExtension In Application.ContextMenuExtensions
            Dim submenu As New ToolStripMenuItem(extension.Title)
            For Each item As Autodesk.AutoCAD.Windows.MenuItem In extension.MenuItems
                submenu.DropDownItems.Add(item.Text, Nothing, Sub(sender, e) item.PerformClick())
            Next
            menu.Items.Add(submenu)
        Next
        Return menu
    End Function
End Module
