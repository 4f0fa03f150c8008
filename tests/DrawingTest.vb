Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Webcast_AutoCAD_20090522_Sample
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Each test starts a new drawing with the plug-in, as the program does, and ends it after.</summary>
Public MustInherit Class DrawingTest
    Implements IDisposable

    ''' <summary>The text of each message box shown, which a timer closes.</summary>
    Protected ReadOnly Boxes As New List(Of String)
    Private ReadOnly closer As New Timer With {.Interval = 50}

    Protected Sub New()
        Program.StartDrawing(GetType(adskClass).Assembly)
        AddHandler closer.Tick,
            Sub()
                For Each box As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                    Dim text As Reflection.FieldInfo = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    If text IsNot Nothing Then
                        Boxes.Add(text.GetValue(box))
                        box.Close()
                    End If
                Next
            End Sub
        closer.Start()
    End Sub

    ''' <summary>Types the lines at the command line, as a user does; returns what the program wrote.</summary>
    Protected Function Typed(ByVal ParamArray lines() As String) As String
        Dim output As New StringWriter()
        Console.SetOut(output)
        Console.SetIn(New StringReader(String.Join(vbLf, lines)))
        Dim line As String = Console.In.ReadLine()
        While line IsNot Nothing
            Program.RunCommand(line)
            line = Console.In.ReadLine()
        End While
        Return output.ToString()
    End Function

    Protected ReadOnly Property Db As Database
        Get
            Return Application.DocumentManager.MdiActiveDocument.Database
        End Get
    End Property

    ''' <summary>The live objects among the ObjectIds that a block table or record gives.</summary>
    Protected Function Opened(ByVal ids As IEnumerable) As List(Of DBObject)
        Dim objects As New List(Of DBObject)
        Using tr As Transaction = Db.TransactionManager.StartTransaction()
            For Each id As ObjectId In ids
                objects.Add(tr.GetObject(id, OpenMode.ForRead))
            Next
        End Using
        Return objects
    End Function

    Protected Function ModelSpace() As BlockTableRecord
        Return Opened({Db.CurrentSpaceId})(0)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Stop()
        Program.EndDrawing()
        For Each window As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            window.Dispose()
        Next
    End Sub
End Class
