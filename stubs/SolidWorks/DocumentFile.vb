' The SolidWorks stand-in's own plain file format: a document as XML with its feature tree (sketches
' with their segments, reference geometry, feature definitions), attributes, dimensions, custom
' properties and, for drawings, views, notes and tables. SaveAs3 writes it, OpenDoc3 reads it.
Imports System.Globalization
Imports System.Xml
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Friend Module DocumentFile
        Private Function Text(values As IEnumerable(Of Double)) As String
            Return String.Join(" ", values.Select(Function(v) v.ToString("R", CultureInfo.InvariantCulture)))
        End Function

        Private Function Numbers(value As String) As Double()
            Return value.Split(" "c).Select(Function(v) Double.Parse(v, CultureInfo.InvariantCulture)).ToArray()
        End Function

        Private Function Add(parent As XmlNode, name As String, ParamArray attributes As Object()) As XmlElement
            Dim element = If(TypeOf parent Is XmlDocument, DirectCast(parent, XmlDocument), parent.OwnerDocument).CreateElement(name)
            For i = 0 To attributes.Length - 1 Step 2
                element.SetAttribute(CStr(attributes(i)), Convert.ToString(attributes(i + 1), CultureInfo.InvariantCulture))
            Next
            parent.AppendChild(element)
            Return element
        End Function

        Sub Save(doc As ModelDoc2, fileName As String)
            Dim xml As New XmlDocument
            Dim root = Add(xml, "Document", "type", doc.GetType(), "title", doc.GetTitle())
            For Each f In doc.Features
                SaveFeature(root, f)
            Next
            For Each a In doc.Attributes
                Dim owner = TryCast(a.GetEntity(), Feature)
                ' SolidWorks keeps an attribute on any entity; here only a feature owner's name is
                ' written, and any other owner is stored as an empty name.
                Dim element = Add(root, "Attribute", "name", a.Name, "definition", a.DefinitionName, "owner", If(owner Is Nothing, "", owner.Name))
                For Each p In a.Parameters
                    Add(element, "Parameter", "name", p.Key, "value", p.Value.GetStringValue())
                Next
            Next
            For Each d In doc.Dimensions
                Add(root, "Dimension", "name", d.Name, "sketch", d.SketchName, "value", d.SystemValue)
            Next
            For Each p In doc.CustomProperties
                Add(root, "Property", "name", p.Key, "value", p.Value)
            Next
            Dim drawing = TryCast(doc, DrawingDoc)
            If drawing IsNot Nothing Then
                For Each v In drawing.Views
                    Add(root, "View", "name", v.Name, "model", v.GetReferencedModelName(), "x", v.Position(0), "y", v.Position(1))
                Next
                For Each n In drawing.Notes
                    Add(root, "Note", "name", n.GetName(), "text", n.GetText())
                Next
                For Each t In drawing.Tables
                    ' Only position, column count and cell text are written; column widths and
                    ' hidden columns, which a SolidWorks file keeps, are not written here, so they
                    ' do not come back on reopening.
                    Dim element = Add(root, "Table", "x", t.Position(0), "y", t.Position(1), "columns", t.ColumnCount)
                    For r = 0 To t.RowCount - 1
                        Dim row = Add(element, "Row")
                        For c = 0 To t.ColumnCount - 1
                            Add(row, "Cell", "text", t.Text(r, c))
                        Next
                    Next
                Next
            End If
            ' SolidWorks picks the saved format from the file's extension; here every file name
            ' gets this XML format.
            xml.Save(fileName)
        End Sub

        Private Sub SaveFeature(parent As XmlNode, f As Feature)
            Dim element = Add(parent, "Feature", "name", f.Name, "type", f.GetTypeName(), "suppressed", f.Suppressed, "visible", f.Visible, "solid", f.MakesSolid)
            Dim plane = TryCast(f, RefPlane)
            If plane IsNot Nothing Then
                element.SetAttribute("origin", Text(plane.Origin))
                element.SetAttribute("normal", Text(plane.Normal))
            End If
            Dim axis = TryCast(f, RefAxis)
            If axis IsNot Nothing Then element.SetAttribute("params", Text(DirectCast(axis.GetRefAxisParams(), Double())))
            Dim sketch = TryCast(f, Sketch)
            If sketch IsNot Nothing Then
                element.SetAttribute("is3D", sketch.Is3D.ToString())
                element.SetAttribute("plane", If(sketch.Plane Is Nothing, "", sketch.Plane.Name))
                element.SetAttribute("number", sketch.Number.ToString())
                For Each s In sketch.Segments
                    Add(element, "Segment", "kind", s.GetType(), "construction", s.ConstructionGeometry, "points", Text(s.Coordinates()))
                Next
                For Each r In sketch.Relations
                    Add(element, "Relation", "text", r)
                Next
            End If
            For Each s In f.SubFeatures
                SaveFeature(element, s)
            Next
            ' Only extrude, revolve, linear pattern and circular pattern definitions are written,
            ' each with just the values shown, whereas a SolidWorks file keeps every feature's
            ' full definition.
            Select Case True
                Case TypeOf f.Definition Is ExtrudeFeatureData2
                    Add(element, "Extrude", "depth", DirectCast(f.Definition, ExtrudeFeatureData2).GetDepth(True))
                Case TypeOf f.Definition Is RevolveFeatureData2
                    Dim revolve = DirectCast(f.Definition, RevolveFeatureData2)
                    Dim line = TryCast(revolve.Axis, SketchSegment)
                    Add(element, "Revolve", "angle", revolve.GetRevolutionAngle(True), "axis", If(line Is Nothing, DirectCast(revolve.Axis, Feature).Name, line.Sketch.Name & "/" & line.Id))
                Case TypeOf f.Definition Is LinearPatternFeatureData
                    Dim pattern = DirectCast(f.Definition, LinearPatternFeatureData)
                    Add(element, "LinearPattern", "count", pattern.D1TotalInstances, "spacing", pattern.D1Spacing)
                Case TypeOf f.Definition Is CircularPatternFeatureData
                    Dim pattern = DirectCast(f.Definition, CircularPatternFeatureData)
                    Add(element, "CircularPattern", "count", pattern.TotalInstances, "spacing", pattern.Spacing)
            End Select
        End Sub

        ''' <summary>The document in the file, or Nothing when it cannot be read.</summary>
        Function Load(app As SldWorks, fileName As String) As ModelDoc2
            Dim xml As New XmlDocument
            Try
                xml.Load(fileName)
            Catch ex As Exception
                Return Nothing
            End Try
            Dim root = xml.DocumentElement
            Dim doc As ModelDoc2
            ' Any type value other than the drawing one is read back as a PartDoc, while
            ' SolidWorks reopens a file as the document type it was saved as.
            If root.GetAttribute("type") = CStr(swDocumentTypes_e.swDocDRAWING) Then
                doc = New DrawingDoc(app, root.GetAttribute("title"))
            Else
                doc = New PartDoc(app, root.GetAttribute("title"))
            End If
            doc.PathName = fileName
            doc.Features.Clear()
            For Each element As XmlElement In root.SelectNodes("Feature")
                doc.AddFeature(LoadFeature(doc, element))
            Next
            For Each element As XmlElement In root.SelectNodes("Feature//Revolve")
                Dim feature = FindFeature(doc, DirectCast(element.ParentNode, XmlElement).GetAttribute("name"))
                Dim axis = element.GetAttribute("axis").Split("/"c)
                Dim axisObject As Object = FindFeature(doc, axis(0))
                If axis.Length = 2 Then axisObject = DirectCast(axisObject, Sketch).Segments(CInt(axis(1)) - 1)
                feature.Definition = New RevolveFeatureData2(axisObject, Double.Parse(element.GetAttribute("angle"), CultureInfo.InvariantCulture))
            Next
            For Each element As XmlElement In root.SelectNodes("Attribute")
                Dim definition As New AttributeDef(element.GetAttribute("definition"))
                For Each p As XmlElement In element.SelectNodes("Parameter")
                    ' Every parameter is re-created as a string parameter, filled from the text
                    ' GetStringValue gave on saving, whereas SolidWorks keeps each parameter's own
                    ' type.
                    definition.AddParameter(p.GetAttribute("name"), swParamType_e.swParamTypeString, 0, 0)
                Next
                Dim attribute As Attribute = definition.CreateInstance5(doc, FindFeature(doc, element.GetAttribute("owner")), element.GetAttribute("name"), 0, 0)
                For Each p As XmlElement In element.SelectNodes("Parameter")
                    DirectCast(attribute.GetParameter(p.GetAttribute("name")), Parameter).SetStringValue(p.GetAttribute("value"))
                Next
            Next
            For Each element As XmlElement In root.SelectNodes("Dimension")
                doc.Dimensions.Add(New Dimension(element.GetAttribute("name"), element.GetAttribute("sketch"), Double.Parse(element.GetAttribute("value"), CultureInfo.InvariantCulture)))
            Next
            For Each element As XmlElement In root.SelectNodes("Property")
                doc.CustomProperties(element.GetAttribute("name")) = element.GetAttribute("value")
            Next
            Dim drawing = TryCast(doc, DrawingDoc)
            If drawing IsNot Nothing Then
                For Each element As XmlElement In root.SelectNodes("View")
                    drawing.Views.Add(New View(drawing, element.GetAttribute("name"), element.GetAttribute("model"), Double.Parse(element.GetAttribute("x"), CultureInfo.InvariantCulture), Double.Parse(element.GetAttribute("y"), CultureInfo.InvariantCulture)))
                Next
                For Each element As XmlElement In root.SelectNodes("Note")
                    drawing.InsertNote(element.GetAttribute("text")).SetName(element.GetAttribute("name"))
                Next
                For Each element As XmlElement In root.SelectNodes("Table")
                    Dim rows = element.SelectNodes("Row")
                    Dim table = drawing.InsertTableAnnotation2(False, Double.Parse(element.GetAttribute("x"), CultureInfo.InvariantCulture), Double.Parse(element.GetAttribute("y"), CultureInfo.InvariantCulture), 0, "", rows.Count, CInt(element.GetAttribute("columns")))
                    For r = 0 To rows.Count - 1
                        Dim cells = rows(r).SelectNodes("Cell")
                        For c = 0 To cells.Count - 1
                            table.Text(r, c) = DirectCast(cells(c), XmlElement).GetAttribute("text")
                        Next
                    Next
                Next
            End If
            Return doc
        End Function

        Private Function LoadFeature(doc As ModelDoc2, element As XmlElement) As Feature
            Dim name = element.GetAttribute("name"), type = element.GetAttribute("type")
            Dim feature As Feature
            Select Case type
                Case "RefPlane"
                    feature = New RefPlane(name, Numbers(element.GetAttribute("origin")), Numbers(element.GetAttribute("normal")))
                Case "RefAxis"
                    Dim p = Numbers(element.GetAttribute("params"))
                    feature = New RefAxis(name, {p(0), p(1), p(2)}, {p(3) - p(0), p(4) - p(1), p(5) - p(2)})
                Case "ProfileFeature", "3DProfileFeature"
                    Dim sketch As New Sketch(name, CBool(element.GetAttribute("is3D")), TryCast(FindFeature(doc, element.GetAttribute("plane")), RefPlane), CInt(element.GetAttribute("number")))
                    sketch.Doc = doc
                    For Each s As XmlElement In element.SelectNodes("Segment")
                        Dim points = Numbers(s.GetAttribute("points"))
                        Dim segment As SketchSegment
                        Select Case CInt(s.GetAttribute("kind"))
                            Case swSketchSegments_e.swSketchARC
                                segment = New SketchArc(sketch, points, 1)
                            Case swSketchSegments_e.swSketchSPLINE
                                segment = New SketchSpline(sketch, points)
                            Case Else
                                segment = New SketchLine(sketch, points)
                        End Select
                        segment.ConstructionGeometry = CBool(s.GetAttribute("construction"))
                    Next
                    For Each r As XmlElement In element.SelectNodes("Relation")
                        sketch.Relations.Add(r.GetAttribute("text"))
                    Next
                    feature = sketch
                Case Else
                    feature = New Feature(name, type)
            End Select
            feature.Doc = doc
            doc.NoteName(name)
            feature.Suppressed = CBool(element.GetAttribute("suppressed"))
            feature.Visible = CBool(element.GetAttribute("visible"))
            feature.MakesSolid = CBool(element.GetAttribute("solid"))
            For Each s As XmlElement In element.SelectNodes("Feature")
                Dim subFeature = LoadFeature(doc, s)
                subFeature.Parent = feature
                feature.SubFeatures.Add(subFeature)
            Next
            Dim definition = element.SelectSingleNode("Extrude|LinearPattern|CircularPattern")
            If definition IsNot Nothing Then
                Dim values = DirectCast(definition, XmlElement)
                Select Case definition.Name
                    Case "Extrude"
                        feature.Definition = New ExtrudeFeatureData2(Double.Parse(values.GetAttribute("depth"), CultureInfo.InvariantCulture))
                    Case "LinearPattern"
                        feature.Definition = New LinearPatternFeatureData(CInt(values.GetAttribute("count")), Double.Parse(values.GetAttribute("spacing"), CultureInfo.InvariantCulture))
                    Case Else
                        feature.Definition = New CircularPatternFeatureData(CInt(values.GetAttribute("count")), Double.Parse(values.GetAttribute("spacing"), CultureInfo.InvariantCulture))
                End Select
            End If
            Return feature
        End Function

        Private Function FindFeature(doc As ModelDoc2, name As String) As Feature
            Return doc.AllFeatures().Find(Function(f) f.Name = name)
        End Function
    End Module

End Namespace
