' Stand-in for the SolidWorks documents (ModelDoc2, PartDoc, ModelDocExtension, SelectionMgr, ModelView
' and the math helpers the add-in calls). A document keeps its feature tree, attributes, dimensions,
' custom properties and selection; no geometry kernel stands behind it.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class ModelDoc2
        Friend ReadOnly App As SldWorks
        Private ReadOnly title As String
        Private ReadOnly docType As Integer
        Friend PathName As String = ""
        ''' <summary>The top level of the feature tree.</summary>
        Public ReadOnly Features As New List(Of Feature)
        Public ReadOnly Attributes As New List(Of Attribute)
        Public ReadOnly Dimensions As New List(Of Dimension)
        Public ReadOnly CustomProperties As New Dictionary(Of String, String)
        Friend ReadOnly Origin As SketchPoint
        Private ReadOnly toggles As New Dictionary(Of Integer, Boolean)
        Private ReadOnly counters As New Dictionary(Of String, Integer)
        Public ReadOnly Property SelectionManager As SelectionMgr
        Public ReadOnly Property Extension As ModelDocExtension
        Public ReadOnly Property SketchManager As SketchManager
        Public ReadOnly Property FeatureManager As FeatureManager
        Public ReadOnly Property ActiveView As ModelView
        Public Property Visible As Boolean = True

        Protected Sub New(app As SldWorks, title As String, docType As Integer)
            Me.App = app
            Me.title = title
            Me.docType = docType
            SelectionManager = New SelectionMgr(Me)
            Extension = New ModelDocExtension(Me)
            SketchManager = New SketchManager(Me)
            FeatureManager = New FeatureManager(Me)
            ActiveView = New ModelView
            Origin = New SketchPoint(Me, Nothing, 0, 0, 0)
        End Sub

        Public Shadows Function [GetType]() As Integer
            Return docType
        End Function

        Public Function GetTitle() As String
            Return title
        End Function

        Public Function GetPathName() As String
            Return PathName
        End Function

        Friend Function NextName(prefix As String) As String
            Dim n As Integer
            counters.TryGetValue(prefix, n)
            counters(prefix) = n + 1
            Return prefix & (n + 1)
        End Function

        ''' <summary>Keeps NextName from giving a loaded name again.</summary>
        Friend Sub NoteName(name As String)
            Dim digits = name.Length
            Do While digits > 0 AndAlso Char.IsDigit(name(digits - 1))
                digits -= 1
            Loop
            If digits = name.Length Then Return
            Dim prefix = name.Substring(0, digits), n = CInt(name.Substring(digits)), known As Integer
            counters.TryGetValue(prefix, known)
            counters(prefix) = Math.Max(known, n)
        End Sub

        ''' <summary>Saves the document in the stand-in's own file format under that name.</summary>
        Public Function SaveAs3(NewName As String, SaveAsVersion As Integer, Options As Integer) As Integer
            DocumentFile.Save(Me, NewName)
            PathName = NewName
            Return 0
        End Function

        Friend Sub AddFeature(feature As Feature)
            feature.Doc = Me
            Features.Add(feature)
        End Sub

        ''' <summary>Every feature of the tree, sub-features included, in tree order.</summary>
        Public Function AllFeatures() As List(Of Feature)
            Dim result As New List(Of Feature)
            For Each f In Features
                result.Add(f)
                result.AddRange(f.SubFeatures)
            Next
            Return result
        End Function

        Public Function FirstFeature() As Object
            Return If(Features.Count > 0, Features(0), Nothing)
        End Function

        Public Function GetFeatureCount() As Integer
            Return Features.Count
        End Function

        ''' <summary>One body once a solid feature exists and is not suppressed, else Nothing.</summary>
        Public Function GetBodies2(BodyType As Integer, BVisibleOnly As Boolean) As Object
            ' BodyType and BVisibleOnly are ignored. Any unsuppressed top-level feature that makes
            ' a solid yields one empty body, while SolidWorks returns the actual bodies of the
            ' requested type.
            For Each f In Features
                If f.MakesSolid And Not f.Suppressed Then Return New Object() {New Body2}
            Next
            Return Nothing
        End Function

        Public Sub ClearSelection2(All As Boolean)
            ' All is ignored, so every selection is cleared.
            SelectionManager.Clear()
        End Sub

        Public Function SelectByID(Name As String, Type As String, X As Double, Y As Double, Z As Double) As Boolean
            Return Extension.SelectByID2(Name, Type, X, Y, Z, False, 0, Nothing, 0)
        End Function

        Public Sub SetAddToDB(AddToDB As Boolean)
            SketchManager.AddToDB = AddToDB
        End Sub

        Public Sub InsertSketch2(UpdateEditRebuild As Boolean)
            SketchManager.InsertSketch(UpdateEditRebuild)
        End Sub

        Public Function CreateLine2(X1 As Double, Y1 As Double, Z1 As Double, X2 As Double, Y2 As Double, Z2 As Double) As SketchLine
            Return SketchManager.CreateLine(X1, Y1, Z1, X2, Y2, Z2)
        End Function

        Public Function CreateSpline(PointData As Object) As SketchSpline
            Return SketchManager.CreateSpline2(PointData, False)
        End Function

        Public Function GetActiveSketch2() As Object
            Return SketchManager.ActiveSketch
        End Function

        ''' <summary>Opens the selected sketch for editing.</summary>
        Public Sub EditSketch()
            Dim sketch = TryCast(SelectionManager.GetSelectedObject6(1, -1), Sketch)
            If sketch IsNot Nothing Then SketchManager.Edit(sketch)
        End Sub

        ''' <summary>Adds the named relation (sgFIXED, sgVERTICAL2D, ...) to the selected sketch entities.</summary>
        Public Sub SketchAddConstraints(IdStr As String)
            Dim sketch As Sketch = SketchManager.ActiveSketch
            If sketch Is Nothing Then Return
            Dim names As New List(Of String)
            ' Only records the relation as text on the sketch. Nothing moves, unlike SolidWorks,
            ' which solves the sketch with the new relation.
            For Each item In SelectionManager.Items
                names.Add(SketchEntityName(item.Obj))
            Next
            sketch.Relations.Add(IdStr & "(" & String.Join(",", names) & ")")
        End Sub

        Private Shared Function SketchEntityName(entity As Object) As String
            Dim segment = TryCast(entity, SketchSegment)
            If segment IsNot Nothing Then Return "Line" & segment.Id
            Return "Point"
        End Function

        Public Function FeatureRevolveCut(Angle As Double, ReverseDir As Boolean, Angle2 As Double, RevType As Integer) As Feature
            Return FeatureManager.FeatureRevolveCut(Angle, ReverseDir, Angle2, RevType, 0, False, True)
        End Function

        ''' <summary>A horizontal dimension between the two selected points (or a point and a line).</summary>
        Public Function AddHorizontalDimension2(X As Double, Y As Double, Z As Double) As Object
            ' X, Y and Z are ignored, while SolidWorks places the dimension text there. Here the
            ' code only measures between the first two selections.
            Return AddDimension(0)
        End Function

        Public Function AddVerticalDimension2(X As Double, Y As Double, Z As Double) As Object
            Return AddDimension(1)
        End Function

        Private Function AddDimension(axis As Integer) As DisplayDimension
            Dim sketch As Sketch = SketchManager.ActiveSketch
            If sketch Is Nothing Or SelectionManager.Items.Count < 2 Then Return Nothing
            Dim a = SelectionManager.Items(0).Obj, b = SelectionManager.Items(1).Obj
            Dim value = Math.Abs(Coordinate(a, axis) - Coordinate(b, axis))
            Dim dimension As New Dimension("D" & (sketch.DimensionCount + 1), sketch.Name, value)
            sketch.DimensionCount += 1
            Dimensions.Add(dimension)
            Dim display As New DisplayDimension(Me, dimension)
            SelectionManager.Clear()
            SelectionManager.Add(display, False, 0, Nothing)
            Return display
        End Function

        Private Shared Function Coordinate(entity As Object, axis As Integer) As Double
            Dim point = TryCast(entity, SketchPoint)
            If point Is Nothing Then point = DirectCast(entity, SketchSegment).GetStartPoint2()
            Return If(axis = 0, point.X, point.Y)
        End Function

        ''' <summary>A named dimension, "name@sketch" or the name alone.</summary>
        Public Function Parameter(Name As String) As Object
            For Each d In Dimensions
                If String.Equals(d.GetNameForSelection(), Name, StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(d.Name, Name, StringComparison.OrdinalIgnoreCase) Then Return d
            Next
            Return Nothing
        End Function

        ''' <summary>A reference axis where the two selected planes meet.</summary>
        Public Function InsertAxis2(AutoSize As Boolean) As Boolean
            ' AutoSize is ignored, and only two selected planes make an axis. SolidWorks also
            ' builds axes from other selections, such as edges, points or cylindrical faces.
            Dim planes As New List(Of RefPlane)
            For Each item In SelectionManager.Items
                If TypeOf item.Obj Is RefPlane Then planes.Add(item.Obj)
            Next
            If planes.Count < 2 Then Return False
            Dim direction = Vector.Cross(planes(0).Normal, planes(1).Normal)
            If Vector.Length(direction) < 0.000000001 Then Return False
            AddFeature(New RefAxis(NextName("Axis"), New Double() {0, 0, 0}, Vector.Unit(direction)))
            SelectionManager.Clear()
            Return True
        End Function

        ''' <summary>A reference plane through the three selected points.</summary>
        Public Function CreatePlaneThru3Points3(ThruLines As Boolean) As Object
            ' ThruLines is ignored, and only selected sketch points count.
            Dim points As New List(Of Double())
            For Each item In SelectionManager.Items
                Dim p = TryCast(item.Obj, SketchPoint)
                If p IsNot Nothing Then points.Add(New Double() {p.X, p.Y, p.Z})
            Next
            If points.Count < 3 Then Return Nothing
            Dim normal = Vector.Cross(Vector.Minus(points(1), points(0)), Vector.Minus(points(2), points(0)))
            If Vector.Length(normal) < 0.000000000001 Then Return Nothing
            Dim plane As New RefPlane(NextName("Plane"), points(0), Vector.Unit(normal))
            AddFeature(plane)
            SelectionManager.Clear()
            Return plane
        End Function

        ''' <summary>Hides the selected reference geometry.</summary>
        Public Sub BlankRefGeom()
            For Each item In SelectionManager.Items
                Dim f = TryCast(item.Obj, Feature)
                If f IsNot Nothing Then f.Visible = False
            Next
        End Sub

        Public Sub BlankSketch()
            BlankRefGeom()
        End Sub

        Public Function EditSuppress2() As Boolean
            Dim done = False
            For Each item In SelectionManager.Items
                Dim f = TryCast(item.Obj, Feature)
                If f IsNot Nothing Then
                    f.Suppressed = True
                    done = True
                End If
            Next
            Return done
        End Function

        ''' <summary>
        ''' Does nothing here, while SolidWorks activates the selected feature.
        ''' </summary>
        Public Sub ActivateSelectedFeature()
        End Sub

        Public Sub ShowNamedView2(VName As String, ViewId As Integer)
            ' ViewId is ignored, and only *Front, *Right and *Top are told apart,
            ' case-sensitively. Any other name gives one fixed orientation, where SolidWorks would
            ' show that named view or fail.
            ActiveView.Show(VName)
        End Sub

        ''' <summary>
        ''' Does nothing, unlike SolidWorks, which zooms the view to fit the model.
        ''' </summary>
        Public Sub ViewZoomtofit2()
        End Sub

        ''' <summary>
        ''' Every argument is ignored, and no grid setting is kept.
        ''' </summary>
        Public Sub GridOptions(DispGrid As Boolean, GridSpacing As Double, Snap As Boolean, DotStyle As Boolean, NMajor As Short, NMinor As Short, DisplayOnlyInActiveSketch As Boolean, AutoScale As Boolean, SnapPointsPerLine As Double, SnapToAngle As Boolean)
        End Sub

        Public Function ForceRebuild3(TopOnly As Boolean) As Boolean
            ' Always True, and nothing is rebuilt.
            Return True
        End Function

        Public Function GetConfigurationNames() As Object
            ' Always the single name Default, whatever configurations SolidWorks would list.
            Return New String() {"Default"}
        End Function

        Public Function GetUserPreferenceToggle(UserPreferenceValue As Integer) As Boolean
            Dim value As Boolean
            ' A preference never set reads as False here, not as the SolidWorks default for it.
            toggles.TryGetValue(UserPreferenceValue, value)
            Return value
        End Function

        Public Function SetUserPreferenceToggle(UserPreferenceValue As Integer, OnFlag As Boolean) As Boolean
            toggles(UserPreferenceValue) = OnFlag
            Return True
        End Function

        Public Property CustomInfo2(Configuration As String, FieldName As String) As String
            Get
                Dim value As String = ""
                CustomProperties.TryGetValue(FieldName, value)
                Return value
            End Get
            Set(value As String)
                CustomProperties(FieldName) = value
            End Set
        End Property

        ''' <summary>Called for each new selection; a drawing tells its listeners.</summary>
        Friend Overridable Sub OnNewSelection()
        End Sub

        ''' <summary>Finds a selectable object of the document by name and SolidWorks type string.</summary>
        Friend Overridable Function FindByID(name As String, type As String) As Object
            Select Case type.ToUpperInvariant()
                Case "EXTSKETCHPOINT"
                    Return Origin
                Case "ATTRIBUTE"
                    Return Attributes.Find(Function(a) String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase))
            End Select
            For Each f In AllFeatures()
                If String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso f.IsOfIDType(type) Then Return f
            Next
            Return Nothing
        End Function
    End Class

    Public Class PartDoc
        Inherits ModelDoc2

        ''' <summary>A new part holds the default tree of a part template: three planes and the origin.</summary>
        Public Sub New(app As SldWorks, title As String)
            MyBase.New(app, title, swDocumentTypes_e.swDocPART)
            AddFeature(New Feature("Annotations", "DetailCabinet"))
            AddFeature(New Feature("Material", "MaterialFolder"))
            AddFeature(New RefPlane("Front Plane", New Double() {0, 0, 0}, New Double() {0, 0, 1}))
            AddFeature(New RefPlane("Top Plane", New Double() {0, 0, 0}, New Double() {0, 1, 0}))
            AddFeature(New RefPlane("Right Plane", New Double() {0, 0, 0}, New Double() {1, 0, 0}))
            AddFeature(New Feature("Origin", "OriginProfileFeature"))
        End Sub
    End Class

    ''' <summary>A solid body; the stand-in has no geometry for it.</summary>
    Public Class Body2
    End Class

    Public Class ModelDocExtension
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(doc As ModelDoc2)
            Me.doc = doc
        End Sub

        Public Function SelectByID2(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Object, SelectOption As Integer) As Boolean
            ' Only matches by name and type, so an empty name with X, Y, Z does not select by
            ' location as in SolidWorks. SelectOption and Callout are ignored.
            Dim found = doc.FindByID(Name, Type)
            If found Is Nothing Then Return False
            doc.SelectionManager.Add(found, Append, Mark, New Double() {X, Y, Z})
            Return True
        End Function

        Public Function SelectByID(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Object) As Boolean
            Return SelectByID2(Name, Type, X, Y, Z, Append, Mark, Callout, 0)
        End Function
    End Class

    ''' <summary>Selection marks and data passed to Select4.</summary>
    Public Class SelectData
        Public Property Mark As Integer
    End Class

    Public Class Callout
    End Class

    Public Class SelectionMgr
        Friend Class Item
            Public Obj As Object
            Public Mark As Integer
            Public Point As Double()
        End Class

        Private ReadOnly doc As ModelDoc2
        Friend ReadOnly Items As New List(Of Item)

        Friend Sub New(doc As ModelDoc2)
            Me.doc = doc
        End Sub

        Friend Sub Clear()
            Items.Clear()
        End Sub

        Friend Sub Add(obj As Object, append As Boolean, mark As Integer, point As Double())
            If Not append Then Items.Clear()
            If Items.Exists(Function(i) i.Obj Is obj) Then Return
            Items.Add(New Item With {.Obj = obj, .Mark = mark, .Point = If(point, New Double() {0, 0, 0})})
            doc.OnNewSelection()
        End Sub

        Private Function Pick(index As Integer, mark As Integer) As Item
            Dim matching = Items.FindAll(Function(i) mark = -1 OrElse i.Mark = mark)
            If index < 1 Or index > matching.Count Then Return Nothing
            Return matching(index - 1)
        End Function

        Public Function CreateSelectData() As SelectData
            Return New SelectData
        End Function

        Public Function GetSelectedObjectCount() As Integer
            Return Items.Count
        End Function

        Public Function GetSelectedObjectCount2(Mark As Integer) As Integer
            Return Items.FindAll(Function(i) Mark = -1 OrElse i.Mark = Mark).Count
        End Function

        Public Function GetSelectedObject6(Index As Integer, Mark As Integer) As Object
            Dim item = Pick(Index, Mark)
            Return If(item Is Nothing, Nothing, item.Obj)
        End Function

        Public Function GetSelectedObject2(Index As Integer) As Object
            Return GetSelectedObject6(Index, -1)
        End Function

        Public Function GetSelectedObject3(Index As Integer) As Object
            Return GetSelectedObject6(Index, -1)
        End Function

        Public Function GetSelectedObject5(Index As Integer) As Object
            Return GetSelectedObject6(Index, -1)
        End Function

        Public Function GetSelectedObjectType3(Index As Integer, Mark As Integer) As Integer
            Dim item = Pick(Index, Mark)
            If item Is Nothing Then Return swSelectType_e.swSelNOTHING
            ' Anything that is not an Entity reports swSelNOTHING here, while SolidWorks reports
            ' its actual selection type.
            Dim entity = TryCast(item.Obj, Entity)
            Return If(entity Is Nothing, swSelectType_e.swSelNOTHING, entity.SelectionType)
        End Function

        Public Function GetSelectedObjectType(Index As Integer) As Integer
            Return GetSelectedObjectType3(Index, -1)
        End Function

        Public Function GetSelectedObjectType2(Index As Integer) As Integer
            Return GetSelectedObjectType3(Index, -1)
        End Function

        ''' <summary>The model point where the selection was made.</summary>
        Public Function GetSelectionPoint2(Index As Integer, Mark As Integer) As Object
            Dim item = Pick(Index, Mark)
            ' Gives back the X, Y, Z passed when selecting, or 0, 0, 0 where none was passed, not
            ' a point on the picked geometry.
            Return If(item Is Nothing, Nothing, item.Point)
        End Function
    End Class

    ''' <summary>The view of a document: its orientation by named view and its up axis.</summary>
    Public Class ModelView
        Private orientation As Double(,) = Vector.NamedView("*Front")

        Public Property UpAxisFlyout As Integer = swUpAxisFlyout_e.swUpAxisFlyout_Y

        Friend Sub Show(name As String)
            orientation = Vector.NamedView(name)
        End Sub

        ''' <summary>The transform from model to view coordinates.</summary>
        Public ReadOnly Property Orientation3 As MathTransform
            Get
                Return New MathTransform(Vector.Transpose(orientation))
            End Get
        End Property
    End Class

    Public Class MathUtility
        Public Function CreateVector(ArrayDataIn As Object) As MathVector
            Return New MathVector(DirectCast(ArrayDataIn, Double()).Clone())
        End Function
    End Class

    Public Class MathVector
        Public ReadOnly Property ArrayData As Object

        Friend Sub New(data As Double())
            ArrayData = data
        End Sub

        Public Function MultiplyTransform(Transform As MathTransform) As MathVector
            Return New MathVector(Vector.Multiply(Transform.Matrix, DirectCast(ArrayData, Double())))
        End Function
    End Class

    ''' <summary>A rotation, as a 3 x 3 matrix.</summary>
    Public Class MathTransform
        ''' <summary>
        ''' Holds only a 3 x 3 rotation, while SolidWorks transforms also carry translation and
        ''' scale.
        ''' </summary>
        Friend ReadOnly Matrix As Double(,)

        Friend Sub New(matrix As Double(,))
            Me.Matrix = matrix
        End Sub

        Public ReadOnly Property IInverse As MathTransform
            Get
                Return New MathTransform(Vector.Transpose(Matrix))
            End Get
        End Property
    End Class

    ''' <summary>Small vector and rotation helpers for the stand-in.</summary>
    Friend Module Vector
        Function Minus(a As Double(), b As Double()) As Double()
            Return New Double() {a(0) - b(0), a(1) - b(1), a(2) - b(2)}
        End Function

        Function Cross(a As Double(), b As Double()) As Double()
            Return New Double() {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
        End Function

        Function Length(a As Double()) As Double
            Return Math.Sqrt(a(0) * a(0) + a(1) * a(1) + a(2) * a(2))
        End Function

        Function Unit(a As Double()) As Double()
            Dim l = Length(a)
            Return New Double() {a(0) / l, a(1) / l, a(2) / l}
        End Function

        Function Multiply(m As Double(,), v As Double()) As Double()
            Dim r(2) As Double
            For i = 0 To 2
                r(i) = m(i, 0) * v(0) + m(i, 1) * v(1) + m(i, 2) * v(2)
            Next
            Return r
        End Function

        Function Transpose(m As Double(,)) As Double(,)
            Dim t(2, 2) As Double
            For i = 0 To 2
                For j = 0 To 2
                    t(i, j) = m(j, i)
                Next
            Next
            Return t
        End Function

        ''' <summary>The model directions of the view's x, y and z axes as columns.</summary>
        Function NamedView(name As String) As Double(,)
            Select Case name
                Case "*Front"
                    Return New Double(,) {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}
                Case "*Right"
                    Return New Double(,) {{0, 0, 1}, {0, 1, 0}, {-1, 0, 0}}
                Case "*Top"
                    Return New Double(,) {{1, 0, 0}, {0, 0, 1}, {0, -1, 0}}
                Case Else
                    Dim s = Math.Sqrt(0.5), c = Math.Sqrt(1 / 3.0), d = Math.Sqrt(1 / 6.0)
                    Return New Double(,) {{s, -d, c}, {0, 2 * d, c}, {-s, -d, c}}
            End Select
        End Function
    End Module

End Namespace
