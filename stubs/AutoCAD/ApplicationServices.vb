' Stand-in for AutoCAD: the Autodesk.AutoCAD.ApplicationServices members the plug-in calls.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        ''' <summary>The extensions that the drawing area's default context menu shows.</summary>
        Friend Shared ReadOnly ContextMenuExtensions As New List(Of ContextMenuExtension)

        Public Shared Sub AddDefaultContextMenuExtension(ByVal extension As ContextMenuExtension)
            ContextMenuExtensions.Add(extension)
        End Sub

        Public Shared Sub RemoveDefaultContextMenuExtension(ByVal extension As ContextMenuExtension)
            ContextMenuExtensions.Remove(extension)
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public Class Document
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Editor As Editor
        ''' <summary>Strings queued to run as commands after the command now running.</summary>
        Friend ReadOnly Queued As New Queue(Of String)

        Friend Sub New()
            Editor = New Editor(Me)
        End Sub

        Public Sub SendStringToExecute(ByVal command As String, ByVal activate As Boolean, ByVal wrapUpInactiveDoc As Boolean, ByVal echoCommand As Boolean)
            Queued.Enqueue(command)
        End Sub
    End Class
End Namespace
