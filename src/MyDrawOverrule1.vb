' Draws each circle passed to this overrule as a diamond-shaped polyline whose corners sit 10
' units beyond the circle's radius, instead of the circle itself. Other drawables use the default
' drawing.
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

Public Class MyDrawOverrule1


  Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule



  Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

    If TypeOf (drawable) Is Circle Then

      'Create a circle bigger

      Dim circ As Circle = drawable

      Dim XDir As Vector3d
      XDir = New Vector3d(1, 0, 0)

      Dim YDir As Vector3d
      YDir = New Vector3d(0, 1, 0)

      Dim center As Point3d
      center = circ.Center

      Dim radius As Double
      radius = circ.Radius

      ' Only 10 is added here, so a circle of radius 5 gets corners 15 units from its center.
      radius = radius + 10

      Dim verts As Point3dCollection = New Point3dCollection
      verts.Clear()

      ' Five points trace the diamond along the world X and Y axes. The repeated first point
      ' closes it, for example (-15,0), (0,15), (15,0), (0,-15), (-15,0).
      verts.Add(center - (XDir * radius))
      verts.Add(center + (YDir * radius))
      verts.Add(center + (XDir * radius))
      verts.Add(center - (YDir * radius))
      verts.Add(center - (XDir * radius))


      Dim PolySub As IntPtr
      PolySub = New IntPtr(2)

      ' Since MyBase.WorldDraw isn't called, the circle itself isn't drawn.
      wd.Geometry.Polyline(verts, circ.Normal, PolySub)

      Return False
    Else
      Return MyBase.WorldDraw(drawable, wd)
    End If

  End Function

End Class
