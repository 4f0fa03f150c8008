' Provides a Windows Forms control whose button shows a message box when clicked.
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

Public Class UserControl1

  ''' <summary>
  ''' Handles connects this to Button1, so each click shows the same fixed message.
  ''' </summary>
  Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
    MsgBox("I am clicked!")
  End Sub

End Class
