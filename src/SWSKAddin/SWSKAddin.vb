#Region "Imports"

Imports System.Runtime.InteropServices


Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst

Imports Microsoft.Win32

#End Region

Namespace SyroTec.SWSKAddin

<Guid("B99B48C7-F8FF-400e-B874-AC0C5C83DF8A")> _
Partial Public Class SWSKAddin
  Implements SwAddin

#Region "Local Variables"

    ''' <summary>
    ''' Host application, set in ConnectToSW and kept for the add-in's lifetime; WithEvents lets
    ''' this partial class handle SolidWorks events elsewhere.
    ''' </summary>
    Private WithEvents iSwApp As SldWorks

    ''' <summary>
    ''' Cookie SolidWorks passes to ConnectToSW; SetAddinCallbackInfo and every AddMenuItem2 call
    ''' use it so that menu callbacks reach this instance.
    ''' </summary>
    Private addinID As Integer

#End Region

    ''' <summary>
    ''' COM creates the add-in through this public parameterless constructor, so it must stay.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "SwAddin Implementation"

    ''' <summary>
    ''' The menu: submenu text key (empty: directly in the menu), item text key (empty: a
    ''' separator), callback, update callback, and "D" for items that need a drawing.
    ''' </summary>
    Private Shared ReadOnly menuItems As String(,) = {
        {"menu_modules", "MnuCompressionSpring", "MnuCompressionSpring", "", ""},
        {"menu_modules", "MnuExtensionSpring", "MnuExtensionSpring", "", ""},
        {"menu_modules", "MnuFeatherKey", "MnuFeatherKey", "", ""},
        {"menu_modules", "MnuFitCalculcation", "MnuFitCalculcation", "", ""},
        {"menu_modules", "MnuHardnessConversion", "MnuHardnessConversion", "", ""},
        {"menu_modules", "MnuInterferenceFit", "MnuInterferenceFit", "", ""},
        {"menu_modules", "MnuInvoluteSplines", "MnuInvoluteSplines", "", ""},
        {"menu_modules", "Mnu_BevelGearStraight", "Mnu_BevelGearStraight", "", ""},
        {"menu_modules", "Mnu_BevelGearSpiral", "Mnu_BevelGearSpiral", "", ""},
        {"menu_modules", "Mnu_BevelGearHypoid", "Mnu_BevelGearHypoid", "", ""},
        {"menu_modules", "MnuExternalGear", "MnuExternalGear", "", ""},
        {"menu_modules", "MnuInternalGear", "MnuInternalGear", "", ""},
        {"menu_modules", "MnuGearRack", "MnuGearRack", "", ""},
        {"menu_modules", "MnuSpurGearPair", "MnuSpurGearPair", "", ""},
        {"menu_modules", "MnuPlanetaryGearTrain", "MnuPlanetaryGearTrain", "", ""},
        {"menu_modules", "MnuGearTrain3", "MnuGearTrain3", "", ""},
        {"menu_modules", "MnuGearTrain4", "MnuGearTrain4", "", ""},
        {"menu_modules", "MnuWormGear", "MnuWormGear", "", ""},
        {"menu_modules", "MnuHirthConnection", "MnuHirthConnection", "", ""},
        {"menu_modules", "MnuSerratedShaft", "MnuSerratedShaft", "", ""},
        {"menu_modules", "MnuSplinedShaft", "MnuSplinedShaft", "", ""},
        {"menu_modules", "MnuShaft", "MnuShaft", "", ""},
        {"menu_modules", "MnuShaftDimension", "MnuShaftDimension", "", ""},
        {"menu_modules", "MnuRollerBearings", "MnuRollerBearings", "", ""},
        {"menu_modules", "MnuBoltDim", "MnuBoltDim", "", ""},
        {"menu_modules", "Mnubolt", "Mnubolt", "", ""},
        {"menu_modules", "MnuPinbolt", "MnuPinbolt", "", ""},
        {"menu_modules", "MnuClampConnection", "MnuClampConnection", "", ""},
        {"menu_modules", "MnuTimingbelt", "MnuTimingbelt", "", ""},
        {"menu_parts", "MnuPartExternalGear", "MnuPartExternalGear", "", ""},
        {"menu_parts", "MnuPartInternalGear", "MnuPartInternalGear", "", ""},
        {"menu_parts", "MnuPartSpurgear1", "MnuPartSpurgear1", "", ""},
        {"menu_parts", "MnuPartSpurgear2", "MnuPartSpurgear2", "", ""},
        {"menu_parts", "MnuPartSpurgear3", "MnuPartSpurgear3", "", ""},
        {"menu_parts", "MnuPartSpurgear4", "MnuPartSpurgear4", "", ""},
        {"menu_parts", "MnuPartGearRack1", "MnuPartGearRack1", "", ""},
        {"menu_parts", "MnuPartGearRack2", "MnuPartGearRack2", "", ""},
        {"menu_parts", "MnuPartBevelgear1", "MnuPartBevelgear1", "", ""},
        {"menu_parts", "MnuPartBevelgear2", "MnuPartBevelgear2", "", ""},
        {"menu_parts", "MnuPartHirth1", "MnuPartHirth1", "", ""},
        {"menu_parts", "MnuPartHirth2", "MnuPartHirth2", "", ""},
        {"menu_parts", "mnuZahnwelle1", "mnuZahnwelle1", "", ""},
        {"menu_parts", "mnuZahnwelle2", "mnuZahnwelle2", "", ""},
        {"menu_parts", "mnuKerb1", "mnuKerb1", "", ""},
        {"menu_parts", "mnuKerb2", "mnuKerb2", "", ""},
        {"menu_parts", "mnuProfil1", "mnuProfil1", "", ""},
        {"menu_parts", "mnuProfil2", "mnuProfil2", "", ""},
        {"menu_parts", "MnuPartShaft", "MnuPartShaft", "", ""},
        {"menu_prodat", "MnuPartExternalGear", "mnuprodatExternalGear", "", ""},
        {"menu_prodat", "MnuPartInternalGear", "mnuprodatInternalGear", "", ""},
        {"menu_prodat", "MnuPartSpurgear1", "mnuprodatRad1", "", ""},
        {"menu_prodat", "MnuPartSpurgear2", "mnuprodatRad2", "", ""},
        {"menu_prodat", "MnuPartSpurgear3", "mnuprodatRad3", "", ""},
        {"menu_prodat", "MnuPartSpurgear4", "mnuprodatRad4", "", ""},
        {"menu_prodat", "MnuPartGearRack1", "mnuprodatGearRackPinion", "", ""},
        {"menu_prodat", "MnuPartGearRack2", "mnuprodatGearRack", "", ""},
        {"menu_prodat", "MnuPartBevelgear1", "mnuprodatKegelrad1", "", ""},
        {"menu_prodat", "MnuPartBevelgear2", "mnuprodatKegelrad2", "", ""},
        {"menu_prodat", "mnuZahnwelle1", "mnuprodatZahnwelle1", "", ""},
        {"menu_prodat", "mnuZahnwelle2", "mnuprodatZahnwelle2", "", ""},
        {"menu_prodat", "MnuPartHirth1", "mnuprodatHirth1", "", ""},
        {"menu_prodat", "MnuPartHirth2", "mnuprodatHirth2", "", ""},
        {"menu_prodatView", "MnuPartExternalGear", "mnuprodatExternalGearAnsicht", "", "D"},
        {"menu_prodatView", "MnuPartInternalGear", "mnuprodatInternalGearAnsicht", "", "D"},
        {"menu_prodatView", "MnuPartSpurgear1", "mnuprodatRadAnsicht1", "", "D"},
        {"menu_prodatView", "MnuPartSpurgear2", "mnuprodatRadAnsicht2", "", "D"},
        {"menu_prodatView", "MnuPartSpurgear3", "mnuprodatRadAnsicht3", "", "D"},
        {"menu_prodatView", "MnuPartSpurgear4", "mnuprodatRadAnsicht4", "", "D"},
        {"menu_prodatView", "MnuPartGearRack1", "mnuprodatGearRackPinionAnsicht", "", "D"},
        {"menu_prodatView", "MnuPartGearRack2", "mnuprodatGearRackAnsicht", "", "D"},
        {"menu_prodatView", "MnuPartBevelgear1", "mnuprodatKegelradAnsicht1", "", "D"},
        {"menu_prodatView", "MnuPartBevelgear2", "mnuprodatKegelradAnsicht2", "", "D"},
        {"menu_prodatView", "mnuZahnwelle1", "mnuprodatZahnwelleAnsicht1", "", "D"},
        {"menu_prodatView", "mnuZahnwelle2", "mnuprodatZahnwelleAnsicht2", "", "D"},
        {"menu_prodatView", "MnuPartHirth1", "mnuprodatHirthAnsicht1", "", "D"},
        {"menu_prodatView", "MnuPartHirth2", "mnuprodatHirthAnsicht2", "", "D"},
        {"menu_language", "SetLanguageD", "SetLanguageD", "LangGermanUpdate", ""},
        {"menu_language", "SetLanguageE", "SetLanguageE", "LangEnglishUpdate", ""},
        {"", "", "mnuSep", "MnuDisabled", ""},
        {"", "MnuOptions", "MnuOptions", "", ""},
        {"", "MnuUserdata", "MnuUserdata", "", ""},
        {"", "MnuAbout", "MnuAbout", "", ""},
        {"", "Mnu_eAOnlineHelp", "Mnu_eAOnlineHelp", "", ""}}

    ''' <summary>
    ''' Called by SolidWorks when it loads the add-in: takes the host, reads the settings and the
    ''' language, and adds the menu that DisconnectFromSW removes.
    ''' </summary>
    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SwAddin.ConnectToSW
        ' ThisSW arrives as Object and is converted implicitly, so a host object that is not a
        ' SldWorks fails here, before anything else runs.
        iSwApp = ThisSW
        addinID = Cookie
        SW.SWApp = iSwApp
        ' Val reads only the leading number of the revision string, so "28.1.0" gives 28.1 and a
        ' string with no leading digits gives 0.
        sldwversion = Val(iSwApp.RevisionNumber())
        ' Registers Me as the object whose public methods are called by name, so every callback
        ' string in menuItems columns 2 and 3 must match a method of this class exactly.
        iSwApp.SetAddinCallbackInfo(0, Me, addinID)

        ' Order matters: the headline and every menu and item text below are looked up through
        ' lang, after IniXML and InitLang(langtype) have run.
        XML.IniXML()
        InitLang(langtype)
        ' msgboxHeadline is both the top-level menu name and the text after "@" in every submenu
        ' and item path, so changing it here renames the whole menu tree.
        If misatroVersion Then
            msgboxHeadline = lang.getText("title_MISATRO")
        Else
            msgboxHeadline = lang.getText("title_SK")
        End If
        calcfile = XML.CalcFileName()

        InitJava()

        ' The same tree is built four times, once per document type, including swDocNONE for when
        ' no document is open, so the menu is there whatever is active.
        For Each docType As Integer In {swDocumentTypes_e.swDocNONE, swDocumentTypes_e.swDocPART, swDocumentTypes_e.swDocASSEMBLY, swDocumentTypes_e.swDocDRAWING}
            ' Position -1 appends the menu at the end.
            iSwApp.AddMenu(docType, msgboxHeadline, -1)
            For i As Integer = 0 To menuItems.GetUpperBound(0)
                ' A row with an empty column 4 goes into every document type, while a "D" row goes
                ' only into the drawing menu; for example, the menu_prodatView rows appear only
                ' while a drawing is active.
                If menuItems(i, 4) = "" Or docType = swDocumentTypes_e.swDocDRAWING Then
                    Dim menu As String = msgboxHeadline
                    ' A submenu path is "submenu text@headline". AddMenu runs for every row that
                    ' names a submenu, so it is called once per row in that group, not once per
                    ' group.
                    If menuItems(i, 0) <> "" Then
                        menu = lang.getText(menuItems(i, 0)) & "@" & msgboxHeadline
                        iSwApp.AddMenu(docType, menu, -1)
                    End If
                    ' If column 1 is empty, the item text stays empty and the path becomes "@"
                    ' plus the menu, which the table uses for a separator; that row's update
                    ' callback is MnuDisabled.
                    Dim item As String = ""
                    If menuItems(i, 1) <> "" Then item = lang.getText(menuItems(i, 1))
                    ' The arguments are the document type, cookie, the item's path, position -1
                    ' (append), callback, update callback (none when empty), and hint. For the row
                    ' {"menu_prodat", "MnuPartSpurgear1", "mnuprodatRad1"}, the item takes its
                    ' text from MnuPartSpurgear1, sits under the menu_prodat submenu, and calls
                    ' mnuprodatRad1. Text keys are shared across submenus, and only the callback
                    ' tells them apart.
                    iSwApp.AddMenuItem2(docType, addinID, item & "@" & menu, -1, menuItems(i, 2), menuItems(i, 3), "")
                End If
            Next
        Next
        ' True is returned whenever the steps above finish; an exception in any of them leaves
        ' this method without a return value, and any menus already added stay.
        Return True
    End Function

#End Region

#Region "SolidWorks Registration"

  ''' <summary>
  ''' Runs when the assembly is registered for COM and writes the keys SolidWorks reads to list the
  ''' add-in under this class's GUID.
  ''' </summary>
  <ComRegisterFunction()> _
  Public Shared Sub RegisterFunction(ByVal t As System.Type)

    Dim hklm As Microsoft.Win32.RegistryKey
    Dim hkcu As Microsoft.Win32.RegistryKey
    Dim guid As String

    ' The GUID comes from the class's Guid attribute and ToString gives it lowercase without
    ' braces, so braces are added, e.g. {b99b48c7-f8ff-400e-b874-ac0c5c83df8a}.
    guid = t.GUID.ToString
    hklm = Microsoft.Win32.Registry.LocalMachine
    hkcu = Microsoft.Win32.Registry.CurrentUser

    Dim keyname As String
    ' The key name needs the braces around the GUID because ToString leaves them out.
    keyname = "SOFTWARE\SolidWorks\Addins\{" + guid + "}"
    ' Writing under LocalMachine needs administrator rights; an existing key is reopened and its
    ' values overwritten.
    Dim addinkey As Microsoft.Win32.RegistryKey = hklm.CreateSubKey(keyname)
    ' Nothing sets the key's unnamed default value.
    addinkey.SetValue(Nothing, 0)
    ' Description and Title are the texts SolidWorks shows in its add-in list.
    addinkey.SetValue("Description", "eAssistant / TBK CAD-PlugIn - SolidWorks")
    addinkey.SetValue("Title", "eAssistant / TBK")
    addinkey.Close()

    ' This key goes under CurrentUser, so only the account that runs the registration gets it; its
    ' default value is set to 0 like the machine key.
    keyname = "Software\SolidWorks\AddInsStartup\{" + guid + "}"
    Dim addinkey2 As Microsoft.Win32.RegistryKey = hkcu.CreateSubKey(keyname)
    addinkey2.SetValue(Nothing, 0)
    addinkey2.Close()

  End Sub

  ''' <summary>
  ''' Runs on COM unregistration and removes the same two keys RegisterFunction creates, using the
  ''' same braced GUID form.
  ''' </summary>
  <ComUnregisterFunction()> _
  Public Shared Sub UnregisterFunction(ByVal t As System.Type)

    Dim hklm As Microsoft.Win32.RegistryKey
    Dim hkcu As Microsoft.Win32.RegistryKey
    Dim guid As String

    guid = t.GUID.ToString()
    hklm = Microsoft.Win32.Registry.LocalMachine
    hkcu = Microsoft.Win32.Registry.CurrentUser

    ' A missing key is skipped. Both deletes share one Try, so if access to the machine key is
    ' denied, the user key stays and no error surfaces.
    Try
      Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" & guid & "}"
      hklm.DeleteSubKeyTree(keyname, False)

      ' This path must match the one RegisterFunction writes, or the user's startup key is left
      ' behind.
      keyname = "Software\SolidWorks\AddInsStartup\{" & guid & "}"
      hkcu.DeleteSubKeyTree(keyname, False)

    Catch e As Exception

    End Try

  End Sub

#End Region

End Class

End Namespace
