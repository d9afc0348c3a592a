Imports System.IO
Imports System.Reflection
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SyroTec
Imports SyroTec.SWSKAddin
Imports Xunit

Public Class AddinTests
    ''' <summary>The add-in started the way SolidWorks starts it.</summary>
    Private Shared Function Connect(addin As SWSKAddin) As SldWorks
        Dim app = TestEnvironment.Start()
        ' ConnectToSW runs inside Answering, so any message box it opens while connecting is
        ' closed with OK instead of blocking the test.
        Answering(DialogResult.OK, Sub() Assert.True(addin.ConnectToSW(app, 7)))
        Return app
    End Function

    <Fact>
    Public Sub ConnectAddsAMenuOfEveryHandlerAndDisconnectRemovesIt()
        Dim addin As New SWSKAddin
        Dim app = Connect(addin)
        Assert.Same(app, SW.SWApp)
        Assert.Equal(35, sldwversion)
        Assert.Equal("eAssistant / TBK", msgboxHeadline)

        ' Collects the callback and update names of all menu entries. Menus without an item have
        ' empty names, which are dropped. Distinct is needed because the same item is added for
        ' several document types.
        Dim names = app.Menus.SelectMany(Function(m) {m.Callback, m.Update}).Where(Function(n) Not String.IsNullOrEmpty(n)).Distinct().ToList()
        For Each name In names
            ' RunCallback calls these methods by name, so a misspelt name would fail only when the
            ' menu is used. This check catches it at connect time.
            Assert.NotNull(GetType(SWSKAddin).GetMethod(name))
        Next
        ' Works the other way round: every public handler whose name starts with Mnu (in any
        ' case), SetLanguage or Lang must be reachable from at least one menu entry.
        Dim handlers = GetType(SWSKAddin).GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).Select(Function(m) m.Name).Where(Function(n) n.StartsWith("Mnu", StringComparison.OrdinalIgnoreCase) Or n.StartsWith("SetLanguage") Or n.StartsWith("Lang"))
        Assert.Empty(handlers.Except(names))
        Dim viewItems = app.Menus.FindAll(Function(m) m.Callback = "mnuprodatHirthAnsicht1")
        Assert.Equal({CInt(swDocumentTypes_e.swDocDRAWING)}, viewItems.Select(Function(m) m.DocumentType))
        Assert.Equal(4, app.Menus.FindAll(Function(m) m.Callback = "MnuPartShaft").Count)

        Assert.True(addin.DisconnectFromSW())
        ' DisconnectFromSW must remove every menu and item it added, for every document type, and
        ' clear SW.SWApp.
        Assert.Empty(app.Menus)
        Assert.Null(SW.SWApp)
    End Sub

    <Fact>
    Public Sub EnglishIsTickedUsedAndKept()
        Dim app = Connect(New SWSKAddin)
        app.RunCallback("SetLanguageE")
        ' SolidWorks reads an update method's result as 3 for enabled and checked and 1 for
        ' enabled only. This shows that the English item is ticked and the German one is not.
        Assert.Equal(3, CInt(app.RunCallback("LangEnglishUpdate")))
        Assert.Equal(1, CInt(app.RunCallback("LangGermanUpdate")))
        Assert.Equal("No part could be created.", lang.getText("err_part"))
        ' Shows that the switch is kept in the user's eAssistantXML.xml and not only in memory.
        Assert.Contains("active=""english""", File.ReadAllText(Path.Combine(UserDir, "eAssistant", "eAssistantXML.xml")))
    End Sub

    <Fact>
    Public Sub OptionsDialogSavesItsSettings()
        Dim app = Connect(New SWSKAddin)
        app.RunCallback("MnuOptions")
        Dim options = Application.OpenForms.OfType(Of FrmOptions)().Single()
        Assert.True(SW.bOptions)
        ' The accuracy is typed with a decimal comma and must read back as 0.005.
        options.AccuracyTextBox.Text = "0,005"
        options.UseToothCountCheckBox.Checked = True
        options.ToothCountTextBox.Text = "5"
        options.ManufactoringDataDialogCheckBox.Checked = False
        options.OKButton.PerformClick()
        Assert.False(SW.bOptions)

        ' IniXML rereads the saved settings, so the asserts below check what OK wrote to disk, not
        ' what the form set in memory.
        XML.IniXML()
        Assert.Equal(0.005, accuracy)
        Assert.True(useToothCount)
        Assert.Equal(5, toothCount)
        Assert.False(showManufactoringdataDialog)
    End Sub

    <Fact>
    Public Sub EndeClosesEveryOpenForm()
        Dim addin As New SWSKAddin
        Dim app = Connect(addin)
        app.RunCallback("MnuAbout")
        app.RunCallback("MnuOptions")
        ' Ende has to close both the about box and the options dialog opened above.
        addin.Ende()
        Assert.Empty(Application.OpenForms.OfType(Of Form)().Where(Function(f) TypeOf f Is about Or TypeOf f Is FrmOptions))
    End Sub

    <Fact>
    Public Sub PartCommandWithoutValidLicenceBuildsNothing()
        Dim app = Connect(New SWSKAddin)
        calcfile = DataFile("ExternalGear.xml")
        ' Without a valid licence the command shows only the two-line licence message and creates
        ' no document.
        Dim shown = Answering(DialogResult.OK, Sub() app.RunCallback("MnuPartExternalGear"))
        Assert.Equal({lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support")}, shown)
        Assert.Empty(app.Documents)
    End Sub

    <Fact>
    Public Sub ReadErrorFollowsTheLanguageSwitch()
        Dim app = Connect(New SWSKAddin)
        app.RunCallback("SetLanguageE")
        calcfile = Path.Combine(UserDir, "missing.xml")
        ' The read error for a missing calculation file must already be in English after
        ' SetLanguageE.
        Assert.Contains("The calculation file could not be read.", Answering(DialogResult.OK, Sub() app.RunCallback("MnuPartShaft")))
    End Sub
End Class
