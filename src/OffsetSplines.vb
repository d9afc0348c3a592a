' Places 2D profile points on a helix as SolidWorks geometry, and samples helix paths whose last
' stretch is pushed sideways along a quarter circle. getPoint maps one point to 3D in four steps.
' It turns the point about the axial axis richtungsArray(0) by the helix angle for a travel of
' auslauf + prozent * fraeserRadius. It then adds a fixed quarter turn, then a rounding offset,
' then a shift by ursprung, rootX and rootY. profilErzeugenFraeser maps every point of the arrays
' on gear this way and draws up to six splines in a 3D sketch, then projects them into a new
' sketch on a plane through three of their points, suppresses the 3D sketch and returns the new
' sketch. The two Spiralberechnung subs fill pfadArray with points 0.001 of travel apart, using
' the same angle of one full turn per helPitch of travel, so the profile from getPoint and these
' paths agree in angle for the same travel.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Microsoft.VisualBasic.Logging
Imports System.Math

Namespace SyroTec
''' <summary>
''' Holds no state of its own: every method reads gear and fraeserRadius and writes only to its
''' return value, the part or pfadArray.
''' </summary>
Module OffsetSplines
    ''' <summary>
    ''' Returns a three-element array indexed by axis. Each entry of richtungsArray indexes that
    ''' array, so each must be 0, 1 or 2; richtungsArray(0) is the axial axis, and (1) and (2) are
    ''' the plane the point is turned in. point is read late bound through X and Y, in units a
    ''' thousand times those of the result. The arguments are ByRef, but none of them is assigned
    ''' here.
    ''' </summary>
    Function getPoint(ByRef richtungsArray() As Integer, ByRef point As Object, ByRef auslauf As Double, ByRef helPitch As Double, ByRef richtung As Integer, ByRef prozent As Double, ByRef anfang As Boolean, ByRef isFace As Boolean, ByRef ursprung() As Double, ByRef rootX As Double, ByRef rootY As Double) As Double()
        Dim wx, winkelBerechnungRad, z, y, zWinkelKoordinate, point_out(2) As Double
        Dim schraegungsrichtung_z As Boolean
        Dim y_neu, z_neu As Double
        ' The helix sense is gear.schraegungsrichtung when richtung is 1 and its negation for any
        ' other value; in the Else branch the second = is a comparison, so the flag gets Not
        ' gear.schraegungsrichtung.
        If richtung = 1 Then
            schraegungsrichtung_z = gear.schraegungsrichtung
        Else
            schraegungsrichtung_z = gear.schraegungsrichtung = False
        End If

        ' Radial distance of the input point, scaled by 1/1000. Example: X 3 and Y 4 give wx
        ' 0.005.
        wx = Sqrt(point.X / 1000 * point.X / 1000 + point.Y / 1000 * point.Y / 1000)

        ' Angle of the point measured from the Y axis, from Asin, so it lies between -π/2 and π/2;
        ' X 3 and Y 4 give about 0.6435 rad. The wx = 0 test keeps the origin from dividing by
        ' zero.
        If wx = 0 Then
            winkelBerechnungRad = 0
        Else
            winkelBerechnungRad = Asin(point.X / Sqrt(point.X * point.X + point.Y * point.Y))
        End If

        ' zWinkelKoordinate, taken from z below, is fraeserRadius less the distance of the point
        ' from a reference radius: the y of StartKonstruierteEvolvente when tool_index is 2,
        ' otherwise the y of the middle FUarray entry. For gear.z > 0 that distance is wx minus
        ' the reference; otherwise it is the absolute reference minus wx. Example: fraeserRadius
        ' 0.01, reference 0.05 and wx 0.052 give 0.008.
        If gear.z > 0 Then
            If gear.tool_index = 2 Then
                z = fraeserRadius - (wx - gear.StartKonstruierteEvolvente.y / 1000)
            Else
                ' FUlength / 2 is a Double; used as an index it is rounded to the nearest integer
                ' with halves going to even, so FUlength 5 gives index 2 and FUlength 7 gives
                ' index 4. The same holds in the negative-z branch.
                z = fraeserRadius - (wx - gear.FUarray(gear.FUlength / 2).y / 1000)

            End If
        Else
            If gear.tool_index = 2 Then
                z = fraeserRadius - (Abs(gear.StartKonstruierteEvolvente.y / 1000) - wx)
            Else
                z = fraeserRadius - (Abs(gear.FUarray(gear.FUlength / 2).y / 1000) - wx)
            End If
        End If

        ' Kept before z is reused, because it sets the size of both rounding terms further down.
        zWinkelKoordinate = z

        ' From here z holds fraeserRadius, so the helix position depends only on auslauf, prozent
        ' and helPitch, not on the point.
        z = fraeserRadius

        Dim hoehe_z_innen As Double
        ' radius_z_innen works out as helPitch / 2 whatever z and auslauf are, as long as their
        ' sum is not zero: (z + auslauf) / (2 * (z + auslauf) / helPitch).
        hoehe_z_innen = (z + auslauf) / helPitch
        Dim radius_z_innen As Double
        Dim cWinkel As Double
        Dim winkel_goerad_z As Double
        winkel_goerad_z = 0
        cWinkel = 2 * hoehe_z_innen
        radius_z_innen = (z + auslauf) / cWinkel

        ' Travel along the helix is auslauf + fraeserRadius * prozent, and winkel_goerad_z is
        ' twice that over helPitch, so winkel_goerad_z * PI makes one full turn per helPitch.
        ' Example: helPitch 0.1, auslauf 0.005, fraeserRadius 0.01 and prozent 0.5 give travel
        ' 0.01, winkel_goerad_z 0.2 and an angle of 36 degrees.
        winkel_goerad_z = 1 / radius_z_innen * (auslauf + z * prozent)

        ' Axial coordinate: radius_z_innen * winkel_goerad_z equals the travel itself, 0.01 in the
        ' example, signed by richtung.
        point_out(richtungsArray(0)) = radius_z_innen * winkel_goerad_z * richtung
        ' The point, at radius wx, is set at the helix angle in the plane of the other two axes.
        ' Negating the first of them when the sense flag is False reverses the turning sense.
        If schraegungsrichtung_z Then
            point_out(richtungsArray(1)) = wx * Sin(winkel_goerad_z * PI)
        Else
            point_out(richtungsArray(1)) = wx * Sin(winkel_goerad_z * PI) * -1
        End If

        point_out(richtungsArray(2)) = wx * Cos(winkel_goerad_z * PI)
        ' Turns the helix point further by the point's own angle winkelBerechnungRad, so each
        ' profile point keeps its angular place around the axial axis. y and z are copied first
        ' because both new values use both old ones.
        y = point_out(richtungsArray(1))
        z = point_out(richtungsArray(2))
        point_out(richtungsArray(1)) = y * Cos(winkelBerechnungRad) + z * Sin(winkelBerechnungRad)
        point_out(richtungsArray(2)) = z * Cos(winkelBerechnungRad) - y * Sin(winkelBerechnungRad)

        y = point_out(richtungsArray(1))
        z = point_out(richtungsArray(2))

        ' A fixed quarter turn in the same plane: π/2 maps (y, z) to (z, -y) and 3π/2 maps it to
        ' (-z, y), up to rounding of Cos near zero. For axial axis 1 the choice depends on anfang,
        ' isFace and richtung; axial axis 2 gets no turn. The start Spiral sub uses the anfang
        ' True choices and the end sub the anfang False ones.
        If richtungsArray(0) = 0 Then
            point_out(richtungsArray(1)) = y * Cos(PI / 2) + z * Sin(PI / 2)
            point_out(richtungsArray(2)) = z * Cos(PI / 2) - y * Sin(PI / 2)
        ElseIf richtungsArray(0) = 1 Then
            If anfang = True Then
                If isFace And richtung = -1 Then
                    point_out(richtungsArray(1)) = y * Cos(PI / 2) + z * Sin(PI / 2)
                    point_out(richtungsArray(2)) = z * Cos(PI / 2) - y * Sin(PI / 2)
                Else
                    point_out(richtungsArray(1)) = y * Cos(3 * PI / 2) + z * Sin(3 * PI / 2)
                    point_out(richtungsArray(2)) = z * Cos(3 * PI / 2) - y * Sin(3 * PI / 2)
                End If
            Else
                If isFace And richtung = 1 Then
                    point_out(richtungsArray(1)) = y * Cos(PI / 2) + z * Sin(PI / 2)
                    point_out(richtungsArray(2)) = z * Cos(PI / 2) - y * Sin(PI / 2)
                Else
                    point_out(richtungsArray(1)) = y * Cos(3 * PI / 2) + z * Sin(3 * PI / 2)
                    point_out(richtungsArray(2)) = z * Cos(3 * PI / 2) - y * Sin(3 * PI / 2)
                End If
            End If
        End If

        ' Axial shift that grows with prozent. Example: fraeserRadius 0.01, zWinkelKoordinate
        ' 0.008 and prozent 0.5 give 0.001.
        Dim eckenAbruntung As Double
        eckenAbruntung = (fraeserRadius - zWinkelKoordinate) * prozent
        Dim Wwinkel As Double
        Dim z1 As Double
        ' fraeserRadius cancels, so z1 comes out as prozent * zWinkelKoordinate; for a positive
        ' zWinkelKoordinate the cap keeps the root below real when prozent is above 1.
        Wwinkel = fraeserRadius / zWinkelKoordinate
        z1 = fraeserRadius * prozent
        z1 /= Wwinkel
        If z1 > zWinkelKoordinate Then
            z1 = zWinkelKoordinate
        End If
        ' x2 follows a quarter circle of radius zWinkelKoordinate. Example: zWinkelKoordinate
        ' 0.008 and prozent 0.6 give z1 0.0048, a root of 0.0064 and x2 0.0016; at prozent 1 x2
        ' equals zWinkelKoordinate.
        Dim x2 As Double
        x2 = Sqrt(zWinkelKoordinate * zWinkelKoordinate - z1 * z1)
        x2 = zWinkelKoordinate - x2
        ' Positions after the quarter turn and before any offset; the side offsets below are added
        ' to these.
        y_neu = point_out(richtungsArray(1))
        z_neu = point_out(richtungsArray(2))

        Dim stepIndex As Integer
        ' Travel in thousandths, the same step size as the path points in the Spiral subs. CInt
        ' rounds to the nearest integer, with halves going to even, so the Floor that follows
        ' changes nothing. The angle 360 / (helPitch * 1000) * stepIndex degrees is the helix angle
        ' of that step. Example: helPitch 0.1 gives 3.6 degrees per step, so 20 steps give 72
        ' degrees, matching the continuous angle above.
        stepIndex = CInt((auslauf + prozent * fraeserRadius) * 1000)
        stepIndex = Convert.ToInt32(Math.Floor(stepIndex))
        ' The axial shift is subtracted when schraegungsrichtung_z equals
        ' gear.schraegungsrichtung, which holds exactly when richtung is 1, and added otherwise.
        ' For richtung 1 or -1 the four branches thus act as a shift of -eckenAbruntung *
        ' richtung.
        If schraegungsrichtung_z Then
            If gear.schraegungsrichtung Then
                point_out(richtungsArray(0)) = point_out(richtungsArray(0)) - eckenAbruntung
            Else
                point_out(richtungsArray(0)) = point_out(richtungsArray(0)) + eckenAbruntung
            End If
        Else
            If gear.schraegungsrichtung Then
                point_out(richtungsArray(0)) = point_out(richtungsArray(0)) + eckenAbruntung
            Else
                point_out(richtungsArray(0)) = point_out(richtungsArray(0)) - eckenAbruntung
            End If
        End If

        ' Pushes the point by x2 in the turning plane along the helix angle for stepIndex, negated
        ' when schraegungsrichtung_z is False; with a negated angle Cos is unchanged and Sin
        ' flips, so only the offset of the second component changes sign. Each branch's signs
        ' follow the quarter turn chosen above for the same case: π/2 branches add to the first
        ' component and subtract from the second, 3π/2 branches do the opposite. Axial axis 2,
        ' which had no quarter turn, puts Sin on the first component and Cos on the second.
        If richtungsArray(0) = 0 Then
            If schraegungsrichtung_z Then
                point_out(richtungsArray(1)) = y_neu + (x2 * Cos(360 / (helPitch * 1000) * stepIndex * PI / 180))
                point_out(richtungsArray(2)) = z_neu - (x2 * Sin(360 / (helPitch * 1000) * stepIndex * PI / 180))
            Else
                point_out(richtungsArray(1)) = y_neu + (x2 * Cos(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180)))
                point_out(richtungsArray(2)) = z_neu - (x2 * Sin(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180)))
            End If
        ElseIf richtungsArray(0) = 1 Then
            If anfang = True Then
                If isFace And richtung = -1 Then
                    If schraegungsrichtung_z Then
                        point_out(richtungsArray(1)) = y_neu + (x2 * Cos(360 / (helPitch * 1000) * stepIndex * PI / 180))
                        point_out(richtungsArray(2)) = z_neu - (x2 * Sin(360 / (helPitch * 1000) * stepIndex * PI / 180))
                    Else
                        point_out(richtungsArray(1)) = y_neu + (x2 * Cos(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180)))
                        point_out(richtungsArray(2)) = (z_neu - (x2 * Sin(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180))))
                    End If
                Else
                    If schraegungsrichtung_z Then
                        point_out(richtungsArray(1)) = y_neu - (x2 * Cos(360 / (helPitch * 1000) * stepIndex * PI / 180))
                        point_out(richtungsArray(2)) = z_neu + (x2 * Sin(360 / (helPitch * 1000) * stepIndex * PI / 180))
                    Else
                        point_out(richtungsArray(1)) = y_neu - (x2 * Cos(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180)))
                        point_out(richtungsArray(2)) = (z_neu + (x2 * Sin(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180))))
                    End If
                End If
            Else
                ' Here the sense test is written as schraegungsrichtung_z = False, but each sign
                ' and angle matches the anfang True branch for the same case.
                If isFace And richtung = 1 Then
                    If schraegungsrichtung_z = False Then
                        point_out(richtungsArray(1)) = y_neu + (x2 * Cos(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180)))
                        point_out(richtungsArray(2)) = (z_neu - (x2 * Sin(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180))))
                    Else
                        point_out(richtungsArray(1)) = y_neu + (x2 * Cos(360 / (helPitch * 1000) * stepIndex * PI / 180))
                        point_out(richtungsArray(2)) = (z_neu - (x2 * Sin(360 / (helPitch * 1000) * stepIndex * PI / 180)))
                    End If
                Else
                    If schraegungsrichtung_z = False Then
                        point_out(richtungsArray(1)) = y_neu - (x2 * Cos(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180)))
                        point_out(richtungsArray(2)) = (z_neu + (x2 * Sin(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180))))
                    Else
                        point_out(richtungsArray(1)) = y_neu - (x2 * Cos(360 / (helPitch * 1000) * stepIndex * PI / 180))
                        point_out(richtungsArray(2)) = (z_neu + (x2 * Sin(360 / (helPitch * 1000) * stepIndex * PI / 180)))
                    End If
                End If
            End If
        ElseIf richtungsArray(0) = 2 Then
            If schraegungsrichtung_z Then
                point_out(richtungsArray(1)) = y_neu + (x2 * Sin(360 / (helPitch * 1000) * stepIndex * PI / 180))
                point_out(richtungsArray(2)) = z_neu + (x2 * Cos(360 / (helPitch * 1000) * stepIndex * PI / 180))
            Else
                point_out(richtungsArray(1)) = y_neu + (x2 * Sin(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180)))
                point_out(richtungsArray(2)) = z_neu + (x2 * Cos(((-1) * (360 / (helPitch * 1000) * stepIndex) * PI / 180)))
            End If
        End If

        ' Moves the point into place. The case is picked by which slot of richtungsArray holds
        ' axis 0; the three cases add ursprung(0), ursprung(2) and ursprung(1) respectively and
        ' put rootX and rootY on the other two axes, with signs from anfang, richtung and isFace.
        ' Example: richtungsArray(0) = 0, anfang True, richtung 1 and rootX 0.05 lower the third
        ' coordinate by 0.05.
        If richtungsArray(0) = 0 Then
            If anfang = True Then
                point_out(0) = point_out(0) + ursprung(0)
                point_out(1) = point_out(1) + rootY
                point_out(2) = point_out(2) + rootX * richtung * -1
            Else
                point_out(0) = point_out(0) + ursprung(0)
                point_out(1) = point_out(1) + rootY
                point_out(2) = point_out(2) + rootX * richtung
            End If
        ElseIf richtungsArray(1) = 0 Then
            point_out(1) = point_out(1) + rootY
            point_out(2) = point_out(2) + ursprung(2)
            If anfang = True Then
                point_out(0) = point_out(0) + rootX * richtung
            Else
                point_out(0) = point_out(0) + rootX * richtung * -1
            End If
        ElseIf richtungsArray(2) = 0 Then
            ' Without isFace the signs of rootX and ursprung(1) flip, and the rootY term takes the
            ' opposite sign for the same anfang.
            If isFace Then
                If (anfang = True) Then
                    point_out(0) = point_out(0) + rootX
                    point_out(1) = point_out(1) + ursprung(1)
                    point_out(2) = point_out(2) + rootY * richtung * -1
                Else
                    point_out(0) = point_out(0) + rootX
                    point_out(1) = point_out(1) + ursprung(1)
                    point_out(2) = point_out(2) + rootY * richtung
                End If

            Else
                If (anfang = True) Then
                    point_out(0) = point_out(0) - rootX
                    point_out(1) = point_out(1) - ursprung(1)
                    point_out(2) = point_out(2) + rootY * richtung
                Else
                    point_out(0) = point_out(0) - rootX
                    point_out(1) = point_out(1) - ursprung(1)
                    point_out(2) = point_out(2) + rootY * richtung * -1
                End If
            End If
        End If

        ' point_out is a local array, so each call hands back its own array and callers can keep
        ' the result across calls.
        getPoint = point_out
    End Function

    ''' <summary>
    ''' Draws the mapped profile as splines in a new 3D sketch, projects them onto a plane through
    ''' three of their points and returns the sketch holding the projection. Every getPoint call
    ''' gets the same arguments apart from the point, so all splines share one travel, direction and
    ''' shift.
    ''' </summary>
    Function profilErzeugenFraeser(ByRef part As ModelDoc2, ByRef richtungsArray() As Integer, ByRef helPitch As Double, ByRef auslauf As Double, ByRef richtung As Double, ByRef prozent As Double, ByRef anfang As Boolean, ByRef isFace As Boolean, ByRef ursprung() As Double, ByRef rootX As Double, ByRef rootY As Double) As Sketch
        Dim sketchBasic As Sketch = Nothing
        Dim skSplines() As SketchSpline
        Dim skSelect As SelectData
        Dim spline_anzahl_alt As Integer
        Dim splinePoints() As Double
        Dim point As Object
        Dim selectedPlaneName As String = ""
        Dim dim_callout1 As Callout = Nothing
        Dim selectionMark As Integer
        Dim spline_indexInt As Integer
        Dim point_array() As Double

        ' Six slots: 0 and 4 for the KK arrays, 1 to 3 for FL1array, FUarray and FL2array, and 5
        ' for the closing spline. Slots 0 and 4 stay Nothing when gear.KK is False, and the
        ' selection loop at the end skips them.
        ReDim skSplines(5)
        ' Insert3DSketch(True) toggles: this call opens the 3D sketch and the second call after
        ' the splines closes it. sketchBasic is read while it is open so it can be selected by
        ' name and suppressed at the end.
        part.SketchManager.Insert3DSketch(True)

        sketchBasic = part.SketchManager.ActiveSketch

        ' Spline 0 joins KK1array(0) and KK1array(1). CreateSpline takes x, y and z of each point
        ' in turn, so two points need six entries.
        If gear.KK Then
            'kopfkreis aussen
            ReDim splinePoints(5)
            Dim point_kopf_in() As Double
            point_kopf_in = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            splinePoints(0) = point_kopf_in(0)
            splinePoints(1) = point_kopf_in(1)
            splinePoints(2) = point_kopf_in(2)
            point_kopf_in = getPoint(richtungsArray, gear.KK1array(1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            splinePoints(3) = point_kopf_in(0)
            splinePoints(4) = point_kopf_in(1)
            splinePoints(5) = point_kopf_in(2)
            skSplines(0) = part.CreateSpline(splinePoints)

        End If

        'flanke 1
        spline_anzahl_alt = 0
        ' Sized from FL1length while the loop writes three entries for each element of FL1array,
        ' so FL1length must match the element count. spline_anzahl_alt counts entries written, not
        ' points.
        ReDim splinePoints(gear.FL1length * 3 - 1)

        ' Each element is handed to getPoint as the late-bound point it reads X and Y from.
        For Each point In gear.FL1array
            point_array = getPoint(richtungsArray, point, auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            splinePoints(spline_anzahl_alt) = point_array(0)
            splinePoints(spline_anzahl_alt + 1) = point_array(1)
            splinePoints(spline_anzahl_alt + 2) = point_array(2)
            spline_anzahl_alt += 3
        Next
        skSplines(1) = part.CreateSpline(splinePoints)

        'flanke 2
        spline_anzahl_alt = 0
        ' Same pattern for FUarray, sized from FUlength.
        ReDim splinePoints(gear.FUlength * 3 - 1)
        For Each point In gear.FUarray
            point_array = getPoint(richtungsArray, point, auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            splinePoints(spline_anzahl_alt) = point_array(0)
            splinePoints(spline_anzahl_alt + 1) = point_array(1)
            splinePoints(spline_anzahl_alt + 2) = point_array(2)
            spline_anzahl_alt += 3
        Next
        skSplines(2) = part.CreateSpline(splinePoints)

        'fuss 2
        spline_anzahl_alt = 0
        ' Same pattern for FL2array, sized from FL2length.
        ReDim splinePoints(gear.FL2length * 3 - 1)
        For Each point In gear.FL2array
            point_array = getPoint(richtungsArray, point, auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            splinePoints(spline_anzahl_alt) = point_array(0)
            splinePoints(spline_anzahl_alt + 1) = point_array(1)
            splinePoints(spline_anzahl_alt + 2) = point_array(2)
            spline_anzahl_alt += 3
        Next
        skSplines(3) = part.CreateSpline(splinePoints)

        'fuss 3
        If gear.KK Then
            ReDim splinePoints(5)
            Dim point_kopf_in() As Double
            point_kopf_in = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            splinePoints(0) = point_kopf_in(0)
            splinePoints(1) = point_kopf_in(1)
            splinePoints(2) = point_kopf_in(2)
            point_kopf_in = getPoint(richtungsArray, gear.KK2array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            splinePoints(3) = point_kopf_in(0)
            splinePoints(4) = point_kopf_in(1)
            splinePoints(5) = point_kopf_in(2)
            skSplines(4) = part.CreateSpline(splinePoints)

            ' Closing spline 5 joins KK1array(0), the start of spline 0, with KK2array(1), the
            ' start of spline 4. With gear.z > 0 it passes through a middle point on the Y axis at
            ' 0.55 * d_a; otherwise it is a two-point spline, and splinePoints keeps the
            ' six-entry size set above.
            If gear.z > 0 Then
                ReDim splinePoints(8)
                point_kopf_in = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(0) = point_kopf_in(0)
                splinePoints(1) = point_kopf_in(1)
                splinePoints(2) = point_kopf_in(2)
                point_kopf_in = getPoint(richtungsArray, New Point3D(0, gear.d_a * 0.55, 0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(3) = point_kopf_in(0)
                splinePoints(4) = point_kopf_in(1)
                splinePoints(5) = point_kopf_in(2)
                point_kopf_in = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(6) = point_kopf_in(0)
                splinePoints(7) = point_kopf_in(1)
                splinePoints(8) = point_kopf_in(2)
                skSplines(5) = part.CreateSpline(splinePoints)
            Else


                ' The two points run from KK2array(1) to KK1array(0), the reverse of the
                ' three-point order above.
                point_kopf_in = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(0) = point_kopf_in(0)
                splinePoints(1) = point_kopf_in(1)
                splinePoints(2) = point_kopf_in(2)
                point_kopf_in = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(3) = point_kopf_in(0)
                splinePoints(4) = point_kopf_in(1)
                splinePoints(5) = point_kopf_in(2)
                skSplines(5) = part.CreateSpline(splinePoints)
            End If

        Else
            ' Without gear.KK, spline 5 joins the start of spline 1, FL1array(0), with the end of
            ' spline 3, the last FL2array entry.
            Dim point_kopf_in() As Double

            If gear.z > 0 Then
                ReDim splinePoints(3 * 3 - 1)

                point_kopf_in = getPoint(richtungsArray, gear.FL1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(0) = point_kopf_in(0)
                splinePoints(1) = point_kopf_in(1)
                splinePoints(2) = point_kopf_in(2)
                ' Middle point on the Y axis with y 10% beyond FL1array(0).y, given in input units
                ' since getPoint scales it.
                point_kopf_in = getPoint(richtungsArray, New Point3D(0, gear.FL1array(0).y * 1.1, 0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(3) = point_kopf_in(0)
                splinePoints(4) = point_kopf_in(1)
                splinePoints(5) = point_kopf_in(2)
                point_kopf_in = getPoint(richtungsArray, gear.FL2array(gear.FL2length - 1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(6) = point_kopf_in(0)
                splinePoints(7) = point_kopf_in(1)
                splinePoints(8) = point_kopf_in(2)
                skSplines(5) = part.CreateSpline(splinePoints)
            Else
                ' Two points only, from the end of FL2array to the start of FL1array.
                ReDim splinePoints(5)
                'kopf 2
                point_kopf_in = getPoint(richtungsArray, gear.FL2array(gear.FL2length - 1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(0) = point_kopf_in(0)
                splinePoints(1) = point_kopf_in(1)
                splinePoints(2) = point_kopf_in(2)
                point_kopf_in = getPoint(richtungsArray, gear.FL1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                splinePoints(3) = point_kopf_in(0)
                splinePoints(4) = point_kopf_in(1)
                splinePoints(5) = point_kopf_in(2)
                skSplines(5) = part.CreateSpline(splinePoints)
            End If
        End If

        ' Closes the 3D sketch; the points and splines are selected afterwards as finished
        ' entities.
        part.SketchManager.Insert3DSketch(True)
        part.ClearSelection2(True)
        part.ClearSelection2(True)

        ' Selects the last and first points of spline 5 and a point near the middle of spline 2,
        ' then makes a plane through the three. GetPointCount / 2 is a Double rounded half to even
        ' as an index, so 5 points give index 2. Slot 5 is assigned in every branch above. The
        ' plane's name is kept so it can be selected again.
        skSelect = part.SelectionManager.CreateSelectData

        skSplines(5).GetPoints2(skSplines(5).GetPointCount - 1).Select4(True, skSelect)
        skSplines(5).GetPoints2(0).Select4(True, skSelect)
        skSplines(2).GetPoints2(skSplines(2).GetPointCount / 2).Select4(True, skSelect)
        selectedPlaneName = part.CreatePlaneThru3Points3(True).name


        ' With AddToDB True, sketch entities go straight into the database without snapping or
        ' inferencing, until it is reset to False below.
        part.SketchManager.AddToDB = True
        ' Selects the new plane by name so InsertSketch opens a sketch on it; that open sketch
        ' becomes the return value. selectionMark is never assigned in this function, so
        ' the selection mark passed is 0.
        part.Extension.SelectByID2(selectedPlaneName, "PLANE", 0, 0, 0, False, selectionMark, dim_callout1, swSelectOption_e.swSelectOptionDefault)
        part.SketchManager.InsertSketch(True)
        profilErzeugenFraeser = part.GetActiveSketch2

        ' Selects each spline that was drawn; SketchUseEdge2(False) converts them into the sketch
        ' open on the plane, projecting them onto it, and InsertSketch(True) then closes that
        ' sketch.
        part.ClearSelection2(True)
        For spline_indexInt = 0 To 5
            If Not (skSplines(spline_indexInt) Is Nothing) Then
                skSplines(spline_indexInt).Select4(True, skSelect)
            End If
        Next

        part.SketchManager.SketchUseEdge2(False)
        part.SketchManager.InsertSketch(True)
        part.SketchManager.AddToDB = False

        part.ClearSelection2(True)
        ' Selects the 3D sketch by the name read at the start and suppresses it, so only the
        ' projected sketch returned above remains in use.
        part.Extension.SelectByID2(sketchBasic.name, "SKETCH", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)

        part.EditSuppress2()

        part.ClearSelection2(True)

    End Function

    ''' <summary>
    ''' Fills pfadArray with points along a helix of radius radius, one point per 0.001 of travel,
    ''' starting at travel 0; the axial coordinate is travel * richtung. pfadArray is re-dimensioned
    ''' to points by 3, so any array passed in is replaced. With auslauf &gt; 0 the path runs
    ''' auslauf plus breite and only the last breite is rounded; otherwise it runs breite and is
    ''' rounded over its whole length.
    ''' </summary>
    Sub SpiralberechnungAnfangFuss(ByRef radius As Double, ByRef helPitch As Double, ByRef breite As Double, ByRef schraegungsrichtung As Boolean, ByRef pfadArray(,) As Double, ByRef auslauf As Double, ByRef richtung As Double, ByRef richtungsArray() As Integer, ByRef isFace As Boolean)
        Dim hoehe_innen As Double
        Dim radius_innen As Double
        Dim cWinkel As Double
        Dim winkel_innen As Double
        Dim abstand As Double
        Dim versatz As Double
        Dim y_temp As Double
        Dim z_temp As Double
        Dim spline_anzahl As Integer
        Dim schraegungsrichtung_z As Boolean
        ' Same sense rule as getPoint, taken from the parameter instead of gear.
        If richtung = 1 Then
            schraegungsrichtung_z = schraegungsrichtung
        Else
            schraegungsrichtung_z = schraegungsrichtung = False

        End If
        Dim i As Integer

        ' A negative auslauf takes the Else branch, the same as zero.
        If auslauf > 0 Then
            ' As in getPoint, radius_innen comes out as helPitch / 2, so winkel_innen * PI is 2π *
            ' travel / helPitch.
            hoehe_innen = (breite + auslauf) / helPitch
            winkel_innen = 0
            cWinkel = 2 * hoehe_innen
            radius_innen = (breite + auslauf) / cWinkel

            ' Example: breite 0.02 and auslauf 0.005 give CInt(25) + 1 = 26 points, indices 0 to
            ' 25, with the run-out ending at index roundingStart = 5.
            spline_anzahl = CInt((breite + auslauf) * 1000)
            spline_anzahl = Convert.ToInt32(Math.Floor(spline_anzahl) + 1)
            ' Rows 0 to spline_anzahl - 1, one column per axis.
            ReDim pfadArray(spline_anzahl - 1, 2)

            Dim roundingStart As Integer
            ' Index of the point placed at exactly travel auslauf. With auslauf below 0.001 it is
            ' 0, and the first loop below does not run.
            roundingStart = Convert.ToInt32(Math.Floor(auslauf * 1000))
            If schraegungsrichtung_z Then
                For i = 0 To roundingStart - 1
                    ' winkel_innen is 2 * (i / 1000) / helPitch; helPitch 0.1 and i 5 give 0.1, an
                    ' angle of 18 degrees.
                    winkel_innen = 1 / radius_innen * i / 1000
                    pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                    pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
                    pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
                Next

                ' The point at roundingStart and the last point are placed at the exact lengths auslauf
                ' and auslauf + breite, not at i / 1000. This keeps the ends right when those
                ' lengths are not whole thousandths.
                winkel_innen = 1 / radius_innen * auslauf
                pfadArray(roundingStart, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(roundingStart, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
                pfadArray(roundingStart, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

                ' Indices after roundingStart still use i / 1000 from the path start, so the gap
                ' after roundingStart is less than 0.001 when auslauf is not a whole number of
                ' thousandths; auslauf 0.0053 gives point 5 at 0.0053 and point 6 at 0.006.
                For i = roundingStart + 1 To spline_anzahl - 2
                    winkel_innen = 1 / radius_innen * i / 1000
                    pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                    pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
                    pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
                Next

                winkel_innen = 1 / radius_innen * (auslauf + breite)
                pfadArray(spline_anzahl - 1, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(spline_anzahl - 1, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
                pfadArray(spline_anzahl - 1, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

            Else

                ' Mirror of the branch above: the first component of the turning plane is negated,
                ' so the helix turns the other way.
                For i = 0 To roundingStart - 1
                    winkel_innen = 1 / radius_innen * i / 1000
                    pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                    pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

                Next

                winkel_innen = 1 / radius_innen * auslauf
                pfadArray(roundingStart, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(roundingStart, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
                pfadArray(roundingStart, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

                For i = roundingStart + 1 To spline_anzahl - 2
                    winkel_innen = 1 / radius_innen * i / 1000
                    pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                    pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
                Next

                winkel_innen = 1 / radius_innen * (auslauf + breite)
                pfadArray(spline_anzahl - 1, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(spline_anzahl - 1, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
                pfadArray(spline_anzahl - 1, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
            End If

            ' The same fixed quarter turn as getPoint with anfang True, applied to every point;
            ' axial axis 2 is left unturned.
            If richtungsArray(0) = 0 Then
                For i = 0 To spline_anzahl - 1
                    y_temp = pfadArray(i, richtungsArray(1))
                    z_temp = pfadArray(i, richtungsArray(2))
                    pfadArray(i, richtungsArray(1)) = y_temp * Cos(PI / 2) + z_temp * Sin(PI / 2)
                    pfadArray(i, richtungsArray(2)) = z_temp * Cos(PI / 2) - y_temp * Sin(PI / 2)
                Next
            ElseIf richtungsArray(0) = 1 Then
                If isFace And richtung = -1 Then
                    For i = 0 To spline_anzahl - 1
                        y_temp = pfadArray(i, richtungsArray(1))
                        z_temp = pfadArray(i, richtungsArray(2))
                        pfadArray(i, richtungsArray(1)) = y_temp * Cos(PI / 2) + z_temp * Sin(PI / 2)
                        pfadArray(i, richtungsArray(2)) = z_temp * Cos(PI / 2) - y_temp * Sin(PI / 2)
                    Next
                Else
                    For i = 0 To spline_anzahl - 1
                        y_temp = pfadArray(i, richtungsArray(1))
                        z_temp = pfadArray(i, richtungsArray(2))
                        pfadArray(i, richtungsArray(1)) = y_temp * Cos(3 * PI / 2) + z_temp * Sin(3 * PI / 2)
                        pfadArray(i, richtungsArray(2)) = z_temp * Cos(3 * PI / 2) - y_temp * Sin(3 * PI / 2)
                    Next
                End If
            End If

            ' Corner rounding over the last breite. With d = (i - roundingStart) / 1000, capped at
            ' breite, the offset is breite - Sqrt(breite² - d²), which traces a quarter circle of
            ' radius breite. Example: breite 0.02 and d 0.012 give a root of 0.016 and an offset
            ' of 0.004; at d = breite the offset equals breite. The direction uses the helix angle
            ' of step i, 360 / (helPitch * 1000) * i degrees, as getPoint does with stepIndex.
            For i = roundingStart To spline_anzahl - 1
                ' abstand counts from roundingStart, so the first rounded point gets offset 0 and
                ' the circle meets the helix with zero slope; points before roundingStart are
                ' never offset.
                abstand = (i - roundingStart) / 1000
                If abstand > breite Then
                    abstand = breite
                End If
                versatz = Sqrt(breite * breite - abstand * abstand)
                versatz = breite - versatz
                ' Signs and angle match getPoint's anfang True offsets case by case, with
                ' stepIndex replaced by i.
                If richtungsArray(0) = 0 Then
                    If schraegungsrichtung_z Then
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                    Else
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                    End If
                ElseIf richtungsArray(0) = 1 Then
                    If isFace And richtung = -1 Then
                        If schraegungsrichtung_z Then
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                            pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                            pfadArray(i, richtungsArray(2)) = (pfadArray(i, richtungsArray(2)) - (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180))))
                        End If
                    Else
                        If schraegungsrichtung_z Then
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) - (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                            pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) - (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                            pfadArray(i, richtungsArray(2)) = (pfadArray(i, richtungsArray(2)) + (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180))))
                        End If
                    End If
                ElseIf richtungsArray(0) = 2 Then
                    If schraegungsrichtung_z Then
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                    Else
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i * PI / 180))))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i * PI / 180))))
                    End If
                End If
            Next
        Else

            ' With no run-out the path is breite long and radius_innen is again helPitch / 2. The
            ' count is Floor(breite * 1000) + 1 without the CInt step. Example: breite 0.0125
            ' gives 13 points, 0 to 11 at i / 1000 and point 12 at exactly 0.0125.
            hoehe_innen = breite / helPitch
            winkel_innen = 0
            cWinkel = 2 * hoehe_innen
            radius_innen = breite / cWinkel
            '0 bis anz+1-1
            spline_anzahl = Convert.ToInt32(Math.Floor(breite * 1000) + 1)
            ReDim pfadArray(spline_anzahl - 1, 2)
            If schraegungsrichtung_z Then
                ' Every point except the last sits at i / 1000; the last is placed at exactly
                ' breite.
                For i = 0 To spline_anzahl - 2
                    winkel_innen = 1 / radius_innen * i / 1000
                    pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                    pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
                    pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

                Next

                winkel_innen = 1 / radius_innen * breite
                pfadArray(spline_anzahl - 1, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(spline_anzahl - 1, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
                pfadArray(spline_anzahl - 1, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
            Else

                For i = 0 To spline_anzahl - 2
                    winkel_innen = 1 / radius_innen * i / 1000
                    pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                    pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

                Next

                winkel_innen = 1 / radius_innen * breite
                pfadArray(spline_anzahl - 1, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(spline_anzahl - 1, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
                pfadArray(spline_anzahl - 1, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
            End If

            ' Same quarter turn as in the run-out branch.
            If richtungsArray(0) = 0 Then
                For i = 0 To spline_anzahl - 1
                    y_temp = pfadArray(i, richtungsArray(1))
                    z_temp = pfadArray(i, richtungsArray(2))
                    pfadArray(i, richtungsArray(1)) = y_temp * Cos(PI / 2) + z_temp * Sin(PI / 2)
                    pfadArray(i, richtungsArray(2)) = z_temp * Cos(PI / 2) - y_temp * Sin(PI / 2)
                Next
            ElseIf richtungsArray(0) = 1 Then
                If isFace And richtung = -1 Then
                    For i = 0 To spline_anzahl - 1
                        y_temp = pfadArray(i, richtungsArray(1))
                        z_temp = pfadArray(i, richtungsArray(2))
                        pfadArray(i, richtungsArray(1)) = y_temp * Cos(PI / 2) + z_temp * Sin(PI / 2)
                        pfadArray(i, richtungsArray(2)) = z_temp * Cos(PI / 2) - y_temp * Sin(PI / 2)
                    Next
                Else
                    For i = 0 To spline_anzahl - 1
                        y_temp = pfadArray(i, richtungsArray(1))
                        z_temp = pfadArray(i, richtungsArray(2))
                        pfadArray(i, richtungsArray(1)) = y_temp * Cos(3 * PI / 2) + z_temp * Sin(3 * PI / 2)
                        pfadArray(i, richtungsArray(2)) = z_temp * Cos(3 * PI / 2) - y_temp * Sin(3 * PI / 2)
                    Next
                End If
            End If

            ' Rounding over the whole path: abstand is i / 1000 from the start, so the offset is 0
            ' at the first point and comes close to breite at the last.
            For i = 0 To spline_anzahl - 1
                abstand = i / 1000
                If abstand > breite Then
                    abstand = breite
                End If
                versatz = Sqrt(breite * breite - abstand * abstand)
                versatz = breite - versatz
                If richtungsArray(0) = 0 Then
                    If schraegungsrichtung_z Then
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                    Else
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                    End If
                ElseIf richtungsArray(0) = 1 Then
                    If isFace And richtung = -1 Then
                        If schraegungsrichtung_z Then
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                            pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                            pfadArray(i, richtungsArray(2)) = (pfadArray(i, richtungsArray(2)) - (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180))))
                        End If
                    Else
                        If schraegungsrichtung_z Then
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) - (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                            pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) - (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                            pfadArray(i, richtungsArray(2)) = (pfadArray(i, richtungsArray(2)) + (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180))))
                        End If
                    End If
                ElseIf richtungsArray(0) = 2 Then
                    ' Both sides of this test run the same statements, so for axial axis 2 only
                    ' schraegungsrichtung_z decides the signs.
                    If schraegungsrichtung = True Then
                        If schraegungsrichtung_z Then
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                            pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i * PI / 180))))
                            pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i * PI / 180))))
                        End If
                    Else
                        If schraegungsrichtung_z Then
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                            pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i * PI / 180))))
                            pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i * PI / 180))))
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same sampling as the start sub for the far end: the plain helix runs ZahnBreite, then breite
    ''' more whose points are rounded, again one point per 0.001 of travel. pfadArray is
    ''' re-dimensioned here and replaces any array passed in.
    ''' </summary>
    Sub SpiralberechnungEndeFuss(ByRef radius As Double, ByRef helPitch As Double, ByRef breite As Double, ByRef schraegungsrichtung As Boolean, ByRef pfadArray(,) As Double, ByRef ZahnBreite As Double, ByRef richtung As Double, ByRef richtungsArray() As Integer, ByRef isFace As Boolean)

        Dim hoehe_innen As Double
        Dim radius_innen As Double
        Dim cWinkel As Double
        Dim winkel_innen As Double
        Dim abstand As Double
        Dim versatz As Double
        Dim y_temp As Double
        Dim z_temp As Double
        Dim spline_anzahl As Integer
        Dim schraegungsrichtung_z As Boolean
        ' The sense flag is inverted against the start sub: Not schraegungsrichtung for richtung
        ' 1. The sine sign and rounding angle sign below are swapped as well, so for the same
        ' schraegungsrichtung and richtung both subs turn the helix the same way. Example:
        ' richtung 1 and schraegungsrichtung True give a False flag here and True in the start
        ' sub, and both store a positive sine term.
        If richtung = 1 Then
            schraegungsrichtung_z = schraegungsrichtung = False
        Else
            schraegungsrichtung_z = schraegungsrichtung
        End If
        Dim i As Integer

        ' radius_innen is helPitch / 2 again, so the axial coordinate is travel * richtung and the
        ' turn is one revolution per helPitch.
        hoehe_innen = (breite + ZahnBreite) / helPitch
        winkel_innen = 0
        cWinkel = 2 * hoehe_innen
        radius_innen = (breite + ZahnBreite) / cWinkel

        ' Counted as in the start sub: breite + ZahnBreite in thousandths, plus one. The straight
        ' part ends at index roundingStart = Floor(ZahnBreite * 1000).
        spline_anzahl = CInt((breite + ZahnBreite) * 1000)
        spline_anzahl = Convert.ToInt32(Math.Floor(spline_anzahl) + 1)
        ReDim pfadArray(spline_anzahl - 1, 2)

        ' Example: ZahnBreite 0.03 and breite 0.005 give 36 points, indices 0 to 35, with the
        ' rounding on indices 30 to 35. With ZahnBreite below 0.001 roundingStart is 0 and the
        ' first loop in each branch is skipped.
        Dim roundingStart As Integer
        roundingStart = Convert.ToInt32(Math.Floor(ZahnBreite * 1000))
        If schraegungsrichtung_z Then
            For i = 0 To roundingStart - 1
                winkel_innen = 1 / radius_innen * i / 1000
                pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
                pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
            Next

            ' Exact travel ZahnBreite at roundingStart and exact ZahnBreite + breite at the last
            ' index, as in the start sub, so both ends stay right when the lengths are not whole
            ' thousandths.
            winkel_innen = 1 / radius_innen * ZahnBreite
            pfadArray(roundingStart, richtungsArray(0)) = radius_innen * winkel_innen * richtung
            pfadArray(roundingStart, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
            pfadArray(roundingStart, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

            For i = roundingStart + 1 To spline_anzahl - 2
                winkel_innen = 1 / radius_innen * i / 1000
                pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
                pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
            Next

            winkel_innen = 1 / radius_innen * (ZahnBreite + breite)
            pfadArray(spline_anzahl - 1, richtungsArray(0)) = radius_innen * winkel_innen * richtung
            pfadArray(spline_anzahl - 1, richtungsArray(1)) = (radius * Sin(winkel_innen * PI)) * -1
            pfadArray(spline_anzahl - 1, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

        Else

            ' Plain sine term here, negated in the other branch; with the inverted flag this is
            ' the case for richtung 1 and schraegungsrichtung True.
            For i = 0 To roundingStart - 1
                winkel_innen = 1 / radius_innen * i / 1000
                pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
                pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

            Next

            winkel_innen = 1 / radius_innen * ZahnBreite
            pfadArray(roundingStart, richtungsArray(0)) = radius_innen * winkel_innen * richtung
            pfadArray(roundingStart, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
            pfadArray(roundingStart, richtungsArray(2)) = radius * Cos(winkel_innen * PI)


            For i = roundingStart + 1 To spline_anzahl - 2
                winkel_innen = 1 / radius_innen * i / 1000
                pfadArray(i, richtungsArray(0)) = radius_innen * winkel_innen * richtung
                pfadArray(i, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
                pfadArray(i, richtungsArray(2)) = radius * Cos(winkel_innen * PI)
            Next

            winkel_innen = 1 / radius_innen * (ZahnBreite + breite)
            pfadArray(spline_anzahl - 1, richtungsArray(0)) = radius_innen * winkel_innen * richtung
            pfadArray(spline_anzahl - 1, richtungsArray(1)) = (radius * Sin(winkel_innen * PI))
            pfadArray(spline_anzahl - 1, richtungsArray(2)) = radius * Cos(winkel_innen * PI)

        End If

        ' Quarter turn as in getPoint with anfang False: for axial axis 1, π/2 only when isFace is
        ' set and richtung is 1, else 3π/2.
        If richtungsArray(0) = 0 Then
            For i = 0 To spline_anzahl - 1
                y_temp = pfadArray(i, richtungsArray(1))
                z_temp = pfadArray(i, richtungsArray(2))
                pfadArray(i, richtungsArray(1)) = y_temp * Cos(PI / 2) + z_temp * Sin(PI / 2)
                pfadArray(i, richtungsArray(2)) = z_temp * Cos(PI / 2) - y_temp * Sin(PI / 2)
            Next
        ElseIf richtungsArray(0) = 1 Then
            If isFace And richtung = 1 Then
                For i = 0 To spline_anzahl - 1
                    y_temp = pfadArray(i, richtungsArray(1))
                    z_temp = pfadArray(i, richtungsArray(2))
                    pfadArray(i, richtungsArray(1)) = y_temp * Cos(PI / 2) + z_temp * Sin(PI / 2)
                    pfadArray(i, richtungsArray(2)) = z_temp * Cos(PI / 2) - y_temp * Sin(PI / 2)
                Next
            Else
                For i = 0 To spline_anzahl - 1
                    y_temp = pfadArray(i, richtungsArray(1))
                    z_temp = pfadArray(i, richtungsArray(2))
                    pfadArray(i, richtungsArray(1)) = y_temp * Cos(3 * PI / 2) + z_temp * Sin(3 * PI / 2)
                    pfadArray(i, richtungsArray(2)) = z_temp * Cos(3 * PI / 2) - y_temp * Sin(3 * PI / 2)
                Next
            End If
        End If

        ' Rounding over the last breite, with abstand counted from roundingStart; the offset
        ' direction uses the helix angle of the absolute index i, its sign swapped against the
        ' start sub to match the inverted flag. Example: breite 0.005 and i = roundingStart + 3
        ' give abstand 0.003, a root of 0.004 and an offset of 0.001.
        For i = roundingStart To spline_anzahl - 1
            abstand = (i - roundingStart) / 1000
            If abstand > breite Then
                abstand = breite
            End If
            versatz = Sqrt(breite * breite - abstand * abstand)
            versatz = breite - versatz
            ' Branch signs follow getPoint with anfang False: for axial axis 1 the
            ' add-then-subtract pair applies when isFace is set and richtung is 1, the
            ' subtract-then-add pair otherwise.
            If richtungsArray(0) = 0 Then
                If schraegungsrichtung_z Then
                    pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                    pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                Else
                    pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                    pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                End If
            ElseIf richtungsArray(0) = 1 Then
                If isFace And richtung = 1 Then
                    If schraegungsrichtung_z Then
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                    Else
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) - (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                    End If
                Else
                    If schraegungsrichtung_z Then
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) - (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                    Else
                        pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) - (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                        pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                    End If
                End If
            ElseIf richtungsArray(0) = 2 Then
                ' For axial axis 2, Sin goes to the first component and Cos to the second, as in
                ' the start sub, with the angle sign swapped.
                If schraegungsrichtung_z Then
                    pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Sin(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                    pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Cos(((-1) * (360 / (helPitch * 1000) * i) * PI / 180)))
                Else
                    pfadArray(i, richtungsArray(1)) = pfadArray(i, richtungsArray(1)) + (versatz * Sin(360 / (helPitch * 1000) * i * PI / 180))
                    pfadArray(i, richtungsArray(2)) = pfadArray(i, richtungsArray(2)) + (versatz * Cos(360 / (helPitch * 1000) * i * PI / 180))
                End If
            End If
        Next
    End Sub


End Module
End Namespace
