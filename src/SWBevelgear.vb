' Builds a bevel gear solid in SolidWorks from the values held in bevelgear, once PointDataCheck
' has accepted its point data. Swbevelgear reuses or creates an empty part, then sketches and
' revolves a blank whose outline depends on the cap dimensions. It cuts one tooth gap as a cut
' blend through five profile sketches from ProfilerzeugenBevelgear and four 3D guide splines. The
' gap is circular-patterned about an axis from Getaxis, an optional bore is cut, the result goes
' to SavedatatoCAD, and three revolved reference surfaces can be added. Getpreftoggle runs before
' the model work and Setpreftoggle on every exit after it.
Imports SolidWorks.Interop
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW

    ''' <summary>
    ''' Every millimetre value from bevelgear is divided by 1000 to give API metres, and every
    ''' diameter by 2000 to give a radius in metres, so a 40 mm diameter becomes a 0.02 m sketch
    ''' coordinate. The two early returns before Getpreftoggle leave no document changed.
    ''' </summary>
    Sub Swbevelgear()

        Dim Part As SldWorks.ModelDoc2
        Dim swModelView As SldWorks.ModelView
        Dim Sketch As SldWorks.SketchManager = Nothing
        Dim SelectionMgr As SldWorks.SelectionMgr = Nothing
        Dim swModelDocExt As SldWorks.ModelDocExtension = Nothing
        Dim firstFeature As Object = Nothing
        Dim refPlanes(2) As SldWorks.RefPlane
        Dim Select_Data As SldWorks.SelectData = Nothing
        Dim SwCallout As SldWorks.Callout = Nothing
        Dim SwLine As SldWorks.SketchLine = Nothing
        Dim swFeatMgr As SldWorks.FeatureManager = Nothing
        ' Each guide-point array holds 15 doubles: five points of x, y, z, one point for each of
        ' the five profile sketches, in the flat layout CreateSpline2 expects.
        Dim uebergangskegelSketchArray(4) As SldWorks.Sketch
        Dim kopfabrundungBodySketch_left(14) As Double
        Dim hauptschneideBodySketch_left(14) As Double
        Dim hauptschneideBodySketch_right(14) As Double
        Dim kopfabrundungBodySketch_right(14) As Double
        ' Four 3D sketches, one spline each, selected later as guide curves of the cut blend.
        Dim bodySketchArray(3) As SldWorks.Sketch
        Dim cutBlend As Object
        Dim Fertigungsachse As Object

        Dim swFeature As SldWorks.Feature = Nothing

        ' numToothCuts is the full tooth count and sets the angular pitch; patternCount is how
        ' many instances of the cut the circular pattern makes.
        Dim numToothCuts As Integer
        Dim patternCount As Integer

        ' Holds tB - tH in millimetres while the blank is sketched; the surface section later
        ' reuses it as an x coordinate in metres.
        Dim oX As Double
        Dim searchCount As Short
        Dim planeFound As Boolean

        Dim planename1 As String = ""
        Dim planename2 As String = ""
        Dim planename3 As String = ""

        Dim messages As New List(Of String)

        ' CheckBevelGearPointData returns True when it has added problems to messages. Each entry
        ' is a text key translated by lang.getText, and entries are joined by a blank line, so two
        ' keys give the first text, two newlines, then the second.
        If PointDataCheck.CheckBevelGearPointData(messages) Then
            Dim message As String = ""

            For i = 0 To messages.Count - 1
                message &= lang.getText(messages(i))
                If i < messages.Count - 1 Then
                    message &= vbNewLine
                    message &= vbNewLine
                End If
            Next

            MsgBox(message, Title:=msgboxHeadline)
            Return
        End If

        '' open new part
        Part = SWApp.ActiveDoc
        Dim fileLocation = ""

        ' The active document is reused only when it is a part with no bodies. Another document
        ' type, a part that already has bodies, or no open document leads to a new part from the
        ' user's default part template.
        If Not Part Is Nothing Then
            If Part.GetType = swDocumentTypes_e.swDocPART Then
                SelectionMgr = Part.SelectionManager
                If Not CType(Part.GetBodies2(swBodyType_e.swAllBodies, True), Object()) Is Nothing Then
                    fileLocation = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                    Part = SWApp.NewDocument(fileLocation, 0, 0, 0)
                End If
            Else
                fileLocation = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                Part = SWApp.NewDocument(fileLocation, 0, 0, 0)
            End If
        Else
            fileLocation = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
            Part = SWApp.NewDocument(fileLocation, 0, 0, 0)
        End If

        ' The message shows the template path that NewDocument was given.
        If Part Is Nothing Then
            MsgBox(lang.getText("err_part") & vbNewLine & lang.getText("err_template") & " " & fileLocation, Title:=msgboxHeadline)
            Return
        End If

        ' Getpreftoggle is paired with Setpreftoggle. From here on, every exit calls
        ' Setpreftoggle: the wrong-axis return, the normal end and the Catch block.
        Getpreftoggle()

        swModelView = Part.ActiveView

        '''check the up axis orientation of the view (prerequisite)
        If Not swModelView.UpAxisFlyout = swUpAxisFlyout_e.swUpAxisFlyout_Y Then
            MsgBox(lang.getText("msg_wrong_axis_orientation"), Title:=msgboxHeadline)
            Setpreftoggle()
            Return
        End If


        ' Shown modally only while bMessageGE is False and disposed right after closing; the build
        ' then continues however the dialog was closed.
        If Not bMessageGE Then
            Dim kennenlerndialogForm As New frmMessageGE
            kennenlerndialogForm.StartPosition = FormStartPosition.CenterParent
            With kennenlerndialogForm
                .setText(lang.getText("msg_keineFertigung"), lang.getText("msg_GearEngineer"))

                .ShowDialog()
                .Dispose()
            End With
        End If

        Try

            '' Falls ein Teilkörper generiert werden soll, muss die Anzahl der Zähne anhand der Zähnezahl berechnet werden
            If bevelgear.isRitzel Then
                numToothCuts = bevelgear.teethCount_ritzel
            Else
                numToothCuts = bevelgear.teethCount_rad
            End If

            ' The clamp keeps the count between 2 and numToothCuts. With 20 teeth, toothCount 0
            ' gives 1 and is raised to 2, toothCount 30 gives 31 and is cut to 20, and toothCount
            ' 4 gives 5.
            If Not useToothCount Then
                patternCount = numToothCuts
            Else
                patternCount = toothCount + 1
                If patternCount < 2 Then
                    patternCount = 2
                ElseIf patternCount > numToothCuts Then
                    patternCount = numToothCuts
                End If
            End If

            ' oX is the axial position, in millimetres, where the blank outline leaves and rejoins
            ' the axis.
            oX = bevelgear.tB - bevelgear.tH
            swFeatMgr = Part.FeatureManager
            Sketch = Part.SketchManager
            swModelDocExt = Part.Extension

            ' Grid options are set with all flags False before any sketch is made.
            Part.GridOptions(False, 1, False, False, 1, 1, False, False, 1, False)

            '' Attempt to get first feature
            firstFeature = Part.FirstFeature()
            ' The three searches share firstFeature, and each resumes where the previous one
            ' stopped. planename1 to planename3 are therefore the first three RefPlane features
            ' after the first feature, in tree order. Each search gives up after 29 steps.
            searchCount = 1
            planeFound = False

            Do While (Not planeFound) And (searchCount < 30)
                '' First feature returns standard ref plane
                If (Not firstFeature Is Nothing) Then
                    firstFeature = firstFeature.GetNextFeature
                    If (Not firstFeature Is Nothing) Then
                        If firstFeature.GetTypeName = "RefPlane" Then
                            planeFound = True
                            planename1 = firstFeature.name
                            refPlanes(0) = firstFeature.GetSpecificFeature2
                        End If
                    End If
                End If
                searchCount = searchCount + 1
            Loop

            searchCount = 1
            planeFound = False

            Do While (Not planeFound) And (searchCount < 30)
                '' First feature returns standard ref plane
                If (Not firstFeature Is Nothing) Then
                    firstFeature = firstFeature.GetNextFeature
                    If (Not firstFeature Is Nothing) Then
                        If firstFeature.GetTypeName = "RefPlane" Then
                            planeFound = True
                            planename2 = firstFeature.name
                            refPlanes(1) = firstFeature.GetSpecificFeature2
                        End If
                    End If
                End If
                searchCount = searchCount + 1
            Loop

            searchCount = 1
            planeFound = False

            Do While (Not planeFound) And (searchCount < 30)
                '' First feature returns standard ref plane
                If (Not firstFeature Is Nothing) Then
                    firstFeature = firstFeature.GetNextFeature
                    If (Not firstFeature Is Nothing) Then
                        If firstFeature.GetTypeName = "RefPlane" Then
                            planeFound = True
                            planename3 = firstFeature.name
                            refPlanes(2) = firstFeature.GetSpecificFeature2
                        End If
                    End If
                End If
                searchCount = searchCount + 1
            Loop

            SelectionMgr = Part.SelectionManager
            Select_Data = SelectionMgr.CreateSelectData

            ''auswahl zur skizze erzeugung
            Sketch.AddToDB = True

            '' bezugskegel sketch select on default reference plane
            swModelDocExt.SelectByID2(planename1, "PLANE", 0, 0, 0, False, 0, SwCallout, 0)
            ' AddToDB was set True just above, so entities go into the sketch without snapping or
            ' inferencing changing the computed coordinates. It stays on until just before
            ' SavedatatoCAD, and the Catch block also turns it off.
            Sketch.InsertSketch(True)

            ' The first line runs along the axis from y = oX to y = tB. Each later CreateLine
            ' starts at the previous line's end point (GetEndPoint2), which chains a closed
            ' outline back to (0, oX).
            SwLine = Sketch.CreateLine(0, oX / 1000, 0, 0, bevelgear.tB / 1000, 0)

            ''pitchangle
            Dim pitchAngle As Double

            If bevelgear.isRitzel Then
                pitchAngle = bevelgear.pitchAngle_ritzel
            Else
                pitchAngle = bevelgear.pitchAngle_rad
            End If

            ' With no cap, the outline steps straight out at height tB. Example: outerTipCone 100,
            ' tE 10 and pitchAngle 45° give tan 1, so z = 50 - 10 = 40 and the point is x = 0.04
            ' m.
            If (bevelgear.lR = 0 Or bevelgear.dR = 0) And bevelgear.lB = 0 Then 'Fall 1, hier fehlt die Kappe komplett
                Dim z As Double = bevelgear.outerTipCone / 2 - bevelgear.tE / Math.Tan(pitchAngle / 180 * Math.PI)

                SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                               SwLine.GetEndPoint2.y, 0, z / 1000, bevelgear.tB / 1000, 0)

            Else
                ' When both lR and dR are set, the outline goes out to radius dR/2 at tB. If dB
                ' differs from dR, it then drops to tB - tBB + lB so the next step can start at
                ' the bore-side shoulder.
                If bevelgear.lR > 0 And bevelgear.dR > 0 Then
                    SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                                   SwLine.GetEndPoint2.y, 0, bevelgear.dR / 2000, bevelgear.tB / 1000, 0)
                    If Not bevelgear.dB = bevelgear.dR Then
                        Dim z As Double = bevelgear.tB - bevelgear.tBB + bevelgear.lB

                        SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                                   SwLine.GetEndPoint2.y, 0, bevelgear.dR / 2000, z / 1000, 0)
                    End If
                End If

                ' The shoulder of diameter dB starts at tB - tBB + lB when the dR step exists, or
                ' at tB otherwise. It always ends at tB - tBB.
                If bevelgear.lB > 0 Then
                    Dim z As Double
                    If bevelgear.lR > 0 And bevelgear.dR > 0 Then
                        z = bevelgear.tB - bevelgear.tBB + bevelgear.lB
                    Else
                        z = bevelgear.tB
                    End If
                    SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                               SwLine.GetEndPoint2.y, 0, bevelgear.dB / 2000, z / 1000, 0)

                    z = bevelgear.tB - bevelgear.tBB

                    SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                               SwLine.GetEndPoint2.y, 0, bevelgear.dB / 2000, z / 1000, 0)
                End If


            End If

            '' rest of sketch
            Dim z2 As Double = bevelgear.LA + bevelgear.LW
            ' Whichever cap case ran, the outline continues from its last point to the outer tip
            ' cone radius at height LA + LW.
            SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                       SwLine.GetEndPoint2.y, 0, bevelgear.outerTipCone / 2000, z2 / 1000, 0)

