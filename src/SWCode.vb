' Reads the profile of a shaft modelled as a revolve feature in the active SolidWorks part and
' returns it as XML text, or "---" when nothing can be read. ImportShaft takes the selected
' revolve, and optionally a revolve cut, and reads the revolve's axis line. It opens each
' feature's sketch and turns every non-construction line that runs along the axis and is not the
' axis itself into a record of length and two diameters in millimetres. When the axis is tilted,
' sketch points are first rotated about the axis start so that the axis lies horizontal. Bore
' lines from the cut become hollow records, with zero-diameter filler records for solid gaps. All
' records are appended to a template document kept in the user's application-data folder, and the
' COM references are released at the end.
Imports System.IO
Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW
#Region "Import Shaft from SW"
    ''' <summary>
    ''' Returns the template XML with one Segment element per outer contour line, plus one
    ''' HollowSegment element per bore line or gap. The selection must be one Revolution feature, or
    ''' a Revolution and a RevCut in either order. A wrong selection, a non-sketch axis, no shaft
    ''' lines or a missing template each leave the result at "---".
    ''' </summary>
    Public Function ImportShaft() As String

        Dim swModel As ModelDoc2 = Nothing
        Dim Selmgr As SelectionMgr = Nothing
        Dim swFeat As Feature = Nothing
        Dim swFeat_Cut As Feature = Nothing
        Dim swSubFeat As Feature = Nothing
        Dim swRevFeatData As RevolveFeatureData2 = Nothing
        Dim axis As Object = Nothing
        Dim swSketch As Sketch = Nothing
        Dim vSketchSegments As Object() = Nothing
        Dim sketchpoint As SketchPoint = Nothing
        Dim axisParams As Double()

        ' One record object is created per segment and added to a list; this variable only holds
        ' the latest one.
        Dim ShaftSegment As ClShaftSegment = Nothing

        Dim xmlDoc As System.Xml.XmlDocument = Nothing
        Dim element As System.Xml.XmlElement = Nothing
        Dim att As System.Xml.XmlAttribute = Nothing

        ' Each entry is a kept sketch line as a start/end pair, already rotated into the axis
        ' frame; the list is cleared and refilled for the bore.
        Dim myPoints3Dlist As New List(Of Point3D())
        Dim myShaftSegments As New List(Of ClShaftSegment)
        Dim myHollowSegments As New List(Of ClShaftSegment)

        ' Number of selected objects, used to choose between the one-feature and two-feature
        ' cases.
        Dim nr As Integer
        Dim nr_axesType As Integer
        Dim val2 As Integer

        Dim automaticSolve As Boolean

        ' Reused record layout: (0) length in mm, (1) running ID, (2) diameter at the left end in
        ' mm, (3) diameter at the right end in mm.
        Dim segment(3) As Double

        ' Running ID shared by the shaft and hollow records.
        Dim j As Integer

        'Drehachse
        Dim axisX1 As Double
        Dim axisY1 As Double
        Dim axisX2 As Double
        Dim axisY2 As Double

        ' Rotation in radians applied about the axis start so that the axis lies along +X; 0 means
        ' points are used unrotated.
        Dim angle_z As Double

        ' boreEndX holds an X position in metres. It starts at the left end of the
        ' first shaft segment and is later advanced along the bore.
        Dim boreEndX As Double

        'make sure that sw is launched
        If SWApp IsNot Nothing Then
            ' Makes the SolidWorks window visible when a session reference exists.
            SWApp.Visible = True
        End If

        'Get active doc
        swModel = SWApp.ActiveDoc

        'Shaft
        ImportShaft = "---"

        ' pY and pX serve only as swap temporaries for the axis end points; dx holds a rotated X
        ' until it is written back.
        Dim pY, pX, dx As Double
        Dim x1, y1, x2, y2 As Double

        Try
            ' Only part documents are read; any other document type, or no open document, leaves
            ' the result at "---".
            If swModel IsNot Nothing AndAlso swModel.GetType() = swDocumentTypes_e.swDocPART Then

                'Get the selected object
                Selmgr = swModel.SelectionManager
                ' A mark of -1 counts selections regardless of their mark. Counts other than 1 or
                ' 2 leave both features unset, so the result is "---".
                nr = Selmgr.GetSelectedObjectCount2(-1)

                Select Case nr

                    ' A single selection is used only if it is a feature whose type name is
                    ' Revolution; anything else leaves swFeat unset.
                    Case 1 'Etwas angeklickt -> Achse ODER ungeschnitten

                        If Selmgr.GetSelectedObjectType3(1, -1) = swSelectType_e.swSelFEATURES Then
                            swFeat = Selmgr.GetSelectedObject6(1, -1)

                            If String.Compare(swFeat.GetTypeName, "Revolution") <> 0 Then
                                swFeat = Nothing
                            End If

                        End If

                    ' With two features selected, one must be a Revolution and the other may be a
                    ' RevCut, in either order. A partner that is not a RevCut is ignored, and a
                    ' pair without a Revolution produces no shaft records.
                    Case 2 'Etwas angeklickt -> Achse UND Schnitt ODER geschnitten
                        Dim val1 As Integer = Selmgr.GetSelectedObjectType3(1, -1)
                        val2 = Selmgr.GetSelectedObjectType3(2, -1)
                        If val1 = swSelectType_e.swSelFEATURES And val2 = swSelectType_e.swSelFEATURES Then
                            swFeat = Selmgr.GetSelectedObject6(1, -1)

                            If String.Compare(swFeat.GetTypeName, "Revolution") <> 0 Then
                                If String.Compare(swFeat.GetTypeName, "RevCut") = 0 Then
                                    swFeat_Cut = swFeat
                                End If

                                swFeat = Selmgr.GetSelectedObject6(2, -1)

                                If String.Compare(swFeat.GetTypeName, "Revolution") <> 0 Then
                                    swFeat = Nothing
                                End If
                            Else
                                swFeat_Cut = Selmgr.GetSelectedObject6(2, -1)

                                If String.Compare(swFeat_Cut.GetTypeName, "RevCut") <> 0 Then
                                    swFeat_Cut = Nothing
                                End If
                            End If

                        End If
                End Select

                ' Without the revolve, only the bore block below can run, and it yields no output
                ' because the shaft list stays empty.
                If swFeat IsNot Nothing Then

                    'Get the RevolveFeatureData2 interface from the feature
                    swRevFeatData = swFeat.GetDefinition()

                    ' AccessSelections must come before Axis and its type are read. Every branch
                    ' below calls ReleaseSelectionAccess before leaving this block.
                    swRevFeatData.AccessSelections(swModel, Nothing)

                    axis = swRevFeatData.Axis
                    nr_axesType = swRevFeatData.GetAxisType

                    ' Only a sketch-line axis is handled. Datum axes and edges give "---"; they
                    ' release the selection access and go on to the release block below.
                    If nr_axesType = swSelectType_e.swSelDATUMAXES Then
                        ' Exit Try jumps past the outer handler straight to ReleaseObjects, so the
                        ' result stays "---".
                        axisParams = axis.GetSpecificFeature2.GetRefAxisParams()
                        swRevFeatData.ReleaseSelectionAccess()
                        Exit Try

                    ElseIf nr_axesType = swSelectType_e.swSelSKETCHSEGS Then
                        ' A sketch-line axis supplies its two end points in sketch coordinates, in
                        ' metres as SolidWorks reports them.
                        sketchpoint = axis.GetStartPoint2
                        axisX1 = sketchpoint.X
                        axisY1 = sketchpoint.Y

                        sketchpoint = axis.GetEndPoint2
                        axisX2 = sketchpoint.X
                        axisY2 = sketchpoint.Y

                    ElseIf nr_axesType = swSelectType_e.swSelEDGES Then
                        swRevFeatData.ReleaseSelectionAccess()
                        Exit Try
                    End If

                    swRevFeatData.ReleaseSelectionAccess()

                    ' Orders the axis end points so that axisX1 <= axisX2, moving the Y values
                    ' with them; the rotation below pivots on this left end.
                    If axisX1 > axisX2 Then
                        pY = axisX2
                        axisX2 = axisX1
                        axisX1 = pY

                        pX = axisY2
                        axisY2 = axisY1
                        axisY1 = pX

                    End If

                    ' The angle is taken from the axis slope. It is negated when the axis rises
                    ' from left to right, so a counter-clockwise rotation by angle_z lays the axis
                    ' along +X. Example: axis (0,0)-(1,1) gives Asin(1/Sqrt(2)) = PI/4, negated to
                    ' -PI/4, and the end point (1,1) rotates to (1.414, 0). A vertical axis gets
                    ' PI/2, which moves a point d above the axis start to d left of it on the line
                    ' Y = axisY1.
                    If Abs(axisX1 - axisX2) < 0.000001 Then
                        'Drehachse vertikal
                        angle_z = PI / 2

                    ElseIf Abs(axisY1 - axisY2) < 0.000001 Then
                        'Drehachse horizontal
                        angle_z = 0

                    Else
                        'ungleiche delta x und delta y

                        angle_z = Asin(Abs(axisY1 - axisY2) / Sqrt((axisX1 - axisX2) ^ 2 + (axisY1 - axisY2) ^ 2))

                        If axisY1 < axisY2 Then

                            'Wert negativ
                            angle_z = angle_z * -1
                        End If

                    End If
                    ' Selects the sub-features one at a time until one selects as a sketch, then
                    ' opens that sketch for editing so its segments can be read. If no sketch is
                    ' found, swSketch stays Nothing and the outer handler reports the
                    ' read-geometry error.
                    swSubFeat = swFeat.GetFirstSubFeature

                    While Not swSubFeat Is Nothing
                        swModel.ClearSelection2(True)
                        swSubFeat.Select2(True, 1)

                        If Selmgr.GetSelectedObjectType3(1, -1) = swSelectType_e.swSelSKETCHES Then
                            swModel.EditSketch()
                            swSketch = swModel.GetActiveSketch2
                            Exit While
                        End If
                        swSubFeat = swSubFeat.GetNextSubFeature
                    End While

                    ' Automatic solving is switched off while the segments are read, and the saved
                    ' setting is put back afterwards.
                    automaticSolve = swSketch.GetAutomaticSolve
                    swSketch.SetAutomaticSolve(False)

                    vSketchSegments = swSketch.GetSketchSegments
                    ' Only sketch lines that are not construction geometry are considered; arcs
                    ' and other segment kinds are skipped.
                    For Each sketchsegment As SketchSegment In vSketchSegments
                        If sketchsegment.GetType() = swSketchSegments_e.swSketchLINE And Not sketchsegment.ConstructionGeometry Then

                            ' Both end points are rotated about (axisX1, axisY1) by angle_z with
                            ' the standard 2D rotation. Afterwards X runs along the axis and Y -
                            ' axisY1 is the radius.
                            sketchpoint = sketchsegment.GetStartPoint2
                            x1 = sketchpoint.X
                            y1 = sketchpoint.Y

                            sketchpoint = sketchsegment.GetEndPoint2
                            x2 = sketchpoint.X
                            y2 = sketchpoint.Y

                            'Polar: drehen um Drehpunkt
                            If angle_z <> 0 Then
                                'Point1
                                'Berechnung Drehung gegen Uhrzeigersinn X1
                                dx = axisX1 + (x1 - axisX1) * Cos(angle_z) - (y1 - axisY1) * Sin(angle_z)
                                'Berechnung Drehung gegen Uhrzeigersinn Y1
                                Dim dy As Double = axisY1 + (x1 - axisX1) * Sin(angle_z) + (y1 - axisY1) * Cos(angle_z)
                                'Neue XY Werte übergeben
                                x1 = dx
                                y1 = dy

                                'Point2
                                'Berechnung Drehung gegen Uhrzeigersinn X2
                                dx = axisX1 + (x2 - axisX1) * Cos(angle_z) - (y2 - axisY1) * Sin(angle_z)
                                'Berechnung Drehung gegen Uhrzeigersinn Y2
                                dy = axisY1 + (x2 - axisX1) * Sin(angle_z) + (y2 - axisY1) * Cos(angle_z)
                                'Neue XY Werte übergeben
                                x2 = dx
                                y2 = dy

                            End If

                            ' Keeps a line only if it has length along the axis and at least one
                            ' end off the axis. Lines across the axis, such as shoulders and end
                            ' faces, and lines lying on the axis are dropped.
                            If Abs(x1 - x2) > 0.000001 And (Abs(y1 - axisY1) > 0.000001 Or Abs(y2 - axisY1) > 0.000001) Then
                                myPoints3Dlist.Add({New Point3D(x1, y1, 0), New Point3D(x2, y2, 0)})
                            End If

                        End If
                    Next

                    ' Restores the saved solve setting; InsertSketch(True) then leaves the sketch
                    ' edit opened by EditSketch.
                    swSketch.SetAutomaticSolve(automaticSolve)
                    swModel.SketchManager.InsertSketch(True)

                    ' Sorted with Point3DLine_XKoord_Comparer; IDs are handed out in the resulting
                    ' list order.
                    myPoints3Dlist.Sort(New Point3DLine_XKoord_Comparer)

                    ' IDs start at 1 and keep counting through the hollow records, so no ID
                    ' repeats in the output.
                    j = 1

                    For i As Integer = 0 To myPoints3Dlist.Count - 1

                        x1 = myPoints3Dlist.Item(i)(0).x
                        x2 = myPoints3Dlist.Item(i)(1).x

                        ' A line may be drawn in either direction. Both branches measure from the
                        ' end with the smaller X, so diameter_1 always belongs to the left end.
                        ' The first line's left end seeds boreEndX.
                        If x1 <= x2 Then
                            'Segment bzw. Punkt1 kleiner Punkt2

                            If i = 0 Then
                                boreEndX = x1
                            End If

                            ' Converts metres to millimetres: length = |dX|*1000 and each diameter
                            ' = |Y - axisY1|*2000 (the radius doubled), rounded to 4 decimals.
                            ' Example: a line from (0.010, 0.005) to (0.030, 0.0075) with axisY1 =
                            ' 0 gives length 20, diameter_1 10 and diameter_2 15.
                            segment(0) = Abs(Round((x2 - x1) * 1000, 4))
                            segment(1) = j
                            segment(2) = Abs(Round((myPoints3Dlist.Item(i)(0).y - axisY1) * 2000, 4))
                            segment(3) = Abs(Round((myPoints3Dlist.Item(i)(1).y - axisY1) * 2000, 4))
                        Else
                            'Segment umdrehen bzw. Punkt2 kleiner Punkt1 (Link ganz vorne)

                            If i = 0 Then
                                boreEndX = x2
                            End If

                            segment(0) = Abs(Round((x1 - x2) * 1000, 4))
                            segment(1) = j
                            segment(2) = Abs(Round((myPoints3Dlist.Item(i)(1).y - axisY1) * 2000, 4))
                            segment(3) = Abs(Round((myPoints3Dlist.Item(i)(0).y - axisY1) * 2000, 4))

                        End If

                        ShaftSegment = New ClShaftSegment
                        ' Clone gives each record its own array, because segment is overwritten on
                        ' the next pass.
                        ShaftSegment.SegmentS = segment.Clone
                        myShaftSegments.Add(ShaftSegment)

                        j += 1
                    Next

                End If

                ' Errors while reading the bore are swallowed here. The shaft records are still
                ' written, together with any hollow records collected before the failure.
                Try
                    'HollowSegment
                    If swFeat_Cut IsNot Nothing Then
                        ' Uses the same sketch lookup, rotation and filtering as for the revolve.
                        ' It reuses the revolve's axis start and angle_z, so the bore and the
                        ' outer contour share one coordinate frame.
                        swSubFeat = swFeat_Cut.GetFirstSubFeature

                        While Not swSubFeat Is Nothing
                            swModel.ClearSelection2(True)
                            swSubFeat.Select2(True, 1)
                            If Selmgr.GetSelectedObjectType3(1, -1) = swSelectType_e.swSelSKETCHES Then
                                swModel.EditSketch()
                                swSketch = swModel.GetActiveSketch2
                                Exit While
                            End If

                            swSubFeat = swSubFeat.GetNextSubFeature
                        End While

                        automaticSolve = swSketch.GetAutomaticSolve
                        swSketch.SetAutomaticSolve(False)
                        vSketchSegments = swSketch.GetSketchSegments

                        ' The point list is emptied so that it holds only bore lines.
                        myPoints3Dlist.Clear()

                        For Each sketchsegment As SketchSegment In vSketchSegments
                            If sketchsegment.GetType() = swSketchSegments_e.swSketchLINE And Not sketchsegment.ConstructionGeometry Then

                                sketchpoint = sketchsegment.GetStartPoint2
                                x1 = sketchpoint.X
                                y1 = sketchpoint.Y

                                sketchpoint = sketchsegment.GetEndPoint2
                                x2 = sketchpoint.X
                                y2 = sketchpoint.Y

                                'Polar: drehen um Drehpunkt
                                If angle_z <> 0 Then

                                    'Point1
                                    'Berechnung Drehung gegen Uhrzeigersinn X1
                                    dx = axisX1 + (x1 - axisX1) * Cos(angle_z) - (y1 - axisY1) * Sin(angle_z)
                                    'Berechnung Drehung gegen Uhrzeigersinn Y1
                                    Dim dy As Double = axisY1 + (x1 - axisX1) * Sin(angle_z) + (y1 - axisY1) * Cos(angle_z)
                                    'Neue XY Werte übergeben
                                    x1 = dx
                                    y1 = dy

                                    'Point2
                                    'Berechnung Drehung gegen Uhrzeigersinn X2
                                    dx = axisX1 + (x2 - axisX1) * Cos(angle_z) - (y2 - axisY1) * Sin(angle_z)
                                    'Berechnung Drehung gegen Uhrzeigersinn Y2
                                    dy = axisY1 + (x2 - axisX1) * Sin(angle_z) + (y2 - axisY1) * Cos(angle_z)
                                    'Neue XY Werte übergeben
                                    x2 = dx
                                    y2 = dy

                                End If

                                If Abs(x1 - x2) > 0.000001 And (Abs(y1 - axisY1) > 0.000001 Or Abs(y2 - axisY1) > 0.000001) Then
                                    myPoints3Dlist.Add({New Point3D(x1, y1, 0), New Point3D(x2, y2, 0)})
                                End If

                            End If
                        Next

                        swSketch.SetAutomaticSolve(automaticSolve)
                        swModel.SketchManager.InsertSketch(True)

                        ' The bore lines are ordered the same way as the outer contour before gaps
                        ' are measured.
                        myPoints3Dlist.Sort(New Point3DLine_XKoord_Comparer)

                        For i As Integer = 0 To myPoints3Dlist.Count - 1
                            x1 = myPoints3Dlist.Item(i)(0).x
                            x2 = myPoints3Dlist.Item(i)(1).x

                            ' When this bore line starts to the right of boreEndX, a filler
                            ' HollowSegment with diameters 0 covers the solid stretch in between.
                            ' Example: boreEndX = 0 and a bore line from 0.040 to 0.060 give a 40
                            ' mm filler, then a 20 mm bore record.
                            If Min(x1, x2) > boreEndX Then

                                segment(0) = Round((Min(x1, x2) - boreEndX) * 1000, 4)
                                segment(1) = j
                                segment(2) = 0
                                segment(3) = 0

                                ShaftSegment = New ClShaftSegment
                                ShaftSegment.SegmentS = segment.Clone
                                myHollowSegments.Add(ShaftSegment)

                                j = j + 1

                            End If

                            ' As with the outer contour, diameter_1 is taken at the smaller X.
                            ' Each length is the larger X minus the smaller, so it is not negative
                            ' even without Abs.
                            If x1 <= x2 Then
                                segment(0) = Round((x2 - x1) * 1000, 4)
                                segment(1) = j
                                segment(2) = Abs(Round((myPoints3Dlist.Item(i)(0).y - axisY1) * 2000, 4))
                                segment(3) = Abs(Round((myPoints3Dlist.Item(i)(1).y - axisY1) * 2000, 4))
                                ' Advance boreEndX to the right end of this bore line, so the next
                                ' gap is measured from here.
                                boreEndX = x2
                            Else
                                segment(0) = Round((x1 - x2) * 1000, 4)
                                segment(1) = j
                                segment(2) = Abs(Round((myPoints3Dlist.Item(i)(1).y - axisY1) * 2000, 4))
                                segment(3) = Abs(Round((myPoints3Dlist.Item(i)(0).y - axisY1) * 2000, 4))
                                boreEndX = x1
                            End If

                            ShaftSegment = New ClShaftSegment
                            ShaftSegment.SegmentS = segment.Clone
                            myHollowSegments.Add(ShaftSegment)

                            j = j + 1

                        Next
                    End If
                Catch ex As Exception

                End Try

                ' XML is produced only when the revolve gave at least one shaft record.
                If myShaftSegments.Count > 0 Then

                    xmlDoc = New System.Xml.XmlDocument

                    'template laden
                    Try
                        ' The template lives in the user's application-data folder. On first use
                        ' the folder is created and the template is copied from the application's
                        ' own templates folder; an existing user copy is never overwritten.
                        Dim pfad_template_folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\eAssistant\templates\"
                        Dim pfad_template_file As String = pfad_template_folder & "template.sft"

                        'Pfad für Templates überprüfen
                        If IO.Directory.Exists(pfad_template_folder) = False Then

                            'Ordner existiert nicht -> anlegen
                            IO.Directory.CreateDirectory(pfad_template_folder)
                        End If

                        'überprüfen ob Template_Schaft vorhanden ist
                        If IO.File.Exists(pfad_template_file) = False Then
                            'nicht vorhanden -> kopieren
                            File.Copy(My.Application.Info.DirectoryPath & "\templates\template.sft", pfad_template_file)
                        End If

                        'template laden
                        If Dir$(pfad_template_file) <> "" Then
                            xmlDoc.Load(pfad_template_file)
                        End If
                    Catch ex As Exception
                        ' Any failure to create, copy or load the template shows a message and
                        ' returns "---" after the release block.
                        MsgBox(lang.getText("err_no_template"), , msgboxHeadline)
                        GoTo ReleaseObjects
                    End Try

                    ' A template that was not loaded has no child nodes, so nothing is appended
                    ' and the result stays "---".
                    If xmlDoc.HasChildNodes Then

                        ' Each shaft record becomes a Segment element with the attributes length,
                        ' ID, diameter_1 and diameter_2, appended under the template's root after
                        ' its existing content.
                        For i As Integer = 0 To myShaftSegments.Count - 1
                            element = xmlDoc.CreateElement("Segment")

                            att = xmlDoc.CreateAttribute("length")
                            ' Replace turns a comma decimal separator from the current culture
                            ' into a point, so the numbers in the XML do not depend on regional
                            ' settings.
                            att.Value = myShaftSegments.Item(i).SegLength.ToString.Replace(",", ".")
                            element.SetAttributeNode(att)

                            att = xmlDoc.CreateAttribute("ID")
                            att.Value = myShaftSegments.Item(i).SegID
                            element.SetAttributeNode(att)

                            att = xmlDoc.CreateAttribute("diameter_1")
                            att.Value = myShaftSegments.Item(i).SegD1.ToString.Replace(",", ".")
                            element.SetAttributeNode(att)

                            att = xmlDoc.CreateAttribute("diameter_2")
                            att.Value = myShaftSegments.Item(i).SegD2.ToString.Replace(",", ".")
                            element.SetAttributeNode(att)

                            xmlDoc.DocumentElement.AppendChild(element)
                        Next

                        ' HollowSegment elements, fillers and bores alike, follow all Segment
                        ' elements in ID order.
                        If myHollowSegments.Count > 0 Then

                            For i As Integer = 0 To myHollowSegments.Count - 1
                                element = xmlDoc.CreateElement("HollowSegment")

                                att = xmlDoc.CreateAttribute("length")
                                att.Value = myHollowSegments.Item(i).SegLength.ToString.Replace(",", ".")
                                element.SetAttributeNode(att)

                                att = xmlDoc.CreateAttribute("ID")
                                att.Value = myHollowSegments.Item(i).SegID
                                element.SetAttributeNode(att)

                                att = xmlDoc.CreateAttribute("diameter_1")
                                att.Value = myHollowSegments.Item(i).SegD1.ToString.Replace(",", ".")
                                element.SetAttributeNode(att)

                                att = xmlDoc.CreateAttribute("diameter_2")
                                att.Value = myHollowSegments.Item(i).SegD2.ToString.Replace(",", ".")
                                element.SetAttributeNode(att)

                                xmlDoc.DocumentElement.AppendChild(element)
                            Next
                        End If

                        ' The whole document, template content included, is returned as one
                        ' string.
                        ImportShaft = xmlDoc.InnerXml

                    End If
                End If
            End If
        Catch ex As Exception
            ' A failure elsewhere in the outer block, such as a missing sketch or a COM error,
            ' shows this message and returns "---".
            MsgBox(lang.getText("err_readShaftGeometry"), , msgboxHeadline)
        End Try

