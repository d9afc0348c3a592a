Imports System.IO
Imports System.Xml
Imports SyroTec
Imports SyroTec.SWSKAddin
Imports Xunit

Public Class CalculationFileTests
    Private Shared Function Load(name As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(DataFile(name))
        Return doc
    End Function

    <Fact>
    Public Sub GearProfileIsReadAndMirrored()
        TestEnvironment.Start()
        gear = New ClGear
        Assert.True(gear.SetData(Load("ExternalGear.xml"), 0))
        Assert.Equal(20, gear.z)
        Assert.Equal(2, gear.m)
        Assert.Equal(44, gear.d_a)

        Dim fl1 As Object() = gear.FL1array, fl2 As Object() = gear.FL2array, fu As Object() = gear.FUarray
        Assert.Equal(gear.FL1length, gear.FL2length)
        For i = 0 To fl1.Length - 1
            Assert.Equal(-fl1(i).x, fl2(fl1.Length - 1 - i).x, 9)
            Assert.Equal(fl1(i).y, fl2(fl1.Length - 1 - i).y, 9)
        Next
        ' The flank ends where the root spline starts; the root spline is symmetric about y.
        Assert.Equal(fu(0).x, fl1(fl1.Length - 1).x, 9)
        Assert.Equal(-fu(0).x, fu(fu.Length - 1).x, 9)
        Assert.Equal(0, fu(fu.Length \ 2).x, 9)
    End Sub

    <Fact>
    Public Sub GearNotInTheFileIsNotRead()
        TestEnvironment.Start()
        gear = New ClGear
        Assert.False(gear.SetData(Load("ExternalGear.xml"), 1))
    End Sub

    <Fact>
    Public Sub HirthWorkpieceIsReadWithTheCounterpartsAngle()
        TestEnvironment.Start()
        hirth = New ClHirth
        Assert.True(hirth.SetData(Load("Hirth.xml"), 0))
        Assert.Equal(24, hirth.teethCount)
        Assert.Equal(100, hirth.outerDiameter)
        Assert.Equal(3, hirth.dreiecksPunkteArray.Length)
        Assert.Equal(-4.5, hirth.radiusPunkteArray(1).y)
        Assert.Equal(5, hirth.fraesbahnwinkel_alpha_gegen)

        Assert.False(New ClHirth().SetData(Load("Hirth.xml"), 2))
    End Sub

    <Fact>
    Public Sub BevelGearReadsItsFiveCutterProfiles()
        TestEnvironment.Start()
        bevelgear = New ClBevelgear
        Assert.True(bevelgear.SetData(Load("BevelGearPair.xml"), 1))
        Assert.False(bevelgear.isRitzel)
        Assert.Equal(27, bevelgear.teethCount_rad)
        Assert.Equal(3, bevelgear.hauptschneideLeftPunkteArray(4).Length)
        Assert.Equal(40, bevelgear.kopfabrundungRightPunkteArray(4)(0).z)

        Dim withoutShape = Load("BevelGearPair.xml")
        For Each shape As XmlNode In withoutShape.SelectNodes("//ToothShape")
            shape.ParentNode.RemoveChild(shape)
        Next
        Assert.False(New ClBevelgear().SetData(withoutShape, 1))
    End Sub

    <Fact>
    Public Sub LicenceCheckRefusesFilesWithoutAValidId()
        TestEnvironment.Start()
        calcfile = DataFile("Hirth.xml")
        fileError = False
        Assert.Empty(Answering(DialogResult.OK, Sub() Assert.False(XML.Checksum("Hirth"))))
        Assert.False(fileError)

        Dim doc = Load("Hirth.xml")
        DirectCast(doc.SelectSingleNode("//userInfo"), XmlElement).RemoveAttribute("id")
        calcfile = Path.Combine(UserDir, "Hirth-without-id.xml")
        doc.Save(calcfile)
        Assert.False(XML.Checksum("Hirth"))
    End Sub

    <Fact>
    Public Sub LicenceCheckOfAnotherTypeShowsTheReadError()
        TestEnvironment.Start()
        calcfile = DataFile("Hirth.xml")
        fileError = False
        Dim shown = Answering(DialogResult.OK, Sub() Assert.False(XML.Checksum("Shaft")))
        Assert.Single(shown)
        Assert.True(fileError)
    End Sub

    ''' <summary>An unreadable calculation file is reported once: as a read error, not as an invalid licence too.</summary>
    <Fact>
    Public Sub PartCommandReportsAnUnreadableFileOnce()
        TestEnvironment.Start()
        calcfile = Path.Combine(UserDir, "missing.xml")
        Assert.Equal({readErrorText}, Answering(DialogResult.OK, Sub() Call New SWSKAddin().MnuPartShaft()))
    End Sub

    ''' <summary>A planetary train whose licence check fails gets the licence message, as the other gear trains do.</summary>
    <Fact>
    Public Sub PlanetaryTrainWithoutValidLicenceGetsTheLicenceMessage()
        TestEnvironment.Start()
        calcfile = Path.Combine(UserDir, "PlanetaryGearTrain.xml")
        File.WriteAllText(calcfile, "<Calculation type=""PlanetaryGearTrain""><userInfo datum=""01.12.2026 - 10:15"" id=""1"" /></Calculation>")
        Assert.Equal({lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support")},
                     Answering(DialogResult.OK, Sub() Call New SWSKAddin().MnuPartSpurgear3()))
    End Sub
End Class
