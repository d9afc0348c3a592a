' Builds a ring-shaped blank with one tooth gap cut into its face, then repeats that gap around
' the axis, using the SolidWorks API and the values in hirth. It works in the active part if that
' part has no bodies; otherwise it opens a new part from the default template. A revolved
' cross-section makes the blank. A closed 3D path is copied onto a plane through three of its
' points and used as a blind cut. A circular pattern of that cut, about an axis from Getaxis,
' gives hirth.teethCount gaps. The COM references are released at the end.
Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW


    ''' <summary>
    ''' Every exit after Getpreftoggle calls Setpreftoggle: the axis-orientation exit, the success
    ''' path and the Catch block. The two early exits come before Getpreftoggle, so they skip it.
    ''' </summary>
    Sub SwHirth()


        Dim swModel As ModelDoc2
        Dim swModelView As ModelView
        Dim swSelMgr As SelectionMgr = Nothing
        Dim rawBodies2 As Object = Nothing
        Dim body As Object
        Dim swModelDocExt As ModelDocExtension = Nothing
        Dim swFeature As Feature = Nothing
        Dim sCalloutObject As Callout = Nothing
        Dim swFeat As Feature = Nothing
        Dim profileSketch As Sketch = Nothing
        ' Holds four elements, indexes 0 to 3. Only 0 to 2 are filled, so the release loop at the
        ' end checks each slot for Nothing.
        Dim skPathSegments(3) As SketchLine
        Dim swSelData As SelectData = Nothing
        Dim SkLine As SketchLine = Nothing
        Dim swSketchMgr As SketchManager = Nothing
        Dim aktSketch As Sketch = Nothing
        Dim swAxisFeat As Object = Nothing

        Dim swSketchArc As SketchArc = Nothing
        Dim sketchFeat As Feature = Nothing
        ' Names of the first and third reference planes found in the feature tree. They stay empty
        ' if the search runs out of features.
        Dim selectNameString = "", selectNamePMB2 = ""
        Dim markNumber As Integer
        ' find document ------------------------------------------------------------------------------------------------------------------
        If Not SWApp Is Nothing Then
            SWApp.Visible = True
        Else
            MsgBox(lang.getText("msg_swnotfound"), , msgboxHeadline)
            Exit Sub
        End If

        swModel = SWApp.ActiveDoc
        Dim templateString As String
        templateString = ""
        If Not swModel Is Nothing Then
            ' An assembly or drawing cannot take the features, so a new part is made from the
            ' default part template.
            If swModel.GetType <> swDocumentTypes_e.swDocPART Then

                templateString = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                swModel = SWApp.NewDocument(templateString, 0, 0, 0)
            Else
                swSelMgr = swModel.SelectionManager
                rawBodies2 = swModel.GetBodies2(swBodyType_e.swAllBodies, True)
                ' A part that already has bodies is left alone and a new part is opened. An empty
                ' part is reused as it is.
                If Not rawBodies2 Is Nothing Then
                    templateString = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                    swModel = SWApp.NewDocument(templateString, 0, 0, 0)
                End If
            End If
        Else
            templateString = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
            swModel = SWApp.NewDocument(templateString, 0, 0, 0)
        End If

        ' NewDocument can fail, for example with an unusable template path, so the path is shown
        ' in the message.
        If swModel Is Nothing Then
            MsgBox(lang.getText("err_part") + vbNewLine + lang.getText("err_template") + " " + templateString, , msgboxHeadline)
            Exit Sub

        End If

        Getpreftoggle()
        ' orientation check ----------------------------------------------------------------------------------------------------------------
        swModelView = swModel.ActiveView
        ' The profile and 3D path coordinates assume Y is the up axis. Any other orientation
        ' aborts before geometry is created, and Setpreftoggle is still called.
        If swModelView.UpAxisFlyout <> swUpAxisFlyout_e.swUpAxisFlyout_Y Then
            MsgBox(lang.getText("msg_wrong_axis_orientation"), , msgboxHeadline)
            Setpreftoggle()
            Exit Sub

        End If
        ' set new Document -------------------------------------------------------------------------------------------------------------------
        Try
            ' set extrusion ------------------------

            swFeat = swModel.FirstFeature()
            swSketchMgr = swModel.SketchManager
            Dim iFlag As Short = 1
            Dim FoundFlag As Boolean = False
            ' Each pass moves to the next feature before testing it, so the first feature is never
            ' checked. The cap of 29 steps stops the walk on parts with a long or unusual tree.
            ' When a plane is found, swFeat stays on it.
            Do Until FoundFlag Or iFlag >= 30     ' looking for default reference plane
                If Not (swFeat Is Nothing) Then
                    swFeat = swFeat.GetNextFeature()

                    If Not (swFeat Is Nothing) Then
                        If swFeat.GetTypeName = "RefPlane" Then
                            FoundFlag = True
                            selectNameString = swFeat.Name
                        End If
                    End If
                End If
                iFlag = iFlag + 1
            Loop
            ' Starts from the plane just found, so this loop only skips past the next RefPlane
            ' without storing it.
            iFlag = 1
            FoundFlag = False
            Do Until FoundFlag Or iFlag >= 30     ' looking for default reference plane
                If Not (swFeat Is Nothing) Then
                    swFeat = swFeat.GetNextFeature()

                    If Not (swFeat Is Nothing) Then
                        If swFeat.GetTypeName = "RefPlane" Then
                            FoundFlag = True
                        End If
                    End If
                End If
                iFlag = iFlag + 1
            Loop
            ' The third RefPlane in the tree is stored as the second name for Getaxis.
            iFlag = 1
            FoundFlag = False
            Do Until FoundFlag Or iFlag >= 30     ' looking for default reference plane
                If Not (swFeat Is Nothing) Then
                    swFeat = swFeat.GetNextFeature()

                    If Not (swFeat Is Nothing) Then
                        If swFeat.GetTypeName = "RefPlane" Then
                            FoundFlag = True
                            selectNamePMB2 = swFeat.Name
                        End If
                    End If
                End If
                iFlag = iFlag + 1
            Loop

            swModelDocExt = swModel.Extension
            swModelDocExt.SelectByID2(selectNameString, "PLANE", 0.0, 0.0, 0.0, False, markNumber, sCalloutObject, 0)
            ' AddToDB makes sketch entities go straight into the database, without inference
            ' snapping or automatic relations moving the points.
            swSketchMgr.AddToDB = True
            ' Create sketch
            swSketchMgr.InsertSketch(True)
            swSelMgr = swModel.SelectionManager()
            swSelData = swSelMgr.CreateSelectData
            Dim ergvergleich As Double
            ' This sum is the top Y offset at the outer radius. All lengths are in millimetres and
            ' are divided by 1000 (or by 2000 for a diameter) to get metres for the API.
            ergvergleich = hirth.zahnspitzenSpiel + hirth.zahnfussradius

            Dim laengenWinkelP1P2 As Double
            ' Example: alpha 30°, outerDiameter 100, innenDiameter 60 and ergvergleich 1. Then
            ' tan(30°)·20 + 1 ≈ 12.55 mm, which is the depth of the slanted top edge at the inner
            ' radius.
            laengenWinkelP1P2 = Tan(hirth.fraesbahnwinkel_alpha_gegen / 180 * Math.PI) * ((hirth.outerDiameter - hirth.innenDiameter) / 2) + ergvergleich

            profileSketch = swSketchMgr.ActiveSketch
            ' The four lines form a closed quadrilateral below the X axis. They run from the
            ' slanted top edge down the outer wall, across the bottom at −hoeheRohling, and back
            ' up the inner wall.
            swSketchMgr.CreateLine(hirth.innenDiameter / 2000,
                                   laengenWinkelP1P2 / -1000, 0,
                                   hirth.outerDiameter / 2000, ergvergleich / -1000, 0)

            swSketchMgr.CreateLine(hirth.outerDiameter / 2000,
                                   ergvergleich / -1000, 0,
                                   hirth.outerDiameter / 2000,
                                   hirth.hoeheRohling / -1000, 0)
            swSketchMgr.CreateLine(hirth.outerDiameter / 2000,
                                   hirth.hoeheRohling / -1000, 0,
                                   hirth.innenDiameter / 2000,
                                   hirth.hoeheRohling / -1000, 0)
            swSketchMgr.CreateLine(hirth.innenDiameter / 2000,
                                   hirth.hoeheRohling / -1000, 0,
                                   hirth.innenDiameter / 2000,
                                   laengenWinkelP1P2 / -1000, 0)

            ' Create axis

            SkLine = swSketchMgr.CreateLine(0, -0.01, 0, 0, -0.005, 0)

            ' A short fixed construction line on X = 0 serves as the revolve axis. Being
            ' construction geometry, it does not break the closed profile.
            SkLine.ConstructionGeometry = True


            SkLine.GetStartPoint2.Select4(False, swSelData)
            SkLine.GetEndPoint2.Select4(True, swSelData)
            swModel.SketchAddConstraints("sgFIXED")

            ' Create revolve for axis and profile
            swModel.FeatureManager.FeatureRevolve(2 * Pi(), False, 0, 0, 0, False, False, True)
            ' The 360° revolve above turns the profile about that line into the ring blank.
            swSelMgr = swModel.SelectionManager()

            swModel.ClearSelection2(True)
            ' set new helix sketch-------------------------------------------------------------------------------------------------------
            swSketchMgr.Insert3DSketch(True)
            aktSketch = swSketchMgr.ActiveSketch

            ' The 3D path is closed: line, then arc from radius point 2 to radius point 1 about
            ' radius point 0, then two lines back to triangle point 2. It forms a triangle with
            ' one rounded corner.
            skPathSegments(0) = swSketchMgr.CreateLine(hirth.dreiecksPunkteArray(2).x / 1000, hirth.dreiecksPunkteArray(2).y / 1000, hirth.dreiecksPunkteArray(2).z / 1000, hirth.radiusPunkteArray(2).x / 1000, hirth.radiusPunkteArray(2).y / 1000, hirth.radiusPunkteArray(2).z / 1000)
            swSketchArc = swSketchMgr.CreateArc(hirth.radiusPunkteArray(0).x / 1000, hirth.radiusPunkteArray(0).y / 1000, hirth.radiusPunkteArray(0).z / 1000, hirth.radiusPunkteArray(2).x / 1000, hirth.radiusPunkteArray(2).y / 1000, hirth.radiusPunkteArray(2).z / 1000, hirth.radiusPunkteArray(1).x / 1000, hirth.radiusPunkteArray(1).y / 1000, hirth.radiusPunkteArray(1).z / 1000, 1)
            skPathSegments(1) = swSketchMgr.CreateLine(hirth.radiusPunkteArray(1).x / 1000, hirth.radiusPunkteArray(1).y / 1000, hirth.radiusPunkteArray(1).z / 1000, hirth.dreiecksPunkteArray(1).x / 1000, hirth.dreiecksPunkteArray(1).y / 1000, hirth.dreiecksPunkteArray(1).z / 1000)
            skPathSegments(2) = swSketchMgr.CreateLine(hirth.dreiecksPunkteArray(1).x / 1000, hirth.dreiecksPunkteArray(1).y / 1000, hirth.dreiecksPunkteArray(1).z / 1000, hirth.dreiecksPunkteArray(2).x / 1000, hirth.dreiecksPunkteArray(2).y / 1000, hirth.dreiecksPunkteArray(2).z / 1000)
            ' The second Insert3DSketch call closes the 3D sketch that the first call opened.
            swSketchMgr.Insert3DSketch(True)

            swModel.ClearSelection2(True)

            ' The two ends of the closing line and the arc centre span the plane of the path. The
            ' plane is built from these three points.
            skPathSegments(2).GetStartPoint2.Select4(True, swSelData)
            skPathSegments(2).GetEndPoint2.Select4(True, swSelData)
            swSketchArc.GetCenterPoint2.Select4(True, swSelData)


            Dim swPlane As String = swModel.CreatePlaneThru3Points3(True).name
            swSketchMgr.AddToDB = True
            swModelDocExt = swModel.Extension
            swModelDocExt.SelectByID2(swPlane, "PLANE", 0.0, 0.0, 0.0, False, markNumber, sCalloutObject, 0)
            swSketchMgr.InsertSketch(True)
            swModel.ClearSelection2(True)
            ' The arc and all three lines are selected together, so SketchUseEdge2 copies the
            ' whole closed loop into the new sketch on the plane.
            swSketchArc.Select4(True, swSelData)
            Dim k As Integer
            For k = 0 To 2
                skPathSegments(k).Select4(True, swSelData)
            Next
            swSketchMgr.SketchUseEdge2(False)
            sketchFeat = swSketchMgr.ActiveSketch
            swSketchMgr.InsertSketch(True)
            ' AddToDB is switched off once the profile sketch is closed, because the later steps
            ' only select and build features.
            swSketchMgr.AddToDB = False

            swModel.ClearSelection2(True)
            swModelDocExt.SelectByID2(sketchFeat.Name, "SKETCH", 0.0, 0.0, 0.0, False, markNumber, sCalloutObject, 0)
            ' A one-direction blind cut, as deep as the outer diameter in metres. This is enough
            ' to pass through the ring from the sketch plane.
            swFeature = swModel.FeatureManager.FeatureCut4(True, False, True, 0, 0, hirth.outerDiameter / 1000, 0, False, False, False, False, 0.0, 0.0, False, False, False, False, False, True, True, True, True, False, 0, 0.0, False, False)

            ' The helper 3D sketch and the three-point plane are hidden only after the cut, since
            ' the cut still uses them as references.
            swModel.Extension.SelectByID2(aktSketch.name, "SKETCH", 0.0, 0.0, 0.0, False, 0, Nothing, 0)
            swModel.BlankSketch()

            swModel.ClearSelection2(True)
            swModel.Extension.SelectByID2(swPlane, "PLANE", 0.0, 0.0, 0.0, False, 0, Nothing, 0)
            swModel.BlankRefGeom()
            swModel.ClearSelection2(True)


            ' Settgltempaxis runs before Getaxis, and Setbacktgltempaxis runs after the axis is
            ' suppressed.
            Settgltempaxis(swModel)
            swAxisFeat = Getaxis(swModel, selectNameString, selectNamePMB2)
            ' Marks 4 and 1 tell FeatureCircularPattern2 that the cut is the seed feature and the
            ' axis is the pattern direction.
            swModel.Extension.SelectByID2(swFeature.Name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
            swModel.Extension.SelectByID2(swAxisFeat.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)

            swModel.ActivateSelectedFeature()
            ' Equal spacing of 2π/teethCount radians over teethCount instances. With 24 teeth, for
            ' example, each copy is turned by 15°.
            swModel.FeatureManager.FeatureCircularPattern2(hirth.teethCount, 2 * Pi() / hirth.teethCount, False, "PatDir", True)
            swModel.ClearSelection2(True)
            swModel.Extension.SelectByID2(swAxisFeat.name, "AXIS", 0, 0, 0, False, 0, Nothing, 0)
            ' Once the pattern exists, the axis is suppressed so it no longer shows in the model.
            swModel.EditSuppress2()

            swModel.ClearSelection2(True)
            swModel.ClearSelection2(True)
            Setbacktgltempaxis(swModel)
            swModel.ClearSelection2(True)

            ' The view is asked for by its named-view string and then zoomed to fit the finished
            ' part.
            swModel.ShowNamedView2("*Isometrisch", 7)
            swModel.ViewZoomtofit2()
            swModel.SketchManager.AddToDB = False
            ' SavedatatoCAD gets the model, the cut feature and hirth.XML_Data after all the
            ' geometry is built.
            SavedatatoCAD(swModel, swFeature, hirth.XML_Data)


            Setpreftoggle()
            swModel.ClearSelection2(True)

        Catch ex As Exception
            ' The message shows the values of the VB Err object. SketchManager AddToDB is reset
            ' and Setpreftoggle runs on this path too.
            MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, , msgboxHeadline)
            swSketchMgr.AddToDB = False
            Setpreftoggle()
        End Try

        ' Runs after both success and failure. Each COM reference still held is released and set
        ' to Nothing.
        If Not swModel Is Nothing Then
            ReleaseComObject(swModel)
            swModel = Nothing
        End If

        If Not swModelView Is Nothing Then
            ReleaseComObject(swModelView)
            swModel = Nothing
        End If

        If Not swSelMgr Is Nothing Then
            ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If

        If Not swModelDocExt Is Nothing Then
            ReleaseComObject(swModelDocExt)
            swModelDocExt = Nothing
        End If

        If Not swFeat Is Nothing Then
            ReleaseComObject(swFeat)
            swFeat = Nothing
        End If

        If Not profileSketch Is Nothing Then
            ReleaseComObject(profileSketch)
            profileSketch = Nothing

        End If

        If Not SkLine Is Nothing Then
            ReleaseComObject(SkLine)
            SkLine = Nothing

        End If

        If Not swSketchMgr Is Nothing Then
            ReleaseComObject(swSketchMgr)
            swSketchMgr = Nothing

        End If

        If Not sCalloutObject Is Nothing Then
            ReleaseComObject(sCalloutObject)
            sCalloutObject = Nothing
        End If

        If Not aktSketch Is Nothing Then
            ReleaseComObject(aktSketch)
            aktSketch = Nothing

        End If
        If Not swSketchArc Is Nothing Then
            ReleaseComObject(swSketchArc)
            swSketchArc = Nothing

        End If
        If Not sketchFeat Is Nothing Then
            ReleaseComObject(sketchFeat)
            sketchFeat = Nothing

        End If


        If Not swAxisFeat Is Nothing Then
            ReleaseComObject(swAxisFeat)
            swAxisFeat = Nothing

        End If

        If Not swFeature Is Nothing Then
            ReleaseComObject(swFeature)
            swFeature = Nothing

        End If


        If Not swSelData Is Nothing Then
            ReleaseComObject(swSelData)
            swSelData = Nothing

        End If


        ' Slots that were never filled are skipped.
        If Not skPathSegments Is Nothing Then

            For i = 0 To skPathSegments.Length - 1
                If Not skPathSegments(i) Is Nothing Then
                    ReleaseComObject(skPathSegments(i))
                    skPathSegments(i) = Nothing
                End If
            Next i
        End If

        If Not rawBodies2 Is Nothing Then

            ' Only filled when the active part was checked for bodies. It is then released element
            ' by element.
            For body = 0 To rawBodies2.Length - 1
                If Not rawBodies2(body) Is Nothing Then
                    ReleaseComObject(rawBodies2(body))
                    rawBodies2(body) = Nothing

                End If
            Next body
        End If

    End Sub

End Module
End Namespace
