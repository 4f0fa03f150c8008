' Draws each line passed to this overrule as a fixed-size diamond centred on its start point,
' instead of the line itself. The diamond ignores the line's length and end point. Other drawables
' use the default drawing.
Imports Autodesk.AutoCAD.GeneralRender
Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.AutoCAD.Ink
Imports Autodesk.AutoCAD.DatabaseServices.Filters
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Windows.Forms

Public Class MyDrawOverrule2


  Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule



  Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

    If TypeOf (drawable) Is Line Then

      Dim li As Line = drawable

      Dim XDir As Vector3d
      XDir = New Vector3d(1, 0, 0)

      Dim YDir As Vector3d
      YDir = New Vector3d(0, 1, 0)

      Dim Startpt As Point3d
      Startpt = li.StartPoint

      Dim radius As Double

      ' The half-width is always 20, whatever the line's size.
      radius = 10
      radius = radius + 10

      Dim verts As Point3dCollection = New Point3dCollection
      verts.Clear()

      ' Corners are offset along the world X and Y axes from the start point. For a start of (3,4)
      ' they are (-17,4), (3,24), (23,4), (3,-16), and then (-17,4) again to close.
      verts.Add(Startpt - (XDir * radius))
      verts.Add(Startpt + (YDir * radius))
      verts.Add(Startpt + (XDir * radius))
      verts.Add(Startpt - (YDir * radius))
      verts.Add(Startpt - (XDir * radius))


      Dim PolySub As IntPtr
      PolySub = New IntPtr(2)

      ' The base WorldDraw is skipped, so the original line segment doesn't appear.
      wd.Geometry.Polyline(verts, li.Normal, PolySub)

      Return False
    Else
      Return MyBase.WorldDraw(drawable, wd)
    End If

  End Function

End Class
