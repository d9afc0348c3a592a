Imports System.IO
Imports System.Xml
Imports SolidWorks.Interop.sldworks
Imports SyroTec
Imports SyroTec.SWSKAddin
Imports Xunit

''' <summary>
''' The calculation-module commands: the stored calculation of the active part is looked up and
''' handed to the calculation program (the stand-in TBK2014.exe beside the tests), or in URL mode to
''' the shell (the stand-in libshell32.so).
''' </summary>
Public Class ModuleTests
    Private Shared ReadOnly ProgramLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TBK2014.log")
    Private Shared ReadOnly ShellLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "shell32.log")

    ''' <summary>
    ''' The add-in connected with these settings of mainParameters and eassistant, the tbk path naming
    ''' the stand-in's folder and the exchange file in the test's user folder.
    ''' </summary>
    Private Shared Function Connect(tbk As String, dllStart As String) As SldWorks
        Dim app = TestEnvironment.Start()
        Dim file = Path.Combine(UserDir, "eAssistant", "eAssistantXML.xml")
        Dim settings As New XmlDocument
        settings.Load(file)
        DirectCast(settings.SelectSingleNode("//mainParameters"), XmlElement).SetAttribute("tbkVersion", tbk)
        DirectCast(settings.SelectSingleNode("//mainParameters"), XmlElement).SetAttribute("temp", UserDir)
        DirectCast(settings.SelectSingleNode("//tbk"), XmlElement).SetAttribute("path", AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c))
        DirectCast(settings.SelectSingleNode("//eassistant"), XmlElement).SetAttribute("deaktivateDllStart", dllStart)
        settings.Save(file)
        Dim addin As New SWSKAddin
        Answering(DialogResult.OK, Sub() Assert.True(addin.ConnectToSW(app, 7)))
        System.IO.File.Delete(ProgramLog)
        System.IO.File.Delete(ShellLog)
        Return app
    End Function

    ''' <summary>Waits for the calculation program to start, ends it and returns its arguments.</summary>
    Private Shared Function Started() As String
        Dim line As String = Nothing
        Dim deadline = DateTime.Now.AddSeconds(30)
        Do While line Is Nothing And DateTime.Now < deadline
            Threading.Thread.Sleep(100)
            Try
                Dim text = File.ReadAllText(ProgramLog)
                If text.EndsWith(Environment.NewLine) Then line = text.TrimEnd()
            Catch ex As IOException
            End Try
        Loop
        Assert.NotNull(line)
        File.Delete(ProgramLog)
        Dim pid = CInt(line.Substring(0, line.IndexOf(" ")))
        Try
            Process.GetProcessById(pid).Kill()
        Catch ex As ArgumentException
        End Try
        Return line.Substring(line.IndexOf(" ") + 1)
    End Function

    Private Shared Sub BuildGear()
        calcfile = DataFile("ExternalGear.xml")
        gear = New ClGear
        Assert.True(PartDataFile("ExternalGear", 0, "---"))
        Assert.Empty(Answering(DialogResult.OK, AddressOf SW.Swgear))
    End Sub

    <Fact>
    Public Sub GearPartHandsItsCalculationToTheModule()
        Dim app = Connect("true", "false")
        Dim exchange = calcfile
        BuildGear()
        Dim stored = StoredCalculation(app.ActiveDoc)

        Assert.Equal({lang.getText("msg_opencalcfrompart")}, Answering(DialogResult.Yes, Sub() app.RunCallback("MnuExternalGear")))
        Assert.Equal("-module=ExternalGear -calculationFile=" & exchange, Started())
        Dim given As New XmlDocument
        given.Load(exchange)
        Assert.Equal(stored, given.OuterXml)
    End Sub

    <Fact>
    Public Sub PartWithoutStoredCalculationOpensTheModuleEmpty()
        Dim app = Connect("true", "false")
        app.NewDocument("Part.prtdot", 0, 0, 0)
        Assert.Empty(Answering(DialogResult.Yes, Sub() app.RunCallback("MnuExternalGear")))
        Assert.Equal("-module=ExternalGear", Started())
    End Sub

    <Fact>
    Public Sub TwoStoredGearCalculationsOpenNothing()
        Dim app = Connect("true", "false")
        BuildGear()
        Dim doc As ModelDoc2 = app.ActiveDoc
        Dim second As New XmlDocument
        second.Load(DataFile("ExternalGear.xml"))
        SW.SavedatatoCAD(doc, FeaturesOfType(doc, "Extrusion")(0), second)
        doc.ClearSelection2(True)
        File.Delete(XML.CalcFileName())

        Assert.Equal({lang.getText("msg_opencalcfrompart"), lang.getText("msg_multigearcalc")},
                     Answering(DialogResult.Yes, Sub() app.RunCallback("MnuExternalGear")))
        Assert.False(File.Exists(XML.CalcFileName()))
        Assert.False(File.Exists(ProgramLog))
    End Sub

    <Fact>
    Public Sub BevelModuleFindsOnlyItsSubType()
        Dim app = Connect("true", "false")
        calcfile = DataFile("BevelGearPair.xml")
        bevelgear = New ClBevelgear
        Assert.True(data.PartDataFile("BevelGearPair", 0, "---"))
        ' The note on manufacturing is taken as open already, so the build shows none.
        SW.bMessageGE = True
        Try
            Assert.Empty(Answering(DialogResult.OK, AddressOf SW.Swbevelgear))
        Finally
            SW.bMessageGE = False
        End Try

        Assert.Empty(Answering(DialogResult.Yes, Sub() app.RunCallback("Mnu_BevelGearSpiral")))
        Assert.Equal("-module=SpiralBevelGear", Started())
        Assert.Equal({lang.getText("msg_opencalcfrompart")}, Answering(DialogResult.Yes, Sub() app.RunCallback("Mnu_BevelGearStraight")))
        Assert.Equal("-module=StraightBevelGear -calculationFile=" & XML.CalcFileName(), Started())
    End Sub

    ''' <summary>
    ''' A splined joint (typ 2) opens the HSJoint module with 1 appended; its calculation is no
    ''' input of the serrated joint (typ 1).
    ''' </summary>
    <Fact>
    Public Sub JointModuleNameAndDataFollowTheJointType()
        Dim app = Connect("true", "false")
        calcfile = DataFile("SplinedJoint.xml")
        profil = New ClProfil
        Assert.True(PartDataFile("HSJoint", 2, "---"))
        Assert.Empty(Answering(DialogResult.OK, Sub() SW.Swprofil2(2, 0)))

        Assert.Equal({lang.getText("msg_opencalcfrompart")}, Answering(DialogResult.Yes, Sub() app.RunCallback("MnuSplinedShaft")))
        Assert.Equal("-module=HSJoint1 -calculationFile=" & XML.CalcFileName(), Started())
        File.Delete(XML.CalcFileName())
        Assert.Equal("", XML.SavedData(StoredCalculation(app.ActiveDoc), "HSJoint", 1))
        Assert.False(File.Exists(XML.CalcFileName()))
    End Sub

    ''' <summary>A shaft modelled without the add-in: MnuShaft imports the selected revolve feature.</summary>
    <Fact>
    Public Sub ShaftModuleGetsTheSegmentsOfTheSelectedRevolve()
        Dim app = Connect("true", "false")
        calcfile = DataFile("Shaft.xml")
        shaft = New ClShaft
        Assert.True(PartDataFile("Shaft", 0, "---"))
        Assert.Empty(Answering(DialogResult.OK, AddressOf SW.Swshaft))
        Dim doc As ModelDoc2 = app.ActiveDoc
        For Each stored In doc.Attributes.ToList()
            stored.Delete(True)
        Next
        FeaturesOfType(doc, "Revolution")(0).Select2(False, 0)

        Assert.Empty(Answering(DialogResult.Yes, Sub() app.RunCallback("MnuShaft")))
        Assert.Equal("-module=Shaft -calculationFile=" & XML.CalcFileName(), Started())
        Dim given As New XmlDocument, file As New XmlDocument
        given.Load(XML.CalcFileName())
        file.Load(DataFile("Shaft.xml"))
        Assert.Equal("Shaft", given.DocumentElement.GetAttribute("type"))
        Assert.Equal(file.SelectNodes("//Segment").Cast(Of XmlElement).Select(Function(s) s.OuterXml),
                     given.SelectNodes("//Segment").Cast(Of XmlElement).Select(Function(s) s.OuterXml))
    End Sub

    ''' <summary>
    ''' URL mode: a free module, the registration page asked for by a module without user data, and
    ''' the help reach the shell; the help of the calculation program is its handbook.
    ''' </summary>
    <Fact>
    Public Sub UrlModeAndHelpOpenTheirAddresses()
        Dim app = Connect("false", "true")
        app.RunCallback("MnuFitCalculcation")
        Assert.Equal({lang.getText("msg_data_eassistant1") & vbNewLine & lang.getText("msg_data_eassistant2") & vbNewLine & lang.getText("msg_data_eassistant3")},
                     Answering(DialogResult.Yes, Sub() app.RunCallback("MnuExternalGear")))
        app.RunCallback("Mnu_eAOnlineHelp")
        tbkVersion = True
        tbkPath = "C:\TBK"
        Assert.Empty(Answering(DialogResult.OK, Sub() app.RunCallback("Mnu_eAOnlineHelp")))

        Assert.Equal({"open http://localhost/eassistant/de/Fit", "open http://localhost/eassistant/register.html",
                      "open http://localhost/eassistant/help.html", "open C:\TBK\help\de\TBKHandbuch.pdf"}, File.ReadAllLines(ShellLog))
        Assert.False(File.Exists(ProgramLog))
    End Sub
End Class
