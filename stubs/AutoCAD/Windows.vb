' Stand-in for AutoCAD: the Autodesk.AutoCAD.Windows members the plug-in calls.
Namespace Autodesk.AutoCAD.Windows

    ''' <summary>A plain window holding the palettes; closing it only hides it.</summary>
    Public Class PaletteSet
        Inherits Form

        ''' <summary>
        ''' The id is ignored here; AutoCAD's PaletteSet uses it to save and restore the palette's
        ''' settings.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal id As Guid)
            Text = name
        End Sub

        Public Sub Add(ByVal name As String, ByVal control As Control)
            control.Dock = DockStyle.Fill
            Controls.Add(control)
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            e.Cancel = e.CloseReason = CloseReason.UserClosing
            If e.Cancel Then Hide()
        End Sub
    End Class

    Public Class ContextMenuExtension
        Public Property Title As String
        Public ReadOnly Property MenuItems As New List(Of MenuItem)
    End Class

    Public Class MenuItem
        Public Event Click As EventHandler
        Public Property Text As String

        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub

        Friend Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
