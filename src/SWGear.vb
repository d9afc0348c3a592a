Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW


    ''' <summary>
    ''' Builds the cylindrical gear of gear (external or internal gear, involute spline shaft or
    ''' hub) in a part that is empty or new: the blank, one tooth gap cut from the Profilerzeugen
    ''' sketch, straight through the width b or, when beta is not 0, swept along the helix, and a
    ''' circular pattern of that cut about the gear axis. Internal gears (negative z and diameters)
    ''' get a ring from the tip diameter out to Innendurchmesser, external gears a disc with the
    ''' bore Innendurchmesser. All lengths in gear are in millimetres; the API works in metres.
    ''' </summary>
    Public Sub Swgear()
        Dim Part As ModelDoc2
        Dim SMgr As SelectionMgr = Nothing
        Dim skman As SketchManager = Nothing
        Dim Modext As ModelDocExtension = Nothing
        Dim firstfeat As Object = Nothing
        Dim sketch As Object = Nothing
        Dim wirbelsketch As Object = Nothing
        Dim Cutprofile As Object = Nothing
        Dim Gearaxis As Object = Nothing
        Dim planename(2) As String
        Dim rotation(2) As Integer
        Dim xToothCut As Double
        Dim dista As Double
        Dim distb As Double
        Dim pfadArray(,) As Double = Nothing
        Dim pfad() As Double
        Dim a As Integer
        Dim aint As Integer
        Dim patternCount As Integer
        Dim Templatepath As String = ""

        If SWApp IsNot Nothing Then
            SWApp.Visible = True
        Else
            MsgBox(lang.getText("msg_swnotfound"), , msgboxHeadline)
            Exit Sub
        End If

        ' An empty active part is reused; any other document, or none, leads to a new part from the
        ' default template.
        Part = SWApp.ActiveDoc
        If Part Is Nothing OrElse Part.GetType <> swDocumentTypes_e.swDocPART OrElse Part.GetBodies2(swBodyType_e.swAllBodies, True) IsNot Nothing Then
            Templatepath = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
            Part = SWApp.NewDocument(Templatepath, 0, 0, 0)
        End If

        If Part Is Nothing Then
            MsgBox(lang.getText("err_part") & vbCrLf & lang.getText("err_template") & " " & Templatepath, , msgboxHeadline)
            Exit Sub
        End If

        ' From here on every exit restores the preferences with Setpreftoggle.
        Getpreftoggle()

        ' The sketches assume Y is up; a model whose views show Z up would get the gear turned.
        If UpAxisDetection.DetectUpAxisRobust(SWApp) = "Z" Then
            MsgBox(lang.getText("msg_wrong_axis_orientation"), , msgboxHeadline)
            Setpreftoggle()
            Exit Sub
        End If

        Try
            ' The pattern count includes the seed cut: |z| instances, or toothCount + 1 clamped to
            ' 2 .. |z| when the setting asks for a part of the teeth only.
            patternCount = Math.Abs(gear.z)
            If useToothCount = True Then
                patternCount = Math.Min(Math.Max(toothCount + 1, 2), patternCount)
            End If

            skman = Part.SketchManager
            Modext = Part.Extension
            SMgr = Part.SelectionManager
            Part.GridOptions(False, 1, False, False, 1, 1, False, False, 1.0, False)

            ' The first three reference planes in tree order: front (sketches), top and right
            ' (they meet in the gear axis).
            firstfeat = Part.FirstFeature
            Do While firstfeat IsNot Nothing And a < 3
                If firstfeat.GetTypeName = "RefPlane" Then
                    planename(a) = firstfeat.name
                    a += 1
                End If
                firstfeat = firstfeat.GetNextFeature
            Loop

            ' Grundkörper: the circles of the tip diameter and of Innendurchmesser, extruded by b.
            skman.AddToDB = True
            Modext.SelectByID2(planename(0), "PLANE", 0, 0, 0, False, aint, Nothing, 0)
            skman.InsertSketch(True)
            skman.CreateCircleByRadius(0, 0, 0, Math.Abs(gear.d_a) / 2000)
            If gear.Innendurchmesser <> 0 Then
                skman.CreateCircleByRadius(0, 0, 0, Math.Abs(gear.Innendurchmesser) / 2000)
            End If
            Part.FeatureManager.FeatureExtrusion2(True, False, True, 0, 0, gear.b / 1000, 0.0, False, False, False,
                                                  False, 0.0, 0.0, False, False, False, False, True, False, True, 0, 0.0, False)

            Part.ClearSelection2(True)
            Modext.SelectByID2(planename(0), "PLANE", 0, 0, 0, False, aint, Nothing, 0)
            skman.InsertSketch(True)
            ' rotation, xToothCut, dista and distb stay 0: the gap lies on the y axis as in the data.
            Profilerzeugen(Part, rotation, xToothCut, dista, distb)
            sketch = Part.GetActiveSketch2

            If gear.beta = 0 Then
                Part.FeatureManager.FeatureCut3(True, False, False, 0, 0, gear.b / 1000, 0.0, False, False, False, False, 0.0, 0.0, False, False, False, False, False,
                    False, True, False, True, True, 0, 0, False)
            Else
                skman.InsertSketch(True)
                ' The path is the helix through the pitch point of the gap (radius d / 2, negative
                ' for internal gears, whose gap lies on the negative y axis) along the blank, that
                ' is towards -Z, with the lead pi * d / tan(beta). richtungsArray {2, 0, 1} puts
                ' the helix axis on Z; 0 is the run-out rounding: none.
                SpiralberechnungEndeFuss(gear.d / 2000, Math.Abs(PI * gear.d / Tan(gear.beta / 180 * PI)) / 1000, 0.0, gear.schraegungsrichtung,
                                         pfadArray, gear.b / 1000, -1.0, New Integer() {2, 0, 1}, False)
                ReDim pfad(pfadArray.Length - 1)
                For i = 0 To pfadArray.GetUpperBound(0)
                    For k = 0 To 2
                        pfad(i * 3 + k) = pfadArray(i, k)
                    Next
                Next

                Part.ClearSelection2(True)
                skman.Insert3DSketch(True)
                skman.CreateSpline2(pfad, False)
                wirbelsketch = Part.GetActiveSketch2
                skman.Insert3DSketch(True)
                Part.ClearSelection2(True)
                ' Profile with mark 1 and path with mark 2; the profile follows the path (twist
                ' control 0), so it turns about the gear axis as the helix does.
                Modext.SelectByID2(sketch.name, "SKETCH", 0, 0, 0, False, 1, Nothing, 0)
                Modext.SelectByID2(wirbelsketch.name, "SKETCH", 0, 0, 0, True, 2, Nothing, 0)
                Part.FeatureManager.InsertCutSwept5(False, True, 0, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True, False, False, False, False, 0, 1)
            End If

            ' The new cut is the selected object; it is the seed of the pattern.
            Cutprofile = SMgr.GetSelectedObject6(1, -1)
            Part.ClearSelection2(True)

            Settgltempaxis(Part)
            Gearaxis = Getaxis(Part, planename(1), planename(2))
            Part.ClearSelection2(True)
            Modext.SelectByID2(Cutprofile.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
            Modext.SelectByID2(Gearaxis.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
            Part.FeatureManager.FeatureCircularPattern2(patternCount, 2 * Pi() / Math.Abs(gear.z), False, "PatDir", False)
            Part.ClearSelection2(True)
            ' The axis was only needed for the pattern.
            Modext.SelectByID2(Gearaxis.name, "AXIS", 0, 0, 0, False, 0, Nothing, 0)
            Part.EditSuppress2()
            Part.ClearSelection2(True)
            Setbacktgltempaxis(Part)

            Part.ShowNamedView2("*Isometrisch", 7)
            Part.ViewZoomtofit2()
            Part.SketchManager.AddToDB = False

            ' The calculation data is stored together with the seed cut.
            SavedatatoCAD(Part, Cutprofile, gear.XML_Data)
            Setpreftoggle()
            Part.ClearSelection2(True)
        Catch ex As Exception
            MsgBox("Error: " + Err.Description + ", Errornummer: " & Err.Number, , msgboxHeadline)
            Part.SketchManager.AddToDB = False
            Setpreftoggle()
        End Try

        For Each o In New Object() {Part, SMgr, skman, Modext, firstfeat, sketch, wirbelsketch, Cutprofile, Gearaxis}
            If o IsNot Nothing Then ReleaseComObject(o)
        Next
    End Sub

    ''' <summary>
    ''' Draws the tooth-gap profile of gear as splines (and arcs) into the open 2D sketch, the twin
    ''' in the plane of profilErzeugenFraeser: flank FL1array, root FUarray (with tool_index 2 the
    ''' tool tip circle through the constructed involute's ends), flank FL2array, on both sides the
    ''' tip edge (chamfer KK, edge generator KKE or rounding KR) and the closing curve over the tip.
    ''' Points are in millimetres with the gap on the y axis. Each is moved by xToothCut along the
    ''' gap's x, turned by rotation (degrees about the sketch's x, y and z axes; in the plane a turn
    ''' about x or y can only be a half turn, which mirrors) and placed at dista, distb (metres).
    ''' </summary>
    Public Sub Profilerzeugen(ByRef Part As ModelDoc2, ByRef rotation() As Integer, ByRef xToothCut As Double, ByRef dista As Double, ByRef distb As Double)
        Dim skman As SketchManager = Part.SketchManager
        Dim lage(1, 2) As Double
        Dim mitte(1) As Double
        Dim fl1 As Object = gear.FL1array
        Dim fl2 As Object = gear.FL2array
        Dim kante1 As Object
        Dim kante2 As Object
        Dim ecke1 As Object = fl1(0)
        Dim ecke2 As Object = fl2(gear.FL2length - 1)
        Dim spiegelX As Double = Cos(rotation(1) / 180 * PI)
        Dim spiegelY As Double = Cos(rotation(0) / 180 * PI)
        Dim w As Double = rotation(2) / 180 * PI

        ' Sketch x = lage(0, 0) * x + lage(0, 1) * y + lage(0, 2) for a point x, y in millimetres,
        ' sketch y likewise with row 1.
        lage(0, 0) = spiegelX * Cos(w) / 1000
        lage(0, 1) = -spiegelY * Sin(w) / 1000
        lage(0, 2) = xToothCut * spiegelX * Cos(w) + dista
        lage(1, 0) = spiegelX * Sin(w) / 1000
        lage(1, 1) = spiegelY * Cos(w) / 1000
        lage(1, 2) = xToothCut * spiegelX * Sin(w) + distb

        skman.CreateSpline2(ProfilWerte(lage, fl1), True)
        If gear.tool_index = 2 Then
            ' GetMittelpunkt gives the centre on the side of FL2array; side 1 is its mirror.
            Dim s As ClGearPoint = gear.StartKonstruierteEvolvente, e As ClGearPoint = gear.EndeKonstruierteEvolvente
            GetMittelpunkt(mitte)
            ProfilBogen(skman, lage, New ClGearPoint(-mitte(0), mitte(1)), e, s)
            ProfilBogen(skman, lage, New ClGearPoint(mitte(0), mitte(1)), New ClGearPoint(-s.x, s.y), New ClGearPoint(-e.x, e.y))
        Else
            skman.CreateSpline2(ProfilWerte(lage, gear.FUarray), True)
        End If
        skman.CreateSpline2(ProfilWerte(lage, fl2), True)

        ' The tip edge runs from the flank to the corner where the closing curve starts.
        If gear.KK Or gear.hasKopfkantenerzeuger Then
            If gear.KK Then
                kante1 = gear.KK1array
                kante2 = gear.KK2array
            Else
                kante1 = gear.KKE1array
                kante2 = gear.KKE2array
            End If
            skman.CreateSpline2(ProfilWerte(lage, kante1), True)
            skman.CreateSpline2(ProfilWerte(lage, kante2), True)
            ecke1 = kante1(0)
            ecke2 = kante2(kante2.Length - 1)
        ElseIf gear.hasKopfkantenrundung Then
            kante1 = gear.KR1array
            kante2 = gear.KR2array
            ProfilBogen(skman, lage, kante1(0), kante1(1), kante1(2))
            ProfilBogen(skman, lage, kante2(0), kante2(1), kante2(2))
            ecke1 = kante1(1)
            ecke2 = kante2(2)
        End If

        ' External gears close through the y axis at 1.1 times the corner's height, beyond the
        ' tip circle; for internal gears and racks (z negative) the straight chord lies beyond it.
        If gear.z > 0 Then
            skman.CreateSpline2(ProfilWerte(lage, New Object() {ecke1, New ClGearPoint(0, ecke1.y * 1.1), ecke2}), True)
        Else
            skman.CreateSpline2(ProfilWerte(lage, New Object() {ecke2, ecke1}), True)
        End If
    End Sub

    ''' <summary>The sketch coordinates (x, y, z, ...) of profile points placed by lage.</summary>
    Private Function ProfilWerte(ByRef lage(,) As Double, ByVal points As Object) As Double()
        Dim werte(points.Length * 3 - 1) As Double
        For k = 0 To points.Length - 1
            werte(k * 3) = lage(0, 0) * points(k).x + lage(0, 1) * points(k).y + lage(0, 2)
            werte(k * 3 + 1) = lage(1, 0) * points(k).x + lage(1, 1) * points(k).y + lage(1, 2)
        Next
        Return werte
    End Function

    ''' <summary>The short arc about mitte from von to bis, placed by lage.</summary>
    Private Sub ProfilBogen(ByRef skman As SketchManager, ByRef lage(,) As Double, ByVal mitte As Object, ByVal von As Object, ByVal bis As Object)
        Dim p() As Double = ProfilWerte(lage, New Object() {mitte, von, bis})
        ' Counter-clockwise (1) when bis lies left of the ray from the centre through von.
        Dim richtung As Short = If((p(3) - p(0)) * (p(7) - p(1)) - (p(4) - p(1)) * (p(6) - p(0)) >= 0, 1, -1)
        skman.CreateArc(p(0), p(1), 0, p(3), p(4), 0, p(6), p(7), 0, richtung)
    End Sub

End Module
End Namespace
