' Builds a toothed bar as a solid in SolidWorks from the shared gear settings. It picks or creates
' a part document, finds the first three reference planes in the feature tree, and uses their
' names for every later selection. A round bar, optionally flattened, or a rectangular bar is
' extruded first. One tooth-gap profile is then sketched and cut, either straight through or swept
' along a slanted line on a helper plane when beta is not zero. The cut features are linearly
' patterned along an axis at the pitch, and the preferences, sketch mode and temporary axes are
' restored in pairs. The data is stored with the part, and the COM objects are released after the
' Try block whether or not it failed.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW


    ''' <summary>
    ''' All dimensions come from the shared gear object in millimetres and are divided by 1000 for
    ''' the API, which works in metres; unsuitable states show a message and return instead of
    ''' throwing.
    ''' </summary>
    Public Sub SwGearRack()
        Dim Part As ModelDoc2
        Dim ModView As ModelView
        Dim SMgr As Object = Nothing
        Dim skman As SketchManager = Nothing 'sketch manager
        Dim Modext As ModelDocExtension = Nothing
        Dim firstfeat As Object = Nothing
        Dim body() As Object = Nothing
        ' Only the names of the found planes are used for selection; the plane objects are kept
        ' just so they can be released at the end.
        Dim refplanes(2) As RefPlane
        Dim selData As SelectData = Nothing
        Dim Callout As Callout = Nothing
        Dim RefPlane As Object = Nothing
        Dim sketch As Object = Nothing
        ' Slot 0 holds the tooth-gap cut. Slot 1 is filled only by the second half-sweep of a
        ' helical round bar below version 25, and every filled slot is patterned.
        Dim Cutprofiles(1) As Object
        Dim wirbelsketch As Object = Nothing
        Dim Gearaxis As Object = Nothing
        Dim a As Integer
        ' Set once the temporary axes are switched on, so the error handler undoes that only when
        ' it actually happened.
        Dim tempAxesShown As Boolean = False

        Dim planename1 As String = ""
        Dim planename2 As String = ""
        Dim planename3 As String = ""
        Dim aint As Integer
        Dim rotation(2) As Integer
        Dim xToothCut As Double
        Dim barRadius As Double
        Dim dista As Double
        Dim distj As Double
        Dim distb As Double
        Dim distoffset As Double
        Dim patternCount As Integer
        Dim Templatepath As String

        If SWApp IsNot Nothing Then
            SWApp.Visible = True
        Else
            MsgBox(lang.getText("msg_swnotfound"), , msgboxHeadline)
            Exit Sub
        End If

        Part = SWApp.ActiveDoc   'SW-Funktion Gibt die Aktuelle Komponente zurück
        Templatepath = ""

        ' An active part is reused only when it has no bodies. A part with bodies, another
        ' document type or no document at all leads to a new part from the default part template.
        If Not Part Is Nothing Then
            If Part.GetType = swDocumentTypes_e.swDocPART Then
                SMgr = Part.SelectionManager
                body = Part.GetBodies2(swBodyType_e.swAllBodies, True)
                If Not body Is Nothing Then
                    Templatepath = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart) 'SW-Funktion Gibt den Part Template Path zurück.
                    Part = SWApp.NewDocument(Templatepath, 0, 0, 0)
                End If
            Else
                Templatepath = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart) 'SW-Funktion Gibt den Part Template Path zurück.
                Part = SWApp.NewDocument(Templatepath, 0, 0, 0)
            End If
        Else
            Templatepath = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart) 'SW-Funktion Gibt den Part Template Path zurück.
            Part = SWApp.NewDocument(Templatepath, 0, 0, 0)
        End If

        ' The template path is shown because a failed NewDocument leaves Part as Nothing.
        If Part Is Nothing Then
            MsgBox(lang.getText("err_part") & vbCrLf & lang.getText("err_template") & " " & Templatepath, , msgboxHeadline)
            Exit Sub
        End If

        ' Getpreftoggle runs before the orientation check, so the early exit below must call
        ' Setpreftoggle; the success and error paths do the same.
        Getpreftoggle()

        ModView = Part.ActiveView


        ' The sketch coordinates below assume Y is the up axis, so any other up-axis setting
        ' refuses the build.
        If ModView.UpAxisFlyout <> swUpAxisFlyout_e.swUpAxisFlyout_Y Then
            MsgBox(lang.getText("msg_wrong_axis_orientation"), , msgboxHeadline)
            Setpreftoggle()
            Exit Sub
        End If

        'MAIN

        Try
            ' The count is teeth plus one, clamped. toothCount 0 gives 1, which is raised to 2.
            ' With z = 20, toothCount 30 gives 31, which is cut to 21, the same as the default |z|
            ' + 1.
            If useToothCount = True Then

                patternCount = toothCount + 1

                If patternCount < 2 Then
                    patternCount = 2
                ElseIf patternCount > Math.Abs(gear.z) + 1 Then
                    patternCount = Math.Abs(gear.z) + 1
                End If
            Else
                patternCount = Math.Abs(gear.z) + 1
            End If

            dista = 0
            ' Half the tip diameter plus the bar height, in metres: d_a = 50 and d_a_Zahnstange =
            ' 30 give (25 + 30) / 1000 = 0.055. Both distb and dista go to Profilerzeugen.
            distb = (Math.Abs(gear.d_a / 2) + gear.d_a_Zahnstange) / 1000
            skman = Part.SketchManager
            Modext = Part.Extension
            ' Grid display and snapping are turned off so that sketch points are not pulled onto
            ' grid positions.
            Part.GridOptions(False, 1, False, False, 1, 1, False, False, 1.0, False)
            firstfeat = Part.FirstFeature

            ' The three loops share firstfeat and each continues where the previous one stopped,
            ' so they find the first, second and third RefPlane in tree order. The first feature
            ' itself is skipped because GetNextFeature runs before the type test. Each loop checks
            ' at most 29 further features.
            For a = 1 To 29
                If (firstfeat IsNot Nothing) Then
                    firstfeat = firstfeat.GetNextFeature
                    If Not firstfeat Is Nothing Then
                        If firstfeat.GetTypeName = "RefPlane" Then
                            planename1 = firstfeat.name
                            refplanes(0) = firstfeat.GetSpecificFeature2
                            Exit For
                        End If
                    End If
                End If
            Next

            For a = 1 To 29
                If (firstfeat IsNot Nothing) Then
                    firstfeat = firstfeat.GetNextFeature
                    If Not firstfeat Is Nothing Then
                        If firstfeat.GetTypeName = "RefPlane" Then
                            planename2 = firstfeat.name
                            refplanes(1) = firstfeat.GetSpecificFeature2
                            Exit For
                        End If
                    End If
                End If
            Next

            For a = 1 To 29
                If (firstfeat IsNot Nothing) Then
                    firstfeat = firstfeat.GetNextFeature
                    If Not firstfeat Is Nothing Then
                        If firstfeat.GetTypeName = "RefPlane" Then
                            planename3 = firstfeat.name
                            refplanes(2) = firstfeat.GetSpecificFeature2
                            Exit For
                        End If
                    End If
                End If
            Next


            ' Grundkörper Profil
            SMgr = Part.SelectionManager
            selData = SMgr.CreateSelectData
            ' With AddToDB on, sketch entities go straight in at the given coordinates without
            ' inference snapping. It is switched off again on both the success and error paths.
            skman.AddToDB = True

            If gear.radiusOrHoehe = True Then
                Modext.SelectByID2(planename3, "PLANE", 0, 0, 0, False, aint, Callout, 0)
                skman.InsertSketch(True)
                ' The radius is half the summed heights in metres: 30 + 2 gives 0.016 m. The
                ' circle is centred on the origin and extruded laengeZahnstange long.
                barRadius = (gear.d_a_Zahnstange + gear.hoeheAbflachung) / 2000
                skman.CreateCircleByRadius(0, 0, 0, barRadius)
                Part.FeatureManager.FeatureExtrusion2(True, False, False, 0, 0, gear.laengeZahnstange / 1000, 0.0, False, False, False,
                                                      False, 0.0, 0.0, False, False, False, False, True, False, True, 0, 0.0, False)
                If gear.hoeheAbflachung > 0 Then
                    Part.ClearSelection2(True)
                    Modext.SelectByID2(planename1, "PLANE", 0, 0, 0, False, aint, Callout, 0)
                    skman.InsertSketch(True)
                    ' The four lines chain end to end, forming one closed rectangle over the full
                    ' bar length as the cut profile.
                    skman.CreateLine(0, barRadius - (gear.hoeheAbflachung / 1000), 0, gear.laengeZahnstange / 1000, barRadius - (gear.hoeheAbflachung / 1000), 0)
                    skman.CreateLine(gear.laengeZahnstange / 1000, barRadius - (gear.hoeheAbflachung / 1000), 0, gear.laengeZahnstange / 1000, barRadius, 0)
                    skman.CreateLine(gear.laengeZahnstange / 1000, barRadius, 0, 0, barRadius, 0)
                    skman.CreateLine(0, barRadius, 0, 0, barRadius - (gear.hoeheAbflachung / 1000), 0)
                    ' Cutting barRadius to both sides of the plane removes the strip from y =
                    ' barRadius - hoeheAbflachung up to y = barRadius across the full bar.
                    Part.FeatureManager.FeatureCut4(False, False, False, 0, 0, barRadius, barRadius, False, False, False, False, 0, 0, False, False, False, False, False, _
                        False, True, False, True, True, 0, 0, False, False)

                End If
            Else
                Modext.SelectByID2(planename1, "PLANE", 0, 0, 0, False, aint, Callout, 0)
                skman.InsertSketch(True)
                ' Rectangular bar: the profile is d_a_Zahnstange high and laengeZahnstange long,
                ' with its bottom edge on y = 0, and it is extruded by face width b.
                skman.CreateLine(0, 0, 0, 0, gear.d_a_Zahnstange / 1000, 0)
                skman.CreateLine(0, gear.d_a_Zahnstange / 1000, 0, gear.laengeZahnstange / 1000, gear.d_a_Zahnstange / 1000, 0)
                skman.CreateLine(gear.laengeZahnstange / 1000, gear.d_a_Zahnstange / 1000, 0, gear.laengeZahnstange / 1000, 0, 0)
                skman.CreateLine(gear.laengeZahnstange / 1000, 0, 0, 0, 0, 0)

                Part.FeatureManager.FeatureExtrusion2(True, False, True, 0, 0, gear.b / 1000, 0.0, False, False, False,
                                                      False, 0.0, 0.0, False, False, False, False, True, False, True, 0, 0.0, False)
            End If

            SMgr = Part.SelectionManager
            Part.ClearSelection2(True)

            ' The tooth-gap sketch opened here stays open through Profilerzeugen, so
            ' GetActiveSketch2 returns it afterwards.
            Modext.SelectByID2(planename1, "PLANE", 0, 0, 0, False, aint, Callout, 0)
            skman.InsertSketch(True)
            If gear.radiusOrHoehe = True Then
                ' The round bar is centred on the origin rather than having its bottom at y = 0,
                ' so its radius is subtracted. With the numbers above, 0.055 - 0.016 = 0.039.
                distb = distb - barRadius

            End If

            Profilerzeugen(Part, rotation, xToothCut, dista, distb)
            sketch = Part.GetActiveSketch2

            ' Straight teeth. The round bar cuts barRadius to both sides of the plane, and the
            ' rectangular bar cuts depth b in one direction, matching its extrusion.
            If gear.beta = 0 Then
                If gear.radiusOrHoehe = True Then
                    Part.FeatureManager.FeatureCut3(False, False, False, 0, 0, barRadius, barRadius, False, False, False, False, 0, 0, False, False, False, False, False,
                    False, True, False, True, True, 0, 0, False)
                Else
                    Part.FeatureManager.FeatureCut3(True, False, False, 0, 0, gear.b / 1000, 0.0, False, False, False, False, 0.0, 0.0, False, False, False, False, False,
                    False, True, False, True, True, 0, 0, False)
                End If

                SMgr = Part.SelectionManager
                ' The new cut is read back from the selection and kept as the feature that the
                ' pattern repeats.
                Cutprofiles(0) = SMgr.GetSelectedObject6(1, -1)

                Part.ClearSelection2(True)

            Else

                ' InsertSketch(True) closes the profile sketch, so the sweep path gets its own
                ' sketch on a new plane.
                skman.InsertSketch(True)
                Modext.SelectByID2(planename2, "PLANE", 0, 0, 0, False, aint, Callout, 0)
                If gear.radiusOrHoehe = True Then
                    ' The helper plane offset reuses barRadius. Example, flat bar: d_a_Zahnstange
                    ' = 30, d = 48 and d_a = 50 give 0.030 - 0.001 = 0.029 m.
                    barRadius = ((gear.d_a_Zahnstange - gear.hoeheAbflachung) / 2000) - (Math.Abs(gear.d - gear.d_a) / 2000)
                Else
                    barRadius = (gear.d_a_Zahnstange / 1000) - (Math.Abs(gear.d - gear.d_a) / 2000)
                End If

                ' The helper plane lies parallel to the second plane at distance barRadius, which
                ' is reused as an offset here. Rectangular example: d_a_Zahnstange = 20, d = 40
                ' and d_a = 44 give 0.020 - 0.002 = 0.018 m.
                RefPlane = Part.FeatureManager.InsertRefPlane(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Distance, barRadius, 0, 0.0, 0, 0.0)

                Modext.SelectByID2(RefPlane.name, "PLANE", 0, 0, 0, False, aint, Callout, 0)
                skman.InsertSketch(True)
                ' The path is 1.5 % longer than face width b. With b = 20 and beta = 10 degrees,
                ' distj = 0.0203 and distoffset = 0.1763 × 0.0203 ≈ 0.00358 m, which is the
                ' sideways shift that sets the slant.
                distj = gear.b / 1000 * 1.015
                distoffset = Math.Tan(gear.beta / 180 * Math.PI) * distj


                ' Negating only the sideways offset mirrors the slant to the other hand.
                If gear.schraegungsrichtung = False Then
                    distoffset = distoffset * -1
                End If

                ' Below version 20 both components are negated, which flips the whole line.
                If Val(sldwversion) < 20 Then
                    distj = distj * -1
                    distoffset = distoffset * -1
                End If


                ' Round bar on version 25 or later: one line runs symmetrically through the
                ' origin. Otherwise the line starts at the origin and covers one side only.
                If gear.radiusOrHoehe = True And Val(sldwversion) >= 25 Then
                    Part.SketchManager.CreateLine(-distoffset, -distj, 0, distoffset, distj, 0)
                Else
                    Part.SketchManager.CreateLine(0, 0, 0, distoffset, distj, 0)
                End If

                wirbelsketch = Part.GetActiveSketch2
                skman.InsertSketch(True)
                Part.ClearSelection2(True)
                Modext.SelectByID2(sketch.name, "SKETCH", 0, 0, 0, False, 1, Callout, 0)
                Modext.SelectByID2(wirbelsketch.name, "SKETCH", 0, 0, 0, True, 2, Callout, 0)
                SMgr = Part.SelectionManager
                If gear.radiusOrHoehe = True And Val(sldwversion) >= 25 Then
                    Part.FeatureManager.InsertCutSwept5(False, True, 1, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True, False, False, False, False, 0, 1)
                Else
                    Part.FeatureManager.InsertCutSwept3(False, True, 1, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True)
                End If

                ' The swept cut is taken from the selection as the feature to pattern.
                Cutprofiles(0) = SMgr.GetSelectedObject6(1, -1)
                Part.ClearSelection2(True)

                ' Older versions get a second sweep along the other half, from (-distoffset,
                ' -distj) to the origin. Together the two cuts cover the same span as the single
                ' symmetric path.
                If gear.radiusOrHoehe = True And Val(sldwversion) < 25 Then

                    Modext.SelectByID2(RefPlane.name, "PLANE", 0, 0, 0, False, aint, Callout, 0)
                    skman.InsertSketch(True)

                    Part.SketchManager.CreateLine(-distoffset, -distj, 0, 0, 0, 0)
                    wirbelsketch = Part.GetActiveSketch2
                    skman.InsertSketch(True)
                    Part.ClearSelection2(True)
                    Modext.SelectByID2(sketch.name, "SKETCH", 0, 0, 0, False, 1, Callout, 0)
                    Modext.SelectByID2(wirbelsketch.name, "SKETCH", 0, 0, 0, True, 2, Callout, 0)
                    SMgr = Part.SelectionManager
                    Part.FeatureManager.InsertCutSwept3(False, True, 1, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True)
                    Cutprofiles(1) = SMgr.GetSelectedObject6(1, -1)
                    Part.ClearSelection2(True)


                End If

                Modext.SelectByID2(RefPlane.name, "PLANE", 0, 0, 0, False, aint, Callout, 0)
                ' Hides the selected helper plane in the finished part.
                Part.BlankRefGeom()


            End If

            ' The temporary axes stay on from before Getaxis until after the pattern; the flag
            ' tells the error handler to switch them back too.
            Settgltempaxis(Part)
            tempAxesShown = True
            Gearaxis = Getaxis(Part, planename1, planename2)
            Part.ClearSelection2(True)
            ' The cut features are selected with mark 4 and the axis from Getaxis with mark 1. The
            ' append flags keep them all in one selection for the pattern.
            Modext.SelectByID2(Cutprofiles(0).name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, Nothing)

            If Not Cutprofiles(1) Is Nothing Then
                Modext.SelectByID2(Cutprofiles(1).name, "BODYFEATURE", 0, 0, 0, True, 4, Nothing, Nothing)
            End If

            Modext.SelectByID2(Gearaxis.name, "AXIS", 0, 0, 0, True, 1, Nothing, Nothing)
            ' Copies are spaced by stirnteilung along the axis. For example, stirnteilung 6.283
            ' with 21 instances spans 20 × 6.283 = 125.66 mm from the first gap to the last.
            Part.FeatureManager.FeatureLinearPattern2(patternCount, gear.stirnteilung / 1000, 0, 0, False, False, "NULL", "NULL", False)

            Part.SketchManager.AddToDB = False
            Part.ClearSelection2(True)
            Setbacktgltempaxis(Part)
            Part.ClearSelection2(True)
            ' Switches to the named isometric view and zooms to fit the finished bar.
            Part.ShowNamedView2("*Isometrisch", 7)
            Part.ViewZoomtofit2()
            Part.SketchManager.AddToDB = False

            ' Only Cutprofiles(0) is passed, even when a second half-sweep exists.
            SavedatatoCAD(Part, Cutprofiles(0), gear.XML_Data)
            Setpreftoggle()
            Part.ClearSelection2(True)
        Catch ex As Exception
            ' After an error the pattern and data storage are skipped, but the sketch mode,
            ' preferences and the temporary-axis display are still restored.
            MsgBox("Error: " + Err.Description + ", Errornummer: " & Err.Number, , msgboxHeadline)
            Part.SketchManager.AddToDB = False
            Setpreftoggle()
            If tempAxesShown Then Setbacktgltempaxis(Part)
        End Try

        ' Each COM reference is released explicitly and its variable cleared, so the SolidWorks
        ' objects are not held until garbage collection. Every release is guarded because several
        ' variables stay Nothing on the straight-tooth path, for example RefPlane and
        ' wirbelsketch.
        If Not Part Is Nothing Then
            ReleaseComObject(Part)
            Part = Nothing
        End If

        If Not ModView Is Nothing Then
            ReleaseComObject(ModView)
            Part = Nothing
        End If

        If Not SMgr Is Nothing Then
            ReleaseComObject(SMgr)
            SMgr = Nothing
        End If

        If Not skman Is Nothing Then
            ReleaseComObject(skman)
            skman = Nothing
        End If

        If Not Modext Is Nothing Then
            ReleaseComObject(Modext)
            Modext = Nothing
        End If

        If Not firstfeat Is Nothing Then
            ReleaseComObject(firstfeat)
            firstfeat = Nothing
        End If

        If Not selData Is Nothing Then
            ReleaseComObject(selData)
            selData = Nothing
        End If

        If Not RefPlane Is Nothing Then
            ReleaseComObject(RefPlane)
            RefPlane = Nothing
        End If

        If Not sketch Is Nothing Then
            ReleaseComObject(sketch)
            sketch = Nothing
        End If

        If Not Gearaxis Is Nothing Then
            ReleaseComObject(Gearaxis)
            Gearaxis = Nothing
        End If

        If Not wirbelsketch Is Nothing Then
            ReleaseComObject(wirbelsketch)
            wirbelsketch = Nothing
        End If


        If Not Callout Is Nothing Then
            ReleaseComObject(Callout)
            Callout = Nothing
        End If


        ' body is filled only when an existing active part was checked, and its bodies are
        ' released one by one.
        If body IsNot Nothing Then
            For i = 0 To body.Length - 1
                If Not body(i) Is Nothing Then
                    ReleaseComObject(body(i))
                    body(i) = Nothing
                End If
            Next
        End If
        If refplanes IsNot Nothing Then
            For i = 0 To refplanes.Length - 1
                If Not refplanes(i) Is Nothing Then
                    ReleaseComObject(refplanes(i))
                    refplanes(i) = Nothing
                End If
            Next
        End If
        ' Cutprofiles(1) is often Nothing, hence the check for each slot.
        If Cutprofiles IsNot Nothing Then
            For i = 0 To Cutprofiles.Length - 1
                If Not Cutprofiles(i) Is Nothing Then
                    ReleaseComObject(Cutprofiles(i))
                    Cutprofiles(i) = Nothing
                End If
            Next
        End If
    End Sub

End Module
End Namespace
