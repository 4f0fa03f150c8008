' Stand-in for AutoCAD: the Autodesk.AutoCAD.Geometry members the plug-in calls.
Imports System.Globalization

Namespace Autodesk.AutoCAD.Geometry

    Public Structure Vector3d
        Public ReadOnly X, Y, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

        Public Shared Operator *(ByVal v As Vector3d, ByVal factor As Double) As Vector3d
            Return New Vector3d(v.X * factor, v.Y * factor, v.Z * factor)
        End Operator
    End Structure

    Public Structure Point3d
        ''' <summary>
        ''' X, Y and Z are public read-only fields in this stub, whereas AutoCAD's Point3d exposes
        ''' them as read-only properties.
        ''' </summary>
        Public ReadOnly X, Y, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared Operator +(ByVal p As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator

        Public Shared Operator -(ByVal p As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Class Point3dCollection
        Inherits List(Of Point3d)
    End Class
End Namespace