' Reached when the outer Try ends normally, through Exit Try, after the outer handler, and from
' the template GoTo.
ReleaseObjects:
        ' Each variable holds only the last object assigned to it; that object is released and the
        ' variable cleared.
        If swModel IsNot Nothing Then
            ReleaseComObject(swModel)
            swModel = Nothing
        End If

        If Selmgr IsNot Nothing Then
            ReleaseComObject(Selmgr)
            Selmgr = Nothing
        End If

        If swFeat IsNot Nothing Then
            ReleaseComObject(swFeat)
            swFeat = Nothing
        End If

        If swFeat_Cut IsNot Nothing Then
            ReleaseComObject(swFeat_Cut)
            swFeat_Cut = Nothing
        End If

        If swSubFeat IsNot Nothing Then
            ReleaseComObject(swSubFeat)
            swSubFeat = Nothing
        End If

        If swRevFeatData IsNot Nothing Then
            ReleaseComObject(swRevFeatData)
            swRevFeatData = Nothing
        End If

        If axis IsNot Nothing Then
            ReleaseComObject(axis)
            swRevFeatData = Nothing
        End If

        If swSketch IsNot Nothing Then
            ReleaseComObject(swSketch)
            swSketch = Nothing
        End If

        If sketchpoint IsNot Nothing Then
            ReleaseComObject(sketchpoint)
            sketchpoint = Nothing
        End If

        ' The segment array from the last sketch read is released element by element.
        If vSketchSegments IsNot Nothing Then
            For idx As Integer = 0 To vSketchSegments.Length - 1
                If vSketchSegments(idx) IsNot Nothing Then
                    ReleaseComObject(vSketchSegments(idx))
                    vSketchSegments(idx) = Nothing
                End If
            Next
        End If

    End Function
#End Region

End Module
End Namespace
