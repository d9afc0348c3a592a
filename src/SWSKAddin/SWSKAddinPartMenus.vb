' Menu command handlers that check a per-calculation licence, read a calculation data file and
' then either build geometry in SolidWorks or write product properties. Each handler clears the
' shared fileError flag, passes a calculation name to XML.Checksum, and only on success stores a
' fresh gear, bevel gear or Hirth object in a shared field before calling data.PartDataFile with a
' name, a numeric selector and a third argument. The Mnu handlers pass "---" as that argument and
' follow a successful read with SW.Swgear, SW.Swbevelgear or SW.SwHirth. The mnuprodat handlers
' pass what SW.LoaddataCAD returns and follow with SW.SetProdProperty. Several handlers first ask
' XML.GetCalcType for the current calculation type and branch on it, showing readErrorText when
' the read fails and the licence message when the check fails while fileError is still False.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports System.Xml

Namespace SyroTec.SWSKAddin
Partial Public Class SWSKAddin
    Implements SwAddin


#Region "Menüstruktur"

    ''' <summary>
    ''' Builds gear geometry with selector 1 for whichever of four calculation types is current;
    ''' each branch runs the same check, create, read and build sequence under its own name.
    ''' </summary>
    Sub MnuPartSpurgear2()
        'Verzahnung (DIN 3960, 3994)

        Dim calculationtype As String
        ' The current calculation type picks the branch; String.Equals compares exactly and
        ' case-sensitively, so any other spelling falls through to the final Else.
        calculationtype = XML.GetCalcType()
        ' Cleared after the type lookup and before the check, so a True value left by an earlier
        ' command cannot suppress the licence message; only code running from here on can change
        ' it.
        fileError = False
        Dim str As String
        If calculationtype.Equals("GearPair") Then
            str = "Gear" 'Vorgabe für die Festlegung der Wikidateien
            ' The gear-pair licence is checked under the name "Gear" held in str, while the data
            ' file below is read under "GearPair".
            If XML.Checksum(str) = True Then
                ' The new ClGear replaces any earlier one in the shared gear field before the data
                ' is read, so the replacement stands even when the read fails.
                gear = New ClGear
                ' Swgear runs only when PartDataFile returns True; with "---" as third argument no
                ' loaded CAD data is passed, unlike the mnuprodat handlers.
                If data.PartDataFile("GearPair", 1, "---") = True Then
                    SW.Swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                ' If fileError became True during the check, no licence message appears here, so
                ' the user does not get it on top of a file problem.
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("PlanetaryGearTrain") Then
            str = "PlanetaryGearTrain"
            If XML.Checksum(str) = True Then
                gear = New ClGear
                If data.PartDataFile("PlanetaryGearTrain", 1, "---") = True Then
                    SW.Swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("GearTrain3") Then
            str = "GearTrain3"
            If XML.Checksum(str) = True Then
                gear = New ClGear
                If data.PartDataFile("GearTrain3", 1, "---") = True Then
                    SW.Swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("GearTrain4") Then
            ' This branch passes the name literally instead of through str; the calls are
            ' otherwise the same as in the branches above.
            If XML.Checksum("GearTrain4") = True Then
                gear = New ClGear
                If data.PartDataFile("GearTrain4", 1, "---") = True Then
                    SW.Swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If

        Else
            ' An unrecognised calculation type shows the read error text, not the licence message.
            MsgBox(readErrorText, , msgboxHeadline)
        End If
    End Sub
    ''' <summary>
    ''' Builds gear geometry with selector 2; there is no GearPair branch, so a current gear-pair
    ''' calculation reaches the final Else.
    ''' </summary>
    Sub MnuPartSpurgear3()
        'Stirnradstrang (DIN 3960, 3994)

        Dim calculationtype As String
        calculationtype = XML.GetCalcType()
        ' As in MnuPartSpurgear2, the flag is cleared after GetCalcType, so only the check and
        ' later calls decide whether the licence message is held back.
        fileError = False
        If calculationtype.Equals("PlanetaryGearTrain") Then
            If XML.Checksum("PlanetaryGearTrain") = True Then
                gear = New ClGear
                If data.PartDataFile("PlanetaryGearTrain", 2, "---") = True Then
                    SW.Swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("GearTrain3") Then
            If XML.Checksum("GearTrain3") = True Then
                gear = New ClGear
                ' Example: with "GearTrain3" current, the path is Checksum("GearTrain3"), a fresh
                ' ClGear, PartDataFile("GearTrain3", 2, "---") and, on True, Swgear.
                If data.PartDataFile("GearTrain3", 2, "---") = True Then
                    SW.Swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("GearTrain4") Then
            If XML.Checksum("GearTrain4") = True Then
                gear = New ClGear
                If data.PartDataFile("GearTrain4", 2, "---") = True Then
                    SW.Swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        Else
            ' Here an unmatched type, including "GearPair", shows the licence message while
            ' fileError is False, whereas MnuPartSpurgear2 shows readErrorText in the same case.
            If fileError = False Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Always uses GearTrain4 with selector 3 and never asks for the calculation type, so its
    ''' result does not depend on what GetCalcType would report.
    ''' </summary>
    Sub MnuPartSpurgear4()
        'Stirnradtrio (DIN 3960, 3994)
        fileError = False
        If XML.Checksum("GearTrain4") = True Then
            gear = New ClGear
            If data.PartDataFile("GearTrain4", 3, "---") = True Then
                SW.Swgear()
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If fileError = False Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Bevel gear with selector 0; MnuPartBevelgear2 runs the same sequence with selector 1, and
    ''' both check under "BevelGearPair" and store a fresh ClBevelgear in the shared bevelgear
    ''' field.
    ''' </summary>
    Sub MnuPartBevelgear1()
        'Kegelrad
        fileError = False
        If XML.Checksum("BevelGearPair") = True Then
            bevelgear = New ClBevelgear
            If data.PartDataFile("BevelGearPair", 0, "---") = True Then
                SW.Swbevelgear()
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If fileError = False Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Differs from MnuPartBevelgear1 only in passing selector 1 to PartDataFile.
    ''' </summary>
    Sub MnuPartBevelgear2()
        'Kronenrad
        fileError = False
        If XML.Checksum("BevelGearPair") = True Then
            bevelgear = New ClBevelgear
            If data.PartDataFile("BevelGearPair", 1, "---") = True Then
                SW.Swbevelgear()
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If fileError = False Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Hirth coupling with selector 0; MnuPartHirth2 differs only by selector 1, and both store a
    ''' fresh ClHirth in the shared hirth field before reading.
    ''' </summary>
    Sub MnuPartHirth1()
        'Hirthverzahnung (Kegelsteg-Profil)
        fileError = False
        If XML.Checksum("Hirth") = True Then
            hirth = New ClHirth
            If data.PartDataFile("Hirth", 0, "---") = True Then
                SW.SwHirth()
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If fileError = False Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
            End If
        End If
    End Sub
    Sub MnuPartHirth2()
        'Hirthverzahnung (Sägezahn-Profil)
        fileError = False
        If XML.Checksum("Hirth") = True Then
            hirth = New ClHirth
            If data.PartDataFile("Hirth", 1, "---") = True Then
                SW.SwHirth()
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If fileError = False Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike the Mnu handlers, this writes product properties instead of building geometry, and
    ''' the third argument to PartDataFile is what SW.LoaddataCAD returns.
    ''' </summary>
    Sub mnuprodatExternalGear()
        'Außenverzahnung
        fileError = False
        If XML.Checksum("ExternalGear") = True Then
            gear = New ClGear
            ' LoaddataCAD is evaluated as an argument, so it runs after the new ClGear is stored
            ' and before PartDataFile starts; SetProdProperty runs only if the read then returns
            ' True.
            If data.PartDataFile("ExternalGear", 0, SW.LoaddataCAD("ExternalGear", 0, False, True, "")) = True Then
                ' External and internal gear both write property set SINGLEGEAR.
                SW.SetProdProperty(SINGLEGEAR)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If fileError = False Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
            End If
        End If
    End Sub
    Sub mnuprodatInternalGear()
        'Innenverzahnung
        fileError = False
        If XML.Checksum("InternalGear") = True Then
            gear = New ClGear
            ' The internal gear reads with selector 1 while LoaddataCAD still receives 0, so the
            ' two selectors in this call are not the same.
            If data.PartDataFile("InternalGear", 1, SW.LoaddataCAD("InternalGear", 0, False, True, "")) = True Then
                SW.SetProdProperty(SINGLEGEAR)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If fileError = False Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes product properties for the current calculation type with selector 0; mnuprodatRad2
    ''' mirrors this with selector 1, and both handle the same four types.
    ''' </summary>
    Sub mnuprodatRad1()
        'Verzahnung (DIN 3960, 3994)

        Dim calculationtype As String
        calculationtype = XML.GetCalcType()
        ' Cleared after GetCalcType and before any check, the same order as in the Mnu handlers.
        fileError = False
        If calculationtype.Equals("GearPair") Then
            ' As in MnuPartSpurgear2, the gear-pair licence is checked under "Gear" while both the
            ' CAD load and the data read use "GearPair".
            If XML.Checksum("Gear") = True Then
                gear = New ClGear
                If data.PartDataFile("GearPair", 0, SW.LoaddataCAD("GearPair", 0, False, True, "")) = True Then
                    SW.SetProdProperty(GEARS)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("PlanetaryGearTrain") Then
            If XML.Checksum("PlanetaryGearTrain") = True Then
                gear = New ClGear
                ' Example: with "PlanetaryGearTrain" current, LoaddataCAD("PlanetaryGearTrain", 0,
                ' ...) feeds PartDataFile with selector 0, and a True result writes set
                ' PLANETARYGEARTRAIN.
                If data.PartDataFile("PlanetaryGearTrain", 0, SW.LoaddataCAD("PlanetaryGearTrain", 0, False, True, "")) = True Then
                    SW.SetProdProperty(PLANETARYGEARTRAIN)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("GearTrain3") Then
            If XML.Checksum("GearTrain3") = True Then
                gear = New ClGear
                If data.PartDataFile("GearTrain3", 0, SW.LoaddataCAD("GearTrain3", 0, False, True, "")) = True Then
                    ' GearTrain3 and GearTrain4 share property set GEARTRAIN. A gear pair writes set
                    ' GEARS and a planetary train writes set PLANETARYGEARTRAIN.
                    SW.SetProdProperty(GEARTRAIN)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("GearTrain4") Then
            If XML.Checksum("GearTrain4") = True Then
                gear = New ClGear
                If data.PartDataFile("GearTrain4", 0, SW.LoaddataCAD("GearTrain4", 0, False, True, "")) = True Then
                    SW.SetProdProperty(GEARTRAIN)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        Else

            ' An unmatched calculation type shows readErrorText, as MnuPartSpurgear2 does, rather
            ' than the licence message shown by MnuPartSpurgear3.
            MsgBox(readErrorText, , msgboxHeadline)

        End If
    End Sub
    ''' <summary>
    ''' Same four branches and property sets as mnuprodatRad1, with PartDataFile getting selector 1
    ''' instead of 0.
    ''' </summary>
    Sub mnuprodatRad2()
        'Stirnradstrang (DIN 3960, 3994)

        Dim calculationtype As String
        calculationtype = XML.GetCalcType()
        fileError = False
        If calculationtype.Equals("GearPair") Then
            If XML.Checksum("Gear") = True Then
                gear = New ClGear
                ' LoaddataCAD gets selector 0 in every branch of this handler while PartDataFile
                ' gets 1, so only the read uses the second selector.
                If data.PartDataFile("GearPair", 1, SW.LoaddataCAD("GearPair", 0, False, True, "")) = True Then
                    SW.SetProdProperty(GEARS)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("PlanetaryGearTrain") Then
            If XML.Checksum("PlanetaryGearTrain") = True Then
                gear = New ClGear
                If data.PartDataFile("PlanetaryGearTrain", 1, SW.LoaddataCAD("PlanetaryGearTrain", 0, False, True, "")) = True Then
                    SW.SetProdProperty(PLANETARYGEARTRAIN)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("GearTrain3") Then
            If XML.Checksum("GearTrain3") = True Then
                gear = New ClGear
                ' Example: with "GearTrain3" current, the check and both loads use "GearTrain3",
                ' PartDataFile gets selector 1, and success writes GEARTRAIN, the same set
                ' GearTrain4 writes.
                If data.PartDataFile("GearTrain3", 1, SW.LoaddataCAD("GearTrain3", 0, False, True, "")) = True Then
                    SW.SetProdProperty(GEARTRAIN)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        ElseIf calculationtype.Equals("GearTrain4") Then
            If XML.Checksum("GearTrain4") = True Then
                gear = New ClGear
                If data.PartDataFile("GearTrain4", 1, SW.LoaddataCAD("GearTrain4", 0, False, True, "")) = True Then
                    SW.SetProdProperty(GEARTRAIN)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If fileError = False Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
            End If
        Else

            ' Any type other than the four handled above shows the read error text, whatever the
            ' state of fileError.
            MsgBox(readErrorText, , msgboxHeadline)

        End If
    End Sub

#End Region

End Class 'SWSKAddin
End Namespace 'SyroTec.SWSKAddin
