Imports System.IO
Imports System.Xml
Imports SolidWorks.Interop.sldworks
Imports SyroTec
Imports Xunit

Public Class BevelHirthPartTests
    ''' <summary>
    ''' Runs action, closing each frmMessageGE it opens and keeping the note it shows first in
    ''' notes, and answers its message boxes with OK; returns the message texts.
    ''' </summary>
    Private Shared Function Building(action As Action, notes As List(Of String)) As List(Of String)
        ' A Windows Forms timer ticks only while a message loop runs, for example that of a dialog
        ' shown by action. Each tick closes the first visible note.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim note = Application.OpenForms.OfType(Of frmMessageGE)().FirstOrDefault(Function(f) f.Visible)
                                   If note Is Nothing Then Return
                                   ' The note's text is read before Close, so that it is kept in
                                   ' notes.
                                   notes.Add(note.lblFertigung.Text)
                                   note.Close()
                               End Sub
        timer.Start()
        Try
            Return Answering(DialogResult.OK, action)
        Finally
            ' Finally stops the timer even when action throws, so that it cannot close notes
            ' during a later test.
            timer.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub BevelGearPinionIsBuilt()
        Dim app = TestEnvironment.Start()
        calcfile = DataFile("BevelGearPair.xml")
        bevelgear = New ClBevelgear
        ' The second argument picks which gear of the pair is built: 0 here and 1 in the crown
        ' gear test.
        Assert.True(data.PartDataFile("BevelGearPair", 0, "---"))
        Dim notes As New List(Of String)
        Assert.Empty(Building(Sub() SW.Swbevelgear(), notes))
        ' The pinion opens no message box and exactly one note, the one for having no
        ' manufacturing data.
        Assert.Equal({lang.getText("msg_keineFertigung")}, notes)

        Dim part As ModelDoc2 = app.ActiveDoc
        Assert.Single(FeaturesOfType(part, "Revolution"))
        Dim blend = Assert.Single(FeaturesOfType(part, "BlendCut"))
        Assert.Equal(9, blend.SubFeatures.Count)
        Dim pattern = Assert.Single(FeaturesOfType(part, "CirPattern"))
        Assert.Equal(18, DirectCast(pattern.GetDefinition(), CircularPatternFeatureData).TotalInstances)
        Assert.Single(FeaturesOfType(part, "Cut"))
        ' The calculation has to be stored in the part, as Swshaft does with SavedatatoCAD.
        Assert.Contains("BevelGearPair", StoredCalculation(part))
    End Sub

    <Fact>
    Public Sub CrownGearIsBuiltWithItsSurfaces()
        Dim app = TestEnvironment.Start()
        ' With showSurface set, the build also leaves revolved surfaces; three are expected below.
        showSurface = True
        calcfile = DataFile("BevelGearPair.xml")
        bevelgear = New ClBevelgear
        Assert.True(data.PartDataFile("BevelGearPair", 1, "---"))
        Assert.Empty(Building(Sub() SW.Swbevelgear(), New List(Of String)))

        Dim part As ModelDoc2 = app.ActiveDoc
        Assert.Single(FeaturesOfType(part, "BlendCut"))
        Dim pattern = Assert.Single(FeaturesOfType(part, "CirPattern"))
        Assert.Equal(27, DirectCast(pattern.GetDefinition(), CircularPatternFeatureData).TotalInstances)
        Assert.Equal(3, FeaturesOfType(part, "RevolvedSurface").Count)
        Assert.Contains("BevelGearPair", StoredCalculation(part))
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub HirthCouplingIsBuilt(profile As Short)
        Dim app = TestEnvironment.Start()
        calcfile = DataFile("Hirth.xml")
        hirth = New ClHirth
        Assert.True(data.PartDataFile("Hirth", profile, "---"))
        Assert.Empty(Answering(DialogResult.OK, Sub() SW.SwHirth()))

        Dim part As ModelDoc2 = app.ActiveDoc
        Assert.Single(FeaturesOfType(part, "Revolution"))
        Assert.Single(FeaturesOfType(part, "Cut"))
        Dim pattern = Assert.Single(FeaturesOfType(part, "CirPattern"))
        Assert.Equal(24, DirectCast(pattern.GetDefinition(), CircularPatternFeatureData).TotalInstances)
        Assert.Contains("Hirth", StoredCalculation(part))
    End Sub

    <Fact>
    Public Sub HirthOnAZUpPartStopsAndRestoresThePreferences()
        Dim app = TestEnvironment.Start()
        ' 8 is swDefaultTemplatePart, so this creates an empty part, which becomes the active
        ' document.
        Dim part As ModelDoc2 = app.NewDocument(app.GetUserPreferenceStringValue(8), 0, 0, 0)
        ' 1 is swUpAxisFlyout_Z, which makes the build stop before drawing anything.
        part.ActiveView.UpAxisFlyout = 1
        ' The toggle is switched on here so the test can prove it is still on after the early
        ' exit, that is, that the preferences were restored.
        app.SetUserPreferenceToggle(75, True)
        calcfile = DataFile("Hirth.xml")
        hirth = New ClHirth
        Assert.True(data.PartDataFile("Hirth", 0, "---"))
        Assert.Equal({lang.getText("msg_wrong_axis_orientation")}, Answering(DialogResult.OK, Sub() SW.SwHirth()))
        Assert.True(app.GetUserPreferenceToggle(75))
        Assert.Empty(FeaturesOfType(part, "Revolution"))
    End Sub

    <Fact>
    Public Sub CrossingFlankLinesAreRefused()
        Dim app = TestEnvironment.Start()
        ' The right main cutting edge of the last profile swings over to the left flank.
        Dim profile As New XmlDocument
        profile.Load(DataFile("BevelProfile4.xml"))
        DirectCast(profile.SelectSingleNode("//Flank[@side='right']//Hauptschneide/point[3]"), XmlElement).SetAttribute("x", "-3")
        Dim crossed = Path.Combine(UserDir, "Crossed.xml")
        profile.Save(crossed)
        Dim pair As New XmlDocument
        pair.Load(DataFile("BevelGearPair.xml"))
        ' The fifth profile of gear 0 now points at the altered file. The pair file is saved under
        ' UserDir and calcfile points at that copy, so the shared sample data stay unchanged.
        pair.SelectSingleNode("//BevelGear[@nr='0']/ToothShape/Profile[5]").InnerText = crossed
        calcfile = Path.Combine(UserDir, "BevelGearPair.xml")
        pair.Save(calcfile)

        bevelgear = New ClBevelgear
        Assert.True(data.PartDataFile("BevelGearPair", 0, "---"))
        Dim notes As New List(Of String)
        ' The crossing flank is reported by one message, with no note and no document left open in
        ' the application.
        Assert.Equal({lang.getText("err_pointdata_flanks")}, Building(Sub() SW.Swbevelgear(), notes))
        Assert.Empty(notes)
        Assert.Empty(app.Documents)
    End Sub
End Class
