' Stand-in for AutoCAD: the Autodesk.AutoCAD.DatabaseServices members the plug-in calls, a drawing database
' held in memory. An object is appended, and ObjectAppended raised, when it gets its ObjectId.
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Structure ObjectId
        Public Shared ReadOnly Null As ObjectId
        Friend ReadOnly Target As DBObject

        Friend Sub New(ByVal target As DBObject)
            Me.Target = target
        End Sub

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Target Is Nothing
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "(" & If(IsNull, 0, Target.Handle) & ")"
        End Function
    End Structure

    Public Delegate Sub ObjectEventHandler(ByVal sender As Object, ByVal e As ObjectEventArgs)
    Public Delegate Sub ObjectErasedEventHandler(ByVal sender As Object, ByVal e As ObjectErasedEventArgs)

    Public Class ObjectEventArgs
        Inherits EventArgs
        Public ReadOnly Property DBObject As DBObject

        Friend Sub New(ByVal obj As DBObject)
            DBObject = obj
        End Sub
    End Class

    Public Class ObjectErasedEventArgs
        Inherits ObjectEventArgs
        Public ReadOnly Property Erased As Boolean

        Friend Sub New(ByVal obj As DBObject, ByVal erased As Boolean)
            MyBase.New(obj)
            Me.Erased = erased
        End Sub
    End Class

    Public Class Database
        Public Event ObjectAppended As ObjectEventHandler
        Public Event ObjectUnappended As ObjectEventHandler
        Public Event ObjectReappended As ObjectEventHandler
        Public Event ObjectErased As ObjectErasedEventHandler
        Public ReadOnly Property TransactionManager As TransactionManager
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property CurrentSpaceId As ObjectId
        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        ''' <summary>What the command now running has appended and erased, for the host's U.</summary>
        Friend Appended, Erased As New List(Of DBObject)

        ''' <summary>A new drawing: a block table holding *Model_Space, and a named objects dictionary.</summary>
        Public Sub New()
            TransactionManager = New TransactionManager()
            Dim table As New BlockTable()
            Append(table)
            BlockTableId = table.ObjectId
            ' Only *Model_Space is created; a new AutoCAD drawing also has *Paper_Space.
            CurrentSpaceId = table.Add(New BlockTableRecord With {.Name = "*Model_Space"})
            Dim dictionary As New DBDictionary()
            Append(dictionary)
            NamedObjectsDictionaryId = dictionary.ObjectId
            Appended.Clear()
        End Sub

        Friend Sub Append(ByVal obj As DBObject)
            obj.Database = Me
            obj.Handle = Objects.Count + 1
            Objects(obj.Handle) = obj
            obj.Appended = True
            Appended.Add(obj)
            If TransactionManager.Top IsNot Nothing Then TransactionManager.Top.Appended.Add(obj)
            RaiseEvent ObjectAppended(Me, New ObjectEventArgs(obj))
        End Sub

        Friend Sub Unappend(ByVal obj As DBObject)
            obj.Appended = False
            Appended.Remove(obj)
            RaiseEvent ObjectUnappended(Me, New ObjectEventArgs(obj))
        End Sub

        Friend Sub Reappend(ByVal obj As DBObject)
            obj.Appended = True
            RaiseEvent ObjectReappended(Me, New ObjectEventArgs(obj))
        End Sub

        Friend Sub SetErased(ByVal obj As DBObject, ByVal erasing As Boolean)
            obj.IsErased = erasing
            If erasing Then Erased.Add(obj)
            RaiseEvent ObjectErased(Me, New ObjectErasedEventArgs(obj, erasing))
        End Sub
    End Class

    Public Class TransactionManager
        Friend Top As Transaction

        Public Function StartTransaction() As Transaction
            ' A new transaction replaces Top, and finishing it clears Top rather than restoring an
            ' outer one; AutoCAD nests transactions, and the outer one stays open.
            Top = New Transaction(Me)
            Return Top
        End Function
    End Class

    ''' <summary>Disposed without Commit, it unappends every object appended in it.</summary>
    Public Class Transaction
        Implements IDisposable
        Friend ReadOnly Appended As New List(Of DBObject)
        Private ReadOnly manager As TransactionManager
        Private finished As Boolean

        Friend Sub New(ByVal manager As TransactionManager)
            Me.manager = manager
        End Sub

        ''' <summary>
        ''' The mode is ignored and an erased object is still returned; AutoCAD throws eWasErased
        ''' for it unless told to open erased objects.
        ''' </summary>
        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            If id.IsNull Then Throw New Global.Autodesk.AutoCAD.Runtime.Exception("eNullObjectId")
            Return id.Target
        End Function

        ''' <summary>
        ''' Empty, since Append already records a new object in the open transaction; AutoCAD needs
        ''' this call for the transaction to manage the object.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
        End Sub

        Public Sub Commit()
            Finish()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If finished Then Return
            ' Only appended objects are rolled back; an Erase or a property change made in the
            ' transaction stays, whereas AutoCAD's abort undoes every change made through it.
            For i As Integer = Appended.Count - 1 To 0 Step -1
                Appended(i).Database.Unappend(Appended(i))
            Next
            Finish()
        End Sub

        Private Sub Finish()
            finished = True
            If manager.Top Is Me Then manager.Top = Nothing
        End Sub
    End Class

    Public Class DBObject
        Inherits Drawable
        Friend Database As Database
        Friend Handle As Long
        Friend Appended As Boolean
        Private extension As DBDictionary
        Friend IsErased As Boolean

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Handle = 0, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property

        Friend ReadOnly Property IsLive As Boolean
            Get
                Return Appended AndAlso Not IsErased
            End Get
        End Property

        Public ReadOnly Property ExtensionDictionary As ObjectId
            Get
                Return If(extension IsNot Nothing AndAlso extension.Appended, extension.ObjectId, ObjectId.Null)
            End Get
        End Property

        Public Sub CreateExtensionDictionary()
            If Not ExtensionDictionary.IsNull Then Return
            extension = New DBDictionary()
            Database.Append(extension)
        End Sub

        ''' <summary>
        ''' Empty, as GetObject ignores the mode; AutoCAD throws eWasOpenForWrite when the object is
        ''' already open for write.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub

        Public Sub [Erase]()
            Database.SetErased(Me, True)
        End Sub

        ''' <summary>An object that is not an entity draws nothing.</summary>
        Public Overrides Function WorldDraw(ByVal wd As WorldDraw) As Boolean
            Return True
        End Function

        ''' <summary>The ObjectIds of the live objects among the given ones.</summary>
        Friend Shared Function LiveIds(ByVal objects As IEnumerable(Of DBObject)) As IEnumerator
            Return objects.Where(Function(o) o.IsLive).Select(Function(o) o.ObjectId).GetEnumerator()
        End Function
    End Class

    Public MustInherit Class Entity
        Inherits DBObject
        Public Property ColorIndex As Integer = 256

        Friend MustOverride ReadOnly Property DxfName As String

        ''' <summary>The entity's own shape, as the text of its draw.</summary>
        Friend MustOverride Function Shape() As String

        Public Overrides Function WorldDraw(ByVal wd As WorldDraw) As Boolean
            wd.Geometry.Text.Append(Shape())
            Return True
        End Function
    End Class

    Public Class Circle
        Inherits Entity
        Public Property Center As Point3d
        Public Property Radius As Double
        Public Property Normal As Vector3d

        Public Sub New(ByVal center As Point3d, ByVal normal As Vector3d, ByVal radius As Double)
            Me.Center = center : Me.Normal = normal : Me.Radius = radius
        End Sub

        Friend Overrides ReadOnly Property DxfName As String = "CIRCLE"

        Friend Overrides Function Shape() As String
            Return "Circle " & Center.ToString() & " " & Radius.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class Line
        Inherits Entity
        Public Property StartPoint As Point3d
        Public Property EndPoint As Point3d
        ''' <summary>
        ''' Fixed and read-only here, unlike AutoCAD, where a line's Normal can be set.
        ''' </summary>
        Public ReadOnly Property Normal As Vector3d = Vector3d.ZAxis

        Public Sub New(ByVal startPoint As Point3d, ByVal endPoint As Point3d)
            Me.StartPoint = startPoint : Me.EndPoint = endPoint
        End Sub

        Friend Overrides ReadOnly Property DxfName As String = "LINE"

        Friend Overrides Function Shape() As String
            Return "Line " & StartPoint.ToString() & " " & EndPoint.ToString()
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity
        ''' <summary>
        ''' Read-only here, unlike AutoCAD, where a block reference's Position can be set.
        ''' </summary>
        Public ReadOnly Property Position As Point3d
        Private ReadOnly block As ObjectId

        Public Sub New(ByVal position As Point3d, ByVal blockTableRecord As ObjectId)
            Me.Position = position : block = blockTableRecord
        End Sub

        Friend Overrides ReadOnly Property DxfName As String = "INSERT"

        Friend Overrides Function Shape() As String
            Return "Block " & CType(block.Target, BlockTableRecord).Name & " " & Position.ToString()
        End Function
    End Class

    ''' <summary>For Each gives the ObjectIds of its live records.</summary>
    Public Class BlockTable
        Inherits DBObject
        Implements IEnumerable
        Friend ReadOnly Records As New List(Of BlockTableRecord)

        Public Function Has(ByVal name As String) As Boolean
            Return Records.Any(Function(r) r.IsLive AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Add(ByVal record As BlockTableRecord) As ObjectId
            ' No duplicate-name check; AutoCAD throws eDuplicateRecordName for a name already in
            ' the table.
            Records.Add(record)
            Database.Append(record)
            Return record.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return LiveIds(Records)
        End Function
    End Class

    ''' <summary>For Each gives the ObjectIds of its live entities.</summary>
    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable
        Friend ReadOnly Entities As New List(Of Entity)
        Public Property Name As String

        Public Function AppendEntity(ByVal entity As Entity) As ObjectId
            ' An entity already in a database gets appended again under a new handle; AutoCAD
            ' throws eAlreadyInDb.
            Entities.Add(entity)
            Database.Append(entity)
            Return entity.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return LiveIds(Entities)
        End Function
    End Class

    Public Class DBDictionary
        Inherits DBObject
        Private ReadOnly entries As New Dictionary(Of String, DBObject)(StringComparer.OrdinalIgnoreCase)

        Public Function GetAt(ByVal key As String) As ObjectId
            Dim entry As DBObject = Nothing
            If entries.TryGetValue(key, entry) AndAlso entry.IsLive Then Return entry.ObjectId
            Throw New Global.Autodesk.AutoCAD.Runtime.Exception("eKeyNotFound")
        End Function

        Public Function SetAt(ByVal key As String, ByVal value As DBObject) As ObjectId
            entries(key) = value
            Database.Append(value)
            Return value.ObjectId
        End Function
    End Class

    Public Class Xrecord
        Inherits DBObject
        Public Property Data As ResultBuffer
    End Class

    Public Class ResultBuffer
        Implements IEnumerable
        Private ReadOnly values() As TypedValue

        Public Sub New(ByVal ParamArray values() As TypedValue)
            Me.values = values
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return values.GetEnumerator()
        End Function
    End Class

    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object

        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            Me.TypeCode = typeCode : Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "({0},{1})", TypeCode, Value)
        End Function
    End Structure
End Namespace
