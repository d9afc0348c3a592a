Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW


    ''' <summary>
    ''' Builds the shaft (variante 0) or the hub (variante 1) of a shaft-hub joint from profil in a
    ''' part that is empty or new: a cylinder (shaft: the root circle; hub: a ring from the root
    ''' circle to D2), one tooth sketched on the first plane, extruded onto the shaft or cut out of
    ''' the hub over the joint length, then a circular pattern of that tooth about the part axis.
    ''' hstype 1 gives triangular serration teeth, hstype 2 straight-sided splines. All lengths in
    ''' profil are in millimetres and are divided by 1000 because the API works in metres.
    ''' </summary>
    Public Sub Swprofil(ByRef hstype As Short, ByRef variante As Short)
        Dim Part As ModelDoc2
        Dim ModView As ModelView = Nothing
        Dim skman As SketchManager = Nothing
        Dim Modext As ModelDocExtension = Nothing
        Dim firstfeat As Object = Nothing
        Dim body() As Object = Nothing
        Dim Callout As Callout = Nothing
        Dim Zahn As Object = Nothing
        Dim Profilaxis As Object = Nothing
        Dim planename(2) As String
        Dim a As Integer
        Dim p As Integer
        Dim aint As Integer
        Dim ra As Double
        Dim rf As Double
        Dim xf As Double
        Dim yf As Double
        Dim ya As Double
        Dim Templatepath As String

        If SWApp IsNot Nothing Then
            SWApp.Visible = True
        Else
            MsgBox(lang.getText("msg_swnotfound"), , msgboxHeadline)
            Exit Sub
        End If

        ' A part that already has bodies is left untouched and a new part is opened from the
        ' default template; an empty active part is reused.
        Part = SWApp.ActiveDoc
        Templatepath = ""
        If Not Part Is Nothing Then
            If Part.GetType = swDocumentTypes_e.swDocPART Then
                body = Part.GetBodies2(swBodyType_e.swAllBodies, True)
            End If
        End If
        If Part Is Nothing OrElse Part.GetType <> swDocumentTypes_e.swDocPART OrElse body IsNot Nothing Then
            Templatepath = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
            Part = SWApp.NewDocument(Templatepath, 0, 0, 0)
        End If

        If Part Is Nothing Then
            MsgBox(lang.getText("err_part") & vbCrLf & lang.getText("err_template") & " " & Templatepath, , msgboxHeadline)
            Exit Sub
        End If

        ' From here on every exit restores the preferences that Getpreftoggle changed.
        Getpreftoggle()

        ModView = Part.ActiveView
        ' All sketch coordinates assume Y is up.
        If ModView.UpAxisFlyout <> swUpAxisFlyout_e.swUpAxisFlyout_Y Then
            MsgBox(lang.getText("msg_wrong_axis_orientation"), , msgboxHeadline)
            Setpreftoggle()
            Exit Sub
        End If

        Try
            skman = Part.SketchManager
            Modext = Part.Extension
            firstfeat = Part.FirstFeature

            ' planename(0..2) are the first three RefPlane features in tree order, each searched
            ' from where the previous search stopped.
            For p = 0 To 2
                For a = 1 To 29
                    If (firstfeat IsNot Nothing) Then
                        firstfeat = firstfeat.GetNextFeature
                        If Not firstfeat Is Nothing Then
                            If firstfeat.GetTypeName = "RefPlane" Then
                                planename(p) = firstfeat.name
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next

            ra = profil.d_a / 2000
            rf = profil.d_f / 2000
            skman.AddToDB = True

            ' Grundkörper: the shaft up to the root circle, or the hub ring from its bore (the
            ' root circle of the shaft) to D2, extruded along the normal of the first plane.
            Modext.SelectByID2(planename(0), "PLANE", 0, 0, 0, False, aint, Callout, 0)
            skman.InsertSketch(True)
            skman.CreateCircleByRadius(0, 0, 0, rf)
            If variante = 1 Then
                skman.CreateCircleByRadius(0, 0, 0, profil.D2 / 2000)
            End If
            Part.FeatureManager.FeatureExtrusion2(True, False, False, 0, 0, profil.ltr / 1000, 0.0, False, False, False,
                                                  False, 0.0, 0.0, False, False, False, False, True, False, True, 0, 0.0, False)
            Part.ClearSelection2(True)

            ' One tooth standing on the positive y axis. Its foot is the chord between the two
            ' root-circle points, so it joins the shaft cylinder and lies in the bore of the hub.
            Modext.SelectByID2(planename(0), "PLANE", 0, 0, 0, False, aint, Callout, 0)
            skman.InsertSketch(True)
            If hstype = 1 Then
                ' Triangular serration: the tip is on the tip circle and the feet are half a
                ' pitch to each side on the root circle, so neighbouring teeth meet at the root.
                ' Example: z = 30 gives feet at ±6°.
                xf = rf * Sin(Pi() / profil.z)
                yf = rf * Cos(Pi() / profil.z)
                skman.CreateLine(-xf, yf, 0, 0, ra, 0)
                skman.CreateLine(0, ra, 0, xf, yf, 0)
            Else
                ' Straight-sided spline of width B: parallel flanks from the root circle to the
                ' tip circle, closed by an arc on the tip circle.
                xf = profil.B / 2000
                yf = Sqrt(rf * rf - xf * xf)
                ya = Sqrt(ra * ra - xf * xf)
                skman.CreateLine(-xf, yf, 0, -xf, ya, 0)
                skman.CreateArc(0, 0, 0, -xf, ya, 0, xf, ya, 0, -1)
                skman.CreateLine(xf, ya, 0, xf, yf, 0)
            End If
            skman.CreateLine(xf, yf, 0, -xf, yf, 0)

            ' The shaft gets the tooth as a boss; the hub gets its tooth space cut to both sides
            ' of the plane, which covers the joint length whichever way the cut points.
            If variante = 1 Then
                Zahn = Part.FeatureManager.FeatureCut4(False, False, False, 0, 0, profil.ltr / 1000, profil.ltr / 1000, False, False, False, False, 0.0, 0.0, False, False, False, False, False,
                    False, True, False, True, True, 0, 0.0, False, False)
            Else
                Zahn = Part.FeatureManager.FeatureExtrusion2(True, False, False, 0, 0, profil.ltr / 1000, 0.0, False, False, False,
                                                             False, 0.0, 0.0, False, False, False, False, True, False, True, 0, 0.0, False)
            End If
            skman.AddToDB = False
            Part.ClearSelection2(True)

            ' The part axis is where the second and third planes meet, normal to the sketch plane.
            Settgltempaxis(Part)
            Profilaxis = Getaxis(Part, planename(1), planename(2))
            Part.ClearSelection2(True)
            ' Features to pattern carry mark 4 and the axis mark 1.
            Modext.SelectByID2(Zahn.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
            Modext.SelectByID2(Profilaxis.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
            ' The teeth are spaced evenly over a full turn. Example: z = 30 gives 2π/30 (12°).
            Part.FeatureManager.FeatureCircularPattern2(profil.z, 2 * Pi() / profil.z, False, "NULL", False)
            ' The axis is hidden, not deleted or suppressed, because the pattern is built on it.
            Part.ClearSelection2(True)
            Modext.SelectByID2(Profilaxis.name, "AXIS", 0, 0, 0, False, 0, Nothing, 0)
            Part.BlankRefGeom()
            Part.ClearSelection2(True)
            Setbacktgltempaxis(Part)

            Part.ShowNamedView2("*Isometrisch", 7)
            Part.ViewZoomtofit2()

            ' The calculation data is stored together with the seed tooth.
            SavedatatoCAD(Part, Zahn, profil.XML_Data)
            Setpreftoggle()
            Part.ClearSelection2(True)
        Catch ex As Exception
            MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, , msgboxHeadline)
            Part.SketchManager.AddToDB = False
            Setpreftoggle()
        End Try

        ' The COM references are released in every path so the add-in holds no API objects after
        ' the call.
        ReleaseComObject(Part)
        Part = Nothing
        For Each o As Object In New Object() {ModView, skman, Modext, firstfeat, Callout, Zahn, Profilaxis}
            If o IsNot Nothing Then ReleaseComObject(o)
        Next
        If body IsNot Nothing Then
            For Each o As Object In body
                If o IsNot Nothing Then ReleaseComObject(o)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The splined shaft (variante 0) or hub (variante 1): built as Swprofil builds the serrated
    ''' one, with straight-sided splines for hstype 2.
    ''' </summary>
    Public Sub Swprofil2(ByRef hstype As Short, ByRef variante As Short)
        Swprofil(hstype, variante)
    End Sub

End Module
End Namespace
