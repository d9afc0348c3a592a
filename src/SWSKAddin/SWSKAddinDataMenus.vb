' Menu command handlers that load stored calculation data for gears, bevel gears, toothed shafts
' and Hirth couplings into the open SolidWorks model, then set a product property code. Dialog
' commands first verify the calculation type with XML.Checksum, reset the shared gear, bevelgear
' or hirth object, fetch a data string with SW.LoaddataCAD and pass it with an index to
' data.PartDataFile. SW.SetProdProperty is called only when PartDataFile returns True. View
' commands, whose names end in Ansicht, skip the checksum, call LoaddataCAD with True as its third
' argument, and stop silently on the results "BREAK" or "NOVIEWSELECTED". Within each family, the
' numeric suffix of a command name is one more than the index passed to PartDataFile.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished


Namespace SyroTec.SWSKAddin
Partial Public Class SWSKAddin
    Implements SwAddin

    'Zahnräder_______________________________________________________________________________________________________________________
    Public Sub mnuprodatRad3() ' Dialogversion (XML)
        ' XML.GetCalcType picks the branch. Each branch repeats the checksum, load and property
        ' steps with its own type name, and each uses index 2.
        Dim calcType As String = XML.GetCalcType
        ' fileError is a shared field. Clearing it before XML.Checksum means the license message
        ' below is skipped only when the flag is set during this command, not by an earlier one.
        fileError = False
        Select Case calcType
            Case "PlanetaryGearTrain"
                ' A failed checksum leads only to the license message and never to a load attempt.
                If XML.Checksum("PlanetaryGearTrain") Then
                    ' A new ClGear is assigned only after the checksum passes, so a license
                    ' failure leaves the previous gear object in place.
                    gear = New ClGear
                    ' LoaddataCAD runs first and its string becomes the third argument of
                    ' PartDataFile. A False return leaves the product property untouched and falls
                    ' to the read error message.
                    If data.PartDataFile("PlanetaryGearTrain", 2, SW.LoaddataCAD("PlanetaryGearTrain", 0, False, True, "")) Then
                        ' Property code PLANETARYGEARTRAIN is for PlanetaryGearTrain, GEARTRAIN for
                        ' GearTrain3 and GearTrain4, and GEARS for GearPair. The view-based
                        ' commands use the same codes, so change them together.
                        SW.SetProdProperty(PLANETARYGEARTRAIN)
                    Else
                        ' A load failure shows readErrorText, while the license text is shown only
                        ' for a failed checksum.
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                Else
                    ' When fileError is True after a checksum failure, the command ends with no
                    ' message at all.
                    If Not fileError Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            Case "GearTrain3"
                If XML.Checksum("GearTrain3") Then
                    gear = New ClGear
                    If data.PartDataFile("GearTrain3", 2, SW.LoaddataCAD("GearTrain3", 0, False, True, "")) Then
                        SW.SetProdProperty(GEARTRAIN)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                Else
                    If Not fileError Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            Case "GearTrain4"
                If XML.Checksum("GearTrain4") Then
                    gear = New ClGear
                    If data.PartDataFile("GearTrain4", 2, SW.LoaddataCAD("GearTrain4", 0, False, True, "")) Then
                        SW.SetProdProperty(GEARTRAIN)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                Else
                    If Not fileError Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            ' Any calculation type other than the three listed, GearPair included, ends here with
            ' the read error text, and no checksum or load call is made.
            Case Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
        End Select
    End Sub
    ''' <summary>
    ''' Same sequence as the GearTrain4 branch of mnuprodatRad3, but with index 3 and without
    ''' reading the calculation type first.
    ''' </summary>
    Public Sub mnuprodatRad4() ' Dialogversion (XML)
        fileError = False
        If XML.Checksum("GearTrain4") Then
            gear = New ClGear
            If data.PartDataFile("GearTrain4", 3, SW.LoaddataCAD("GearTrain4", 0, False, True, "")) Then
                SW.SetProdProperty(GEARTRAIN)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    Public Sub mnuprodatGearRackPinion() ' Dialogversion (XML)
        fileError = False
        ' The pinion and rack commands share the "GearRack" checksum. They differ only in index 0
        ' or 1 and property code GEARRACKPINION or GEARRACK.
        If XML.Checksum("GearRack") Then
            gear = New ClGear
            If data.PartDataFile("GearRack", 0, SW.LoaddataCAD("GearRack", 0, False, True, "")) Then
                SW.SetProdProperty(GEARRACKPINION)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    Public Sub mnuprodatGearRack() ' Dialogversion (XML)
        fileError = False
        If XML.Checksum("GearRack") Then
            gear = New ClGear
            If data.PartDataFile("GearRack", 1, SW.LoaddataCAD("GearRack", 0, False, True, "")) Then
                SW.SetProdProperty(GEARRACK)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    'Kegelräder______________________________________________________________________________________________________________________
    Public Sub mnuprodatKegelrad1() ' Dialogversion (XML)
        ' Bevel pair commands replace only bevelgear, so the gear object from earlier commands
        ' stays as it was.
        fileError = False
        If XML.Checksum("BevelGearPair") Then
            ' Bevel data go into bevelgear rather than gear. Both bevel commands use property code
            ' BEVELGEARS and differ only in index.
            bevelgear = New ClBevelgear
            If data.PartDataFile("BevelGearPair", 0, SW.LoaddataCAD("BevelGearPair", 0, False, True, "")) Then
                SW.SetProdProperty(BEVELGEARS)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub


    Public Sub mnuprodatKegelrad2() ' Dialogversion (XML)
        fileError = False
        If XML.Checksum("BevelGearPair") Then
            bevelgear = New ClBevelgear
            If data.PartDataFile("BevelGearPair", 1, SW.LoaddataCAD("BevelGearPair", 0, False, True, "")) Then
                SW.SetProdProperty(BEVELGEARS)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    'Zahnwelle_______________________________________________________________________________________________________________________
    Public Sub mnuprodatZahnwelle1() ' Dialogversion (XML)
        fileError = False
        ' Zahnwelle data reset the gear object, like the spur gear commands, rather than a
        ' separate one.
        If XML.Checksum("Zahnwelle") Then
            gear = New ClGear
            ' Both Zahnwelle commands use property code ZAHNWELLEN and differ only in index 0
            ' or 1.
            If data.PartDataFile("Zahnwelle", 0, SW.LoaddataCAD("Zahnwelle", 0, False, True, "")) Then
                SW.SetProdProperty(ZAHNWELLEN)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Public Sub mnuprodatZahnwelle2() ' Dialogversion (XML)
        fileError = False
        If XML.Checksum("Zahnwelle") Then
            gear = New ClGear
            If data.PartDataFile("Zahnwelle", 1, SW.LoaddataCAD("Zahnwelle", 0, False, True, "")) Then
                SW.SetProdProperty(ZAHNWELLEN)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    'Hirth___________________________________________________________________________________________________________________________
    Public Sub mnuprodatHirth1() ' Dialogversion (XML)
        fileError = False
        If XML.Checksum("Hirth") Then
            ' Hirth data go into hirth. Both Hirth commands use property code HIRTHCONNECTION and
            ' differ only in index 0 or 1.
            hirth = New ClHirth
            If data.PartDataFile("Hirth", 0, SW.LoaddataCAD("Hirth", 0, False, True, "")) Then
                SW.SetProdProperty(HIRTHCONNECTION)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    Public Sub mnuprodatHirth2() ' Dialogversion (XML)
        fileError = False
        If XML.Checksum("Hirth") Then
            hirth = New ClHirth
            If data.PartDataFile("Hirth", 1, SW.LoaddataCAD("Hirth", 0, False, True, "")) Then
                SW.SetProdProperty(HIRTHCONNECTION)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Public Sub mnuprodatExternalGearAnsicht() ' Dialogversion (XML)
        Dim s As String
        ' Unlike the dialog commands there is no XML.Checksum check. LoaddataCAD gets True as its
        ' third argument, and its result is tested for marker strings before use.
        s = SW.LoaddataCAD("ExternalGear", 0, True, True, "")
        gear = New ClGear
        ' "BREAK" and "NOVIEWSELECTED" end the command with no message, yet gear has already been
        ' replaced by a fresh ClGear at this point.
        If s = "BREAK" Or s = "NOVIEWSELECTED" Then

        Else
            ' External and internal gear share property code SINGLEGEAR and are told apart only by
            ' index 0 or 1.
            If data.PartDataFile("ExternalGear", 0, s) Then
                SW.SetProdProperty(SINGLEGEAR)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Public Sub mnuprodatInternalGearAnsicht() ' Dialogversion (XML)
        Dim s As String
        s = SW.LoaddataCAD("InternalGear", 0, True, True, "")
        gear = New ClGear
        If s = "BREAK" Or s = "NOVIEWSELECTED" Then

        Else
            If data.PartDataFile("InternalGear", 1, s) Then
                SW.SetProdProperty(SINGLEGEAR)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Public Sub mnuprodatRadAnsicht1() ' Dialogversion (XML)
        Dim s As String
        s = SW.LoaddataCAD("GearPair", 0, True, True, "")
        gear = New ClGear
        ' A result of "BREAK" or "---" moves on to the next type, so here "BREAK" does not end the
        ' command the way it does in single-type view commands. Example: GearPair returns "---"
        ' and PlanetaryGearTrain returns a data string, so PartDataFile("PlanetaryGearTrain", 0,
        ' s) runs and PLANETARYGEARTRAIN is set.
        If s = "BREAK" Or s = "---" Then
            s = SW.LoaddataCAD("PlanetaryGearTrain", 0, True, True, "")
            If s = "BREAK" Or s = "---" Then
                s = SW.LoaddataCAD("GearTrain3", 0, True, True, "")
                If s = "BREAK" Or s = "---" Then
                    s = SW.LoaddataCAD("GearTrain4", 0, True, True, "")
                    ' GearTrain4 is the last candidate in the search order GearPair,
                    ' PlanetaryGearTrain, GearTrain3, GearTrain4. Here "BREAK" and
                    ' "NOVIEWSELECTED" end the command silently instead of moving on.
                    If s = "BREAK" Or s = "NOVIEWSELECTED" Then

                    Else
                        ' A GearTrain4 found through the search uses index 0 and code GEARTRAIN,
                        ' the same code as GearTrain3.
                        If data.PartDataFile("GearTrain4", 0, s) Then
                            SW.SetProdProperty(GEARTRAIN)
                        Else
                            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                        End If
                    End If
                Else
                    ' "NOVIEWSELECTED" from GearTrain3 stops the whole search without trying
                    ' GearTrain4.
                    If s = "NOVIEWSELECTED" Or s = "BREAK" Then

                    Else
                        If data.PartDataFile("GearTrain3", 0, s) Then
                            SW.SetProdProperty(GEARTRAIN)
                        Else
                            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                        End If
                    End If
                End If
            Else
                If s = "NOVIEWSELECTED" Or s = "BREAK" Then

                Else
                    If data.PartDataFile("PlanetaryGearTrain", 0, s) Then
                        SW.SetProdProperty(PLANETARYGEARTRAIN)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            End If
        Else
            ' Only "NOVIEWSELECTED" is tested here, because "BREAK" from GearPair already led into
            ' the other branch. Any other string is taken as GearPair data and sets property code
            ' GEARS.
            If s = "NOVIEWSELECTED" Then

            Else
                If data.PartDataFile("GearPair", 0, s) Then
                    SW.SetProdProperty(GEARS)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        End If
    End Sub

    Public Sub mnuprodatRadAnsicht2() ' Dialogversion (XML)
        Dim s As String
        ' Same search order and branching as mnuprodatRadAnsicht1 but with index 1. Every
        ' LoaddataCAD call passes False as its fourth argument, where the other commands pass
        ' True.
        s = SW.LoaddataCAD("GearPair", 0, True, False, "")
        gear = New ClGear
        If s = "BREAK" Or s = "---" Then
            s = SW.LoaddataCAD("PlanetaryGearTrain", 0, True, False, "")
            If s = "BREAK" Or s = "---" Then
                s = SW.LoaddataCAD("GearTrain3", 0, True, False, "")
                If s = "BREAK" Or s = "---" Then
                    s = SW.LoaddataCAD("GearTrain4", 0, True, False, "")
                    If s = "BREAK" Or s = "NOVIEWSELECTED" Then

                    Else
                        If data.PartDataFile("GearTrain4", 1, s) Then
                            SW.SetProdProperty(GEARTRAIN)
                        Else
                            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                        End If
                    End If
                Else
                    If s = "NOVIEWSELECTED" Or s = "BREAK" Then

                    Else
                        If data.PartDataFile("GearTrain3", 1, s) Then
                            SW.SetProdProperty(GEARTRAIN)
                        Else
                            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                        End If
                    End If
                End If
            Else
                If s = "NOVIEWSELECTED" Or s = "BREAK" Then

                Else
                    If data.PartDataFile("PlanetaryGearTrain", 1, s) Then
                        SW.SetProdProperty(PLANETARYGEARTRAIN)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            End If
        Else
            If s = "NOVIEWSELECTED" Then

            Else
                If data.PartDataFile("GearPair", 1, s) Then
                    SW.SetProdProperty(GEARS)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        End If
    End Sub

    Public Sub mnuprodatRadAnsicht3() ' Dialogversion (XML)
        Dim s As String
        ' The search starts at PlanetaryGearTrain, so a gear pair is never tried in this command.
        ' Every load here uses index 2.
        s = SW.LoaddataCAD("PlanetaryGearTrain", 0, True, True, "")
        gear = New ClGear
        If s = "BREAK" Or s = "---" Then
            s = SW.LoaddataCAD("GearTrain3", 0, True, True, "")
            If s = "BREAK" Or s = "---" Then
                s = SW.LoaddataCAD("GearTrain4", 0, True, True, "")
                If s = "BREAK" Or s = "NOVIEWSELECTED" Then

                Else
                    If data.PartDataFile("GearTrain4", 2, s) Then
                        SW.SetProdProperty(GEARTRAIN)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            Else
                If s = "NOVIEWSELECTED" Or s = "BREAK" Then

                Else
                    If data.PartDataFile("GearTrain3", 2, s) Then
                        SW.SetProdProperty(GEARTRAIN)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            End If
        Else
            ' "NOVIEWSELECTED" from PlanetaryGearTrain ends the command, and GearTrain3 and
            ' GearTrain4 are not tried.
            If s = "NOVIEWSELECTED" Then

            Else
                If data.PartDataFile("PlanetaryGearTrain", 2, s) Then
                    SW.SetProdProperty(PLANETARYGEARTRAIN)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        End If
    End Sub

    Public Sub mnuprodatRadAnsicht4() ' Dialogversion (XML)
        Dim s As String
        ' Here gear is reset before LoaddataCAD rather than after it. Either way it is replaced
        ' even when the result is "BREAK".
        gear = New ClGear
        s = SW.LoaddataCAD("GearTrain4", 0, True, True, "")
        If s = "BREAK" Or s = "NOVIEWSELECTED" Then

        Else
            ' Index 3 matches mnuprodatRad4, so the dialog and view commands feed the same
            ' PartDataFile index for GearTrain4.
            If data.PartDataFile("GearTrain4", 3, s) Then
                SW.SetProdProperty(GEARTRAIN)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If

        End If
    End Sub

    Public Sub mnuprodatGearRackPinionAnsicht() ' Dialogversion (XML)
        Dim s As String
        s = SW.LoaddataCAD("GearRack", 0, True, True, "")
        gear = New ClGear
        ' Uses the same index 0 and code GEARRACKPINION as mnuprodatGearRackPinion, but is reached
        ' through the view lookup and has no checksum.
        If s = "BREAK" Or s = "NOVIEWSELECTED" Then

        Else
            If data.PartDataFile("GearRack", 0, s) Then
                SW.SetProdProperty(GEARRACKPINION)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

End Class
End Namespace
