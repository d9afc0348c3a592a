' Menu handlers for the add-in class, in three patterns that share the class fields gear,
' bevelgear, hirth, profil, fileError and readErrorText. The view handlers create a fresh part
' object, call SW.LoaddataCAD with index 0 and then call PartDataFile with the string it returns.
' On success they call SW.SetProdProperty with a part constant. The model handlers clear
' fileError, check XML.Checksum, read the part data with "---" in place of a loaded string and
' call an SW drawing routine. The module handlers pass a loaded string to OpenModul unless it is
' "BREAK". In every handler the part object is created before PartDataFile runs.
Imports Microsoft.VisualBasic
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec.SWSKAddin
Partial Public Class SWSKAddin
    Implements SolidWorks.Interop.swpublished.SwAddin

    ''' <summary>
    ''' This loads with index 0 but reads the part data file with index 1. It passes GEARRACK to
    ''' SetProdProperty.
    ''' </summary>
    Public Sub mnuprodatGearRackAnsicht()
        Dim returnValue As String

        ' Here LoaddataCAD runs before gear is replaced, so a new ClGear is assigned even when the
        ' result is a cancel sentinel.
        returnValue = SW.LoaddataCAD("GearRack", 0, True, True, "")
        gear = New ClGear
        ' "BREAK" and "NOVIEWSELECTED" end the handler silently. Any other string, including an
        ' empty one, counts as loaded data. Or does not short-circuit, but both tests are plain
        ' string comparisons.
        If returnValue = "BREAK" Or returnValue = "NOVIEWSELECTED" Then
            'Nothing
        Else
            ' The LoaddataCAD result goes in as the third argument. The Boolean result alone
            ' decides between setting the property and showing the error.
            If PartDataFile("GearRack", 1, returnValue) = True Then
                SW.SetProdProperty(GEARRACK)
            Else
                ' Shows whatever readErrorText holds when PartDataFile returns False, under the
                ' shared msgboxHeadline caption.
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ansicht1 and Ansicht2 differ only in the index given to PartDataFile, 0 or 1. Both pass
    ''' BEVELGEARS to SetProdProperty.
    ''' </summary>
    Public Sub mnuprodatKegelradAnsicht1()
        Dim returnValue As String

        ' The previous bevelgear object is discarded before loading, so it is replaced even if the
        ' user then cancels.
        bevelgear = New ClBevelgear
        returnValue = SW.LoaddataCAD("BevelGearPair", 0, True, True, "")

        If returnValue = "BREAK" Or returnValue = "NOVIEWSELECTED" Then
            'Nothing
        Else
            If PartDataFile("BevelGearPair", 0, returnValue) = True Then
                SW.SetProdProperty(BEVELGEARS)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End If
    End Sub

    Public Sub mnuprodatKegelradAnsicht2()
        Dim returnValue As String

        bevelgear = New ClBevelgear
        returnValue = SW.LoaddataCAD("BevelGearPair", 0, True, True, "")

        If returnValue = "BREAK" Or returnValue = "NOVIEWSELECTED" Then
            'Nothing
        Else
            If PartDataFile("BevelGearPair", 1, returnValue) = True Then
                SW.SetProdProperty(BEVELGEARS)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ansicht1 and Ansicht2 differ only in the PartDataFile index. Both pass ZAHNWELLEN to
    ''' SetProdProperty.
    ''' </summary>
    Public Sub mnuprodatZahnwelleAnsicht1()
        Dim returnValue As String

        gear = New ClGear
        returnValue = SW.LoaddataCAD("Zahnwelle", 0, True, True, "")

        If returnValue = "BREAK" Or returnValue = "NOVIEWSELECTED" Then
            'Nothing
        Else
            If PartDataFile("Zahnwelle", 0, returnValue) = True Then
                SW.SetProdProperty(ZAHNWELLEN)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End If
    End Sub

    Public Sub mnuprodatZahnwelleAnsicht2()
        Dim returnValue As String

        gear = New ClGear
        returnValue = SW.LoaddataCAD("Zahnwelle", 0, True, True, "")

        If returnValue = "BREAK" Or returnValue = "NOVIEWSELECTED" Then
            'Nothing
        Else
            If PartDataFile("Zahnwelle", 1, returnValue) = True Then
                SW.SetProdProperty(ZAHNWELLEN)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ansicht1 and Ansicht2 differ only in the PartDataFile index. Both pass HIRTHCONNECTION
    ''' to SetProdProperty.
    ''' </summary>
    Public Sub mnuprodatHirthAnsicht1()
        Dim returnValue As String

        hirth = New ClHirth
        returnValue = SW.LoaddataCAD("Hirth", 0, True, True, "")

        If returnValue = "BREAK" Or returnValue = "NOVIEWSELECTED" Then
            'Nothing
        Else
            If PartDataFile("Hirth", 0, returnValue) = True Then
                SW.SetProdProperty(HIRTHCONNECTION)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End If
    End Sub

    Public Sub mnuprodatHirthAnsicht2()
        Dim returnValue As String

        hirth = New ClHirth
        returnValue = SW.LoaddataCAD("Hirth", 0, True, True, "")

        If returnValue = "BREAK" Or returnValue = "NOVIEWSELECTED" Then
            'Nothing
        Else
            If PartDataFile("Hirth", 1, returnValue) = True Then
                SW.SetProdProperty(HIRTHCONNECTION)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End If
    End Sub

    Public Sub mnuZahnwelle1()
        ' Clearing fileError first means only a value set during this call can hide the licence
        ' message below. Without the reset, a True left over from an earlier handler would
        ' suppress it.
        fileError = False
        ' If Checksum returns False, no object is created and no data file is read.
        If XML.Checksum("Zahnwelle") Then
            gear = New ClGear
            ' "---" takes the place of the string that the view handlers get from LoaddataCAD.
            If PartDataFile("Zahnwelle", 0, "---") Then
                SW.Swgear()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            ' The message joins two localised texts with CRLF. It appears only when the checksum
            ' failed and fileError is still False.
            If Not fileError Then MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), , msgboxHeadline)
        End If
    End Sub

    ''' <summary>
    ''' Identical to mnuZahnwelle1 except that index 1 is passed to PartDataFile.
    ''' </summary>
    Public Sub mnuZahnwelle2()
        fileError = False
        If XML.Checksum("Zahnwelle") Then
            gear = New ClGear
            If PartDataFile("Zahnwelle", 1, "---") Then
                SW.Swgear()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), , msgboxHeadline)
        End If
    End Sub

    ''' <summary>
    ''' mnuKerb1 and mnuKerb2 both read HSJoint with index 1. They differ only in the second
    ''' argument to Swprofil, 0 or 1.
    ''' </summary>
    Public Sub mnuKerb1()
        fileError = False
        If XML.Checksum("HSJoint") Then
            profil = New ClProfil
            If PartDataFile("HSJoint", 1, "---") Then
                SW.Swprofil(1, 0)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If Not fileError Then MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), , msgboxHeadline)
        End If
    End Sub

    Public Sub mnuKerb2()
        fileError = False
        If XML.Checksum("HSJoint") Then
            profil = New ClProfil
            If PartDataFile("HSJoint", 1, "---") Then
                SW.Swprofil(1, 1)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If Not fileError Then MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), , msgboxHeadline)
        End If
    End Sub

    ''' <summary>
    ''' mnuProfil1 and mnuProfil2 both read HSJoint with index 2 and call Swprofil2 with first
    ''' argument 2. The second argument is 0 or 1.
    ''' </summary>
    Public Sub mnuProfil1()
        fileError = False
        If XML.Checksum("HSJoint") Then
            profil = New ClProfil
            If PartDataFile("HSJoint", 2, "---") Then
                SW.Swprofil2(2, 0)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If Not fileError Then MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), , msgboxHeadline)
        End If
    End Sub

    Public Sub mnuProfil2()
        fileError = False
        If XML.Checksum("HSJoint") Then
            profil = New ClProfil
            If PartDataFile("HSJoint", 2, "---") Then
                SW.Swprofil2(2, 1)
            Else
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        Else
            If Not fileError Then MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), , msgboxHeadline)
        End If
    End Sub

    Public Sub MnuRollerBearings()
        ' Opens the module directly, with no data name, an empty data string and index 0, and
        ' without calling LoaddataCAD.
        OpenModul("rollerbearing", False, "", "", 0)
    End Sub

    Public Sub MnuSerratedShaft()
        ' The False, False flags differ from the view handlers. "BREAK" is the only sentinel
        ' checked. The same index, 1, is passed to both LoaddataCAD and OpenModul.
        Dim returnString As String = SW.LoaddataCAD("HSJoint", 1, False, False, "")
        If returnString <> "BREAK" Then
            OpenModul("seratedshaft", False, "HSJoint", returnString, 1)
        End If
    End Sub

    Public Sub MnuShaft()
        Dim returnString As String = SW.LoaddataCAD("Shaft", 0, False, False, "")
        ' Only the exact, case-sensitive string "import" triggers ImportShaft. Its result replaces
        ' returnString and is then checked for "BREAK" like any loaded string.
        If String.Compare(returnString, "import") = 0 Then
            returnString = SW.ImportShaft()
        End If

        If returnString <> "BREAK" Then
            OpenModul("shaft", False, "Shaft", returnString, 0)
        End If
    End Sub

    Public Sub MnuShaftDimension()
        ' earegistered is set before OpenModul runs. This is the only handler here that passes
        ' True as the second OpenModul argument.
        earegistered = True
        OpenModul("shaftdim", True, "", "", 0)
    End Sub

    Public Sub MnuSplinedShaft()
        Dim returnString As String = SW.LoaddataCAD("HSJoint", 2, False, False, "")
        If returnString <> "BREAK" Then
            OpenModul("splinedshaft", False, "HSJoint", returnString, 2)
        End If
    End Sub

    Public Sub MnuSpurGearPair()
        ' The gear-pair and gear-train handlers share this shape. The data name given to
        ' LoaddataCAD is passed again to OpenModul, together with a module key and index 0.
        Dim returnString As String = SW.LoaddataCAD("GearPair", 0, False, False, "")
        If returnString <> "BREAK" Then
            OpenModul("spurgearpair", False, "GearPair", returnString, 0)
        End If
    End Sub

    Public Sub MnuPlanetaryGearTrain()
        Dim returnString As String = SW.LoaddataCAD("PlanetaryGearTrain", 0, False, False, "")
        If returnString <> "BREAK" Then
            OpenModul("planatarygeartrain", False, "PlanetaryGearTrain", returnString, 0)
        End If
    End Sub

    Public Sub MnuGearTrain3()
        Dim returnString As String = SW.LoaddataCAD("GearTrain3", 0, False, False, "")
        If returnString <> "BREAK" Then
            OpenModul("geartrain3", False, "GearTrain3", returnString, 0)
        End If
    End Sub

    Public Sub MnuGearTrain4()
        Dim returnString As String = SW.LoaddataCAD("GearTrain4", 0, False, False, "")
        If returnString <> "BREAK" Then
            OpenModul("geartrain4", False, "GearTrain4", returnString, 0)
        End If
    End Sub

    Public Sub MnuUserdata()
        ' The form opens only while bUserdata is False. Show displays it modelessly, top-most and
        ' centred on its parent, so the handler returns at once.
        If bUserdata = False Then
            Dim userdatasetting As New Userdata With {.TopMost = True, .StartPosition = FormStartPosition.CenterParent}
            userdatasetting.Show()
        End If
    End Sub

    ''' <summary>
    ''' No return type is declared, so the 0 is returned as Object.
    ''' </summary>
    Public Function MnuDisabled()
        Return 0
    End Function

    ''' <summary>
    ''' Empty body, so selecting this entry does nothing.
    ''' </summary>
    Public Sub mnuSep()
        'Seperator
    End Sub

End Class

End Namespace
