' Stand-in for AutoCAD: the Autodesk.AutoCAD.GraphicsInterface members the plug-in calls. Drawing is text:
' what a draw produces is written to WorldDraw.Text.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.GraphicsInterface

    Public MustInherit Class Drawable
        Inherits RXObject

        ''' <summary>The object's own draw.</summary>
        Public MustOverride Function WorldDraw(ByVal wd As WorldDraw) As Boolean

        ''' <summary>Draws through the first overrule of the object's class while overruling is on.</summary>
        Friend Function Draw(ByVal wd As WorldDraw) As Boolean
            Dim overrules As List(Of Overrule) = Overrule.OverrulesOf(Me)
            If Overrule.Overruling AndAlso overrules IsNot Nothing Then
                Return CType(overrules(0), DrawableOverrule).WorldDraw(Me, wd)
            End If
            Return WorldDraw(wd)
        End Function
    End Class

    Public Class Geometry
        Friend ReadOnly Text As New System.Text.StringBuilder

        Public Function Polyline(ByVal points As Point3dCollection, ByVal normal As Vector3d, ByVal subEntityMarker As IntPtr) As Boolean
            Text.Append("Polyline")
            For Each p As Point3d In points
                Text.Append(" " & p.ToString())
            Next
            Return True
        End Function
    End Class

    Public Class WorldDraw
        Public ReadOnly Property Geometry As New Geometry
    End Class

    Public Class DrawableOverrule
        Inherits Overrule

        ''' <summary>Hands on to the next overrule registered for the class, else to the object's own draw.</summary>
        Public Overridable Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
            Dim overrules As List(Of Overrule) = OverrulesOf(drawable)
            Dim index As Integer = If(overrules Is Nothing, -1, overrules.IndexOf(Me))
            If index >= 0 AndAlso index + 1 < overrules.Count Then Return CType(overrules(index + 1), DrawableOverrule).WorldDraw(drawable, wd)
            Return drawable.WorldDraw(wd)
        End Function
    End Class
End Namespace
