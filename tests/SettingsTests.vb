Imports System.IO
Imports SyroTec
Imports Xunit

Public Class SettingsTests
    <Fact>
    Public Sub ShippedSettingsAreCopiedToTheUserAndRead()
        TestEnvironment.Start()
        ' Start deletes the user folder before calling IniXML, so the file existing here shows
        ' that IniXML copied it from the shipped settings.
        Assert.True(File.Exists(Path.Combine(UserDir, "eAssistant", "eAssistantXML.xml")))
        Assert.Equal(0.01, accuracy)
        Assert.Equal("german", activeLang)
        Assert.Equal("de", langtype)
        Assert.Equal("http://localhost/eassistant/de/", basePath)
        Assert.False(tbkVersion)
        Assert.True(showManufactoringdataDialog)
        Assert.Equal("ExternalGear", XML.GetInternalModulName("externalgear"))
    End Sub

    <Fact>
    Public Sub TheUsersCopyWinsOverTheShippedSettings()
        TestEnvironment.Start()
        Dim userFile = Path.Combine(UserDir, "eAssistant", "eAssistantXML.xml")
        ' The exact attribute text must match, or Replace changes nothing and both asserts fail;
        ' IniXML then reads the edited user copy.
        File.WriteAllText(userFile, File.ReadAllText(userFile).Replace("active=""german""", "active=""english""").Replace("accuracy=""0.01""", "accuracy=""0.005"""))
        XML.IniXML()
        Assert.Equal("en", langtype)
        Assert.Equal(0.005, accuracy)
    End Sub

    <Fact>
    Public Sub KeptUserDataHoldsNoPlainPasswordAndIsReadBack()
        TestEnvironment.Start()
        Try
            Assert.True(XML.SetUserData("u", "secret+1", True))
            Assert.DoesNotContain("secret+1", File.ReadAllText(Path.Combine(UserDir, "eAssistant", "eAssistantXML.xml")))
            ' Cleared so the assert proves IniXML decoded the password from the file rather than
            ' keeping the value SetUserData left.
            password = ""
            XML.IniXML()
            Assert.Equal("secret+1", password)
        Finally
            user = ""
            password = ""
        End Try
    End Sub

    <Fact>
    Public Sub LanguageFileGivesTheColumnOfTheLanguageAndTheKeyWhenMissing()
        TestEnvironment.Start()
        InitLang("de")
        Assert.Equal("Es konnte kein Bauteil angelegt werden.", lang.getText("err_part"))
        Assert.Equal("Modul schließen", lang.getText("msg_close_modul"))
        ' The same key gives each language's own text once InitLang switches the table.
        InitLang("en")
        Assert.Equal("No part could be created.", lang.getText("err_part"))
        ' An unknown key comes back unchanged.
        Assert.Equal("no_such_key", lang.getText("no_such_key"))
    End Sub
End Class
