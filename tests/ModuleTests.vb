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
    Private Shared Function Connect(tbk As String, dllStart As String, Optional ByRef shown As List(Of String) = Nothing) As SldWorks
        Dim app = TestEnvironment.Start()
        Dim settingsFile = Path.Combine(UserDir, "eAssistant", "eAssistantXML.xml")
        Dim settings As New XmlDocument
        settings.Load(settingsFile)
        DirectCast(settings.SelectSingleNode("//mainParameters"), XmlElement).SetAttribute("tbkVersion", tbk)
        DirectCast(settings.SelectSingleNode("//mainParameters"), XmlElement).SetAttribute("temp", UserDir)
        DirectCast(settings.SelectSingleNode("//tbk"), XmlElement).SetAttribute("path", AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c))
        DirectCast(settings.SelectSingleNode("//eassistant"), XmlElement).SetAttribute("deaktivateDllStart", dllStart)
        settings.Save(settingsFile)
        Dim addin As New SWSKAddin
        shown = Answering(DialogResult.OK, Sub() Assert.True(addin.ConnectToSW(app, 7)))
        File.Delete(ProgramLog)
        File.Delete(ShellLog)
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

    ''' <summary>Builds the part of a calculation file as its part command does behind the licence check.</summary>
    Private Shared Sub Build(file As String, type As String, idx As Short, builder As Action)
        calcfile = DataFile(file)
        gear = New ClGear : bevelgear = New ClBevelgear : profil = New ClProfil : shaft = New ClShaft
        Assert.True(PartDataFile(type, idx, "---"))
        Assert.Empty(Answering(DialogResult.OK, builder))
    End Sub

    <Fact>
    Public Sub GearPartHandsItsCalculationToTheModule()
        Dim app = Connect("true", "false")
        Dim exchange = calcfile
        Build("ExternalGear.xml", "ExternalGear", 0, AddressOf SW.Swgear)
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
        Build("ExternalGear.xml", "ExternalGear", 0, AddressOf SW.Swgear)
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
        ' The note on manufacturing is taken as open already, so the build shows none.
        SW.bMessageGE = True
        Try
            Build("BevelGearPair.xml", "BevelGearPair", 0, AddressOf SW.Swbevelgear)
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
        Build("SplinedJoint.xml", "HSJoint", 2, Sub() SW.Swprofil2(2, 0))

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
        Build("Shaft.xml", "Shaft", 0, AddressOf SW.Swshaft)
        Dim doc As ModelDoc2 = app.ActiveDoc
        For Each stored In doc.Attributes.ToList()
            stored.Delete(True)
        Next
        FeaturesOfType(doc, "Revolution")(0).Select2(False, 0)

        Assert.Empty(Answering(DialogResult.Yes, Sub() app.RunCallback("MnuShaft")))
        Assert.Equal("-module=Shaft -calculationFile=" & XML.CalcFileName(), Started())
        Dim given As New XmlDocument, shipped As New XmlDocument
        given.Load(XML.CalcFileName())
        shipped.Load(DataFile("Shaft.xml"))
        Assert.Equal(shipped.SelectNodes("//Segment").Cast(Of XmlElement).Select(Function(s) s.OuterXml),
                     given.SelectNodes("//Segment").Cast(Of XmlElement).Select(Function(s) s.OuterXml))
    End Sub

    ''' <summary>
    ''' Bridge mode (the default): with JAVA_HOME on the stand-in Java runtime the start finds Java, and
    ''' a module command hands the part's stored calculation to the stand-in bridge once the module has
    ''' started.
    ''' </summary>
    <Fact>
    Public Sub BridgeModeHandsTheStoredCalculationToTheStartedModule()
        Dim bridgeLog = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TBKConnect64.log")
        Environment.SetEnvironmentVariable("JAVA_HOME", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "java"))
        Try
            Dim shown As List(Of String) = Nothing
            Dim app = Connect("false", "false", shown)
            Assert.Empty(shown)
            user = "u"
            password = "p"
            Build("ExternalGear.xml", "ExternalGear", 0, AddressOf SW.Swgear)
            Dim stored = StoredCalculation(app.ActiveDoc)
            File.Delete(bridgeLog)

            Assert.Equal({lang.getText("msg_opencalcfrompart")}, Answering(DialogResult.Yes, Sub() app.RunCallback("MnuExternalGear")))
            Dim deadline = DateTime.Now.AddSeconds(30)
            Do Until (File.Exists(bridgeLog) AndAlso File.ReadAllText(bridgeLog).Contains("calculationData")) Or DateTime.Now > deadline
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Dim lines = File.ReadAllLines(bridgeLog)
            Assert.Contains("startModule ExternalGear", lines)
            Assert.Contains("calculationData " & stored, lines)
        Finally
            Environment.SetEnvironmentVariable("JAVA_HOME", Nothing)
            user = ""
            password = ""
        End Try
    End Sub

    ''' <summary>
    ''' URL mode: a free module, the registration page asked for by a module without user data, the
    ''' module of a user (the password escaped in the address) and the help reach the shell; the help
    ''' of the calculation program is its handbook. The pause after each address keeps no processor
    ''' busy.
    ''' </summary>
    <Fact>
    Public Sub UrlModeAndHelpOpenTheirAddresses()
        Dim app = Connect("false", "true")
        Dim cpu = Process.GetCurrentProcess().TotalProcessorTime
        app.RunCallback("MnuFitCalculcation")
        Assert.Equal({lang.getText("msg_data_eassistant1") & vbNewLine & lang.getText("msg_data_eassistant2") & vbNewLine & lang.getText("msg_data_eassistant3")},
                     Answering(DialogResult.Yes, Sub() app.RunCallback("MnuExternalGear")))
        user = "u"
        password = "p+&q"
        app.RunCallback("MnuExternalGear")
        user = ""
        password = ""
        app.RunCallback("Mnu_eAOnlineHelp")
        tbkVersion = True
        tbkPath = "C:\TBK"
        Assert.Empty(Answering(DialogResult.OK, Sub() app.RunCallback("Mnu_eAOnlineHelp")))

        Assert.Equal({"open http://localhost/eassistant/de/Fit", "open http://localhost/eassistant/register.html",
                      "open http://localhost/eassistant/de/AppletProjectManager.html?AGBAkzeptiert=true&userName=u&password=p%2B%26q&modulName=ExternalGear",
                      "open http://localhost/eassistant/help.html", "open C:\TBK\help\de\TBKHandbuch.pdf"}, File.ReadAllLines(ShellLog))
        Assert.False(File.Exists(ProgramLog))
        Assert.InRange(Process.GetCurrentProcess().TotalProcessorTime - cpu, TimeSpan.Zero, TimeSpan.FromSeconds(2))
    End Sub
End Class
