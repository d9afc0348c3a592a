' Stand-in for the SolidWorks feature tree: entities, features, reference geometry, attributes,
' dimensions and the FeatureManager that makes features from sketches and selections. Features keep
' their type, name, sub-features (the sketches they consumed) and their definition data.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    ''' <summary>Anything the user can select; it can carry attributes.</summary>
    Public Class Entity
        Friend Doc As ModelDoc2
        Friend ReadOnly OwnAttributes As New List(Of Attribute)

        Friend Overridable ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelNOTHING
            End Get
        End Property

        Public Function Select4(Append As Boolean, Data As Object) As Boolean
            Dim selData = TryCast(Data, SelectData)
            Doc.SelectionManager.Add(Me, Append, If(selData Is Nothing, 0, selData.Mark), Nothing)
            Return True
        End Function

        Public Function Select2(Append As Boolean, Mark As Integer) As Boolean
            Doc.SelectionManager.Add(Me, Append, Mark, Nothing)
            Return True
        End Function

        ''' <summary>The WhichOne-th attribute of the definition's name on this entity, or Nothing.</summary>
        Public Function FindAttribute(AttributeDef As Object, WhichOne As Integer) As Object
            Dim matching = OwnAttributes.FindAll(Function(a) a.DefinitionName = DirectCast(AttributeDef, AttributeDef).Name)
            Return If(WhichOne >= 0 And WhichOne < matching.Count, matching(WhichOne), Nothing)
        End Function
    End Class

    Public Class Feature
        Inherits Entity
        Public Property Name As String
        Private ReadOnly typeName As String
        Public ReadOnly SubFeatures As New List(Of Feature)
        Friend Parent As Feature
        Public Property Suppressed As Boolean
        Public Property Visible As Boolean = True
        Friend MakesSolid As Boolean
        Friend Definition As Object
        Private materialValues As Double() = {0.8, 0.8, 0.8, 1, 1, 0.5, 0.3, 0, 0}

        Public Sub New(name As String, typeName As String)
            Me.Name = name
            Me.typeName = typeName
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelFEATURES
            End Get
        End Property

        ''' <summary>Whether SelectByID2 finds this feature under the given type string.</summary>
        Friend Overridable Function IsOfIDType(type As String) As Boolean
            Return type.Equals("BODYFEATURE", StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function GetTypeName() As String
            Return typeName
        End Function

        Public Function GetTypeName2() As String
            Return typeName
        End Function

        Public Function GetNextFeature() As Object
            Dim list = If(Parent Is Nothing, Doc.Features, Parent.SubFeatures)
            Dim index = list.IndexOf(Me)
            Return If(index >= 0 And index < list.Count - 1, list(index + 1), Nothing)
        End Function

        Public Function GetFirstSubFeature() As Object
            Return If(SubFeatures.Count > 0, SubFeatures(0), Nothing)
        End Function

        Public Function GetNextSubFeature() As Object
            Return If(Parent Is Nothing, Nothing, GetNextFeature())
        End Function

        Public Function GetSpecificFeature() As Object
            Return Me
        End Function

        Public Function GetSpecificFeature2() As Object
            Return Me
        End Function

        ''' <summary>
        ''' Always False here; SolidWorks reports whether the feature lies below the rollback bar.
        ''' </summary>
        Public Function IsRolledBack() As Boolean
            Return False
        End Function

        Public Function GetDefinition() As Object
            Return Definition
        End Function

        Public Function GetMaterialPropertyValues2(Config_opt As Integer, Config_names As Object) As Double()
            Return materialValues.Clone()
        End Function

        Public Function SetMaterialPropertyValues2(Material_property_values As Object, Config_opt As Integer, Config_names As Object) As Boolean
            materialValues = DirectCast(Material_property_values, Double()).Clone()
            Return True
        End Function
    End Class

    Public Class RefPlane
        Inherits Feature
        Public ReadOnly Origin As Double()
        Public ReadOnly Normal As Double()

        Public Sub New(name As String, origin As Double(), normal As Double())
            MyBase.New(name, "RefPlane")
            Me.Origin = origin
            Me.Normal = normal
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelDATUMPLANES
            End Get
        End Property

        Friend Overrides Function IsOfIDType(type As String) As Boolean
            Return type.Equals("PLANE", StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class RefAxis
        Inherits Feature
        Private ReadOnly point As Double()
        Private ReadOnly direction As Double()

        Public Sub New(name As String, point As Double(), direction As Double())
            MyBase.New(name, "RefAxis")
            Me.point = point
            Me.direction = direction
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelDATUMAXES
            End Get
        End Property

        Friend Overrides Function IsOfIDType(type As String) As Boolean
            Return type.Equals("AXIS", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>A point on the axis and a second point one unit along it.</summary>
        Public Function GetRefAxisParams() As Object
            Return New Double() {point(0), point(1), point(2), point(0) + direction(0), point(1) + direction(1), point(2) + direction(2)}
        End Function
    End Class

    ''' <summary>An attribute instance: named, of a definition, owned by an entity, holding parameters.</summary>
    Public Class Attribute
        Inherits Feature
        Friend ReadOnly DefinitionName As String
        Private ReadOnly owner As Entity
        Friend ReadOnly Parameters As New Dictionary(Of String, Parameter)

        Friend Sub New(doc As ModelDoc2, name As String, definition As AttributeDef, owner As Entity)
            MyBase.New(name, "Attribute")
            Me.Doc = doc
            DefinitionName = definition.Name
            Me.owner = owner
            For Each parameterName In definition.ParameterNames
                Parameters(parameterName) = New Parameter
            Next
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelATTRIBUTES
            End Get
        End Property

        Public Function GetParameter(NameIn As String) As Object
            Dim p As Parameter = Nothing
            Parameters.TryGetValue(NameIn, p)
            Return p
        End Function

        Public Function GetEntity() As Object
            Return owner
        End Function

        Public Function Delete(Val As Boolean) As Boolean
            Doc.Attributes.Remove(Me)
            If owner IsNot Nothing Then owner.OwnAttributes.Remove(Me)
            Return True
        End Function
    End Class

    Public Class AttributeDef
        Public ReadOnly Name As String
        Friend ReadOnly ParameterNames As New List(Of String)

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function AddParameter(NameIn As String, Type As Integer, DefaultValue As Double, Options As Integer) As Boolean
            ParameterNames.Add(NameIn)
            Return True
        End Function

        ''' <summary>
        ''' Registers nothing and always succeeds, and CreateInstance5 in this stub works without
        ''' it; in SolidWorks a definition must be registered before instances of it can be created.
        ''' </summary>
        Public Function Register() As Boolean
            Return True
        End Function

        ''' <summary>A new attribute on OwnerObj (or on the document); Nothing when an attribute or a feature has the name.</summary>
        Public Function CreateInstance5(OwnerDoc As Object, OwnerObj As Object, NameIn As String, Options As Integer, ConfigurationOption As Integer) As Object
            Dim doc As ModelDoc2 = OwnerDoc
            If doc.Attributes.Exists(Function(a) String.Equals(a.Name, NameIn, StringComparison.OrdinalIgnoreCase)) Then Return Nothing
            If doc.AllFeatures().Exists(Function(f) String.Equals(f.Name, NameIn, StringComparison.OrdinalIgnoreCase)) Then Return Nothing
            Dim owner = TryCast(OwnerObj, Entity)
            Dim attribute As New Attribute(doc, NameIn, Me, owner)
            doc.Attributes.Add(attribute)
            If owner IsNot Nothing Then owner.OwnAttributes.Add(attribute)
            Return attribute
        End Function
    End Class

    Public Class Parameter
        Private value As String = ""

        Public Function GetStringValue() As String
            Return value
        End Function

        Public Function SetStringValue(StringValue As String) As Boolean
            value = StringValue
            Return True
        End Function
    End Class

    ''' <summary>A sketch dimension: its name and its value in metres.</summary>
    Public Class Dimension
        Public Property Name As String
        Friend ReadOnly SketchName As String
        Public Property SystemValue As Double

        Friend Sub New(name As String, sketchName As String, value As Double)
            Me.Name = name
            Me.SketchName = sketchName
            SystemValue = value
        End Sub

        Public Function GetNameForSelection() As String
            Return Name & "@" & SketchName
        End Function
    End Class

    Public Class DisplayDimension
        Inherits Entity
        Private ReadOnly dimension As Dimension

        Friend Sub New(doc As ModelDoc2, dimension As Dimension)
            Me.Doc = doc
            Me.dimension = dimension
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelDIMENSIONS
            End Get
        End Property

        Public Function GetDimension() As Dimension
            Return dimension
        End Function
    End Class

    Public Class ExtrudeFeatureData2
        Private ReadOnly depth As Double

        Friend Sub New(depth As Double)
            Me.depth = depth
        End Sub

        ''' <summary>
        ''' Forward is ignored, so both directions report the one stored depth; SolidWorks returns
        ''' the depth of the direction asked for.
        ''' </summary>
        Public Function GetDepth(Forward As Boolean) As Double
            Return depth
        End Function
    End Class

    ''' <summary>The revolve's axis: a sketch line of its profile or a reference axis.</summary>
    Public Class RevolveFeatureData2
        Public ReadOnly Property Axis As Object
        Private ReadOnly angle As Double

        Friend Sub New(axis As Object, angle As Double)
            Me.Axis = axis
            Me.angle = angle
        End Sub

        ''' <summary>
        ''' Always True with no rollback, and ReleaseSelectionAccess below does nothing; SolidWorks
        ''' rolls the model back so the definition's selections can be read or changed until access
        ''' is released.
        ''' </summary>
        Public Function AccessSelections(TopDoc As Object, Component As Object) As Boolean
            Return True
        End Function

        Public Sub ReleaseSelectionAccess()
        End Sub

        Public Function GetAxisType() As Integer
            If TypeOf Axis Is RefAxis Then Return swSelectType_e.swSelDATUMAXES
            Return swSelectType_e.swSelSKETCHSEGS
        End Function

        ''' <summary>
        ''' Forward is ignored here too, so both directions give the one stored angle.
        ''' </summary>
        Public Function GetRevolutionAngle(Forward As Boolean) As Double
            Return angle
        End Function
    End Class

    Public Class LinearPatternFeatureData
        Public ReadOnly Property D1TotalInstances As Integer
        Public ReadOnly Property D1Spacing As Double

        Friend Sub New(count As Integer, spacing As Double)
            D1TotalInstances = count
            D1Spacing = spacing
        End Sub
    End Class

    Public Class CircularPatternFeatureData
        Public ReadOnly Property TotalInstances As Integer
        Public ReadOnly Property Spacing As Double

        Friend Sub New(count As Integer, spacing As Double)
            TotalInstances = count
            Me.Spacing = spacing
        End Sub
    End Class

    ''' <summary>Makes features from the open sketch or the selected sketches, features and axes.</summary>
    Public Class FeatureManager
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(doc As ModelDoc2)
            Me.doc = doc
        End Sub

        ''' <summary>The open sketch, closed now, else the selected sketches with the mark (-1: any).</summary>
        Private Function Profiles(mark As Integer) As List(Of Sketch)
            Dim result As New List(Of Sketch)
            Dim open = doc.SketchManager.CloseActive()
            If open IsNot Nothing Then
                result.Add(open)
            Else
                result.AddRange(Selected(Of Sketch)(mark))
            End If
            Return result
        End Function

        Private Function Selected(Of T As Class)(mark As Integer) As List(Of T)
            Dim result As New List(Of T)
            For Each item In doc.SelectionManager.Items
                If TypeOf item.Obj Is T And (mark = -1 Or item.Mark = mark) Then result.Add(item.Obj)
            Next
            Return result
        End Function

        ''' <summary>Adds the feature with its sketches as sub-features and leaves it selected.</summary>
        Private Function Add(prefix As String, typeName As String, solid As Boolean, sketches As List(Of Sketch), definition As Object) As Feature
            Dim feature As New Feature(doc.NextName(prefix), typeName) With {.MakesSolid = solid, .Definition = definition}
            For Each sketch In sketches
                If sketch.Parent Is Nothing Then
                    doc.Features.Remove(sketch)
                    sketch.Parent = feature
                    feature.SubFeatures.Add(sketch)
                End If
            Next
            doc.AddFeature(feature)
            doc.SelectionManager.Clear()
            doc.SelectionManager.Add(feature, False, 0, Nothing)
            Return feature
        End Function

        ' Argument order: Sd, Flip, Dir, T1, T2, D1, D2, ... (D1 is the depth)
        Public Function FeatureExtrusion2(ParamArray args As Object()) As Feature
            Dim sketches = Profiles(-1)
            If sketches.Count = 0 Then Return Nothing
            Return Add("Boss-Extrude", "Extrusion", True, sketches, New ExtrudeFeatureData2(CDbl(args(5))))
        End Function

        Public Function FeatureCut3(ParamArray args As Object()) As Feature
            Return Cut(args)
        End Function

        Public Function FeatureCut4(ParamArray args As Object()) As Feature
            Return Cut(args)
        End Function

        Private Function Cut(args As Object()) As Feature
            Dim sketches = Profiles(-1)
            If sketches.Count = 0 Or Not HasBody() Then Return Nothing
            Return Add("Cut-Extrude", "Cut", False, sketches, New ExtrudeFeatureData2(CDbl(args(5))))
        End Function

        Private Function HasBody() As Boolean
            Return doc.GetBodies2(swBodyType_e.swAllBodies, True) IsNot Nothing
        End Function

        ''' <summary>Profile sketch with mark 1, path sketch with mark 2.</summary>
        Public Function InsertCutSwept3(ParamArray args As Object()) As Feature
            Return SweptCut()
        End Function

        Public Function InsertCutSwept5(ParamArray args As Object()) As Feature
            Return SweptCut()
        End Function

        Private Function SweptCut() As Feature
            Dim profile = Selected(Of Sketch)(1), path = Selected(Of Sketch)(2)
            If profile.Count = 0 Or path.Count = 0 Or Not HasBody() Then Return Nothing
            profile.AddRange(path)
            Return Add("Cut-Sweep", "SweepCut", False, profile, Nothing)
        End Function

        ''' <summary>Profiles with mark 1, guide curves with mark 2.</summary>
        Public Function InsertCutBlend(ParamArray args As Object()) As Feature
            Dim sketches = Selected(Of Sketch)(1)
            If sketches.Count < 2 Or Not HasBody() Then Return Nothing
            sketches.AddRange(Selected(Of Sketch)(2))
            Return Add("Cut-Loft", "BlendCut", False, sketches, Nothing)
        End Function

        Public Function FeatureRevolve(Angle As Double, ReverseDir As Boolean, Angle2 As Double, RevType As Integer, Options As Integer, Merge As Boolean, UseFeatScope As Boolean, UseAutoSelect As Boolean) As Feature
            Return Revolve("Revolve", "Revolution", True, Angle)
        End Function

        ' Argument order: SingleDir, IsSolid, IsThin, IsCut, ReverseDir, BothDirectionUpToSameEntity,
        ' Dir1Type, Dir2Type, Dir1Angle, ...
        Public Function FeatureRevolve2(ParamArray args As Object()) As Feature
            If CBool(args(3)) Then Return Revolve("Cut-Revolve", "RevCut", False, CDbl(args(8)))
            If CBool(args(1)) Then Return Revolve("Revolve", "Revolution", True, CDbl(args(8)))
            Return Revolve("Surface-Revolve", "RevolvedSurface", False, CDbl(args(8)))
        End Function

        Public Function FeatureRevolveCut(Angle As Double, ReverseDir As Boolean, Angle2 As Double, RevType As Integer, Options As Integer, UseFeatScope As Boolean, UseAutoSelect As Boolean) As Feature
            If Not HasBody() Then Return Nothing
            Return Revolve("Cut-Revolve", "RevCut", False, Angle)
        End Function

        ''' <summary>The axis is the profile's first construction line, else a selected reference axis.</summary>
        Private Function Revolve(prefix As String, typeName As String, solid As Boolean, angle As Double) As Feature
            Dim axes = Selected(Of RefAxis)(-1)
            Dim sketches = Profiles(-1)
            If sketches.Count = 0 Then Return Nothing
            Dim axis As Object = sketches(0).Segments.Find(Function(s) s.ConstructionGeometry AndAlso TypeOf s Is SketchLine)
            If axis Is Nothing And axes.Count > 0 Then axis = axes(0)
            If axis Is Nothing Then Return Nothing
            Return Add(prefix, typeName, solid, sketches, New RevolveFeatureData2(axis, angle))
        End Function

        ''' <summary>An offset plane: the selected plane moved along its normal by the distance.</summary>
        Public Function InsertRefPlane(FirstConstraint As Integer, FirstConstraintAngleOrDistance As Double, SecondConstraint As Integer, SecondConstraintAngleOrDistance As Double, ThirdConstraint As Integer, ThirdConstraintAngleOrDistance As Double) As Object
            ' Only the first constraint is used, always as a distance along the base plane's
            ' normal, and FirstConstraint itself is ignored; SolidWorks reads each constraint by
            ' its type (such as angle or coincident) and can combine up to three references.
            Dim planes = Selected(Of RefPlane)(-1)
            If planes.Count = 0 Then Return Nothing
            Dim basePlane = planes(0), d = FirstConstraintAngleOrDistance
            Dim origin = New Double() {basePlane.Origin(0) + d * basePlane.Normal(0), basePlane.Origin(1) + d * basePlane.Normal(1), basePlane.Origin(2) + d * basePlane.Normal(2)}
            Dim plane As New RefPlane(doc.NextName("Plane"), origin, basePlane.Normal)
            doc.AddFeature(plane)
            doc.SelectionManager.Clear()
            Return plane
        End Function

        ''' <summary>Seed features with mark 4, the direction axis with mark 1.</summary>
        Public Function FeatureLinearPattern2(Num1 As Integer, Spacing1 As Double, Num2 As Integer, Spacing2 As Double, FlipDir1 As Boolean, FlipDir2 As Boolean, DName1 As String, DName2 As String, GeometryPattern As Boolean) As Feature
            ' Num2, Spacing2, the flip flags and the direction names are ignored, and only the
            ' first direction's count and spacing are recorded; SolidWorks can also pattern along
            ' a second direction.
            If Selected(Of Feature)(4).Count = 0 Or Selected(Of RefAxis)(1).Count = 0 Then Return Nothing
            Return Add("LPattern", "LPattern", False, New List(Of Sketch), New LinearPatternFeatureData(Num1, Spacing1))
        End Function

        Public Function FeatureCircularPattern2(Number As Integer, Spacing As Double, FlipDirection As Boolean, DName As String, GeometryPattern As Boolean) As Feature
            If Selected(Of Feature)(4).Count = 0 Or Selected(Of RefAxis)(1).Count = 0 Then Return Nothing
            Return Add("CirPattern", "CirPattern", False, New List(Of Sketch), New CircularPatternFeatureData(Number, Spacing))
        End Function
    End Class

End Namespace
