Imports SolidWorks.Interop.sldworks
Imports SyroTec
Imports Xunit

''' <summary>
''' The serrated and splined shaft and hub parts, built as the Kerb and Profil menu commands build
''' them behind the licence check.
''' </summary>
Public Class ProfilePartTests
    <Theory>
    <InlineData("SerratedJoint.xml", 1, 0)>
    <InlineData("SerratedJoint.xml", 1, 1)>
    <InlineData("SplinedJoint.xml", 2, 0)>
    <InlineData("SplinedJoint.xml", 2, 1)>
    Public Sub ProfilePartHoldsOneToothPatternedAndTheCalculation(file As String, hstype As Short, variante As Short)
        TestEnvironment.Start()
        calcfile = DataFile(file)
        profil = New ClProfil
        Assert.True(PartDataFile("HSJoint", hstype, "---"))
        Assert.Empty(Answering(DialogResult.OK, Sub()
                                                    If hstype = 1 Then SW.Swprofil(hstype, variante) Else SW.Swprofil2(hstype, variante)
                                                End Sub))
        Dim doc As ModelDoc2 = SW.SWApp.ActiveDoc

        ' The body: the shaft's root circle, or the hub's ring from that circle to D2 (serrated
        ' d_f 10, D2 25; splined d_f 23, D2 40), over the joint length ltr (15; 30).
        Dim rf = If(hstype = 1, 0.005, 0.0115), rHub = If(hstype = 1, 0.0125, 0.02)
        Dim body = FeaturesOfType(doc, "Extrusion")(0)
        Dim radii = DirectCast(body.SubFeatures(0), Sketch).Segments.ConvertAll(Function(s) DirectCast(s, SketchArc).GetRadius())
        Assert.Equal(If(variante = 1, {rf, rHub}, {rf}), radii.ToArray())
        Assert.Equal(0.015 * hstype, body.GetDefinition().GetDepth(True), 9)

        ' One tooth: a boss on the shaft, a cut in the hub, from the root to the tip circle.
        Dim teeth = FeaturesOfType(doc, If(variante = 1, "Cut", "Extrusion"))
        Dim tooth = teeth(teeth.Count - 1)
        Dim sketch As Sketch = tooth.SubFeatures(0)
        Dim corners As New List(Of Double())
        For Each segment As SketchSegment In sketch.Segments
            corners.Add({Math.Round(segment.GetStartPoint2().X * 1000, 6), Math.Round(segment.GetStartPoint2().Y * 1000, 6)})
        Next
        If hstype = 1 Then
            ' Triangle: tip on d_a = 12, feet on d_f = 10 half a pitch (6°) to each side.
            Assert.Equal(3, corners.Count)
            Assert.Equal({-0.522642, 4.972609}, corners(0))
            Assert.Equal({0.0, 6.0}, corners(1))
        Else
            ' Flanks 6 apart from d_f = 23 to d_a = 26, an arc on the tip circle between them.
            Assert.Equal(4, corners.Count)
            Assert.Equal({-3.0, 11.101802}, corners(0))
            Assert.Equal({-3.0, 12.649111}, corners(1))
            Assert.Equal(0.013, DirectCast(sketch.Segments(1), SketchArc).GetRadius(), 9)
        End If

        ' The tooth patterned z times over a full turn about the part's axis.
        Dim pattern = FeaturesOfType(doc, "CirPattern")
        Assert.Single(pattern)
        Dim z = If(hstype = 1, 30, 6)
        Assert.Equal(z, pattern(0).GetDefinition().TotalInstances)
        Assert.Equal(2 * Math.PI / z, pattern(0).GetDefinition().Spacing, 9)
        Dim axis As Double() = DirectCast(FeaturesOfType(doc, "RefAxis")(0), RefAxis).GetRefAxisParams()
        Assert.Equal(sketch.Plane.Normal, {0, 0, Math.Abs(axis(5) - axis(2))})

        ' The calculation is stored and found again by the command of its type only.
        Assert.Contains("typ=""" & hstype & """", StoredCalculation(doc))
        Dim found As String = ""
        Answering(DialogResult.Yes, Sub() found = SW.LoaddataCAD("HSJoint", hstype))
        Assert.Equal(StoredCalculation(doc), found)
        Assert.Equal("---", SW.LoaddataCAD("HSJoint", 3 - hstype))
    End Sub

    <Fact>
    Public Sub ProfileOfTheOtherTypeGivesNoPart()
        TestEnvironment.Start()
        calcfile = DataFile("SplinedJoint.xml")
        profil = New ClProfil
        If PartDataFile("HSJoint", 1, "---") Then SW.Swprofil(1, 0)
        calcfile = DataFile("SerratedJoint.xml")
        profil = New ClProfil
        If PartDataFile("HSJoint", 2, "---") Then SW.Swprofil2(2, 1)
        Assert.Empty(SW.SWApp.Documents)
    End Sub
End Class
