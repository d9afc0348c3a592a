' Builds one bevel-gear tooth profile as a planar sketch in a SolidWorks part. For profile index
' i, it reads up to eight point arrays from bevelgear and draws each as a spline in a temporary 3D
' sketch. Three spline points then define a new reference plane. A 2D sketch opened on that plane
' takes all the splines through SketchUseEdge2. The 3D sketch is suppressed afterwards, and the
' plane sketch is returned to the caller.
Imports SolidWorks.Interop.sldworks

Namespace SyroTec
Partial Module SW
    ''' <summary>
    ''' The index i is passed to every bevelgear point-array accessor, so all eight curves belong to
    ''' the same profile.
    ''' </summary>
    Function ProfilerzeugenBevelgear(ByRef i As Integer, ByRef part As ModelDoc2) As Sketch
        Dim sketch As Sketch
        Dim skMgr As SketchManager

        Dim swSketch As Sketch
        Dim punkteArray() As Point3D
        Dim werteArray() As Double
        Dim p As Point3D
        ' The slots keep a fixed order: left tip rounding, left protuberance, left main cutting
        ' edge, tip patch, then the right-hand counterparts and patch. Slots 1 and 5 stay Nothing
        ' when their protuberance array is Nothing.
        Dim spline(7) As SketchSpline

        Dim Erfolg As Boolean

        Dim ebenenname As String

        Dim selData As SelectData
        Dim Callout As Callout = Nothing

        ' The same SelectData is used for every Select4 call below.
        selData = CType(part.SelectionManager, SelectionMgr).CreateSelectData

        skMgr = part.SketchManager

        ' Insert3DSketch(True) toggles the sketch, so this call opens the 3D sketch and the call
        ' after the splines closes it.
        skMgr.Insert3DSketch(True)

        ' Sketch von Bevelgear erzeugen 
        swSketch = CType(skMgr.ActiveSketch(), Sketch)

        punkteArray = bevelgear.kopfabrundungLeftPunkteArray(i)

        ' Coordinates are flattened to x,y,z triples and divided by 1000, because the API works in
        ' metres. For example, point k=2 at (10,5,0) fills indices 6..8 with 0.01, 0.005, 0.
        ReDim werteArray(punkteArray.Length * 3 - 1)
        For k = 0 To punkteArray.Length - 1
            p = punkteArray(k)
            werteArray(k * 3) = p.x / 1000
            werteArray(k * 3 + 1) = p.y / 1000
            werteArray(k * 3 + 2) = p.z / 1000
        Next
        spline(0) = CType(skMgr.CreateSpline2(werteArray, True), SketchSpline)

        punkteArray = bevelgear.protuberanzgeradeLeftPunkteArray(i)
        ' Protuberance curves are optional, and their spline is skipped when the accessor returns
        ' Nothing.
        If Not punkteArray Is Nothing Then
            ReDim werteArray(punkteArray.Length * 3 - 1)
            For k = 0 To punkteArray.Length - 1
                p = punkteArray(k)
                werteArray(k * 3) = p.x / 1000
                werteArray(k * 3 + 1) = p.y / 1000
                werteArray(k * 3 + 2) = p.z / 1000
            Next
            spline(1) = CType(skMgr.CreateSpline2(werteArray, True), SketchSpline)
        End If

        punkteArray = bevelgear.hauptschneideLeftPunkteArray(i)
        ReDim werteArray(punkteArray.Length * 3 - 1)
        For k = 0 To punkteArray.Length - 1
            p = punkteArray(k)
            werteArray(k * 3) = p.x / 1000
            werteArray(k * 3 + 1) = p.y / 1000
            werteArray(k * 3 + 2) = p.z / 1000
        Next
        spline(2) = CType(skMgr.CreateSpline2(werteArray, True), SketchSpline)

        punkteArray = bevelgear.tipPatchPunkteArray(i)
        ReDim werteArray(punkteArray.Length * 3 - 1)
        For k = 0 To punkteArray.Length - 1
            p = punkteArray(k)
            werteArray(k * 3) = p.x / 1000
            werteArray(k * 3 + 1) = p.y / 1000
            werteArray(k * 3 + 2) = p.z / 1000
        Next
        spline(3) = CType(skMgr.CreateSpline2(werteArray, True), SketchSpline)

        punkteArray = bevelgear.hauptschneideRightPunkteArray(i)
        ReDim werteArray(punkteArray.Length * 3 - 1)
        For k = 0 To punkteArray.Length - 1
            p = punkteArray(k)
            werteArray(k * 3) = p.x / 1000
            werteArray(k * 3 + 1) = p.y / 1000
            werteArray(k * 3 + 2) = p.z / 1000
        Next
        spline(4) = CType(skMgr.CreateSpline2(werteArray, True), SketchSpline)

        punkteArray = bevelgear.protuberanzgeradeRightPunkteArray(i)
        If Not punkteArray Is Nothing Then
            ReDim werteArray(punkteArray.Length * 3 - 1)
            For k = 0 To punkteArray.Length - 1
                p = punkteArray(k)
                werteArray(k * 3) = p.x / 1000
                werteArray(k * 3 + 1) = p.y / 1000
                werteArray(k * 3 + 2) = p.z / 1000
            Next
            spline(5) = CType(skMgr.CreateSpline2(werteArray, True), SketchSpline)
        End If

        punkteArray = bevelgear.kopfabrundungRightPunkteArray(i)
        ReDim werteArray(punkteArray.Length * 3 - 1)
        For k = 0 To punkteArray.Length - 1
            p = punkteArray(k)
            werteArray(k * 3) = p.x / 1000
            werteArray(k * 3 + 1) = p.y / 1000
            werteArray(k * 3 + 2) = p.z / 1000
        Next
        spline(6) = CType(skMgr.CreateSpline2(werteArray, True), SketchSpline)

        punkteArray = bevelgear.patchPunkteArray(i)
        ReDim werteArray(punkteArray.Length * 3 - 1)
        For k = 0 To punkteArray.Length - 1
            p = punkteArray(k)
            werteArray(k * 3) = p.x / 1000
            werteArray(k * 3 + 1) = p.y / 1000
            werteArray(k * 3 + 2) = p.z / 1000
        Next
        spline(7) = CType(skMgr.CreateSpline2(werteArray, True), SketchSpline)

        skMgr.Insert3DSketch(True) 'beendet den 3d - Modus                
        part.ClearSelection2(True)

        ' The plane runs through the last point of each main cutting edge and a middle point of
        ' the patch spline.
        spline(2).GetPoints2(spline(2).GetPointCount - 1).Select4(True, selData)
        spline(4).GetPoints2(spline(4).GetPointCount - 1).Select4(True, selData)

        ' GetPointCount / 2 is a Double that is converted to the Integer index with banker's
        ' rounding: 5 points give 2.5 and index 2, while 7 points give 3.5 and index 4.
        spline(7).GetPoints2(spline(7).GetPointCount / 2).Select4(True, selData)

        ' The plane name is kept so the plane can be selected by ID for the new sketch.
        ebenenname = part.CreatePlaneThru3Points3(True).name

        ' AddToDB writes entities straight to the database without snapping, while the converted
        ' edges are created.
        skMgr.AddToDB = True
        part.Extension.SelectByID2(ebenenname, "PLANE", 0, 0, 0, False, 0, Callout, 0)
        skMgr.InsertSketch(True)
        sketch = CType(part.GetActiveSketch2(), Sketch)

        part.ClearSelection2(True)

        ' Every non-null spline is added to the selection, which now holds the splines of the
        ' closed 3D sketch.
        For si = 0 To 7
            If Not spline(si) Is Nothing Then
                spline(si).Select4(True, selData)
            End If
        Next

        ' SketchUseEdge2 converts the selected 3D splines into the active plane sketch without
        ' chaining. The second InsertSketch call then closes that sketch.
        skMgr.SketchUseEdge2(False)
        skMgr.InsertSketch(True)
        skMgr.AddToDB = False

        part.ClearSelection2(True)

        ' The temporary 3D sketch is selected by name and suppressed, which leaves the converted
        ' profile as the visible result.
        Erfolg = part.Extension.SelectByID2(swSketch.name, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
        part.EditSuppress2()

        ' The sketch reference was captured while it was active, before it was closed.
        Return sketch

    End Function
End Module
End Namespace
