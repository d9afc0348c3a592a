Imports System.Xml
Imports SolidWorks.Interop.sldworks
Imports SyroTec
Imports Xunit

Public Class ShaftPartTests
    ''' <summary>Builds the shaft of the calculation file as MnuPartShaft does after the licence check.</summary>
    Private Shared Function Build(name As String) As ModelDoc2
        Dim app = TestEnvironment.Start()
        calcfile = DataFile(name)
        shaft = New ClShaft
        Assert.True(PartDataFile("Shaft", 0, "---"))
        Assert.Empty(Answering(DialogResult.OK, Sub() SW.Swshaft()))
        Return app.ActiveDoc
    End Function

    Private Shared Function Dimension(doc As ModelDoc2, name As String) As Double
        Return DirectCast(doc.Parameter(name), SolidWorks.Interop.sldworks.Dimension).SystemValue
    End Function

    Private Shared Function Segments(doc As XmlDocument) As List(Of String)
        Dim result As New List(Of String)
        For Each node As XmlElement In doc.SelectNodes("//Segment|//HollowSegment")
            result.Add(node.Name & " " & node.GetAttribute("ID") & ": " & Val(node.GetAttribute("length")) & ", " &
                       Val(node.GetAttribute("diameter_1")) & ", " & Val(node.GetAttribute("diameter_2")))
        Next
        Return result
    End Function

    ''' <summary>
    ''' The part keeps the file's calculation, LoaddataCAD offers it, and ImportShaft of the selected
    ''' features gives back the file's segments.
    ''' </summary>
    Private Shared Sub AssertCalculationComesBack(doc As ModelDoc2, name As String, ParamArray selected As Feature())
        Dim file As New XmlDocument
        file.Load(DataFile(name))
        Assert.Equal(file.OuterXml, StoredCalculation(doc))

        Dim loaded As String = Nothing
        Assert.Equal({lang.getText("msg_opencalcfrompart")}, Answering(DialogResult.Yes, Sub() loaded = SW.LoaddataCAD("Shaft")))
        Assert.Equal(file.OuterXml, loaded)

        doc.ClearSelection2(True)
        For Each feature In selected
            feature.Select2(True, 0)
        Next
        Dim imported As New XmlDocument
        imported.LoadXml(SW.ImportShaft())
        Assert.Equal(Segments(file), Segments(imported))
    End Sub

    <Fact>
    Public Sub ShaftOfThreeSegmentsIsRevolvedDimensionedAndReadBack()
        Dim doc = Build("Shaft.xml")
        Dim revolve = Assert.Single(FeaturesOfType(doc, "Revolution"))
        Assert.Empty(FeaturesOfType(doc, "RevCut"))

        ' Lengths run from the origin to each segment end; diameters are measured from the axis.
        Assert.Equal({0.02, 0.06, 0.09}, {Dimension(doc, "eA_ID1_l"), Dimension(doc, "eA_ID2_l"), Dimension(doc, "eA_ID3_l")})
        Assert.Equal({0.015, 0.015, 0.02, 0.02, 0.015}, {Dimension(doc, "eA_ID1_d1"), Dimension(doc, "eA_ID1_d2"),
                     Dimension(doc, "eA_ID2_d1"), Dimension(doc, "eA_ID3_d1"), Dimension(doc, "eA_ID3_d2")})
        ' Segment 2 ends where segment 3 starts, at the same diameter: one dimension serves.
        Assert.Null(doc.Parameter("eA_ID2_d2"))

        Dim lines As New XmlDocument
        lines.LoadXml(doc.Attributes.Find(Function(a) a.GetParameter("GALBEDOR_Linien") IsNot Nothing).GetParameter("GALBEDOR_Linien").GetStringValue())
        Dim hIDs As New List(Of String)
        For Each segment As XmlElement In lines.SelectNodes("//Segment")
            hIDs.Add(segment.GetAttribute("hID"))
        Next
        ' Sketch 1, lines 2, 4 and 5: the steps (lines 1 and 3) come before the segment lines.
        Assert.Equal({"1,2", "1,4", "1,5"}, hIDs)
        Assert.Equal("1", doc.Attributes.Find(Function(a) a.GetParameter("GALBEDOR_eA_ID") IsNot Nothing).GetParameter("GALBEDOR_eA_ID").GetStringValue())

        AssertCalculationComesBack(doc, "Shaft.xml", revolve)
    End Sub

    <Fact>
    Public Sub HollowShaftGetsItsBoreAsRevolvedCut()
        Dim doc = Build("HollowShaft.xml")
        Dim revolve = Assert.Single(FeaturesOfType(doc, "Revolution"))
        Dim cut = Assert.Single(FeaturesOfType(doc, "RevCut"))

        Assert.Equal({0.02, 0.06, 0.008, 0.008}, {Dimension(doc, "eA_ID3_l"), Dimension(doc, "eA_ID4_l"), Dimension(doc, "eA_ID4_d1"), Dimension(doc, "eA_ID4_d2")})
        Assert.Equal({0.05, 0.08}, {Dimension(doc, "eA_ID1_l"), Dimension(doc, "eA_ID2_l")})

        AssertCalculationComesBack(doc, "HollowShaft.xml", revolve, cut)
    End Sub

    ''' <summary>ImportShaft measures the bore from the revolve's axis, as it measures the outer contour.</summary>
    <Fact>
    Public Sub BoreIsImportedFromAnAxisOffTheSketchOrigin()
        Dim doc = Build("HollowShaft.xml")
        For Each sketch As Sketch In FeaturesOfType(doc, "ProfileFeature")
            For Each segment In sketch.Segments
                segment.GetStartPoint2().Y += 0.015
                segment.GetEndPoint2().Y += 0.015
            Next
        Next
        AssertCalculationComesBack(doc, "HollowShaft.xml", FeaturesOfType(doc, "Revolution")(0), FeaturesOfType(doc, "RevCut")(0))
    End Sub

    ''' <summary>
    ''' A plane of the part bears the name the first attribute would get, so no attribute can be made:
    ''' each store says so and the shaft is built all the same.
    ''' </summary>
    <Fact>
    Public Sub ShaftIsBuiltWhenItsAttributesCannotBeMade()
        Dim app = TestEnvironment.Start()
        Dim doc As ModelDoc2 = app.NewDocument("Part.prtdot", 0, 0, 0)
        doc.Features.Find(Function(f) f.Name = "Right Plane").Name = "GALBEDOR_eAssistant1"
        calcfile = DataFile("Shaft.xml")
        shaft = New ClShaft
        Assert.True(PartDataFile("Shaft", 0, "---"))
        Assert.Equal(Enumerable.Repeat(lang.getText("err_Attr_not_defined"), 3), Answering(DialogResult.OK, Sub() SW.Swshaft()))
        Assert.Single(FeaturesOfType(doc, "Revolution"))
        Assert.Empty(doc.Attributes)
    End Sub
End Class
