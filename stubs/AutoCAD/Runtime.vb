' Stand-in for AutoCAD: the Autodesk.AutoCAD.Runtime members the plug-in calls.
Namespace Autodesk.AutoCAD.Runtime

    <AttributeUsage(AttributeTargets.Method)> _
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String

        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    Public Class Exception
        Inherits System.Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class RXClass
        Friend ReadOnly Type As Type

        Friend Sub New(ByVal type As Type)
            Me.Type = type
        End Sub
    End Class

    Public Class RXObject
        Private Shared ReadOnly classes As New Dictionary(Of Type, RXClass)

        Public Shared Function GetClass(ByVal type As Type) As RXClass
            If Not classes.ContainsKey(type) Then classes(type) = New RXClass(type)
            Return classes(type)
        End Function
    End Class

    Public Class Overrule
        Inherits RXObject
        Private Shared ReadOnly registered As New Dictionary(Of RXClass, List(Of Overrule))

        Public Shared Property Overruling As Boolean

        Public Shared Sub AddOverrule(ByVal rxClass As RXClass, ByVal overrule As Overrule, ByVal addAtLast As Boolean)
            If Not registered.ContainsKey(rxClass) Then registered(rxClass) = New List(Of Overrule)
            registered(rxClass).Insert(If(addAtLast, registered(rxClass).Count, 0), overrule)
            ' Adding an overrule here also turns Overruling on; in AutoCAD, AddOverrule leaves
            ' that switch as it is and the caller must set it.
            Overruling = True
        End Sub

        Public Shared Sub RemoveOverrule(ByVal rxClass As RXClass, ByVal overrule As Overrule)
            If registered.ContainsKey(rxClass) Then registered(rxClass).Remove(overrule)
        End Sub

        ''' <summary>The overrules of the object's class, or of the nearest base class that has any.</summary>
        Friend Shared Function OverrulesOf(ByVal obj As Object) As List(Of Overrule)
            Dim t As Type = obj.GetType()
            While t IsNot Nothing
                Dim list As List(Of Overrule) = Nothing
                If registered.TryGetValue(GetClass(t), list) AndAlso list.Count > 0 Then Return list
                t = t.BaseType
            End While
            Return Nothing
        End Function
    End Class
End Namespace
