' Loads a Java VM library, shuts the add-in down when it is disconnected from SolidWorks, and
' holds the handlers behind the add-in menu items. InitJava tries up to four sources in a fixed
' order: the registry, JAVA_HOME, a cached JVM list found through deployment properties in the
' user profile, and the "java" element of objINIXML. It stops at the first successful LoadLibrary
' and records the result in the shared isJavaRuntimeLoaded flag. Module handlers either call
' OpenModul directly or first call LoaddataCAD and forward its result unless it is "BREAK". Part
' handlers check XML.Checksum, put a fresh ClShaft or ClGear into a shared field, read data
' through PartDataFile, and then call a geometry routine.
Imports System.Xml
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished

Namespace SyroTec.SWSKAddin
Partial Public Class SWSKAddin
    Implements SwAddin

    ''' <summary>
    ''' Win32 loader entry, ANSI variant; callers treat any result greater than zero as a loaded
    ''' module and zero as failure.
    ''' </summary>
    Private Declare Ansi Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Long

    ''' <summary>
    ''' Each source runs in its own Try block, so an exception in one source shows a message but the
    ''' later sources are still tried.
    ''' </summary>
    Private Sub InitJava()

        ' Keeps the last candidate path; the closing error message uses it to report where loading
        ' was attempted, or uses Nothing to report that no runtime was found.
        Dim ini_JavaHome As String = Nothing

        ' Reset here so that each call re-evaluates every source instead of trusting an earlier
        ' result.
        isJavaRuntimeLoaded = False


        '----------------------------------------------
        'Eintrag in Registry
        'Endung "bin\server\jvm.dll
        Try
            ' GetValue returns Nothing when the key or value is absent, so a machine without this
            ' registry entry simply skips to the next source.
            Dim currentVersion As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\JavaSoft\Java Runtime Environment", "CurrentVersion", Nothing)
            If currentVersion IsNot Nothing Then
                ' RuntimeLib already names the DLL itself, so unlike the other sources nothing is
                ' appended to it.
                ini_JavaHome = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\JavaSoft\Java Runtime Environment\" & currentVersion, "RuntimeLib", Nothing)
            End If

            If ini_JavaHome IsNot Nothing Then
                If LoadLibrary(ini_JavaHome) > 0 Then
                    isJavaRuntimeLoaded = True
                End If
            End If
        Catch ex As Exception
            MsgBox("Exception in InitJava Registry: " & ex.Message, MsgBoxStyle.OkOnly, msgboxHeadline)
        End Try


        '----------------------------------------------
        'Eintrag JAVA_HOME
        Try
            ' Every later source is guarded by the flag, so the first source that loads
            ' successfully wins.
            If Not isJavaRuntimeLoaded Then
                ini_JavaHome = Environment.GetEnvironmentVariable("JAVA_HOME")
                If ini_JavaHome IsNot Nothing Then
                    ' Worked example: "C:\jdk" and "C:\jdk\" both become
                    ' "C:\jdk\bin\server\jvm.dll"; the check avoids a doubled backslash.
                    If ini_JavaHome.EndsWith("\") Then
                        ini_JavaHome = ini_JavaHome & "bin\server\jvm.dll"
                    Else
                        ini_JavaHome = ini_JavaHome & "\bin\server\jvm.dll"
                    End If

                    If LoadLibrary(ini_JavaHome) > 0 Then
                        isJavaRuntimeLoaded = True
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Exception in InitJava JAVA_HOME: " & ex.Message, MsgBoxStyle.OkOnly, msgboxHeadline)
        End Try

        '----------------------------------------------
        'Eintrag in cache.json
        Try

            'bei JAVA_HOME  \bin\server\jvm.dll
            If Not isJavaRuntimeLoaded Then

                ' The default deployment properties file lives under the user profile; the
                ' system-wide deployment.config is read only when that file is absent.
                Dim userprofilep As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
                Dim deploymentPropDir_s As String = userprofilep & "\.config\icedtea-web\deployment.properties"
                Dim cacheJson_s As String

                Dim deploymentConfig_s As String = Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\Sun\Java\Deployment\deployment.config"

                If Not System.IO.File.Exists(deploymentPropDir_s) Then
                    If System.IO.File.Exists(deploymentConfig_s) Then
                        Try
                            Dim props As New Properties
                            Dim sreader As System.IO.StreamReader = New System.IO.StreamReader(deploymentConfig_s)
                            props.Load(sreader)
                            ' A missing property becomes "", which makes the later File.Exists
                            ' test false instead of throwing.
                            deploymentPropDir_s = If(props.GetProperty("deployment.system.config"), "")
                            sreader.Close()
                        Catch ex4 As Exception
                            deploymentPropDir_s = ""
                        End Try

                        ' Removes Java properties escaping, e.g.
                        ' "file\:/C\:/cfg/deployment.properties" loses "file\:/" to give
                        ' "C\:/cfg/...", then "\:" becomes ":" to give
                        ' "C:/cfg/deployment.properties".
                        If deploymentPropDir_s.StartsWith("file\:/") Then
                            deploymentPropDir_s = deploymentPropDir_s.Replace("file\:/", "").Replace("\:", ":")
                        ElseIf deploymentPropDir_s.StartsWith("http") Then

                        End If
                    End If
                End If

                Dim cacheDir_s As String = ""
                If System.IO.File.Exists(deploymentPropDir_s) Then
                    Try
                        Dim props As New Properties
                        Dim sreader As System.IO.StreamReader = New System.IO.StreamReader(deploymentPropDir_s)
                        props.Load(sreader)
                        ' The cache directory value is unescaped the same way as above; any read
                        ' failure leaves it empty, so the default cache location is used.
                        cacheDir_s = If(props.GetProperty("ows.jvm.manager.cache.dir"), "").Replace("file\:/", "").Replace("\:", ":")
                        sreader.Close()
                    Catch ex3 As Exception
                        cacheDir_s = ""
                    End Try
                End If

                ' Falls back to the fixed path under the user profile when the configured
                ' directory is missing or does not contain Cache.json.
                If System.IO.Directory.Exists(cacheDir_s) Then
                    cacheJson_s = cacheDir_s & "\Cache.json"
                    If Not System.IO.File.Exists(cacheJson_s) Then
                        cacheJson_s = System.Environment.GetFolderPath(System.Environment.SpecialFolder.UserProfile) & "\.cache\icedtea-web\jvm-cache\Cache.json"
                    End If
                Else
                    cacheJson_s = System.Environment.GetFolderPath(System.Environment.SpecialFolder.UserProfile) & "\.cache\icedtea-web\jvm-cache\Cache.json"
                End If

                If System.IO.File.Exists(cacheJson_s) Then
                    ' The JSON is scanned as text, without a parser: splitting on "{" gives
                    ' roughly one fragment per object, and the active one is then searched for its
                    ' javaHome member.
                    Dim cacheJsonText As String = My.Computer.FileSystem.ReadAllText(cacheJson_s)
                    Try
                        ' Cleared so that a JAVA_HOME path left from the previous step is not
                        ' mistaken for a value read from the cache.
                        ini_JavaHome = Nothing

                        Dim spl() As String = cacheJsonText.Split("{")
                        For i As Integer = 0 To spl.Length - 1
                            Dim part As String = spl(i)
                            ' Only spaces are stripped before matching, and a comma must follow
                            ' true, so `"active" : true,` matches.
                            If spl(i).Replace(" ", "").Contains("""active"":true,") Then
                                Dim sp2 As String() = part.Split(",")
                                For j As Integer = 0 To sp2.Length - 1
                                    ' Inside the active fragment, the last member containing
                                    ' javaHome wins, because this loop does not stop early.
                                    If sp2(j).Replace(" ", "").Contains("javaHome") Then
                                        ini_JavaHome = sp2(j).Substring(sp2(j).IndexOf(":") + 1).Replace("""", "").Trim
                                    End If
                                Next
                                ' Stops at the first active fragment that produced a path; an
                                ' active fragment without javaHome lets the search continue.
                                If ini_JavaHome IsNot Nothing Then
                                    Exit For
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        MsgBox("Exception in InitJava read cacheJson. RuntimePfad: " & ini_JavaHome & ". Exception: " & ex.Message, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End Try
                End If

                ' The File.Exists test stops a candidate left from an earlier source from being
                ' retried here when no cache file was read.
                If ini_JavaHome IsNot Nothing And System.IO.File.Exists(cacheJson_s) Then
                    ini_JavaHome = ini_JavaHome.Replace("file:///", "").Replace("/", "\")

                    If ini_JavaHome.EndsWith("\") Then
                        ini_JavaHome = ini_JavaHome & "bin\server\jvm.dll"
                    Else
                        ini_JavaHome = ini_JavaHome & "\bin\server\jvm.dll"
                    End If

                    If LoadLibrary(ini_JavaHome) > 0 Then
                        isJavaRuntimeLoaded = True
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Exception in InitJava JSON: " & ex.Message, MsgBoxStyle.OkOnly, msgboxHeadline)
        End Try


        '----------------------------------------------
        'Eintrag in eAssistant.xml
        Try
            If Not isJavaRuntimeLoaded Then
                ' objINIXML has to be loaded before InitJava runs; otherwise the resulting
                ' exception is caught and shown below.
                Dim nodes As XmlNodeList = objINIXML.GetElementsByTagName("java")
                ' The XmlNodeList indexer returns Nothing for an index that is out of range, so an
                ' empty list just skips this source.
                If nodes(0) IsNot Nothing Then
                    Dim node As XmlNode = nodes(0).Attributes.GetNamedItem("home_path")
                    If node IsNot Nothing Then
                        ini_JavaHome = node.Value

                        If ini_JavaHome IsNot Nothing Then
                            If ini_JavaHome.Trim.Length > 0 Then
                                If ini_JavaHome.EndsWith("\") Then
                                    ini_JavaHome = ini_JavaHome & "bin\server\jvm.dll"
                                Else
                                    ini_JavaHome = ini_JavaHome & "\bin\server\jvm.dll"
                                End If

                                If LoadLibrary(ini_JavaHome) > 0 Then
                                    isJavaRuntimeLoaded = True
                                End If
                            Else
                                ' A blank attribute is turned back into Nothing so that the final
                                ' message reports a missing runtime rather than an empty path.
                                ini_JavaHome = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Exception in InitJava eAssistant.xml: " & ex.Message, MsgBoxStyle.OkOnly, msgboxHeadline)
        End Try

        '----------------------------------------------
        If Not isJavaRuntimeLoaded And Not isJavaCheckDisabled Then
            ' Both messages are suppressed while isJavaCheckDisabled is set; otherwise the text
            ' shown depends on whether any source left a candidate path behind.
            If ini_JavaHome Is Nothing Then
                MsgBox(lang.getText("err_keineJavaRuntime"), MsgBoxStyle.OkOnly, msgboxHeadline)
            Else
                MsgBox((lang.getText("err_JavaRuntimeLoadError") & " " & ini_JavaHome), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' RemoveMenu finds the menu by its text, so the title must be chosen the same way for the
    ''' MISATRO and SK variants.
    ''' </summary>
    Public Function DisconnectFromSW() As Boolean Implements SwAddin.DisconnectFromSW
        Dim titel As String
        If misatroVersion Then
            titel = lang.getText("title_MISATRO")
        Else
            titel = lang.getText("title_SK")
        End If

        ' The menu is removed for each of the four document types (none, part, assembly, drawing).
        iSwApp.RemoveMenu(swDocumentTypes_e.swDocNONE, titel, "")
        iSwApp.RemoveMenu(swDocumentTypes_e.swDocPART, titel, "")
        iSwApp.RemoveMenu(swDocumentTypes_e.swDocASSEMBLY, titel, "")
        iSwApp.RemoveMenu(swDocumentTypes_e.swDocDRAWING, titel, "")

        ' Logout and destroy run only in the non-MISATRO variant, and only when eaCreateRet is 0.
        If Not misatroVersion And eaCreateRet = 0 Then

            ' Logout runs before destroy, in this order.
            TBK_ea_logout()
            TBK_destroy()

        End If

        ' References are dropped and the COM wrapper is released before GC.Collect, so the
        ' collection can finalize wrappers that are no longer referenced.
        iSwApp = Nothing

        If SW.SWApp IsNot Nothing Then

            ReleaseComObject(SW.SWApp)
            SW.SWApp = Nothing

        End If

        System.GC.Collect()

        Return True
    End Function

    ''' <summary>
    ''' The language is stored, passed to XML, and then the texts are reloaded through InitLang;
    ''' LangGermanUpdate and LangEnglishUpdate read activeLang to decide their return value.
    ''' </summary>
    Sub SetLanguageD()
        activeLang = "german"
        Call XML.SetLanguage(activeLang)
        InitLang(langtype)
    End Sub
    Sub SetLanguageE()
        activeLang = "english"
        Call XML.SetLanguage(activeLang)
        InitLang(langtype)
    End Sub
    ''' <summary>
    ''' Returns 3 when German is active and 1 otherwise; the two values differ only in the 2 bit,
    ''' which the comment below links to the checked state.
    ''' </summary>
    Function LangGermanUpdate() As Integer
        ' Diese Funktion dient zur Anzeige des aktuell aktiven Settings
        ' MIcheck - 2^0 oder unchecked - 2 
        If activeLang = "german" Then
            LangGermanUpdate = 1 + 2
        Else
            LangGermanUpdate = 1
        End If
    End Function
    ''' <summary>
    ''' Mirrors LangGermanUpdate: 3 when English is active, else 1.
    ''' </summary>
    Function LangEnglishUpdate() As Integer
        ' Diese Funktion dient zur Anzeige des aktuell aktiven Settings
        ' MIcheck - 2^0 oder unchecked - 2 
        If activeLang = "english" Then
            LangEnglishUpdate = 1 + 2
        Else
            LangEnglishUpdate = 1
        End If
    End Function

    Sub Ende()

        ' With Resume Next, one form that fails to close does not stop the others from being
        ' closed.
        On Error Resume Next

        Dim frm As Form

        ' ToList takes a snapshot first, because each Close removes the form from OpenForms and
        ' would otherwise change the collection while it is being enumerated.
        For Each frm In Application.OpenForms.Cast(Of Form).ToList()
            frm.Close()
        Next

    End Sub
    Sub Mnu_eAOnlineHelp()
        ' earegistered is True only for the duration of OpenHelp and is reset right after it.
        earegistered = True
        OpenHelp()
        earegistered = False
    End Sub
    Sub MnuAbout()
        ' No new window is created while bAbout is True; the form is shown modeless and kept on
        ' top.
        If Not bAbout Then
            Dim about As New about
            about.StartPosition = FormStartPosition.CenterParent
            about.TopMost = True
            about.Show()
        End If
    End Sub
    Sub MnuOptions()
        ' Same guard pattern as MnuAbout, using bOptions.
        If Not bOptions Then
            Dim options As New FrmOptions
            options.StartPosition = FormStartPosition.CenterParent
            options.TopMost = True
            options.Show()
        End If
    End Sub

    ''' <summary>
    ''' Plain modules call OpenModul with False and empty data arguments; fitcalc, hardness and
    ''' boltdim instead set earegistered and pass True.
    ''' </summary>
    Sub MnuCompressionSpring()
        Call OpenModul("compressionspring", False, "", "", 0)
    End Sub
    Sub MnuExtensionSpring()
        Call OpenModul("extensionspring", False, "", "", 0)
    End Sub
    Sub MnuFeatherKey()
        Call OpenModul("featherkey", False, "", "", 0)
    End Sub
    Sub MnuFitCalculcation()
        earegistered = True
        Call OpenModul("fitcalc", True, "", "", 0)
    End Sub
    Sub MnuHardnessConversion()
        earegistered = True
        Call OpenModul("hardness", True, "", "", 0)
    End Sub
    Sub MnuInterferenceFit()
        Call OpenModul("interferencfit", False, "", "", 0)
    End Sub
    Sub MnuInvoluteSplines()
        Dim retval As String
        ' LoaddataCAD returns "BREAK" to cancel; any other result is passed to OpenModul as the
        ' data argument, together with the same type name.
        retval = LoaddataCAD("Zahnwelle", 0, False, False, "")
        If retval <> "BREAK" Then
            Call OpenModul("involutespline", False, "Zahnwelle", retval, 0)
        End If
    End Sub
    Sub Mnu_BevelGearStraight()
        Dim retval As String
        ' The three bevel-gear handlers share the "BevelGearPair" type and differ only in the last
        ' LoaddataCAD argument and the module name.
        retval = LoaddataCAD("BevelGearPair", 0, False, False, "StraightBevelGearPair")
        If retval <> "BREAK" Then
            Call OpenModul("bevelgearstraight", False, "BevelGearPair", retval, 0)
        End If
    End Sub
    Sub Mnu_BevelGearSpiral()
        Dim retval As String
        retval = LoaddataCAD("BevelGearPair", 0, False, False, "SpiralBevelGearPair")
        If retval <> "BREAK" Then
            Call OpenModul("bevelgearspiral", False, "BevelGearPair", retval, 0)
        End If
    End Sub
    Sub Mnu_BevelGearHypoid()
        Dim retval As String
        retval = LoaddataCAD("BevelGearPair", 0, False, False, "HypoidBevelGearPair")
        If retval <> "BREAK" Then
            Call OpenModul("bevelgearhypoid", False, "BevelGearPair", retval, 0)
        End If
    End Sub
    Sub MnuExternalGear()
        Dim retval As String
        retval = LoaddataCAD("ExternalGear", 0, False, False, "")
        If retval <> "BREAK" Then
            Call OpenModul("externalgear", False, "ExternalGear", retval, 0)
        End If

    End Sub
    Sub MnuInternalGear()
        Dim retval As String
        retval = LoaddataCAD("InternalGear", 0, False, False, "")
        If retval <> "BREAK" Then
            Call OpenModul("internalgear", False, "InternalGear", retval, 0)
        End If
    End Sub
    Sub MnuGearRack()
        Dim retval As String
        retval = LoaddataCAD("GearRack", 0, False, False, "")
        If retval <> "BREAK" Then
            Call OpenModul("gearrack", False, "GearRack", retval, 0)
        End If
    End Sub
    Sub MnuWormGear()
        Dim retval As String
        retval = LoaddataCAD("WormGearApplet", 0, False, False, "")
        If retval <> "BREAK" Then
            Call OpenModul("wormgear", False, "WormGearApplet", retval, 0)
        End If
    End Sub
    Sub MnuBoltDim()
        earegistered = True
        Call OpenModul("boltdim", True, "", "", 0)
    End Sub
    Sub Mnubolt()
        Call OpenModul("bolt", False, "", "", 0)
    End Sub
    Sub MnuPinbolt()
        Call OpenModul("pinbolt", False, "", "", 0)
    End Sub
    Sub MnuClampConnection()
        Call OpenModul("clampconnection", False, "", "", 0)
    End Sub
    Sub MnuHirthConnection()
        Dim retval As String
        retval = LoaddataCAD("Hirth", 0, False, False, "")
        If retval <> "BREAK" Then
            Call OpenModul("hirth", False, "Hirth", retval, 0)
        End If
    End Sub
    Sub MnuTimingbelt()
        Call OpenModul("timingbelt", False, "", "", 0)
    End Sub

    Sub MnuPartShaft()
        Dim calcArt As String
        ' fileError is cleared first, so a True value after a failed Checksum comes from this run;
        ' in that case the licence message is skipped.
        fileError = False
        calcArt = "Shaft"
        If XML.Checksum(calcArt) Then
            ' A new ClShaft replaces the shared shaft object before PartDataFile fills it and
            ' Swshaft uses it.
            shaft = New ClShaft
            If PartDataFile("Shaft", 0, "---") Then
                Swshaft()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    Sub MnuPartExternalGear()
        Dim calcArt As String
        fileError = False
        calcArt = "ExternalGear"
        If XML.Checksum(calcArt) Then
            gear = New ClGear


            If PartDataFile("ExternalGear", 0, "---") Then
                Swgear()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    Sub MnuPartInternalGear()
        Dim calcArt As String
        fileError = False
        calcArt = "InternalGear"
        If XML.Checksum(calcArt) Then
            gear = New ClGear
            ' Passes 1 where the external-gear handler passes 0; the rest of the flow is the same.
            If PartDataFile("InternalGear", 1, "---") Then
                Swgear()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    Sub MnuPartGearRack1()
        Dim Calcart As String
        fileError = False
        Calcart = "GearRack"
        If XML.Checksum(Calcart) Then
            gear = New ClGear
            If PartDataFile("GearRack", 0, "---") Then
                Swgear()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    Sub MnuPartGearRack2()
        Dim calcArt As String
        fileError = False
        calcArt = "GearRack"
        If XML.Checksum(calcArt) Then
            gear = New ClGear
            ' Reads GearRack with 1 and builds the part with SwGearRack, while MnuPartGearRack1
            ' uses 0 and Swgear.
            If PartDataFile("GearRack", 1, "---") Then
                SwGearRack()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub
    Sub MnuPartSpurgear1()
        Dim calcArt As String
        ' The branch is chosen by the stored calculation type; a type not listed below only shows
        ' readErrorText.
        calcArt = XML.GetCalcType()
        fileError = False
        If calcArt.Equals("GearPair") Then

            Dim checkArt As String
            ' GearPair is checked against the licence name "Gear", while the other branches check
            ' the same name they read.
            checkArt = "Gear"
            If XML.Checksum(checkArt) Then
                gear = New ClGear
                If PartDataFile("GearPair", 0, "---") Then
                    Swgear()
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If

        ElseIf calcArt.Equals("PlanetaryGearTrain") Then
            Dim checkArt As String
            checkArt = "PlanetaryGearTrain"
            If XML.Checksum(checkArt) Then
                ' Each branch creates a new ClGear before reading, so no data carries over from an
                ' earlier part.
                gear = New ClGear
                If PartDataFile("PlanetaryGearTrain", 0, "---") Then
                    Swgear()
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If

        ElseIf calcArt.Equals("GearTrain3") Then
            Dim checkArt As String
            checkArt = "GearTrain3"
            If XML.Checksum(checkArt) Then
                gear = New ClGear
                If PartDataFile("GearTrain3", 0, "---") Then
                    Swgear()
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        ElseIf calcArt.Equals("GearTrain4") Then
            Dim checkArt As String
            checkArt = "GearTrain4"
            If XML.Checksum(checkArt) Then
                gear = New ClGear
                If PartDataFile("GearTrain4", 0, "---") Then
                    Swgear()
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        Else
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
        End If

    End Sub


End Class
End Namespace
