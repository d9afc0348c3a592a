Imports System.Math
Imports System.Xml
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW

    ''' <summary>
    ''' Builds the shaft from shaft in a part that is empty or new: the outer contour of the
    ''' segments, sketched on the first reference plane with the axis along X, revolved about a
    ''' construction line on the axis, then the bore of the hollow segments as a revolved cut. The
    ''' revolve carries the calculation, the sketch line IDs and the calculation's id. Lengths and
    ''' diameters in shaft are in millimetres; the API works in metres.
    ''' </summary>
    Sub Swshaft()
        Dim swModel As ModelDoc2
        Dim swModelView As ModelView
        Dim rawBodies2 As Object = Nothing
        Dim swSketchMgr As SketchManager = Nothing
        Dim swSelMgr As SelectionMgr = Nothing
        Dim swSelData As SelectData = Nothing
        Dim swFeat As Feature = Nothing
        Dim swFeature As Feature = Nothing
        Dim SkLine As Object = Nothing
        Dim xmlDoc As New XmlDocument
        Dim selectNameString As String = ""

        If Not SWApp Is Nothing Then
            SWApp.Visible = True
        Else
            MsgBox(lang.getText("msg_swnotfound"), , msgboxHeadline)
            Exit Sub
        End If

        ' The active document is reused only if it is a part with no bodies. Any other document,
        ' or none, leads to a new part from the default part template.
        swModel = SWApp.ActiveDoc
        Dim templateString As String = ""
        If Not swModel Is Nothing Then
            If swModel.GetType <> swDocumentTypes_e.swDocPART Then
                templateString = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                swModel = SWApp.NewDocument(templateString, 0, 0, 0)
            Else
                rawBodies2 = swModel.GetBodies2(swBodyType_e.swAllBodies, True)
                If Not rawBodies2 Is Nothing Then
                    templateString = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                    swModel = SWApp.NewDocument(templateString, 0, 0, 0)
                End If
            End If
        Else
            templateString = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
            swModel = SWApp.NewDocument(templateString, 0, 0, 0)
        End If

        If swModel Is Nothing Then
            MsgBox(lang.getText("err_part") + vbNewLine + lang.getText("err_template") + " " + templateString, , msgboxHeadline)
            Exit Sub
        End If

        ' From here on every exit restores the preferences with Setpreftoggle.
        Getpreftoggle()
        swModelView = swModel.ActiveView
        ' The sketch coordinates assume the default up axis.
        If swModelView.UpAxisFlyout <> swUpAxisFlyout_e.swUpAxisFlyout_Y Then
            MsgBox(lang.getText("msg_wrong_axis_orientation"), , msgboxHeadline)
            Setpreftoggle()
            Exit Sub
        End If

        Try
            ' The first reference plane of the tree carries both the contour and the bore.
            swFeat = swModel.FirstFeature()
            Do Until swFeat Is Nothing
                If swFeat.GetTypeName = "RefPlane" Then
                    selectNameString = swFeat.Name
                    Exit Do
                End If
                swFeat = swFeat.GetNextFeature()
            Loop

            ' The sketch line IDs of the contour and of the bore are collected under one root.
            xmlDoc.AppendChild(xmlDoc.CreateElement("Linien"))

            swSketchMgr = swModel.SketchManager
            swModel.Extension.SelectByID2(selectNameString, "PLANE", 0.0, 0.0, 0.0, False, 0, Nothing, 0)
            ' AddToDB places entities at the given coordinates without snapping or inference.
            swSketchMgr.AddToDB = True
            swSketchMgr.InsertSketch(True)
            MakeSkizzeWelle(swModel, xmlDoc)

            ' The axis: a fixed construction line on the X axis, left of the shaft.
            swSelMgr = swModel.SelectionManager
            swSelData = swSelMgr.CreateSelectData
            SkLine = swSketchMgr.CreateLine(-0.01, 0, 0, -0.005, 0, 0)
            SkLine.ConstructionGeometry = True
            SkLine.GetStartPoint2.Select4(False, swSelData)
            SkLine.GetEndPoint2.Select4(True, swSelData)
            swModel.SketchAddConstraints("sgFIXED")

            ' A full-turn revolve of the contour about the construction line.
            swFeature = swModel.FeatureManager.FeatureRevolve(2 * Pi(), False, 0, 0, 0, False, False, True)

            ' Cuts the bore only if a hollow segment has a diameter.
            MakeBohrung(swModel, selectNameString, xmlDoc)

            swModel.ClearSelection2(True)
            swModel.ShowNamedView2("*Isometrisch", 7)
            swModel.ViewZoomtofit2()
            swSketchMgr.AddToDB = False

            SavedatatoCAD(swModel, swFeature, shaft.XML_Data)
            SaveLinienXMLtoCAD(swModel, swFeature, xmlDoc)
            AddIdAttribute(swModel, swFeature, shaft.id)

            Setpreftoggle()
            swModel.ClearSelection2(True)

        Catch ex As Exception
            MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, , msgboxHeadline)
            If Not swSketchMgr Is Nothing Then swSketchMgr.AddToDB = False
            Setpreftoggle()
        End Try

        If Not swModel Is Nothing Then
            ReleaseComObject(swModel)
            swModel = Nothing
        End If
        If Not swModelView Is Nothing Then
            ReleaseComObject(swModelView)
            swModelView = Nothing
        End If
        If Not swSketchMgr Is Nothing Then
            ReleaseComObject(swSketchMgr)
            swSketchMgr = Nothing
        End If
        If Not swSelMgr Is Nothing Then
            ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If
        If Not swSelData Is Nothing Then
            ReleaseComObject(swSelData)
            swSelData = Nothing
        End If
        If Not swFeat Is Nothing Then
            ReleaseComObject(swFeat)
            swFeat = Nothing
        End If
        If Not swFeature Is Nothing Then
            ReleaseComObject(swFeature)
            swFeature = Nothing
        End If
        If Not SkLine Is Nothing Then
            ReleaseComObject(SkLine)
            SkLine = Nothing
        End If
        ' rawBodies2 is filled only when the active document was already a part.
        If Not rawBodies2 Is Nothing Then
            For body As Integer = 0 To rawBodies2.Length - 1
                If Not rawBodies2(body) Is Nothing Then
                    ReleaseComObject(rawBodies2(body))
                    rawBodies2(body) = Nothing
                End If
            Next body
        End If
    End Sub

    ''' <summary>
    ''' Draws the outer contour of shaft into the open sketch, starting at the origin: for each
    ''' segment a vertical step where the diameter changes and the segment line, then the end face
    ''' and the line on the axis back to the origin. As for the bore (MakeSkizzeBohrung), the length
    ''' dimension eA_ID&lt;ID&gt;_l runs from the origin to the segment end, and _d1 and _d2 run from the
    ''' segment line's ends to the line on the axis; an end shared with the next segment's start is
    ''' dimensioned there only. The line IDs go into xmlDoc as "Segment" (ID, vID of the step, hID of
    ''' the segment line) and, like the bore's "HollowEnde", "Ende" (ID 0, vID of the end face, hID of
    ''' the line on the axis).
    ''' </summary>
    Private Sub MakeSkizzeWelle(ByRef part As ModelDoc2, ByRef xmlDoc As XmlDocument)
        Dim swSelMgr As SelectionMgr = part.SelectionManager
        Dim swSelectData As SelectData = swSelMgr.CreateSelectData
        Dim swSketchMgr As SketchManager = part.SketchManager
        Dim swSketchP As Object
        Dim lines As New List(Of Object)
        Dim swLine As Object
        Dim axisLine As Object
        Dim rootnode As XmlElement
        Dim segment As ClShaftSegment
        Dim startx As Double = 0
        Dim radius As Double = 0
        Dim wDimension As Double = 0

        ' The length dimensions stack upward by 0.01 from 0.01 above the largest radius.
        For i As Integer = 0 To shaft.CountSegments - 1
            wDimension = Max(wDimension, Max(shaft.GetSegment(i).SegD1, shaft.GetSegment(i).SegD2) / 2000)
        Next

        part.SelectByID("", "EXTSKETCHPOINT", 0, 0, 0)
        swSketchP = swSelMgr.GetSelectedObject6(1, -1)

        For i As Integer = 0 To shaft.CountSegments - 1
            segment = shaft.GetSegment(i)
            rootnode = xmlDoc.CreateElement("Segment")
            rootnode.SetAttribute("ID", segment.SegID)
            rootnode.SetAttribute("vID", "")
            If radius <> segment.SegD1 / 2000 Then
                swLine = swSketchMgr.CreateLine(startx, radius, 0, startx, segment.SegD1 / 2000, 0)
                swLine.Select4(False, swSelectData)
                part.SketchAddConstraints("sgVERTICAL2D")
                rootnode.SetAttribute("vID", LineIDText(swLine))
            End If
            swLine = swSketchMgr.CreateLine(startx, segment.SegD1 / 2000, 0, startx + segment.SegLength / 1000, segment.SegD2 / 2000, 0)
            rootnode.SetAttribute("hID", LineIDText(swLine))
            xmlDoc.DocumentElement.AppendChild(rootnode)
            lines.Add(swLine)

            wDimension = wDimension + 0.01
            swSketchP.Select4(False, swSelectData)
            swLine.GetEndPoint2.Select4(True, swSelectData)
            part.AddHorizontalDimension2(swLine.GetEndPoint2.X / 2, wDimension, 0)
            NameSelectedDimension(part, "eA_ID" & segment.SegID & "_l")

            startx = startx + segment.SegLength / 1000
            radius = segment.SegD2 / 2000
        Next

        rootnode = xmlDoc.CreateElement("Ende")
        rootnode.SetAttribute("ID", 0)
        rootnode.SetAttribute("vID", "")
        If radius > 0 Then
            swLine = swSketchMgr.CreateLine(startx, radius, 0, startx, 0, 0)
            swLine.Select4(False, swSelectData)
            part.SketchAddConstraints("sgVERTICAL2D")
            rootnode.SetAttribute("vID", LineIDText(swLine))
        End If
        axisLine = swSketchMgr.CreateLine(startx, 0, 0, 0, 0, 0)
        axisLine.Select4(False, swSelectData)
        part.SketchAddConstraints("sgHORIZONTAL2D")
        rootnode.SetAttribute("hID", LineIDText(axisLine))
        xmlDoc.DocumentElement.AppendChild(rootnode)
        swSketchP.Select4(False, swSelectData)
        axisLine.GetEndPoint2.Select4(True, swSelectData)
        part.SketchAddConstraints("sgCOINCIDENT")

        For i As Integer = 0 To lines.Count - 1
            segment = shaft.GetSegment(i)
            lines(i).GetStartPoint2.Select4(False, swSelectData)
            axisLine.Select4(True, swSelectData)
            part.AddVerticalDimension2(lines(i).GetStartPoint2.X, -0.02, 0)
            NameSelectedDimension(part, "eA_ID" & segment.SegID & "_d1")
            If i = lines.Count - 1 OrElse segment.SegD2 <> shaft.GetSegment(i + 1).SegD1 Then
                lines(i).GetEndPoint2.Select4(False, swSelectData)
                axisLine.Select4(True, swSelectData)
                part.AddVerticalDimension2(lines(i).GetEndPoint2.X - 0.01, -0.04, 0)
                NameSelectedDimension(part, "eA_ID" & segment.SegID & "_d2")
            End If
        Next
        part.ClearSelection2(True)

        For Each swLine In lines
            ReleaseComObject(swLine)
        Next
        ReleaseComObject(axisLine)
        ReleaseComObject(swSketchP)
        ReleaseComObject(swSelectData)
    End Sub

    ''' <summary>The sketch line's ID as "sketch,line", the form MakeSkizzeBohrung stores.</summary>
    Private Function LineIDText(ByRef swLine As Object) As String
        Dim swID As Object = swLine.GetID
        Return swID(0) & "," & swID(1)
    End Function

    ''' <summary>Names the dimension that was just added and is left selected.</summary>
    Private Sub NameSelectedDimension(ByRef part As ModelDoc2, ByVal name As String)
        Dim swDimension As Object = part.SelectionManager.GetSelectedObject6(1, -1).GetDimension
        swDimension.Name = name
    End Sub

End Module
End Namespace
