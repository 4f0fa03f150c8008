' Stand-in for AutoCAD: the Autodesk.AutoCAD.EditorInput members the plug-in calls. Each prompt prints its message
' to Console.Out and reads a line of Console.In; a line holding only Esc, or the end of input, cancels it.
Imports System.Globalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        OK
        Keyword
        Cancel
        None
        [Error]
    End Enum

    Public Class PromptOptions
        Public Property Message As String
        Friend Keywords() As String = {}

        Friend Sub New(ByVal message As String, Optional ByVal globalKeywords As String = "")
            Me.Message = message
            ' Keywords come only from the global list; AutoCAD also takes the local names from the
            ' bracketed part of the message.
            Keywords = globalKeywords.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        End Sub

        ''' <summary>The keyword that the input is a unique prefix of, in any case, or Nothing.</summary>
        Friend Function MatchKeyword(ByVal input As String) As String
            Dim exact As String = Keywords.FirstOrDefault(Function(k) String.Equals(k, input, StringComparison.OrdinalIgnoreCase))
            Dim matches() As String = Keywords.Where(Function(k) k.StartsWith(input, StringComparison.OrdinalIgnoreCase)).ToArray()
            If exact IsNot Nothing Then Return exact
            Return If(input <> "" AndAlso matches.Length = 1, matches(0), Nothing)
        End Function
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptOptions
        Public Property LowerLimit As Integer = Integer.MinValue
        Public Property UpperLimit As Integer = Integer.MaxValue

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal messageAndKeywords As String, ByVal globalKeywords As String, ByVal lowerLimit As Integer, ByVal upperLimit As Integer)
            MyBase.New(messageAndKeywords, globalKeywords)
            Me.LowerLimit = lowerLimit : Me.UpperLimit = upperLimit
        End Sub
    End Class

    Public Class PromptKeywordOptions
        Inherits PromptOptions

        Public Sub New(ByVal messageAndKeywords As String, ByVal globalKeywords As String)
            MyBase.New(messageAndKeywords, globalKeywords)
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptDistanceOptions
        Inherits PromptOptions
        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptStringOptions
        Inherits PromptOptions
        Public Property AllowSpaces As Boolean

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptSelectionOptions
        Inherits PromptOptions

        Public Sub New()
            MyBase.New("Select objects: ")
        End Sub
    End Class

    Public Class PromptResult
        Public Property Status As PromptStatus
        Public Property StringResult As String
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult
        Public Property Value As Integer
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult
        Public Property Value As Double
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public Property Value As Point3d
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public Property ObjectId As ObjectId
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Public Property Value As SelectionSet
    End Class

    Public Class SelectedObject
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(ByVal id As ObjectId)
            ObjectId = id
        End Sub
    End Class

    Public Class SelectionSet
        Inherits List(Of SelectedObject)
    End Class

    ''' <summary>Group code 0 matches an entity's DXF name (CIRCLE, LINE, INSERT).</summary>
    Public Class SelectionFilter
        Private ReadOnly values() As TypedValue

        Public Sub New(ByVal values() As TypedValue)
            Me.values = values
        End Sub

        Friend Function Passes(ByVal entity As Entity) As Boolean
            ' Only group code 0 is tested, by exact name, and every other code passes; AutoCAD
            ' applies every code and lets code 0 hold wildcards or a comma-separated list of
            ' names.
            Return values.All(Function(v) v.TypeCode <> 0 OrElse String.Equals(CStr(v.Value), entity.DxfName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class Editor
        Public ReadOnly Property Document As Document

        Friend Sub New(ByVal document As Document)
            Me.Document = document
        End Sub

        Public Sub WriteMessage(ByVal message As String, ByVal ParamArray parameter() As Object)
            Console.Out.Write(String.Format(message, parameter))
        End Sub

        ''' <summary>Draws every entity of the current space, one line each: its ObjectId, then what its draw produced.</summary>
        Public Sub Regen()
            For Each entity As Entity In CurrentSpace()
                Dim wd As New WorldDraw()
                entity.Draw(wd)
                Console.Out.Write(vbLf & entity.ObjectId.ToString() & " " & wd.Geometry.Text.ToString())
            Next
        End Sub

        Public Function GetInteger(ByVal options As PromptIntegerOptions) As PromptIntegerResult
            Return Ask(Of PromptIntegerResult)(options,
                Function(input, result)
                    Dim value As Integer
                    If Not Integer.TryParse(input, value) Then Return "Requires an integer value or option keyword."
                    If value < options.LowerLimit OrElse value > options.UpperLimit Then
                        Return String.Format("Value must be between {0} and {1}.", options.LowerLimit, options.UpperLimit)
                    End If
                    result.Value = value
                    Return Nothing
                End Function)
        End Function

        Public Function GetKeywords(ByVal options As PromptKeywordOptions) As PromptResult
            Return Ask(Of PromptResult)(options, Function(input, result) "Invalid option keyword.")
        End Function

        Public Function GetPoint(ByVal options As PromptPointOptions) As PromptPointResult
            Return Ask(Of PromptPointResult)(options,
                Function(input, result)
                    Dim point As Point3d
                    ' Only absolute x,y or x,y,z text is taken; AutoCAD also accepts relative @
                    ' and polar < entry.
                    If Not TryParsePoint(input, point) Then Return "Invalid point."
                    result.Value = point
                    Return Nothing
                End Function)
        End Function

        Public Function GetDistance(ByVal options As PromptDistanceOptions) As PromptDoubleResult
            Return Ask(Of PromptDoubleResult)(options,
                Function(input, result)
                    Dim distance As Double, point As Point3d
                    If Double.TryParse(input, NumberStyles.Float, CultureInfo.InvariantCulture, distance) Then
                        result.Value = distance
                    ElseIf options.UseBasePoint AndAlso TryParsePoint(input, point) Then
                        Dim b As Point3d = options.BasePoint
                        result.Value = Math.Sqrt((point.X - b.X) ^ 2 + (point.Y - b.Y) ^ 2 + (point.Z - b.Z) ^ 2)
                    Else
                        Return "Requires numeric distance or point."
                    End If
                    Return Nothing
                End Function)
        End Function

        ''' <summary>Without AllowSpaces the string ends at the first space.</summary>
        Public Function GetString(ByVal options As PromptStringOptions) As PromptResult
            Return Ask(Of PromptResult)(options,
                Function(input, result)
                    result.StringResult = If(options.AllowSpaces, input, input.Split(" "c)(0))
                    Return Nothing
                End Function)
        End Function

        Public Function GetEntity(ByVal message As String) As PromptEntityResult
            Return Ask(Of PromptEntityResult)(New PromptOptions(message),
                Function(input, result)
                    Dim picked As List(Of Entity) = Pick(input)
                    If picked Is Nothing OrElse picked.Count <> 1 Then Return "Select one entity by its ObjectId."
                    result.ObjectId = picked(0).ObjectId
                    Return Nothing
                End Function)
        End Function

        ''' <summary>`all` or ObjectIds; a selection left empty ends with status Error.</summary>
        Public Function GetSelection(ByVal options As PromptSelectionOptions, Optional ByVal filter As SelectionFilter = Nothing) As PromptSelectionResult
            Return Ask(Of PromptSelectionResult)(options,
                Function(input, result)
                    Dim picked As List(Of Entity) = Pick(input)
                    If picked Is Nothing Then Return "*Invalid selection*"
                    result.Value = New SelectionSet()
                    For Each entity As Entity In picked
                        If filter Is Nothing OrElse filter.Passes(entity) Then result.Value.Add(New SelectedObject(entity.ObjectId))
                    Next
                    If result.Value.Count = 0 Then result.Status = PromptStatus.Error
                    Return Nothing
                End Function)
        End Function

        ''' <summary>
        ''' Prints the message and reads lines until one is accepted: a keyword of the options, or input that
        ''' parse takes (it returns Nothing, or the complaint that asks again).
        ''' </summary>
        Private Function Ask(Of T As {PromptResult, New})(ByVal options As PromptOptions, ByVal parse As Func(Of String, T, String)) As T
            Do
                Console.Out.Write(vbLf & options.Message)
                Dim input As String = Console.In.ReadLine()
                Dim result As New T()
                If input Is Nothing OrElse input.Trim() = ChrW(27) Then
                    result.Status = PromptStatus.Cancel
                    Return result
                End If
                input = input.Trim()
                result.StringResult = options.MatchKeyword(input)
                If result.StringResult IsNot Nothing Then
                    result.Status = If(TypeOf options Is PromptKeywordOptions, PromptStatus.OK, PromptStatus.Keyword)
                    Return result
                End If
                Dim complaint As String = parse(input, result)
                If complaint Is Nothing Then Return result
                Console.Out.Write(complaint)
            Loop
        End Function

        Private Shared Function TryParsePoint(ByVal input As String, ByRef point As Point3d) As Boolean
            Dim parts() As String = input.Split(","c)
            Dim c(2) As Double
            If parts.Length < 2 OrElse parts.Length > 3 Then Return False
            For i As Integer = 0 To parts.Length - 1
                If Not Double.TryParse(parts(i), NumberStyles.Float, CultureInfo.InvariantCulture, c(i)) Then Return False
            Next
            point = New Point3d(c(0), c(1), c(2))
            Return True
        End Function

        Private Function CurrentSpace() As List(Of Entity)
            Dim space As BlockTableRecord = Document.Database.CurrentSpaceId.Target
            Return space.Entities.Where(Function(e) e.IsLive).ToList()
        End Function

        ''' <summary>The entities that `all` or a list of ObjectIds names, or Nothing when one is unknown.</summary>
        Private Function Pick(ByVal input As String) As List(Of Entity)
            If input.Equals("all", StringComparison.OrdinalIgnoreCase) Then Return CurrentSpace()
            Dim picked As New List(Of Entity)
            For Each word As String In input.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim handle As Long, obj As DBObject = Nothing
                If Not Long.TryParse(word.Trim("("c, ")"c), handle) OrElse Not Document.Database.Objects.TryGetValue(handle, obj) _
                    OrElse Not TypeOf obj Is Entity OrElse Not obj.IsLive Then Return Nothing
                If Not picked.Contains(obj) Then picked.Add(obj)
            Next
            Return picked
        End Function
    End Class
End Namespace