#Region "LW"

            ' With kopfkuerzung set, the edge bends at a point offset by bk along angle delta_aik
            ' from (d_aik/2, LW). Example: delta_aik 30° and bk 4 add sin·4 = 2 to the radius and
            ' cos·4 ≈ 3.464 to the height before returning to d_aik/2 at LW.
            If bevelgear.kopfkuerzung Then
                Dim z1 As Double = bevelgear.d_aik / 2 + Math.Sin(bevelgear.delta_aik / 180 * Math.PI) * bevelgear.bk
                Dim y As Double = bevelgear.LW + Math.Cos(bevelgear.delta_aik / 180 * Math.PI) * bevelgear.bk

                ''Mit Grundverschiebung
                SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                               SwLine.GetEndPoint2.y, 0, z1 / 1000, y / 1000, 0)

                SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                               SwLine.GetEndPoint2.y, 0, bevelgear.d_aik / 2000, bevelgear.LW / 1000, 0)
            Else
                SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                               SwLine.GetEndPoint2.y, 0, bevelgear.innerTipCone / 2000, bevelgear.LW / 1000, 0)
            End If
#End Region
            ' z3 is the axial gap between oX and LW. When it is zero the outline goes straight to
            ' the axis from the tip cone point.
            Dim z3 As Double = oX - bevelgear.LW

            If z3 <> 0 Then
                ' Example: innerTipCone 60, z3 5 and pitchAngle 45° give tan(45°) = 1, so the
                ' radius is 30 - 5 = 25, drawn at x = 0.025 m, y = oX.
                z3 = bevelgear.innerTipCone / 2 - z3 * Math.Tan(Math.PI / 2 - pitchAngle / 180 * Math.PI)

                SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                           SwLine.GetEndPoint2.y, 0, z3 / 1000, oX / 1000, 0)
            End If

            ' Closes the outline on the axis at y = oX, the start point of the first line.
            SwLine = Sketch.CreateLine(SwLine.GetEndPoint2.x,
                                       SwLine.GetEndPoint2.y, 0, 0, oX / 1000, 0)

            '' referenceline
            SwLine = Sketch.CreateLine(0, 0, 0, 0, 0.001, 0)

            ' The 1 mm line on the y axis is construction geometry, so it is not part of the
            ' closed profile. The revolve that follows turns the profile a full 2π about it to
            ' form the blank.
            SwLine.ConstructionGeometry = True

            '' kegelsketch revolve
            swFeatMgr.FeatureRevolve2(True, True, False, False, False, False, 0, 0, 2 * Pi,
                                      0, False, False, 0, 0, 0, 0, 0, False, False, True)

            Part.ClearSelection2(True)

            ' Profile index i runs 0 to 4 and must match the guide-point index used below, because
            ' each guide spline passes through one point per profile. The selection is cleared
            ' before each profile is built.
            For i = 0 To 4
                uebergangskegelSketchArray(i) = ProfilerzeugenBevelgear(i, Part)

                Part.ClearSelection2(True)
            Next

            Dim point As Point3D

            ' Each guide point is the last entry of its point array for profile i. Its coordinates
            ' go to slots i*3 to i*3+2; for i = 2 that is slots 6, 7 and 8.
            For i = 0 To 4
                point = bevelgear.kopfabrundungLeftPunkteArray(i)(bevelgear.kopfabrundungLeftPunkteArray(i).Length - 1)

                kopfabrundungBodySketch_left(i * 3) = point.x / 1000
                kopfabrundungBodySketch_left(i * 3 + 1) = point.y / 1000
                kopfabrundungBodySketch_left(i * 3 + 2) = point.z / 1000

                point = bevelgear.hauptschneideLeftPunkteArray(i)(bevelgear.hauptschneideLeftPunkteArray(i).Length - 1)
                hauptschneideBodySketch_left(i * 3) = point.x / 1000
                hauptschneideBodySketch_left(i * 3 + 1) = point.y / 1000
                hauptschneideBodySketch_left(i * 3 + 2) = point.z / 1000

                point = bevelgear.hauptschneideRightPunkteArray(i)(bevelgear.hauptschneideRightPunkteArray(i).Length - 1)
                hauptschneideBodySketch_right(i * 3) = point.x / 1000
                hauptschneideBodySketch_right(i * 3 + 1) = point.y / 1000
                hauptschneideBodySketch_right(i * 3 + 2) = point.z / 1000

                point = bevelgear.kopfabrundungRightPunkteArray(i)(bevelgear.kopfabrundungRightPunkteArray(i).Length - 1)
                kopfabrundungBodySketch_right(i * 3) = point.x / 1000
                kopfabrundungBodySketch_right(i * 3 + 1) = point.y / 1000
                kopfabrundungBodySketch_right(i * 3 + 2) = point.z / 1000
            Next

            ' Insert3DSketch(True) opens and then closes a 3D sketch, so each spline ends up in a
            ' sketch of its own. ActiveSketch is read while that sketch is open.
            Sketch.Insert3DSketch(True)

            Sketch.CreateSpline2(kopfabrundungBodySketch_left, False)

            bodySketchArray(0) = Sketch.ActiveSketch

            Sketch.Insert3DSketch(True)

            Part.ClearSelection2(True)

            Sketch.Insert3DSketch(True)

            bodySketchArray(1) = Sketch.ActiveSketch

            Sketch.CreateSpline2(hauptschneideBodySketch_left, False)

            Sketch.Insert3DSketch(True)

            Part.ClearSelection2(True)

            Sketch.Insert3DSketch(True)

            bodySketchArray(2) = Sketch.ActiveSketch

            Sketch.CreateSpline2(hauptschneideBodySketch_right, False)

            Sketch.Insert3DSketch(True)

            Part.ClearSelection2(True)

            Sketch.Insert3DSketch(True)

            bodySketchArray(3) = Sketch.ActiveSketch

            Sketch.CreateSpline2(kopfabrundungBodySketch_right, False)

            Sketch.Insert3DSketch(True)

            Part.ClearSelection2(True)

            ' Profiles are selected with mark 1 and guide curves with mark 2, which is how
            ' InsertCutBlend tells them apart. Only the first selection has Append False,
            ' replacing whatever was selected before.
            swModelDocExt.SelectByID2(uebergangskegelSketchArray(0).name, "SKETCH", 0, 0, 0, False, 1, SwCallout, 0)

            For i = 1 To 4
                swModelDocExt.SelectByID2(uebergangskegelSketchArray(i).name, "SKETCH", 0, 0, 0, True, 1, SwCallout, 0)
            Next

            swModelDocExt.SelectByID2(bodySketchArray(0).name, "SKETCH", 0, 0, 0, True, 2, Nothing, 0)

            swModelDocExt.SelectByID2(bodySketchArray(1).name, "SKETCH", 0, 0, 0, True, 2, Nothing, 0)

            swModelDocExt.SelectByID2(bodySketchArray(2).name, "SKETCH", 0, 0, 0, True, 2, Nothing, 0)

            swModelDocExt.SelectByID2(bodySketchArray(3).name, "SKETCH", 0, 0, 0, True, 2, Nothing, 0)

            '' Körper erzeugen
            swFeatMgr.InsertCutBlend(False, False, False, 1, 0, 0, False, 0, 0, 0, True, True)

            SelectionMgr = Part.SelectionManager
            ' The cut blend just created is read from the selection and kept as cutBlend. It is
            ' then used for the pattern and for SavedatatoCAD.
            cutBlend = SelectionMgr.GetSelectedObject6(1, -1)
            ' Settgltempaxis runs before Getaxis, and Setbacktgltempaxis runs after the pattern
            ' and the bore. Getaxis receives the first and third plane names found above.
            Call Settgltempaxis(Part)
            Fertigungsachse = Getaxis(Part, planename1, planename3)

            ' The cut blend is selected with mark 4 as the feature to pattern, and the axis is
            ' appended with mark 1 as the pattern direction.
            Part.Extension.SelectByID2(cutBlend.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)

            Part.Extension.SelectByID2(Fertigungsachse.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)

            ' FeatureCircularPattern2 below places patternCount instances spaced 2π/numToothCuts
            ' apart. With 20 teeth the spacing is 0.31416 rad, so a patternCount of 5 covers five
            ' adjacent gaps and 20 covers the whole circumference.
            Part.ActivateSelectedFeature()

            '' circular pattern
            swFeatMgr.FeatureCircularPattern2(patternCount,
                                              2 * Pi / numToothCuts, False, "PatDir", False)

            Part.ClearSelection2(True)


            ' The axis is selected alone, with Append False, and then suppressed by EditSuppress2.
            Part.Extension.SelectByID2(Fertigungsachse.name, "AXIS", 0, 0, 0, False, 0, Nothing, 0)

            '' suppress the axis
            Part.EditSuppress2()

            Part.ClearSelection2(True)


            ' A bore is cut only for a positive diameter. It is a circle on the second plane
            ' found, cut through all; a 20 mm bore gives a 0.01 m radius.
            If bevelgear.bohrungsdurchmesser > 0 Then
                swModelDocExt.SelectByID2(planename2, "PLANE", 0, 0, 0, False, 0, SwCallout, 0)

                Part.SketchManager.InsertSketch(True)
                Part.SketchManager.CreateCircleByRadius(0, 0, 0, bevelgear.bohrungsdurchmesser / 2000)
                swFeatMgr.FeatureCut3(True, False, True, swEndConditions_e.swEndCondThroughAll, 0, 0, 0,
                                      False, False, False, False, 0, 0, False, False, False, False,
                                      False, True, True, False, False, False, swStartConditions_e.swStartSketchPlane, 0, False)
            End If

            '' complete object selection deactivation
            Part.ClearSelection2(True)

            Call Setbacktgltempaxis(Part)

            Part.ClearSelection2(True)

            '' isometric view
            Part.ShowNamedView2("*Isometrisch", 7)
            ' Shows the named view with id 7, then zooms to fit the finished gear.
            Part.ViewZoomtofit2()

            '' deactivate sketch creation
            Part.SketchManager.AddToDB = False

            Call SavedatatoCAD(Part, cutBlend, bevelgear.XML_Data)

            '' Surface erzeugen
            If showSurface Then
                ' Each of the three reference surfaces is one line, revolved as a surface about
                ' the axis from Getaxis. From here firstFeature holds that axis. The configuration
                ' names are read once and used for all three surfaces.
                Dim configNames = Part.GetConfigurationNames

                '' select default reference plane
                swModelDocExt.SelectByID2(planename1, "PLANE", 0, 0, 0, False, 0, SwCallout, 0)
                Part.SketchManager.InsertSketch(True)
                firstFeature = Getaxis(Part, planename1, planename3)

                'zahnkopfkreis
                Dim y As Double = bevelgear.LA + bevelgear.LW

                ' The tip cone line runs from radius outerTipCone/2 at height LA + LW, drawn on
                ' the negative x side, to the axis at -distances_faceApexBeyondCrossingPoint.
                Sketch.CreateLine(bevelgear.outerTipCone / -2000,
                                  y / 1000, 0, 0,
                                  bevelgear.distances_faceApexBeyondCrossingPoint / -1000, 0)

                ' Mark 16 tells FeatureRevolve2 that the appended axis is the axis of revolution.
                Part.Extension.SelectByID2(firstFeature.name, "AXIS", 0, 0, 0, True, 16, Nothing,
                                           0)
                swFeatMgr.FeatureRevolve2(True, False, False, False, False, False, 0, 0, 6.2831853071796, 0, False, False, 0,
                                           0, 0, 0, 0, True, True, True)
                ' The new surface feature is read from the selection. The same nine material
                ' property values are written to it for every configuration, and the other two
                ' surfaces get the same values.
                swFeature = Part.SelectionManager.GetSelectedObject6(1, -1)
                Dim customPropValues = swFeature.GetMaterialPropertyValues2(swInConfigurationOpts_e.swSpecifyConfiguration, configNames)
                customPropValues(0) = 0
                customPropValues(1) = 0.55686
                customPropValues(2) = 0.51373
                customPropValues(3) = 0.5
                customPropValues(4) = 0.5
                customPropValues(5) = 0.5
                customPropValues(6) = 0.5
                customPropValues(7) = 0.5
                customPropValues(8) = 0.5
                swFeature.SetMaterialPropertyValues2(customPropValues, swInConfigurationOpts_e.swSpecifyConfiguration, configNames)

                Part.ClearSelection2(True)

                '' select default reference plane
                swModelDocExt.SelectByID2(planename1, "PLANE", 0, 0, 0, False, 0, SwCallout, 0)
                Part.SketchManager.InsertSketch(True)

                'teilkegel
                Dim oY As Double

                ' oX and oY are reused here in metres. The pitch cone starts at radius
                ' pitchDiameter_outer/2 on the negative x side, at height
                ' cos(pitchAngle)·coneDistance_outer; pitchAngle 60° and coneDistance 100 give
                ' 0.5·100/1000 = 0.05 m.
                If bevelgear.isRitzel Then
                    oX = bevelgear.pitchDiameter_outer_ritzel / -2000
                    oY = Math.Cos(bevelgear.pitchAngle_ritzel / 180 * Math.PI) * bevelgear.coneDistance_outer_ritzel / 1000
                Else
                    oX = bevelgear.pitchDiameter_outer_rad / -2000
                    oY = Math.Cos(bevelgear.pitchAngle_rad / 180 * Math.PI) * bevelgear.coneDistance_outer_rad / 1000
                End If

                Sketch.CreateLine(oX, oY, 0, 0,
                                  bevelgear.distances_pitchApexBeyondCrossingPoint / -1000, 0)

                Part.Extension.SelectByID2(firstFeature.name, "AXIS", 0, 0, 0, True, 16, Nothing, 0)
                swFeatMgr.FeatureRevolve2(True, False, False, False, False, False, 0, 0, 6.2831853071796, 0, False, False, 0,
                                           0, 0, 0, 0, True, True, True)

                swFeature = Part.SelectionManager.GetSelectedObject6(1, -1)
                customPropValues = swFeature.GetMaterialPropertyValues2(swInConfigurationOpts_e.swSpecifyConfiguration, configNames)
                customPropValues(0) = 0
                customPropValues(1) = 0.55686
                customPropValues(2) = 0.51373
                customPropValues(3) = 0.5
                customPropValues(4) = 0.5
                customPropValues(5) = 0.5
                customPropValues(6) = 0.5
                customPropValues(7) = 0.5
                customPropValues(8) = 0.5
                swFeature.SetMaterialPropertyValues2(customPropValues, swInConfigurationOpts_e.swSpecifyConfiguration, configNames)

                Part.ClearSelection2(True)

                '' select default reference plane
                swModelDocExt.SelectByID2(planename1, "PLANE", 0, 0, 0, False, 0, SwCallout, 0)
                Part.SketchManager.InsertSketch(True)

                'zahnfußkreis
                If bevelgear.isRitzel Then
                    ' The root cone starts above the pitch cone point by
                    ' sin(pitchAngle)·dedendum_outer. Example: 30° and 5 mm add 0.5·5/1000 =
                    ' 0.0025 m to oY.
                    oY = oY + Math.Sin(bevelgear.pitchAngle_ritzel / 180 * Math.PI) * bevelgear.dedendum_outer_ritzel / 1000
                Else
                    oY = oY + Math.Sin(bevelgear.pitchAngle_rad / 180 * Math.PI) * bevelgear.dedendum_outer_rad / 1000
                End If

                ' The root cone line ends on the axis at -distances_rootApexBeyondCrossingPoint
                ' and is revolved like the other two surfaces.
                Sketch.CreateLine(bevelgear.outerRootCone / -2000, oY, 0, 0,
                                  bevelgear.distances_rootApexBeyondCrossingPoint / -1000, 0)

                Part.Extension.SelectByID2(firstFeature.name, "AXIS", 0, 0, 0, True, 16, Nothing, 0)
                swFeatMgr.FeatureRevolve2(True, False, False, False, False, False, 0, 0, 6.2831853071796, 0, False, False, 0,
                                           0, 0, 0, 0, True, True, True)

                swFeature = Part.SelectionManager.GetSelectedObject6(1, -1)
                customPropValues = swFeature.GetMaterialPropertyValues2(swInConfigurationOpts_e.swSpecifyConfiguration, configNames)
                customPropValues(0) = 0
                customPropValues(1) = 0.55686
                customPropValues(2) = 0.51373
                customPropValues(3) = 0.5
                customPropValues(4) = 0.5
                customPropValues(5) = 0.5
                customPropValues(6) = 0.5
                customPropValues(7) = 0.5
                customPropValues(8) = 0.5
                swFeature.SetMaterialPropertyValues2(customPropValues, swInConfigurationOpts_e.swSpecifyConfiguration, configNames)


                Part.ClearSelection2(True)

            End If

            '' active part settings restore
            Call Setpreftoggle()

            '' complete object selection deactivation
            Part.ClearSelection2(True)

        Catch ex As Exception
            ' After the message, AddToDB is turned off and preferences are restored. Execution
            ' then falls through to the release block, as on the normal path.
            MsgBox("Error: " + Err.Description + ", Errornummer: " & Err.Number,
                    Title:=msgboxHeadline)
            Part.SketchManager.AddToDB = False
            Call Setpreftoggle()
        End Try
        '----------------------------------Release resources------------------------------------------
        If Not Part Is Nothing Then
            ' This block runs after both the normal path and the Catch path, because it lies
            ' outside the Try. firstFeature may hold a plane feature or the axis from the surface
            ' section.
            ReleaseComObject(Part)
            Part = Nothing
        End If

        If Not swModelView Is Nothing Then
            ReleaseComObject(swModelView)
            Part = Nothing
        End If

        If Not swFeatMgr Is Nothing Then
            ReleaseComObject(swFeatMgr)
            swFeatMgr = Nothing
        End If

        If Not Sketch Is Nothing Then
            ReleaseComObject(Sketch)
            Sketch = Nothing
        End If

        If Not swModelDocExt Is Nothing Then
            ReleaseComObject(swModelDocExt)
            swModelDocExt = Nothing
        End If

        If Not firstFeature Is Nothing Then
            ReleaseComObject(firstFeature)
            firstFeature = Nothing
        End If

        If Not SelectionMgr Is Nothing Then
            ReleaseComObject(SelectionMgr)
            SelectionMgr = Nothing
        End If

        If Not Select_Data Is Nothing Then
            ReleaseComObject(Select_Data)
            Select_Data = Nothing
        End If

        If Not SwCallout Is Nothing Then
            ReleaseComObject(SwCallout)
            SwCallout = Nothing
        End If

        If Not SwLine Is Nothing Then
            ReleaseComObject(SwLine)
            SwLine = Nothing
        End If

        If Not swFeature Is Nothing Then
            ReleaseComObject(swFeature)
            swFeature = Nothing
        End If

        ' Releases whichever of the three plane features were found.
        If Not refPlanes Is Nothing Then
            For i = 0 To refPlanes.Length - 1
                If Not refPlanes(i) Is Nothing Then
                    ReleaseComObject(refPlanes(i))
                    refPlanes(i) = Nothing
                End If
            Next
        End If
    End Sub


End Module
End Namespace
