' Stand-in for SolidWorks sketches: the SketchManager that opens and closes 2D and 3D sketches and
' draws into the open one, and the sketch, its segments (lines, arcs, splines) and points. Points keep
' the coordinates they were drawn with; nothing is solved.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class Sketch
        Inherits Feature
        Public ReadOnly Is3D As Boolean
        Public ReadOnly Plane As RefPlane
        Public ReadOnly Segments As New List(Of SketchSegment)
        ''' <summary>Relations added with SketchAddConstraints, as "sgNAME(entities)".</summary>
        Public ReadOnly Relations As New List(Of String)
        Friend DimensionCount As Integer
        Friend ReadOnly Number As Integer
        Private automaticSolve As Boolean = True

        Friend Sub New(name As String, is3D As Boolean, plane As RefPlane, number As Integer)
            MyBase.New(name, If(is3D, "3DProfileFeature", "ProfileFeature"))
            Me.Is3D = is3D
            Me.Plane = plane
            Me.Number = number
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelSKETCHES
            End Get
        End Property

        Friend Overrides Function IsOfIDType(type As String) As Boolean
            Return type.Equals("SKETCH", StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function GetSketchSegments() As Object
            If Segments.Count = 0 Then Return Nothing
            Dim result(Segments.Count - 1) As Object
            For i = 0 To Segments.Count - 1
                result(i) = Segments(i)
            Next
            Return result
        End Function

        Public Function GetAutomaticSolve() As Boolean
            Return automaticSolve
        End Function

        Public Function SetAutomaticSolve(AllowSolve As Boolean) As Boolean
            automaticSolve = AllowSolve
            Return True
        End Function
    End Class

    Public Class SketchPoint
        Inherits Entity
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Private ReadOnly sketch As Sketch

        Friend Sub New(doc As ModelDoc2, sketch As Sketch, x As Double, y As Double, z As Double)
            Me.Doc = doc
            Me.sketch = sketch
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return If(sketch Is Nothing, swSelectType_e.swSelEXTSKETCHPOINTS, swSelectType_e.swSelSKETCHPOINTS)
            End Get
        End Property
    End Class

    Public Class SketchSegment
        Inherits Entity
        Friend ReadOnly Sketch As Sketch
        Friend ReadOnly Id As Integer
        Private ReadOnly kind As Integer
        Protected ReadOnly Points As New List(Of SketchPoint)
        Public Property ConstructionGeometry As Boolean

        Protected Sub New(sketch As Sketch, kind As Integer, coordinates As Double())
            Me.Doc = sketch.Doc
            Me.Sketch = sketch
            Me.kind = kind
            For i = 0 To coordinates.Length - 3 Step 3
                Points.Add(New SketchPoint(Doc, sketch, coordinates(i), coordinates(i + 1), coordinates(i + 2)))
            Next
            Id = sketch.Segments.Count + 1
            sketch.Segments.Add(Me)
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelSKETCHSEGS
            End Get
        End Property

        ''' <summary>The swSketchSegments_e value.</summary>
        Public Shadows Function [GetType]() As Integer
            Return kind
        End Function

        Public Function GetID() As Object
            Return New Integer() {Sketch.Number, Id}
        End Function

        Public Function GetSketch() As Object
            Return Sketch
        End Function

        Public Function GetStartPoint2() As SketchPoint
            Return Points(0)
        End Function

        Public Overridable Function GetEndPoint2() As SketchPoint
            Return Points(Points.Count - 1)
        End Function

        Friend Function Coordinates() As Double()
            Dim result As New List(Of Double)
            For Each p In Points
                result.AddRange({p.X, p.Y, p.Z})
            Next
            Return result.ToArray()
        End Function

        ''' <summary>The same segment drawn into another sketch (convert entities).</summary>
        Friend Overridable Function CopyTo(target As Sketch) As SketchSegment
            Return New SketchLine(target, Coordinates())
        End Function
    End Class

    Public Class SketchLine
        Inherits SketchSegment

        Friend Sub New(sketch As Sketch, coordinates As Double())
            MyBase.New(sketch, swSketchSegments_e.swSketchLINE, coordinates)
        End Sub
    End Class

    ''' <summary>Points are start, end and centre; a circle starts and ends at the same point.</summary>
    Public Class SketchArc
        Inherits SketchSegment
        Private ReadOnly direction As Integer

        Friend Sub New(sketch As Sketch, coordinates As Double(), direction As Integer)
            MyBase.New(sketch, swSketchSegments_e.swSketchARC, coordinates)
            Me.direction = direction
        End Sub

        Public Overrides Function GetEndPoint2() As SketchPoint
            Return Points(1)
        End Function

        Public Function GetCenterPoint2() As SketchPoint
            Return Points(2)
        End Function

        Public Function GetRadius() As Double
            Dim c = Coordinates()
            Return Vector.Length(Vector.Minus({c(0), c(1), c(2)}, {c(6), c(7), c(8)}))
        End Function

        Friend Overrides Function CopyTo(target As Sketch) As SketchSegment
            Return New SketchArc(target, Coordinates(), direction)
        End Function
    End Class

    Public Class SketchSpline
        Inherits SketchSegment

        Friend Sub New(sketch As Sketch, coordinates As Double())
            MyBase.New(sketch, swSketchSegments_e.swSketchSPLINE, coordinates)
        End Sub

        Public Function GetPoints2() As Object
            Dim result(Points.Count - 1) As Object
            For i = 0 To Points.Count - 1
                result(i) = Points(i)
            Next
            Return result
        End Function

        Public Function GetPointCount() As Integer
            Return Points.Count
        End Function

        Friend Overrides Function CopyTo(target As Sketch) As SketchSegment
            Return New SketchSpline(target, Coordinates())
        End Function
    End Class

    Public Class SketchManager
        Private ReadOnly doc As ModelDoc2
        Private active As Sketch
        ''' <summary>
        ''' Kept but changes nothing here, while in SolidWorks it makes new entities bypass snapping
        ''' and inferencing.
        ''' </summary>
        Public Property AddToDB As Boolean

        Friend Sub New(doc As ModelDoc2)
            Me.doc = doc
        End Sub

        Public ReadOnly Property ActiveSketch As Object
            Get
                Return active
            End Get
        End Property

        ''' <summary>Closes the open sketch, or opens a new one on the selected plane.</summary>
        Public Sub InsertSketch(UpdateEditRebuild As Boolean)
            Toggle(False)
        End Sub

        Public Sub Insert3DSketch(UpdateEditRebuild As Boolean)
            Toggle(True)
        End Sub

        Private Sub Toggle(is3D As Boolean)
            If active IsNot Nothing Then
                active = Nothing
                Return
            End If
            Dim plane = TryCast(doc.SelectionManager.GetSelectedObject6(1, -1), RefPlane)
            Dim name = doc.NextName(If(is3D, "3DSketch", "Sketch"))
            active = New Sketch(name, is3D, plane, doc.AllFeatures().FindAll(Function(f) TypeOf f Is Sketch).Count + 1)
            doc.AddFeature(active)
            doc.SelectionManager.Clear()
        End Sub

        Friend Sub Edit(sketch As Sketch)
            active = sketch
        End Sub

        Friend Function CloseActive() As Sketch
            Dim sketch = active
            active = Nothing
            Return sketch
        End Function

        Public Function CreateLine(X1 As Double, Y1 As Double, Z1 As Double, X2 As Double, Y2 As Double, Z2 As Double) As SketchLine
            If active Is Nothing Then Return Nothing
            Return New SketchLine(active, {X1, Y1, Z1, X2, Y2, Z2})
        End Function

        Public Function CreateArc(XC As Double, YC As Double, Zc As Double, Xp1 As Double, Yp1 As Double, Zp1 As Double, Xp2 As Double, Yp2 As Double, Zp2 As Double, Direction As Short) As SketchArc
            If active Is Nothing Then Return Nothing
            Return New SketchArc(active, {Xp1, Yp1, Zp1, Xp2, Yp2, Zp2, XC, YC, Zc}, Direction)
        End Function

        Public Function CreateCircleByRadius(XC As Double, YC As Double, Zc As Double, Radius As Double) As SketchArc
            If active Is Nothing Then Return Nothing
            Return New SketchArc(active, {XC + Radius, YC, Zc, XC + Radius, YC, Zc, XC, YC, Zc}, 1)
        End Function

        ''' <summary>A spline through the points given as x, y, z triples.</summary>
        Public Function CreateSpline2(PointData As Object, SimulateNaturalEnds As Boolean) As SketchSpline
            ' SimulateNaturalEnds is ignored.
            If active Is Nothing Then Return Nothing
            Dim coordinates As New List(Of Double)
            For Each value In DirectCast(PointData, IEnumerable)
                coordinates.Add(CDbl(value))
            Next
            Return New SketchSpline(active, coordinates.ToArray())
        End Function

        ''' <summary>Converts the selected sketch segments into the open sketch.</summary>
        Public Function SketchUseEdge2(Chain As Boolean) As Boolean
            ' Chain is ignored, and only segments of other sketches are converted, while
            ' SolidWorks also converts selected model edges and faces.
            If active Is Nothing Then Return False
            Dim converted = False
            For Each item In doc.SelectionManager.Items.ToArray()
                Dim segment = TryCast(item.Obj, SketchSegment)
                If segment IsNot Nothing AndAlso segment.Sketch IsNot active Then
                    segment.CopyTo(active)
                    converted = True
                End If
            Next
            Return converted
        End Function

        Public Function InsertSketchPicture2(FileName As String, FlipHorizontal As Boolean) As SketchPicture
            Dim drawing = TryCast(doc, DrawingDoc)
            ' Works only in a drawing whose picture file exists, while SolidWorks also inserts
            ' pictures into part and assembly sketches. FlipHorizontal is ignored.
            If drawing Is Nothing Or Not IO.File.Exists(FileName) Then Return Nothing
            Dim picture As New SketchPicture(FileName)
            drawing.Pictures.Add(picture)
            Return picture
        End Function
    End Class

End Namespace
