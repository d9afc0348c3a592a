Imports System.Xml
Imports System.IO

Namespace SyroTec
''' <summary>
''' All functions here share the settings document objINIXML, which IniXML loads, and the globals
''' taken from it. Each Set function changes the globals and objINIXML and then saves the whole
''' document to the same per-user file, so any change still pending in memory is written along with
''' it. Checksum and GetCalcType instead read the separate calculation file named by calcfile.
''' </summary>
Module XML
    ''' <summary>
    ''' Returns basePath joined with the value of the attribute named modulname on the first
    ''' calculation element. IniXML must have loaded objINIXML and set basePath first. Under On
    ''' Error Resume Next, a missing element or attribute makes the whole assignment fail and be
    ''' skipped, so the function returns Nothing instead of raising.
    ''' </summary>
    Public Function GetCallPathFree(ByRef modulname As String) As String
        On Error Resume Next

        Dim nodeCollection As XmlNodeList

        nodeCollection = objINIXML.GetElementsByTagName("calculation")

        ' The lookup is evaluated before the concatenation, so a failed lookup leaves the result
        ' Nothing rather than basePath alone.
        GetCallPathFree = basePath & nodeCollection(0).Attributes.GetNamedItem(modulname).Value
    End Function

    ''' <summary>
    ''' Builds the module start URL under basePath. When no user name or password is stored, it
    ''' offers registration instead and returns Nothing, because callPath is never assigned on that
    ''' path. A non-empty DatFileName is added as the localFile query parameter.
    ''' </summary>
    Public Function GetCallPathModul(ByRef modulname As String, Optional ByRef DatFileName As String = "") As String
        Dim callPath As String
        ' Or does not short-circuit, but both operands are plain string comparisons with no side
        ' effects. A Nothing user or password also counts as equal to "" in VB string comparison,
        ' so an unset global takes the registration path.
        If user = "" Or password = "" Then
            'eAssistant Web-Plattform registrieren
            If MsgBox(lang.getText("msg_data_eassistant1") & vbNewLine & lang.getText("msg_data_eassistant2") & vbNewLine & lang.getText("msg_data_eassistant3"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, lang.getText("msg_test_eassistant")) = MsgBoxResult.Yes Then
                ' earegistered is raised only for the duration of the OpenURL call and reset
                ' afterwards, so code consulted during that call sees it set.
                earegistered = True
                Call OpenURL(register, False)
                earegistered = False
            End If
        Else
            Dim modulname2 As String
            ' In this branch earegistered is set and stays set after the function returns.
            earegistered = True

            ' From here on any failing statement is skipped. If the module name cannot be mapped,
            ' modulname2 stays Nothing and Uri.EscapeDataString then throws. The callPath
            ' assignment is skipped and the function returns Nothing.
            On Error Resume Next
            ' Maps the caller's module name to the internal one through the calculation element of
            ' the settings document.
            modulname2 = GetInternalModulName(modulname)
            If DatFileName = "" Then
                ' Each value is percent-encoded so that characters such as & or = in the
                ' credentials cannot split the query. For example, a password a&b is sent as
                ' a%26b.
                callPath = basePath & "AppletProjectManager.html?AGBAkzeptiert=true&userName=" & Uri.EscapeDataString(user) & "&password=" & Uri.EscapeDataString(password) & "&modulName=" & Uri.EscapeDataString(modulname2)
            Else
                ' Same query as the branch above with localFile appended and encoded the same way.
                ' A path such as C:\x y.dat becomes C%3A%5Cx%20y.dat.
                callPath = basePath & "AppletProjectManager.html?AGBAkzeptiert=true&userName=" & Uri.EscapeDataString(user) & "&password=" & Uri.EscapeDataString(password) & "&modulName=" & Uri.EscapeDataString(modulname2) & "&localFile=" & Uri.EscapeDataString(DatFileName)
            End If
        End If

        GetCallPathModul = callPath
    End Function

    ''' <summary>
    ''' Looks up the attribute named modulname on the first calculation element and returns its
    ''' value. There is no error handling: a missing element or attribute raises
    ''' NullReferenceException to the caller. GetCallPathModul absorbs that through its own On Error
    ''' Resume Next.
    ''' </summary>
    Public Function GetInternalModulName(ByRef modulname As String) As String


        Dim nodeCollection As XmlNodeList

        ' GetElementsByTagName never returns Nothing; an absent element shows up as
        ' nodeCollection(0) being Nothing, which fails on the next line.
        nodeCollection = objINIXML.GetElementsByTagName("calculation")

        GetInternalModulName = nodeCollection(0).Attributes.GetNamedItem(modulname).Value
    End Function


    ''' <summary>
    ''' Loads the per-user settings document into objINIXML and copies its values into module-wide
    ''' globals. Every other function here that touches objINIXML depends on this having run.
    ''' Returns True on a loaded file and False when the file is still absent after the copy step.
    ''' If anything throws, it shows the error text and returns the default False.
    ''' </summary>
    Public Function IniXML() As Boolean

        Dim nodeCollection As XmlNodeList
        Dim DatStrNode As XmlNode
        Dim datdir As String
        Dim datfile As String

        Try
            ' The settings folder lives under the roaming application data folder of the current
            ' Windows user, so each user keeps a separate copy.
            datdir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\eAssistant\"
            datfile = datdir & "eAssistantXML.xml"

            ' CreateDirectory would also succeed on an existing folder; the check only avoids the
            ' call.
            If Not System.IO.Directory.Exists(datdir) Then
                System.IO.Directory.CreateDirectory(datdir)
            End If

            ' On first run the default settings file shipped beside the executable is copied in.
            ' An existing user copy is never overwritten, so earlier saved changes survive. If the
            ' default file is missing too, File.Copy throws and the Catch below reports it.
            If Not File.Exists(datfile) Then
                File.Copy(My.Application.Info.DirectoryPath & "\eAssistantXML.xml", datfile)
            End If

            ' Dir returns an empty string for a path that does not exist, which selects the False
            ' branch.
            If Dir(datfile) <> "" Then
                ' A new document replaces any earlier objINIXML, so calling IniXML again discards
                ' unsaved in-memory changes.
                objINIXML = New XmlDocument
                objINIXML.Load(datfile)

                ' The first mainParameters element is required. domain, register, eassistanthelp
                ' and nodecimalplaces are read without a null check, so a missing element or
                ' attribute throws into the Catch and leaves all later globals unchanged.
                nodeCollection = objINIXML.GetElementsByTagName("mainParameters")
                domain = nodeCollection(0).Attributes.GetNamedItem("domain").Value
                register = nodeCollection(0).Attributes.GetNamedItem("register").Value
                eassistanthelp = nodeCollection(0).Attributes.GetNamedItem("eassistanthelp").Value
                nodecimalplaces = nodeCollection(0).Attributes.GetNamedItem("nodecimalplaces").Value

                DatStrNode = nodeCollection(0).Attributes.GetNamedItem("accuracy")
                ' The default is set first, so a missing, unparseable or non-positive accuracy
                ' leaves 0.01. The sign test uses the value after Allgemeines.Testdezimal, while
                ' accuracy itself takes Val of the raw text.
                accuracy = 0.01
                If DatStrNode IsNot Nothing Then
                    Try
                        If Val(Allgemeines.Testdezimal(DatStrNode.Value)) > 0 Then
                            accuracy = Val(DatStrNode.Value)
                        End If
                    Catch ex As Exception
                    End Try
                End If

                DatStrNode = nodeCollection(0).Attributes.GetNamedItem("toothCount")
                ' Defaults to 1; only a positive count replaces it. Val reads just the leading
                ' number, so "12abc" gives 12 and "abc" gives 0, which keeps the default.
                toothCount = 1
                If DatStrNode IsNot Nothing Then
                    Try
                        ' Val returns a Double, and the implicit conversion to Integer rounds, so
                        ' "2.6" becomes 3.
                        Dim count As Integer = Val(DatStrNode.Value)
                        If count > 0 Then
                            toothCount = count
                        End If
                    Catch ex As Exception
                    End Try
                End If
                ' GetAttrValueBool yields False for a missing or non-Boolean attribute, so absent
                ' flags read as off.
                useToothCount = GetAttrValueBool(nodeCollection(0), "useToothCount")

                DatStrNode = nodeCollection(0).Attributes.GetNamedItem("connectionType")
                ' Same pattern as toothCount, except that zero is accepted. Only a negative value
                ' keeps the default 0.
                connectionType = 0
                If DatStrNode IsNot Nothing Then
                    Try
                        Dim count As Integer = Val(DatStrNode.Value)
                        If count >= 0 Then
                            connectionType = count
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' showSurface and tbkVersion both default to False when their attributes are
                ' absent.
                showSurface = GetAttrValueBool(nodeCollection(0), "showSurface")
                tbkVersion = GetAttrValueBool(nodeCollection(0), "tbkVersion")

                DatStrNode = nodeCollection(0).Attributes.GetNamedItem("temp")
                ' An empty tempDir makes CalcFileName fall back to the TEMP or TMP environment
                ' folders.
                tempDir = ""
                If DatStrNode IsNot Nothing Then
                    Try
                        tempDir = DatStrNode.Value
                    Catch ex As Exception
                    End Try
                End If

                'Überprüfen, ob '/' an letzter Stelle des Domain-Strings steht (soll vorhanden sein!)
                If Right(domain, 1) <> "/" Then
                    ' Guarantees the separator needed by the plain concatenation into basePath
                    ' below. For example, "x/y" becomes "x/y/", while "x/y/" is left as is.
                    domain = domain & "/"
                End If

                ' The language element names the active language in its active attribute. It also
                ' holds one attribute per language, whose value is that language's path, so the
                ' value of active is used as an attribute name on the same element.
                nodeCollection = objINIXML.GetElementsByTagName("language")
                activeLang = nodeCollection(0).Attributes.GetNamedItem("active").Value
                ' If active names a language with no attribute of its own, GetNamedItem returns
                ' Nothing and the Value access throws into the Catch.
                languagePath = nodeCollection(0).Attributes.GetNamedItem(activeLang).Value
                ' langtype keeps the path as stored, without the slash that may be added next.
                langtype = languagePath
                'Überprüfen, ob '/' an letzter Stelle des languagePath-Strings steht (soll vorhanden sein!)
                If Right(languagePath, 1) <> "/" Then
                    languagePath = languagePath & "/"
                End If

                ' basePath is the root for every URL built by GetCallPathFree and
                ' GetCallPathModul, and SetLanguage recomputes it the same way. For example,
                ' domain "a/" and path "de" give "a/de/".
                basePath = domain & languagePath


                'Prüfen ob Nutzername und Password vorhanden sind
                nodeCollection = objINIXML.GetElementsByTagName("user")
                ' nodeCollection(0) is Nothing when the document has no user element. user and
                ' password then keep whatever values they held before this call.
                If Not nodeCollection(0) Is Nothing Then
                    ' Once the element exists, both attributes are required; a missing one throws
                    ' into the outer Catch.
                    user = nodeCollection(0).Attributes.GetNamedItem("username").Value
                    password = nodeCollection(0).Attributes.GetNamedItem("password").Value
                    ' The password is kept encrypted for the Windows user (DPAPI, Base64); an empty
                    ' or a plain one written before stays as it is.
                    Try
                        ' This reverses the steps used by SetUserData: Base64 decoding,
                        ' unprotecting for the current user with no extra entropy, then UTF-8
                        ' decoding.
                        password = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(password), Nothing, DataProtectionScope.CurrentUser))
                    Catch ex As Exception
                    End Try
                End If

                ' Only one branch is read. tbkVersion selects the path attribute of the tbk
                ' element; otherwise the window geometry of the eassistant element is read.
                If tbkVersion = True Then 'TBK
                    nodeCollection = objINIXML.GetElementsByTagName("tbk")
                    If Not nodeCollection(0) Is Nothing Then
                        ' Without a tbk element, tbkPath keeps its previous value.
                        tbkPath = nodeCollection(0).Attributes.GetNamedItem("path").Value
                    End If
                Else    'eAssistant
                    nodeCollection = objINIXML.GetElementsByTagName("eassistant")
                    If Not nodeCollection(0) Is Nothing Then    'Werte auslesen
                        ' The window is stored as position plus size and converted to edge
                        ' coordinates. For example, windowPosX 10 and windowWidth 900 give Left 10
                        ' and Right 910. Missing attributes read as 0, and Convert.ToInt32 rounds
                        ' halves to even. SetEassistantNodeData writes the inverse form.
                        eaWindowRect.Left = System.Convert.ToInt32(GetAttrValuedbl(nodeCollection(0), "windowPosX"))
                        eaWindowRect.Top = System.Convert.ToInt32(GetAttrValuedbl(nodeCollection(0), "windowPosY"))
                        eaWindowRect.Right = System.Convert.ToInt32(GetAttrValuedbl(nodeCollection(0), "windowWidth")) + eaWindowRect.Left
                        eaWindowRect.Bottom = System.Convert.ToInt32(GetAttrValuedbl(nodeCollection(0), "windowHeight")) + eaWindowRect.Top
                        ' The deaktivateDllStart flag is copied into startEAssistantWithURL as it
                        ' is, without inversion.
                        startEAssistantWithURL = GetAttrValueBool(nodeCollection(0), "deaktivateDllStart")
                    Else    'Standardwerte setzen
                        ' With no eassistant element, the defaults give a 900 by 900 window at
                        ' 10,10, matching the example above.
                        eaWindowRect.Left = 10
                        eaWindowRect.Right = 910
                        eaWindowRect.Top = 10
                        eaWindowRect.Bottom = 910
                        startEAssistantWithURL = False
                    End If
                End If

                nodeCollection = objINIXML.GetElementsByTagName("manufactoringdata")
                ' GetAttrValueBool accepts a Nothing node, so a missing manufactoringdata element
                ' reads as False without an error.
                showManufactoringdataDialog = GetAttrValueBool(nodeCollection(0), "showDialog")

                'Java
                nodeCollection = objINIXML.GetElementsByTagName("java")
                ' Without a java element, isJavaCheckDisabled keeps its previous value.
                If Not nodeCollection(0) Is Nothing Then
                    isJavaCheckDisabled = GetAttrValueBool(nodeCollection(0), "checkDisabled")
                End If


                IniXML = True
            Else
                IniXML = False
            End If


        Catch ex As Exception
            ' Inside a Catch block the Err object is filled as well, so the dialog shows the
            ' exception message. The function then returns its default False.
            MsgBox(Err.Description, , msgboxHeadline)
        End Try

    End Function

    ''' <summary>
    ''' Stores the credentials in the globals immediately and, only when permanent is True, also
    ''' writes them to the settings file. Returns True on success and False on any error, but by
    ''' then the globals have already changed.
    ''' </summary>
    Public Function SetUserData(ByRef usr As String, ByRef pw As String, ByRef permanent As Boolean) As Boolean

        Dim nodeCollection As XmlNodeList
        Dim root As XmlElement
        Dim prefs As XmlElement

        SetUserData = False

        user = usr
        password = pw
        ' Error trapping starts after the globals are assigned, so those two assignments take
        ' effect even if saving fails.
        On Error GoTo error_handler

        If permanent = True Then

            ' Requires that IniXML has loaded objINIXML; otherwise the Nothing access jumps to
            ' error_handler.
            root = objINIXML.DocumentElement

            'Vorherigen Eintrag löschen
            nodeCollection = objINIXML.GetElementsByTagName("user")

            If Not nodeCollection(0) Is Nothing Then
                ' Only the first user element is removed and the new one is appended at the end.
                ' IniXML reads the first user element, so it finds the new entry as long as the
                ' file held at most one before.
                nodeCollection(0).ParentNode.RemoveChild(nodeCollection(0))
            End If


            prefs = objINIXML.CreateElement("user")
            prefs.SetAttribute("username", usr)
            ' The password is protected for the current Windows user with no extra entropy and
            ' stored as Base64. IniXML reverses exactly these steps, so any change must be made on
            ' both sides.
            prefs.SetAttribute("password", Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(pw), Nothing, DataProtectionScope.CurrentUser)))
            ' The new element always goes directly under the document root, wherever the old one
            ' was.
            root.AppendChild(prefs)
            ' This path must match the one IniXML builds; every Save in this module repeats it.
            objINIXML.Save(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\eAssistant\eAssistantXML.xml")


        End If

        ' Return leaves before the label, so error_handler runs only when an error jumps to it.
        Return True

error_handler:
        Return False
    End Function

    ''' <summary>
    ''' Writes the current eaWindowRect into the eassistant element, creating the element if needed,
    ''' and saves the settings file. Returns False on any error, including objINIXML not being
    ''' loaded.
    ''' </summary>
    Public Function SetEassistantNodeData() As Boolean

        Dim nodeCollection As XmlNodeList
        Dim root As XmlElement
        Dim prefs As XmlElement

        SetEassistantNodeData = False

        On Error GoTo error_handler

        root = objINIXML.DocumentElement

        nodeCollection = objINIXML.GetElementsByTagName("eassistant")

        If Not nodeCollection(0) Is Nothing Then
            ' The DirectCast cannot fail, because GetElementsByTagName returns only element nodes.
            prefs = DirectCast(nodeCollection(0), XmlElement)
        Else
            prefs = objINIXML.CreateElement("eassistant")
            ' A newly created element is placed directly under the root, which is where IniXML
            ' finds it by tag name.
            root.AppendChild(prefs)
        End If

        ' Integer values are converted to attribute strings implicitly. Width and height are
        ' stored rather than Right and Bottom. For example, Left 10 and Right 910 are written as
        ' windowPosX 10 and windowWidth 900, which IniXML turns back into the same rectangle.
        prefs.SetAttribute("windowPosX", eaWindowRect.Left)
        prefs.SetAttribute("windowPosY", eaWindowRect.Top)
        prefs.SetAttribute("windowWidth", eaWindowRect.Right - eaWindowRect.Left)
        prefs.SetAttribute("windowHeight", eaWindowRect.Bottom - eaWindowRect.Top)
        objINIXML.Save(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\eAssistant\eAssistantXML.xml")

        Return True

error_handler:
        Return False
    End Function

    ''' <summary>
    ''' Makes langStr the active language, recomputes languagePath and basePath the way IniXML does,
    ''' and saves. langStr must name an attribute of the language element that holds that language's
    ''' path.
    ''' </summary>
    Public Function SetLanguage(ByRef langStr As String) As Boolean

        Dim nodeCollection As XmlNodeList
        Dim root As XmlElement
        Dim prefs As XmlElement

        SetLanguage = False

        On Error GoTo error_handler

        root = objINIXML.DocumentElement

        'Vorherigen Eintrag ändern/setzen
        nodeCollection = objINIXML.GetElementsByTagName("language")

        ' With no language element, nodeCollection(0) is Nothing and the next line jumps to
        ' error_handler.
        prefs = DirectCast(nodeCollection(0), XmlElement)
        ' active is changed in memory before the path lookup. If langStr has no attribute, the
        ' lookup throws and the function returns False. The changed active value then stays in
        ' objINIXML and is written by the next Save from any other function.
        prefs.SetAttribute("active", langStr)

        langtype = nodeCollection(0).Attributes.GetNamedItem(langStr).Value
        ' As in IniXML, langtype keeps the raw path and only languagePath receives the trailing
        ' slash.
        languagePath = langtype
        'Überprüfen, ob '/' an letzter Stelle des languagePath-Strings steht (soll vorhanden sein!)
        If Right(languagePath, 1) <> "/" Then
            languagePath = languagePath & "/"
        End If

        ' IniXML has already given domain its trailing slash, so only the path slash needs adding
        ' here.
        basePath = domain & languagePath

        objINIXML.Save(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\eAssistant\eAssistantXML.xml")

        Return True

error_handler:
        Return False
    End Function

    ''' <summary>
    ''' Loads an XML data file and returns it only when its first Calculation element has a type
    ''' attribute equal to calctype. Otherwise, and on any error, it returns Nothing.
    ''' </summary>
    Public Function LoadXML(ByRef filename As Object, ByRef calctype As Object) As XmlDocument
        Dim nc As XmlNodeList
        Dim xmlOBJ As XmlDocument
        LoadXML = Nothing
        ' Under On Error Resume Next a failed Load leaves an empty document. The Calculation
        ' lookup then finds nothing and the result stays Nothing.
        On Error Resume Next
        ' Dir returns an empty string for a missing file, so no load is attempted.
        If Dir(filename) <> "" Then
            xmlOBJ = New XmlDocument
            xmlOBJ.Load(filename)

            'Testen, ob es eine XML-Datei vom richtigen Modul ist
            nc = xmlOBJ.GetElementsByTagName("Calculation")
            ' AndAlso keeps the type lookup from running on a missing element or attribute.
            If nc(0) IsNot Nothing AndAlso nc(0).Attributes.GetNamedItem("type") IsNot Nothing Then
                ' Both operands are Object, so this is a late-bound comparison decided at run
                ' time; a calctype that converts to the same text matches.
                If calctype = nc(0).Attributes.GetNamedItem("type").Value Then
                    LoadXML = xmlOBJ
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' The calculation exchange file: eAssistantCAD.xml in the folder of the temp setting, else in
    ''' the TEMP or TMP folder.
    ''' </summary>
    Public Function CalcFileName() As String
        Dim tmpDir As String
        ' The environment lookup runs only when the temp setting read by IniXML is empty.
        If tempDir = "" Then
            ' GetEnvironmentVariable returns Nothing for an unset variable, and VB treats Nothing
            ' as equal to "", so an unset TEMP moves on to TMP.
            tmpDir = System.Environment.GetEnvironmentVariable("temp")
            If tmpDir = "" Then
                tmpDir = System.Environment.GetEnvironmentVariable("tmp")
            End If
            If tmpDir = "" Then
                ' This is the last fallback when neither variable is set; the folder is not
                ' created here.
                tmpDir = "C:\eAssistant_temp"
            End If
        Else
            tmpDir = tempDir
        End If
        ' A backslash is always inserted before the fixed file name. For example, a temp setting
        ' of C:\T gives a file directly inside C:\T.
        CalcFileName = tmpDir & "\eAssistantCAD.xml"
    End Function

    ''' <summary>
    ''' Parses xmlStr and, when its Calculation type equals calctype, writes it to the exchange file
    ''' from CalcFileName and returns that path; otherwise it returns "". For HSJoint data the
    ''' geometry typ must also equal hstype.
    ''' </summary>
    Public Function SavedData(ByRef xmlStr As String, ByRef calctype As String, Optional ByRef hstype As Short = 0) As String
        SavedData = ""
        Dim xmlOBJ As New XmlDocument
        ' "---" is the caller's marker for a data file that was not found; no parsing is attempted
        ' in that case.
        If (xmlStr = "---") Then
            ' ["---" = "Datendatei nicht gefunden!"]
            xmlOBJ = Nothing
        Else
            ' There is no error handling here: malformed XML raises XmlException to the caller.
            xmlOBJ.LoadXml(xmlStr)
        End If

        If xmlOBJ IsNot Nothing Then
            Dim nc As XmlNodeList
            'Testen, ob es eine XML-Datei vom richtigen Modul ist
            nc = xmlOBJ.GetElementsByTagName("Calculation")
            ' A document without a Calculation element returns "" without writing anything.
            If nc(0) IsNot Nothing Then
                ' The Calculation element must carry a type attribute. Without one, GetNamedItem
                ' returns Nothing and the Value access throws to the caller.
                If calctype = nc(0).Attributes.GetNamedItem("type").Value Then

                    If calctype = "HSJoint" Then
                        nc = xmlOBJ.GetElementsByTagName("geometry")
                        If nc(0) IsNot Nothing Then
                            ' Only HSJoint data gets this second check. The geometry typ
                            ' attribute, converted with CShort, must equal hstype (default 0); on
                            ' a mismatch the function returns "" and nothing is written. A file
                            ' without a geometry element passes the check.
                            If CShort(GetAttrValue(nc(0), "typ")) <> hstype Then
                                Exit Function
                            End If

                        End If

                    End If
                    ' The return value also serves as the save path, so the caller receives
                    ' exactly the file that was written. Each call overwrites the same exchange
                    ' file.
                    SavedData = CalcFileName()
                    xmlOBJ.Save(SavedData)

                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns False for a Nothing node, a missing attribute or a value that Boolean.Parse rejects.
    ''' Parse accepts "True" or "false" in any letter case, with surrounding spaces, but not "1" or
    ''' "yes".
    ''' </summary>
    Public Function GetAttrValueBool(ByRef node As XmlNode, ByRef name As String) As Boolean
        GetAttrValueBool = False
        If node IsNot Nothing Then
            If node.Attributes.GetNamedItem(name) IsNot Nothing Then
                Try
                    GetAttrValueBool = Boolean.Parse(node.Attributes.GetNamedItem(name).Value)
                Catch ex As Exception
                End Try
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns "" for a missing attribute. Unlike GetAttrValueBool, the node itself must not be
    ''' Nothing.
    ''' </summary>
    Public Function GetAttrValue(ByRef node As XmlNode, ByRef name As String) As String
        If node.Attributes.GetNamedItem(name) IsNot Nothing Then
            GetAttrValue = node.Attributes.GetNamedItem(name).Value
        Else
            GetAttrValue = ""
        End If
    End Function
    ''' <summary>
    ''' Returns 0.0 for a missing attribute. The value passes through Allgemeines.Testdezimal and
    ''' then Val, which reads only the leading number, so trailing text is ignored and text without
    ''' a leading number yields 0.
    ''' </summary>
    Public Function GetAttrValuedbl(ByRef node As XmlNode, ByRef name As String) As Double
        If node.Attributes.GetNamedItem(name) IsNot Nothing Then
            GetAttrValuedbl = Val(Allgemeines.Testdezimal(node.Attributes.GetNamedItem(name).Value))

        Else
            GetAttrValuedbl = 0.0
        End If
    End Function

    ''' <summary>
    ''' Sums selected input and result values of the calculation file calcfile for the given module
    ''' type, adds a number taken from the userInfo datum attribute, squares the total and checks
    ''' the userInfo id against it. Returns True only if id minus the square falls on one of the
    ''' accepted values below. A missing id returns False silently. A type mismatch or any read
    ''' error shows readErrorText and sets fileError.
    ''' </summary>
    Public Function Checksum(ByRef typ As String) As Boolean
        ' Checksumme über Eingabedaten zur Datenunterscheidung
        Dim j As Short
        Dim i As Short
        Dim nc As XmlNodeList
        Dim xmlOBJ As New XmlDocument
        Dim buf As Double
        Dim Tmp As Long
        Dim strTemp As String
        Dim longTmp As Long

        Checksum = False

        ' longTmp is a 64-bit Long, so the running sum and its square at DATUM_OK have room. Each
        ' addend is first converted to a 32-bit Integer.
        longTmp = 0

        ' Data auslesen...
        On Error GoTo READ_ERROR

        ' From here any exception jumps to READ_ERROR. That includes a missing file, a missing
        ' element or attribute (NullReferenceException), and a node list indexed past its end.
        xmlOBJ.Load(calcfile)

        ' Each Case first confirms that the file's Calculation type matches typ. Values of typ
        ' that are not listed reach Case Else and add nothing, so only the datum part and the id
        ' check apply to them.
        Select Case typ
            Case "GearRack"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "GearRack" Then
                    nc = xmlOBJ.GetElementsByTagName("Geometrie")
                    ' Geometrie elements under a MasterGear parent are skipped and all others are
                    ' summed. Each value is truncated toward zero before it is added, so 2.75 adds
                    ' 2 and -2.75 adds -2. Changes only in the decimals therefore do not change
                    ' the sum.
                    For j = 0 To (nc.Count - 1) ' 2/0 und 1/0
                        If nc(j).ParentNode.Name.Equals("MasterGear") = False Then
                            ' nr is compared as a number through implicit conversion. The element
                            ' with nr 0 adds its z and the one with nr 1 adds hoeheZahnstange.
                            ' Both are read through GetAttrValuedbl, so a missing one adds 0; the
                            ' attributes after this block have no such fallback.
                            If nc(j).ParentNode.Attributes.GetNamedItem("nr").Value = 0 Then
                                buf = GetAttrValuedbl(nc(j), "z")
                                longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            End If
                            If nc(j).ParentNode.Attributes.GetNamedItem("nr").Value = 1 Then
                                buf = GetAttrValuedbl(nc(j), "hoeheZahnstange")
                                longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            End If
                            ' From here Val is used directly. It uses a dot as decimal separator
                            ' regardless of culture, so "12,5" yields 12.
                            buf = Val(nc(j).Attributes.GetNamedItem("m").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("b").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("A_dae").Value) 'Datum 25.10.2012
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("beta").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("alpha_n").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_Ff").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j

                    ' Exactly two Messkoerper elements are read. With fewer, nc(j) is Nothing and
                    ' the access ends in READ_ERROR; further ones are ignored.
                    nc = xmlOBJ.GetElementsByTagName("Messkoerper")
                    For j = 0 To 1
                        buf = Val(nc(j).Attributes.GetNamedItem("D_M").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("Pruefmasse")
                    For j = 0 To 1
                        ' Item("RadialesEinkugelMass") returns the first child element of that
                        ' name under the j-th Pruefmasse.
                        buf = Val(nc(j).Item("RadialesEinkugelMass").Attributes.GetNamedItem("nom").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next

                    ' The same two Pruefmasse elements are walked a second time for the other
                    ' measurement.
                    For j = 0 To 1
                        buf = Val(nc(j).Item("TangentialesZweiRollenmass").Attributes.GetNamedItem("nominal").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next

                    nc = xmlOBJ.GetElementsByTagName("GearPair")
                    ' Only the first GearPair element is used.
                    buf = Val(nc(0).Attributes.GetNamedItem("a_d").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("a").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    ' epsilon_alpha is scaled by 1000 before truncation so that three decimals
                    ' count. For example, 1.6543 becomes 1654.3 and adds 1654.
                    buf = Val(nc(0).Attributes.GetNamedItem("epsilon_alpha").Value) * 1000
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "BevelGearPair"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "BevelGearPair" Then
                    ' Exactly two BevelGear elements are read. Each contributes its own attributes
                    ' plus values from its Result and MouldingBody children.
                    nc = xmlOBJ.GetElementsByTagName("BevelGear")
                    For j = 0 To 1
                        ' teethCount goes through Convert.ToInt32 on the text, which accepts only
                        ' an integer string; "20.0" throws and ends in READ_ERROR.
                        longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("teethCount").Value)
                        buf = Val(nc(j).Attributes.GetNamedItem("meanNormalModule").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("faceWidth").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("pressureAngle").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("helixAngle").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        ' The With block resolves .Attributes and .Item against the Result child
                        ' of the current BevelGear. The nested block does the same for
                        ' ConeDistance.
                        With nc(j).Item("Result")
                            buf = Val(.Attributes.GetNamedItem("pitchAngle").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            With .Item("ConeDistance")
                                buf = Val(.Attributes.GetNamedItem("mean").Value)
                                longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                                buf = Val(.Attributes.GetNamedItem("outer").Value)
                                longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            End With
                            buf = Val(.Item("TipCone").Attributes.GetNamedItem("outer").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(.Item("PitchDiameter").Attributes.GetNamedItem("outer").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(.Item("RootCone").Attributes.GetNamedItem("outer").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End With
                        With nc(j).Item("MouldingBody")
                            buf = Val(.Attributes.GetNamedItem("tB").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(.Item("GearBody").Attributes.GetNamedItem("tE").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End With
                    Next j

                    ' hypoidOffset and shaftAngle come from the first BevelGearPair element, once
                    ' per file.
                    nc = xmlOBJ.GetElementsByTagName("BevelGearPair")
                    buf = Val(nc(0).Attributes.GetNamedItem("hypoidOffset").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("shaftAngle").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "Gear"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                ' This case checks for the type GearPair, so a file whose type is literally "Gear"
                ' is rejected with the read error.
                If nc(0).Attributes.GetNamedItem("type").Value = "GearPair" Then
                    nc = xmlOBJ.GetElementsByTagName("Geometrie")
                    ' The per-gear fields are the same as for GearRack, but z is read with Val and
                    ' there is no nr distinction.
                    For j = 0 To (nc.Count - 1) ' 2/0 und 1/0
                        If nc(j).ParentNode.Name.Equals("MasterGear") = False Then

                            buf = Val(nc(j).Attributes.GetNamedItem("z").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("m").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("b").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("A_dae").Value) 'Datum 25.10.2012
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("beta").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("alpha_n").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_Ff").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("Messkoerper")
                    ' Unlike GearRack, each of the two Messkoerper elements also contributes M_dK
                    ' and M_dR.
                    For j = 0 To 1
                        buf = Val(nc(j).Attributes.GetNamedItem("D_M").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dK").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dR").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("GearPair")
                    buf = Val(nc(0).Attributes.GetNamedItem("a_d").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("a").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("epsilon_alpha").Value) * 1000
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "GearTrain3"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "GearTrain3" Then
                    nc = xmlOBJ.GetElementsByTagName("Geometrie")
                    ' z goes through Convert.ToInt32 here, so a non-integer z text ends in
                    ' READ_ERROR, whereas the Gear case truncates it.
                    For j = 0 To (nc.Count - 1)
                        If nc(j).ParentNode.Name.Equals("MasterGear") = False Then
                            longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("z").Value)
                            buf = Val(nc(j).Attributes.GetNamedItem("m").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("b").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("A_dae").Value) 'Datum 25.10.2012
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("beta").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("alpha_n").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_Ff").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("Messkoerper")
                    ' GearTrain3 reads three measuring elements and two gear pairs.
                    For j = 0 To 2
                        buf = Val(nc(j).Attributes.GetNamedItem("D_M").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dK").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dR").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("GearPair")
                    For j = 0 To 1
                        buf = Val(nc(j).Attributes.GetNamedItem("a_d").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("a").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("epsilon_alpha").Value) * 1000
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j

                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "GearTrain4"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "GearTrain4" Then
                    nc = xmlOBJ.GetElementsByTagName("Geometrie")
                    For j = 0 To (nc.Count - 1)
                        If nc(j).ParentNode.Name.Equals("MasterGear") = False Then
                            longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("z").Value)
                            buf = Val(nc(j).Attributes.GetNamedItem("m").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("b").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("A_dae").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("beta").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("alpha_n").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_Ff").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("Messkoerper")
                    ' GearTrain4 reads four measuring elements and three gear pairs, one more of
                    ' each than GearTrain3.
                    For j = 0 To 3
                        buf = Val(nc(j).Attributes.GetNamedItem("D_M").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dK").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dR").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("GearPair")
                    For j = 0 To 2
                        buf = Val(nc(j).Attributes.GetNamedItem("a_d").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("a").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("epsilon_alpha").Value) * 1000
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j

                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "Shaft"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "Shaft" Then
                    ' Only the first Segment and the first Material element are summed.
                    nc = xmlOBJ.GetElementsByTagName("Segment")

                    buf = Val(nc(0).Attributes.GetNamedItem("length").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("diameter_1").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("diameter_2").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                    nc = xmlOBJ.GetElementsByTagName("Material")

                    buf = Val(nc(0).Attributes.GetNamedItem("Density").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("DINYieldStress").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("DINsig_bW").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("ShearModulus").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                    nc = xmlOBJ.GetElementsByTagName("Calculations")

                    ' No loop runs before this point in this case, so j still holds 0 and nc(j) is
                    ' the first Calculations element. stressType and nextID must be integer
                    ' strings for Convert.ToInt32.
                    longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("stressType").Value)

                    buf = Val(nc(0).Attributes.GetNamedItem("maxLoadFactorT").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                    longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("nextID").Value)
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "HSJoint"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "HSJoint" Then

                    ' Five values are taken from the first geometry element.
                    nc = xmlOBJ.GetElementsByTagName("geometry")

                    buf = Val(nc(0).Attributes.GetNamedItem("K_A").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                    buf = Val(nc(0).Attributes.GetNamedItem("ltr").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                    buf = Val(nc(0).Attributes.GetNamedItem("D2").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                    buf = Val(nc(0).Attributes.GetNamedItem("a0").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                    buf = Val(nc(0).Attributes.GetNamedItem("g_d1").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                    ' j takes the values 1 and 2 to form the tag names material1 and material2,
                    ' and the first element of each is used. ID must be an integer string.
                    For j = 1 To 2
                        nc = xmlOBJ.GetElementsByTagName("material" & j)
                        buf = Val(nc(0).Attributes.GetNamedItem("f_H").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(0).Attributes.GetNamedItem("f_S").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(0).Attributes.GetNamedItem("R").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        longTmp = longTmp + System.Convert.ToInt32(nc(0).Attributes.GetNamedItem("ID").Value)
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("Journal")
                    buf = Val(nc(0).Attributes.GetNamedItem("T_eq").Value)
                    ' Some values are scaled before truncation. T_eq 12345 becomes 123.45 and adds
                    ' 123; T_nenn and p_2eq are divided by 10; S_1eq is multiplied by 100, so
                    ' 1.234 adds 123.
                    buf /= 100
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("T_nenn").Value)
                    buf /= 10
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("d").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("p_2eq").Value)
                    buf /= 10
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("S_1eq").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate((buf * 100)))

                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "PlanetaryGearTrain"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "PlanetaryGearTrain" Then
                    nc = xmlOBJ.GetElementsByTagName("Geometrie")
                    For j = 0 To (nc.Count - 1)
                        ' Only gears whose parent has nr 0 or 1 count. The parent must carry nr
                        ' once it is not a MasterGear, because Or evaluates both comparisons.
                        If nc(j).ParentNode.Name.Equals("MasterGear") = False AndAlso (nc(j).ParentNode.Attributes.GetNamedItem("nr").Value = 0 Or nc(j).ParentNode.Attributes.GetNamedItem("nr").Value = 1) Then
                            longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("z").Value)
                            buf = Val(nc(j).Attributes.GetNamedItem("m").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("b").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("A_dae").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("beta").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("alpha_n").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_Ff").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("Messkoerper")
                    For j = 0 To (nc.Count - 1)
                        ' Measuring elements are filtered by the nr of their grandparent, again 0
                        ' or 1, so every grandparent must carry nr.
                        If nc(j).ParentNode.ParentNode.Attributes.GetNamedItem("nr").Value = 0 Or nc(j).ParentNode.ParentNode.Attributes.GetNamedItem("nr").Value = 1 Then
                            buf = Val(nc(j).Attributes.GetNamedItem("D_M").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("M_dK").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("M_dR").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("GearPair")
                    For j = 0 To (nc.Count - 1)
                        ' Only pairs whose pair attribute is exactly "Sun - Planet" count; the
                        ' comparison is sensitive to letter case and spaces.
                        If nc(j).Attributes.GetNamedItem("pair").Value = "Sun - Planet" Then
                            buf = Val(nc(j).Attributes.GetNamedItem("a_d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("epsilon_alpha").Value) * 1000
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If


            Case "Zahnwelle"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "Zahnwelle" Then
                    ' The fields match the other gear cases except that beta is not read.
                    nc = xmlOBJ.GetElementsByTagName("Geometrie")
                    For j = 0 To (nc.Count - 1)
                        If nc(j).ParentNode.Name.Equals("MasterGear") = False Then
                            longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("z").Value)
                            buf = Val(nc(j).Attributes.GetNamedItem("m").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("b").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("A_dae").Value) 'Datum 25.10.2012
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("alpha_n").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_Ff").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j
                    nc = xmlOBJ.GetElementsByTagName("Messkoerper")
                    For j = 0 To 1
                        buf = Val(nc(j).Attributes.GetNamedItem("D_M").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dK").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dR").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j
                    ' Only a_d and epsilon_alpha of the first pair are used; a is not read in this
                    ' case.
                    nc = xmlOBJ.GetElementsByTagName("GearPair")

                    buf = Val(nc(0).Attributes.GetNamedItem("a_d").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("epsilon_alpha").Value) * 1000
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "ExternalGear"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "ExternalGear" Then
                    ' This case reads the same fields as GearTrain3 but with two measuring
                    ' elements and a single pair.
                    nc = xmlOBJ.GetElementsByTagName("Geometrie")
                    For j = 0 To (nc.Count - 1)
                        If nc(j).ParentNode.Name.Equals("MasterGear") = False Then
                            longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("z").Value)
                            buf = Val(nc(j).Attributes.GetNamedItem("m").Value)

                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("b").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("A_dae").Value) 'Datum 25.10.2012
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("beta").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("alpha_n").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_Ff").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j
                    nc = xmlOBJ.GetElementsByTagName("Messkoerper")
                    For j = 0 To 1
                        buf = Val(nc(j).Attributes.GetNamedItem("D_M").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dK").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dR").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("GearPair")
                    buf = Val(nc(0).Attributes.GetNamedItem("a_d").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("a").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("epsilon_alpha").Value) * 1000
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "InternalGear"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "InternalGear" Then
                    ' This case is identical to ExternalGear apart from the expected type name.
                    nc = xmlOBJ.GetElementsByTagName("Geometrie")
                    For j = 0 To (nc.Count - 1)
                        If nc(j).ParentNode.Name.Equals("MasterGear") = False Then
                            longTmp = longTmp + System.Convert.ToInt32(nc(j).Attributes.GetNamedItem("z").Value)
                            buf = Val(nc(j).Attributes.GetNamedItem("m").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("b").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_a").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("A_dae").Value) 'Datum 25.10.2012
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("beta").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("alpha_n").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                            buf = Val(nc(j).Attributes.GetNamedItem("d_Ff").Value)
                            longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        End If
                    Next j
                    nc = xmlOBJ.GetElementsByTagName("Messkoerper")
                    For j = 0 To 1
                        buf = Val(nc(j).Attributes.GetNamedItem("D_M").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dK").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("M_dR").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j
                    nc = xmlOBJ.GetElementsByTagName("GearPair")
                    buf = Val(nc(0).Attributes.GetNamedItem("a_d").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("a").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("epsilon_alpha").Value) * 1000
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If

            Case "Hirth"
                nc = xmlOBJ.GetElementsByTagName("Calculation")
                If nc(0).Attributes.GetNamedItem("type").Value = "Hirth" Then

                    ' Two Werkstueck and two Flankenpressung elements are read, then the first
                    ' Verzahnung element.
                    nc = xmlOBJ.GetElementsByTagName("Werkstueck")
                    For j = 0 To 1

                        buf = Val(nc(j).Attributes.GetNamedItem("Fraesbahnwinkel_alpha").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("Flankenwinkel_beta").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("Flankenwinkel_gamma").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("hoehe_rohling").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j

                    nc = xmlOBJ.GetElementsByTagName("Flankenpressung")
                    For j = 0 To 1
                        buf = Val(nc(j).Attributes.GetNamedItem("Drehmoment").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("Umfangskraft").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("Axialkraft").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("Vorspannkraft").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("Zahnflankenflaeche").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("FlaechenpressungMax").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                        buf = Val(nc(j).Attributes.GetNamedItem("flaechenpressungZul").Value)
                        longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    Next j
                    nc = xmlOBJ.GetElementsByTagName("Verzahnung")
                    ' teethCount must be an integer string, as in the bevel case.
                    longTmp = longTmp + System.Convert.ToInt32(nc(0).Attributes.GetNamedItem("teethCount").Value)
                    buf = Val(nc(0).Attributes.GetNamedItem("outerdiameter").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("innerdiameter").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("outertoothdepth").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))
                    buf = Val(nc(0).Attributes.GetNamedItem("phi").Value)
                    longTmp = longTmp + System.Convert.ToInt32(Math.Truncate(buf))

                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    fileError = True
                    Exit Function
                End If


            Case Else
        End Select
        ' Datum verarbeiten...
        nc = xmlOBJ.GetElementsByTagName("userInfo")
        ' The datum attribute of the first userInfo element is required for every type, including
        ' unlisted ones.
        strTemp = nc(0).Attributes.GetNamedItem("datum").Value

        ' Scans for the first dash. Remove(0, j + 2) drops everything up to and including the dash
        ' and the character after it. The first colon then splits the rest: the part after it is
        ' added as is, and the part before it is added times 100. For example, "ab- 12:34" leaves
        ' "12:34" and adds 34 + 1200 = 1234.
        For j = 0 To strTemp.Length - 1
            If strTemp(j) = "-" Then
                strTemp = strTemp.Remove(0, j + 2)

                ' The loop bound includes Length, so when no colon follows, the index passes the
                ' end and the exception goes to READ_ERROR.
                For i = 0 To (strTemp.Length)
                    If strTemp(i) = ":" Then
                        ' Both pieces must be integer strings. With "12:34:56" the remainder
                        ' "34:56" is not one, so the call fails into READ_ERROR.
                        longTmp = longTmp + System.Convert.ToInt32(strTemp.Remove(0, i + 1))
                        longTmp = longTmp + System.Convert.ToInt32(strTemp.Remove(i, strTemp.Length() - i)) * 100
                        GoTo DATUM_OK
                    End If
                Next i

                ' Only the first dash is processed. A datum without any dash adds nothing and
                ' control falls through to DATUM_OK.
                Exit For

            End If
        Next j
DATUM_OK:
        ' A sum of 1234 becomes 1522756. A negative sum squares to the same value as its absolute
        ' value.
        longTmp = longTmp * longTmp
        ' ID verarbeiten und prüfen...
        nc = xmlOBJ.GetElementsByTagName("userInfo")
        ' Without an id the function exits with False and no message.
        If nc(0).Attributes.GetNamedItem("id") Is Nothing Then
            Exit Function
        End If

        ' id must be an integer string for ToInt64, and the difference is what the two accepted
        ' sets below are tested against.
        longTmp = System.Convert.ToInt64(nc(0).Attributes.GetNamedItem("id").Value) - longTmp
        ' First accepted set. The loop steps Tmp through 119 times j from j = 25 and stops once
        ' Tmp reaches the difference or j passes 99. Equality then means the difference is a
        ' multiple of 119 from 2975 to 11781. For example, 3094 stops at Tmp 3094 and matches.
        Tmp = 2975 : j = 25

        While Not (longTmp <= Tmp Or j > 99)
            Tmp = 119 * j
            j = j + 1
        End While

        If Tmp = longTmp Then
            Checksum = True
        Else
            ' Second accepted set: multiples of 7777 from 1 times to 99 times. For example, a
            ' difference of 15554 stops at Tmp 15554 and matches, while 15000 stops at 15554 and
            ' fails. A zero or negative difference matches neither set.
            Tmp = 7777 : j = 1
            While Not (longTmp <= Tmp Or j > 99)
                Tmp = 7777 * j
                j = j + 1
            End While

            If Tmp <> longTmp Then
                Exit Function
            End If

            Checksum = True

        End If

        ' Exits before READ_ERROR on both the success and the failure path.
        Exit Function
READ_ERROR:
        ' A read error shows the same message as a type mismatch, and Checksum stays False.
        MsgBox(readErrorText, , msgboxHeadline)
        fileError = True
        Exit Function
    End Function

    ''' <summary>
    ''' Loads calcfile and returns the type attribute of its first Calculation element. It returns
    ''' "" after showing the error message when loading or the lookup fails.
    ''' </summary>
    Public Function GetCalcType() As String
        Dim xmlOBJ As XmlDocument = Nothing
        Dim nodeCol As XmlNodeList
        GetCalcType = ""
        On Error GoTo errorhandler
        xmlOBJ = New XmlDocument
        xmlOBJ.Load(calcfile)
        If xmlOBJ Is Nothing Then
            Exit Function
        End If
        nodeCol = xmlOBJ.GetElementsByTagName("Calculation")
        If nodeCol Is Nothing Then
            Exit Function
        End If
        ' A document without a Calculation element, or without a type attribute on it, throws here
        ' and ends in errorhandler.
        GetCalcType = nodeCol(0).Attributes.GetNamedItem("type").Value
        Exit Function
errorhandler:
        MsgBox(Err.Description, , msgboxHeadline)
    End Function

    ''' <summary>
    ''' Applies the options dialog values to the globals, then writes them to mainParameters,
    ''' creating any missing attribute, and saves. Returns True on success and False on any
    ''' exception. The globals change before the write, so a failed save leaves them updated while
    ''' the file is unchanged.
    ''' </summary>
    Public Function SetOptions(ByRef acc As String, ByRef count As String, ByRef verbindenIndex As Integer, ByRef useCount As Boolean, ByRef showSurf As Boolean) As Boolean
        Try
            SetOptions = False

            ' The global accuracy gets the converted number, but the raw acc text is written to
            ' the file below, and IniXML re-parses that text on the next load.
            accuracy = Val(Allgemeines.Testdezimal(acc))
            toothCount = Val(count)
            useToothCount = useCount
            showSurface = showSurf
            connectionType = verbindenIndex

            Dim collection As XmlNodeList = objINIXML.GetElementsByTagName("mainParameters")
            ' Without a mainParameters element, only the globals change, although the document is
            ' still saved.
            If collection(0) IsNot Nothing Then
                'accuracy
                If collection(0).Attributes.GetNamedItem("accuracy") Is Nothing Then
                    ' CreateAttribute plus Append adds an empty attribute, so the next line can
                    ' always set InnerText.
                    collection(0).Attributes.Append(objINIXML.CreateAttribute("accuracy"))
                End If
                collection(0).Attributes.GetNamedItem("accuracy").InnerText = acc

                'toothCount
                If collection(0).Attributes.GetNamedItem("useToothCount") Is Nothing Then
                    collection(0).Attributes.Append(objINIXML.CreateAttribute("useToothCount"))
                End If
                ' Booleans are written as "True" or "False" through implicit conversion, which
                ' GetAttrValueBool reads back with Boolean.Parse.
                collection(0).Attributes.GetNamedItem("useToothCount").InnerText = useToothCount

                If collection(0).Attributes.GetNamedItem("toothCount") Is Nothing Then
                    collection(0).Attributes.Append(objINIXML.CreateAttribute("toothCount"))
                End If
                ' toothCount is written from the converted global, not from the count text, so
                ' "12abc" is stored as 12.
                collection(0).Attributes.GetNamedItem("toothCount").InnerText = toothCount

                If collection(0).Attributes.GetNamedItem("connectionType") Is Nothing Then
                    collection(0).Attributes.Append(objINIXML.CreateAttribute("connectionType"))
                End If
                collection(0).Attributes.GetNamedItem("connectionType").InnerText = connectionType

                If collection(0).Attributes.GetNamedItem("showSurface") Is Nothing Then
                    collection(0).Attributes.Append(objINIXML.CreateAttribute("showSurface"))
                End If
                collection(0).Attributes.GetNamedItem("showSurface").InnerText = showSurface

            End If
            objINIXML.Save(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\eAssistant\eAssistantXML.xml")

            SetOptions = True
        Catch ex As Exception
            SetOptions = False
        End Try
    End Function

    ''' <summary>
    ''' Writes only when the value actually changes; an unchanged value returns True without
    ''' touching the file. Unlike SetOptions, this does not create the showDialog attribute, which
    ''' must already exist.
    ''' </summary>
    Public Function SetManufactoringdataOptions(ByRef showDialog As Boolean) As Boolean
        If Not (showManufactoringdataDialog = showDialog) Then
            Try
                SetManufactoringdataOptions = False

                showManufactoringdataDialog = showDialog

                'showDialog
                Dim collection As XmlNodeList = objINIXML.GetElementsByTagName("manufactoringdata")
                If collection(0) IsNot Nothing Then
                    ' If the attribute is missing, the NullReferenceException is caught and False
                    ' is returned, with the global already updated.
                    collection(0).Attributes.GetNamedItem("showDialog").InnerText = showManufactoringdataDialog

                End If
                objINIXML.Save(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\eAssistant\eAssistantXML.xml")

                SetManufactoringdataOptions = True
            Catch ex As Exception
                SetManufactoringdataOptions = False
            End Try
        Else
            SetManufactoringdataOptions = True
        End If
    End Function

    ''' <summary>
    ''' Returns the filename of the first file entry marked standard for the given calculation type,
    ''' or "" when there is none or the type is unknown. The type constant selects the tag name; for
    ''' BEVELGEARS the spiral variant is chosen by bevelgear.modulName.
    ''' </summary>
    Public Function GetStandardTemplateFile(ByRef type As Integer) As String
        Dim typeCollection As XmlNodeList
        Select Case type
            Case BEVELGEARS
                If bevelgear.modulName = ClBevelgear.SPIRALMODULNAME Then
                    typeCollection = objINIXML.GetElementsByTagName("spiralbevelgear")
                Else
                    typeCollection = objINIXML.GetElementsByTagName("bevelgear")
                End If
            Case GEARRACK, GEARRACKPINION
                typeCollection = objINIXML.GetElementsByTagName("gearrack")
            Case GEARS
                typeCollection = objINIXML.GetElementsByTagName("gear")
            Case GEARTRAIN
                typeCollection = objINIXML.GetElementsByTagName("geartrain")
            Case HIRTHCONNECTION
                typeCollection = objINIXML.GetElementsByTagName("hirth")
            Case PLANETARYGEARTRAIN
                typeCollection = objINIXML.GetElementsByTagName("planetarygeartrain")
            Case SINGLEGEAR
                typeCollection = objINIXML.GetElementsByTagName("singlegear")
            Case ZAHNWELLEN
                typeCollection = objINIXML.GetElementsByTagName("involutesplines")
            Case Else
                ' Unknown types give Nothing, which skips the search below and returns "".
                typeCollection = Nothing
        End Select

        GetStandardTemplateFile = ""

        If Not typeCollection Is Nothing Then
            Dim fileCollection As XmlNodeList
            For i = 0 To typeCollection.Count - 1
                ' Only elements directly under manufactoringdata are searched. An element with the
                ' same name elsewhere in the settings document is ignored.
                If typeCollection(i).ParentNode.Name.Equals("manufactoringdata") Then
                    ' Each child node of the type element is one template file entry.
                    fileCollection = typeCollection(i).ChildNodes
                    If Not fileCollection Is Nothing Then
                        For j = 0 To fileCollection.Count - 1
                            Select Case type
                                Case BEVELGEARS
                                    ' Bevel entries carry bevelgearID: 0 when isRitzel is True and
                                    ' 1 otherwise. A missing bevelgearID reads as 0, so such an
                                    ' entry counts only for isRitzel True.
                                    If bevelgear.isRitzel = True And GetAttrValuedbl(fileCollection(j), "bevelgearID") = 0 Then
                                        If GetAttrValueBool(fileCollection(j), "standard") Then
                                            GetStandardTemplateFile = GetAttrValue(fileCollection(j), "filename")
                                            Exit Function
                                        End If
                                    ElseIf bevelgear.isRitzel = False And GetAttrValuedbl(fileCollection(j), "bevelgearID") = 1 Then
                                        If GetAttrValueBool(fileCollection(j), "standard") Then
                                            GetStandardTemplateFile = GetAttrValue(fileCollection(j), "filename")
                                            Exit Function
                                        End If
                                    End If

                                Case GEARRACK
                                    ' A missing pinion attribute reads as False, so such entries
                                    ' belong to the rack list rather than the pinion list.
                                    If GetAttrValueBool(fileCollection(j), "pinion") = False Then
                                        If GetAttrValueBool(fileCollection(j), "standard") Then
                                            GetStandardTemplateFile = GetAttrValue(fileCollection(j), "filename")
                                            Exit Function
                                        End If
                                    End If
                                Case GEARRACKPINION
                                    If GetAttrValueBool(fileCollection(j), "pinion") Then
                                        If GetAttrValueBool(fileCollection(j), "standard") Then
                                            GetStandardTemplateFile = GetAttrValue(fileCollection(j), "filename")
                                            Exit Function
                                        End If
                                    End If
                                Case PLANETARYGEARTRAIN
                                    ' An entry with a gearID applies only when it equals
                                    ' gear.gearID; an entry without gearID applies to every gear.
                                    If Not fileCollection(j).Attributes.GetNamedItem("gearID") Is Nothing Then
                                        If GetAttrValuedbl(fileCollection(j), "gearID") = gear.gearID Then
                                            If GetAttrValueBool(fileCollection(j), "standard") Then
                                                GetStandardTemplateFile = GetAttrValue(fileCollection(j), "filename")
                                                Exit Function
                                            End If
                                        End If
                                    Else
                                        If GetAttrValueBool(fileCollection(j), "standard") Then
                                            GetStandardTemplateFile = GetAttrValue(fileCollection(j), "filename")
                                            Exit Function
                                        End If
                                    End If
                                Case Else
                                    ' For all other types the first standard entry wins regardless
                                    ' of its other attributes. Document order therefore decides
                                    ' when several entries are marked standard.
                                    If GetAttrValueBool(fileCollection(j), "standard") Then
                                        GetStandardTemplateFile = GetAttrValue(fileCollection(j), "filename")
                                        Exit Function
                                    End If
                            End Select

                        Next
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns all template file entries for the type as ManufacturingDataComboBoxItem objects in
    ''' document order. It uses the same filters as GetStandardTemplateFile but ignores the standard
    ''' flag. An unknown type gives an empty list, never Nothing.
    ''' </summary>
    Public Function GetTemplateFiles(ByRef type As Integer) As ArrayList
        Dim typeCollection As XmlNodeList
        Dim addToList As Boolean
        Dim theReturn As New ArrayList

        Select Case type
            Case BEVELGEARS
                If bevelgear.modulName = ClBevelgear.SPIRALMODULNAME Then
                    typeCollection = objINIXML.GetElementsByTagName("spiralbevelgear")
                Else
                    typeCollection = objINIXML.GetElementsByTagName("bevelgear")
                End If
            Case GEARRACK, GEARRACKPINION
                typeCollection = objINIXML.GetElementsByTagName("gearrack")
            Case GEARS
                typeCollection = objINIXML.GetElementsByTagName("gear")
            Case GEARTRAIN
                typeCollection = objINIXML.GetElementsByTagName("geartrain")
            Case HIRTHCONNECTION
                typeCollection = objINIXML.GetElementsByTagName("hirth")
            Case PLANETARYGEARTRAIN
                typeCollection = objINIXML.GetElementsByTagName("planetarygeartrain")
            Case SINGLEGEAR
                typeCollection = objINIXML.GetElementsByTagName("singlegear")
            Case ZAHNWELLEN
                typeCollection = objINIXML.GetElementsByTagName("involutesplines")
            Case Else
                typeCollection = Nothing
        End Select

        If Not typeCollection Is Nothing Then
            Dim fileCollection As XmlNodeList
            For i = 0 To typeCollection.Count - 1
                ' As in GetStandardTemplateFile, only type elements directly under
                ' manufactoringdata contribute.
                If typeCollection(i).ParentNode.Name.Equals("manufactoringdata") Then
                    fileCollection = typeCollection(i).ChildNodes
                    If Not fileCollection Is Nothing Then
                        For j = 0 To fileCollection.Count - 1
                            ' The flag is reset for each entry, so a match on one entry does not
                            ' carry over to the next.
                            addToList = False
                            Select Case type
                                Case BEVELGEARS
                                    If bevelgear.isRitzel = True And GetAttrValuedbl(fileCollection(j), "bevelgearID") = 0 Then
                                        addToList = True
                                    ElseIf bevelgear.isRitzel = False And GetAttrValuedbl(fileCollection(j), "bevelgearID") = 1 Then
                                        addToList = True
                                    End If
                                Case GEARRACK
                                    If GetAttrValueBool(fileCollection(j), "pinion") = False Then
                                        addToList = True
                                    End If
                                Case GEARRACKPINION
                                    If GetAttrValueBool(fileCollection(j), "pinion") Then
                                        addToList = True
                                    End If
                                Case PLANETARYGEARTRAIN
                                    If Not fileCollection(j).Attributes.GetNamedItem("gearID") Is Nothing Then
                                        If GetAttrValuedbl(fileCollection(j), "gearID") = gear.gearID Then
                                            addToList = True
                                        End If
                                    Else
                                        ' Entries without gearID are listed for every planetary
                                        ' gear, as in GetStandardTemplateFile.
                                        addToList = True
                                    End If
                                Case Else
                                    addToList = True
                            End Select

                            If addToList = True Then
                                ' Missing filename or langKey attributes become "" through
                                ' GetAttrValue, so such entries still appear in the list.
                                theReturn.Add(New ManufacturingDataComboBoxItem(GetAttrValue(fileCollection(j), "filename"), GetAttrValue(fileCollection(j), "langKey")))
                            End If
                        Next
                    End If
                End If
            Next
        End If
        ' Several type elements under manufactoringdata are all collected, in the order they
        ' occur.
        GetTemplateFiles = theReturn
    End Function

End Module
End Namespace
