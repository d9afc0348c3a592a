' Holds the shared state and helpers a CAD add-in uses to start calculation modules of an external
' tool. OpenModul chooses one of three launch paths: starting an executable with command-line
' arguments, opening a URL through the shell, or driving a native library through P/Invoke. The
' native path creates a session, logs in and starts the module on a background task. The library
' then calls back into PfTBKCallback, which sends pending data from eadata and records the window
' bounds for the next start. Fields such as lang, user, password, domain, tbkPath and the launch
' flags must be set before these routines are called.
Option Strict On
Option Explicit On

Imports System.Xml.XPath
Imports System.Math
Imports System.Runtime.InteropServices
Imports SyroTec.XML

Namespace SyroTec
Module Allgemeines
    'INI File
    Public Const INIFile As String = "eAssistantXML.xml"

    'Table Data File
    Public Const TABLEFile As String = "Manufacturingdata.xml"
    Public Const TABLEFileZW As String = "ManufacturingdataZW.xml"
    Public Const TABLEFileBG As String = "ManufacturingdataBG.xml"
    Public Const TABLEFileSpiralBG As String = "ManufacturingdataSpiralBG.xml"
    Public Const TABLEFileSG As String = "ManufacturingdataEinzelrad.xml"
    Public Const TABLEFileZahnstange As String = "ManufacturingdataZahnstange.xml"
    Public Const TABLEFileZahnstangeRitzel As String = "ManufacturingdataZahnstangeRitzel.xml"
    Public Const TABLEFileGearTrain As String = "ManufacturingdataGearTrain.xml"
    Public Const TABLEFileHirth As String = "ManufacturingdataHirth.xml"

    'language file
    Public Const LANGFile As String = "language.csv"

    Public Const version As String = "Version 10.6"
    Public Const release As String = "11/2026"
    Public Const copyright As String = "1998 - 2026"

    'CAD types
    Public Const CADtypeSW As String = "SolidWorks"
    Public Const CADTypeSE As String = "Solid Edge"
    Public Const CADTypeIN As String = "Inventor"

    'calculation types
    Public Const GEARS As Integer = 0
    Public Const ZAHNWELLEN As Integer = 1
    Public Const BEVELGEARS As Integer = 2
    Public Const SINGLEGEAR As Integer = 3
    Public Const GEARRACK As Integer = 4
    Public Const GEARRACKPINION As Integer = 5
    Public Const GEARTRAIN As Integer = 6
    Public Const HIRTHCONNECTION As Integer = 7
    Public Const PLANETARYGEARTRAIN As Integer = 8

    Public Const CADName As String = "SW"

    Public Const TestCadNummer As Integer = 7777
    Public Const Cadnummer As Integer = 119
    Public Const TestVer As Short = 1
    Public Const CadVer As Integer = 25

    Public msgboxHeadline As String
    Public readErrorText As String

    Public lang As language
    Public langtype As String

    Public activeLang As String

    'path
    Public domain As String
    Public languagePath As String
    Public basePath As String

    Public objINIXML As System.Xml.XmlDocument
    Public user As String
    Public password As String
    Public register As String
    Public eassistanthelp As String
    Public nodecimalplaces As Short
    Public bevelgear As ClBevelgear
    Public gear As ClGear
    Public shaft As ClShaft
    Public profil As ClProfil
    Public hirth As ClHirth
    Public xPathNavigator As XPathNavigator

    'für Programmabruch
    Public start As Boolean

    'für link mit registry
    Public ProjectMWindow As Integer
    ''' <summary>
    ''' Window message that OpenURL posts to an already open window found during enumeration, asking
    ''' it to close.
    ''' </summary>
    Const WM_CLOSE As Integer = &H10
    Public earegistered As Boolean
    ''' <summary>
    ''' SwWindow, eAWindow and foundOpenModul are written by EnumWindowsProc while EnumWindows runs,
    ''' and are read by OpenURL afterwards.
    ''' </summary>
    Public SwWindow As Integer
    Public eAWindow As Integer
    Public foundOpenModul As Boolean

    Public calcfile As String

    'Input file error VBA
    Public fileError As Boolean

    ' load and save input and output parameter
    Public accuracy As Double
    Public connectionType As Integer
    Public useToothCount As Boolean
    Public toothCount As Integer
    Public showSurface As Boolean

    ' set Tbk version
    Public tbkVersion As Boolean
    Public misatroVersion As Boolean
    Public startEAssistantWithURL As Boolean

    ' TBK_path
    Public tbkPath As String

    'function exists by DLL
    <DllImport("TBKConnect64.dll", EntryPoint:="EA_create", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function EA_create(ByVal tbkPath As String, ByVal user As String, ByVal pass As String, ByVal loglevel As String, ByVal caller As IntPtr, ByVal pfTBKCallback As pfTBKCallbackDelegate) As Integer
    End Function

    ''' <summary>
    ''' The returned value is stored in handleEA and later cast to IntPtr as a window handle for
    ''' SetWindowPos and GetWindowRect.
    ''' </summary>
    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_startFromPlugin", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_startFromPlugin(ByVal lang As String, ByVal hidden As Boolean) As Long
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_startModule", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_startModule(ByVal moduleName As String)
    End Sub

    ''' <summary>
    ''' The MarshalAs attribute on the parameter overrides the Ansi character set, so the text
    ''' crosses as a wide string.
    ''' </summary>
    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_setCalculationDataWchar", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_setCalculationDataWchar(<MarshalAs(UnmanagedType.LPWStr)> ByVal calculationData As String)
    End Sub

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_quitCurrentModule", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_quitCurrentModule()
    End Sub

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_getCurrentModuleName", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_getCurrentModuleName() As String
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_ea_logout", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_ea_logout()
    End Sub

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_ea_login", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_ea_login(<MarshalAs(UnmanagedType.LPWStr)> ByVal user As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal pass As String) As Boolean
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_ea_IsLoggedIn", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_ea_IsLoggedIn() As Boolean
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_quit", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_quit()
    End Sub

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_destroy", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_destroy() As Integer
    End Function

    ''' <summary>
    ''' ShellExecute returns a value greater than 32 on success; OpenFile treats 32 or less as an
    ''' error code.
    ''' </summary>
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Declare Function GetDesktopWindow Lib "user32" () As Integer
    Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumWindowsProcDelegate, ByVal lParam As Integer) As Boolean
    Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer
    Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function GetForegroundWindow Lib "user32" () As Integer
    Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Boolean) As Boolean
    Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean

    ''' <summary>
    ''' Starts at -1 so the first OpenEassistantModul2 call creates the session; 0 means creation
    ''' succeeded. OpenEassistantModul shows its loading form only while this is not 0.
    ''' </summary>
    Public eaCreateRet As Integer = -1
    Private handleEA As Long

    Public Delegate Function EnumWindowsProcDelegate(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean

    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Last accepted window bounds of the started module, set by GetWindowRectData and reapplied by
    ''' SetWindowPos on the next start.
    ''' </summary>
    Public eaWindowRect As RECT

    ''' <summary>
    ''' Builds a new language object from language.csv in the application directory for the given
    ''' language type and caches the read-error text; it returns True whatever happens inside Init.
    ''' </summary>
    Friend Function InitLang(ByRef langtype As String) As Boolean
        lang = New language()
        Dim CSV As String = My.Application.Info.DirectoryPath & "\" & LANGFile
        lang.Init(CSV, langtype)
        readErrorText = lang.getText("err_readfile")
        InitLang = True
    End Function

    ''' <summary>
    ''' Releases a COM object of the host; any other object is left to the garbage collector.
    ''' </summary>
    Public Sub ReleaseComObject(ByVal o As Object)
        If Marshal.IsComObject(o) Then Marshal.ReleaseComObject(o)
    End Sub

    ''' <summary>
    ''' Atan(1) is π/4, so multiplying by 4 gives π.
    ''' </summary>
    Public Function Pi() As Double
        Pi = 4 * Atan(1)
    End Function

    ''' <summary>
    ''' Builds the internal module name, optionally gets a data file from SavedData, then takes
    ''' exactly one launch path: the executable when tbkVersion is set, else a URL when
    ''' startEAssistantWithURL is set, else the native library.
    ''' </summary>
    Public Sub OpenModul(ByRef moduleName As String, ByRef free As Boolean, Optional calcType As String = "", Optional ByRef data As String = "", Optional ByRef hstype As Short = 0)


        Dim modul_namebetrachtet As String
        ' A nonzero hstype appends hstype - 1 to the name; for example hstype 2 appends "1".
        If hstype = 0 Then
            modul_namebetrachtet = GetInternalModulName(moduleName)
        Else
            modul_namebetrachtet = GetInternalModulName(moduleName) + CStr(hstype - 1)
        End If

        Dim dataFile As String

        ' A data file is requested only when a calculation type is given; otherwise dataFile stays
        ' empty and no file argument is passed.
        If calcType <> "" Then
            dataFile = SavedData(data, calcType, hstype)
        Else
            dataFile = ""
        End If

        If tbkVersion Then
            Dim MyProcess As New Process
            MyProcess.StartInfo.WorkingDirectory = tbkPath

            Dim exeFile As String = tbkPath

            ' Avoids a doubled backslash when tbkPath already ends with one.
            If exeFile.EndsWith("\") Then
                exeFile += "TBK2014.exe"
            Else
                exeFile += "\TBK2014.exe"
            End If
            MyProcess.StartInfo.FileName = exeFile

            If dataFile = "" Then
                MyProcess.StartInfo.Arguments = "-module=" + modul_namebetrachtet
            Else
                ' The file path is wrapped in quotes so a path containing spaces stays one
                ' argument.
                MyProcess.StartInfo.Arguments = "-module=" + modul_namebetrachtet + " -calculationFile=""" + dataFile + """"
            End If

            MyProcess.Start()
        ElseIf startEAssistantWithURL Then
            ' In free mode the URL is opened without searching for an already open module window.
            If free Then
                Dim address As String = GetCallPathFree(moduleName)
                OpenURL(address, False)
            Else
                If dataFile = "" Then
                    Dim address = GetCallPathModul(moduleName, "")
                    OpenURL(address, True)
                Else
                    Dim address = GetCallPathModul(moduleName, dataFile)
                    OpenURL(address, True)
                End If
            End If

        Else

            ' The native path passes no file; the data is parked in eadata and sent by
            ' PfTBKCallback once the module has started. An empty string or "---" means no data.
            If isJavaRuntimeLoaded Then
                If free Then
                    eadata = ""
                Else
                    If data <> "" And data <> "---" Then
                        Try
                            eadata = data
                        Catch ex As Exception
                            eadata = ""
                        End Try
                    Else
                        eadata = ""
                    End If
                End If
                OpenEassistantModul(modul_namebetrachtet)
            Else
                MsgBox(lang.getText("err_JavaRuntimeLoadError"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs on a worker task. On the first call, or after a failed create, it creates the session
    ''' with PfTBKCallback; later calls quit any module still open. It logs in only if needed, and
    ''' starts the module only when creation returned 0 and a login exists.
    ''' </summary>
    Public Sub OpenEassistantModul2(moduleName As String)
        Dim isConnected As Boolean
        If eaCreateRet <> 0 Then
            ' Storing the delegate in a module field keeps it referenced, so the garbage collector
            ' does not reclaim it while native code holds the callback.
            callback = AddressOf PfTBKCallback
            eaCreateRet = EA_create(domain, user, password, "ALL", IntPtr.Zero, callback)
        Else
            If Not String.IsNullOrWhiteSpace(TBK_getCurrentModuleName()) Then
                TBK_quit()
            End If
        End If
        isConnected = TBK_ea_IsLoggedIn()
        If Not isConnected Then
            isConnected = TBK_ea_login(user, password)
            If Not isConnected Then
                MsgBox(lang.getText("err_LoginEA"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
                Exit Sub
            End If
        End If
        If eaCreateRet = 0 And isConnected Then
            Try
                ' Open TBK Modul
                handleEA = TBK_startFromPlugin(Allgemeines.langtype, False)
                ' Width and height come from the stored rectangle; for example Left 100, Top 50,
                ' Right 900, Bottom 650 places an 800 by 600 window at (100, 50).
                SetWindowPos(CType(handleEA, IntPtr), CType(0, IntPtr), eaWindowRect.Left, eaWindowRect.Top, eaWindowRect.Right - eaWindowRect.Left, eaWindowRect.Bottom - eaWindowRect.Top, False)
                TBK_startModule(moduleName)

            Catch ex As Exception
                MsgBox(lang.getText("err_Modulstart"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
            End Try
        Else
            ' The message text shows the create return code in place of %0%.
            MsgBox(lang.getText("err_createEA").Replace("%0%", CStr(eaCreateRet)), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
        End If
    End Sub

    ''' <summary>
    ''' The executable variant opens a local PDF under help\&lt;langtype&gt;. Otherwise the help URL
    ''' opens without checking for open windows.
    ''' </summary>
    Public Sub OpenHelp()
        If tbkVersion Then
            Dim help = tbkPath + "\help\" + langtype + "\TBKHandbuch.pdf"
            OpenFile(help, 1)
        Else
            OpenURL(eassistanthelp)
        End If
    End Sub
    ''' <summary>
    ''' A return of 31 means no application is associated with the file. With typ 1 this shows the
    ''' PDF-specific message and exits, so the general message is not shown as well.
    ''' </summary>
    Public Sub OpenFile(ByRef adr As String, Optional ByVal typ As Integer = 0)
        Dim ret As Integer

        ret = ShellExecute(GetDesktopWindow(), "open", adr, "", "", 1)

        If ret = 31 And typ = 1 Then
            MsgBox(lang.getText("err_HelpPDFOpen"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
            Exit Sub
        End If
        If ret <= 32 Then
            MsgBox(lang.getText("err_HelpOpen"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Resets the shared window fields and, when check is set, enumerates top-level windows. If an
    ''' open module window is found, the user may close it (OK) or cancel, which opens nothing. The
    ''' address is then opened through the shell. Any runtime error jumps to L0 and ends the sub
    ''' silently.
    ''' </summary>
    Public Sub OpenURL(ByRef adr As String, Optional ByRef check As Boolean = False)
        Dim hWnd As Integer
        Dim i As Short
        ' start als globale Variable

        On Error GoTo L0
        ProjectMWindow = 0
        start = True
        foundOpenModul = False
        If check Then
            EnumWindows(AddressOf EnumWindowsProc, 0)
        End If
        ' Nothing opens unless earegistered is True; OpenEassistantModul sets it only around its
        ' registration call.
        If Not earegistered Then Exit Sub

        If foundOpenModul Then
            SetForegroundWindow(SwWindow)
            ' search for open modul in EAssistant
            If MsgBox(lang.getText("msg_open_modul") & vbCrLf & lang.getText("msg_close_or_not"), MsgBoxStyle.OkCancel, lang.getText("msg_close_modul")) = MsgBoxResult.Ok Then
                ' WM_CLOSE is posted, so it does not wait for the window to close; the one-second
                ' pause gives it time before the new one opens.
                PostMessage(eAWindow, WM_CLOSE, 0, 0)
                Pause(1.0)
            Else
                start = False
            End If
        End If

        If start Then
            ' backslashes to slashes
            For i = 1 To CShort(Len(adr))
                ' Each backslash becomes a slash of the same length, so the loop indices stay
                ' valid; for example "a\b" becomes "a/b".
                If Mid$(adr, i, 1) = "\" Then
                    adr = Left$(adr, i - 1) & "/" & Right$(adr, Len(adr) - i)
                End If
            Next i

            ' With check set and a Project Manager window found, the current foreground window
            ' becomes the owner and Project Manager is brought to the front first.
            If ProjectMWindow = 0 Or Not check Then
                hWnd = GetDesktopWindow()
            Else
                ' Project Manager ist offen
                hWnd = GetForegroundWindow()
                SetForegroundWindow(ProjectMWindow)
                Pause(1.0)
            End If
            ' open eassistant
            ShellExecute(hWnd, "open", adr, "", "", 1)
            Pause(1.0)
        End If
L0:
    End Sub
    ''' <summary>
    ''' Called once for each top-level window. Returning True continues the enumeration through all
    ''' windows, so when several titles match, the last one seen wins.
    ''' </summary>
    Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean

        EnumWindowsProc = True

        Dim iLength As Integer = GetWindowTextLength(hwnd)
        Dim strTitle As String = Space(iLength)
        ' The buffer holds iLength characters; passing iLength + 1 leaves room for the terminating
        ' null, so the full title is read.
        GetWindowText(hwnd, strTitle, iLength + 1)
        If InStr(strTitle, CADtypeSW) > 0 Then
            SwWindow = hwnd
        End If
        ' The title is lowercased and compared case-insensitively against a fixed lowercase title
        ' text.
        If InStr(strTitle.ToLower(), "eassistant - galbedor technology gmbh", CompareMethod.Text) > 0 Then
            foundOpenModul = True
            eAWindow = hwnd
        End If
        If InStr(strTitle, "Project Manager") > 0 Then
            ProjectMWindow = hwnd
        End If
    End Function
    ''' <summary>
    ''' Waits the given number of seconds while still processing window messages, and always returns
    ''' Nothing.
    ''' </summary>
    Public Function Pause(ByRef Pausenlänge As Double) As Object
        Dim aktZeit As Stopwatch
        aktZeit = Stopwatch.StartNew()
        ' Pausenlänge is in seconds. DoEvents keeps the add-in's message loop running while
        ' waiting; the short sleep between keeps the wait from using a whole processor core.
        Do While aktZeit.Elapsed.TotalSeconds < Pausenlänge
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop
        Pause = Nothing
    End Function
    ''' <summary>
    ''' Replaces only the first comma; "1,5" becomes "1.5", and "1,234,5" becomes "1.234,5". Because
    ''' Zeichen is ByRef and Mid$ assigns in place, the caller's variable is changed too.
    ''' </summary>
    Public Function Testdezimal(ByRef Zeichen As String) As String
        ' CHANGE COMMA TO POINT because String to Double and reverse conversion

        Dim Testchar As String
        Dim T As Short
        Testchar = ","
        T = CShort(InStr(1, Zeichen, Testchar))
        If T > 0 Then Mid$(Zeichen, T, 1) = "."
        Testdezimal = Zeichen
    End Function

    ''' <summary>
    ''' Calculation data waiting to be sent after module start; it is cleared once sent so it goes
    ''' out only once.
    ''' </summary>
    Public eadata As String
    Public tempDir As String

    ''' <summary>
    ''' Called by the native library with an event code. Code 3 sends any pending eadata, codes 4
    ''' and 6 record the window bounds, and code 5 and all other codes do nothing.
    ''' </summary>
    Public Sub PfTBKCallback(callee As IntPtr, eventType As Integer, moduleName As String, calculationData As String)
        Select Case eventType
            Case 3 ' AfterModuleStart = 3,
                If eadata <> "" Then
                    TBK_setCalculationDataWchar(eadata)
                    eadata = ""
                End If

            Case 4 'ModuleCalculationDataChanged = 4,

                GetWindowRectData()

            Case 5

            Case 6 'ModuleSaved = 6,
                GetWindowRectData()

        End Select
    End Sub

    ''' <summary>
    ''' Keeps the rectangle only when its height exceeds 100 and it is not at -32000,-32000, the
    ''' position Windows gives minimized windows. Accepted bounds are stored and then
    ''' SetEassistantNodeData is called; for example, a 40-pixel-high rectangle is ignored.
    ''' </summary>
    Private Sub GetWindowRectData()
        Dim r As RECT
        GetWindowRect(CType(handleEA, IntPtr), r)
        If Abs(r.Bottom - r.Top) > 100 And Not (r.Left = -32000 And r.Top = -32000) Then
            eaWindowRect = r
            SetEassistantNodeData()
        End If
    End Sub

    Public showManufactoringdataDialog As Boolean
    Public isJavaCheckDisabled As Boolean
    Public isJavaRuntimeLoaded As Boolean
    Public callback As pfTBKCallbackDelegate

    'Delegates used by DLL
    Delegate Sub pfTBKCallbackDelegate(callee As IntPtr, eventType As Integer, moduleName As String, <MarshalAs(UnmanagedType.LPWStr)> calculationData As String)

    ''' <summary>
    ''' With no user or password set, it offers registration, temporarily raising earegistered so
    ''' OpenURL does not return early. Otherwise it runs OpenEassistantModul2 on a thread-pool task
    ''' and awaits it. The calling thread stays responsive, and exceptions from the task are caught
    ''' here.
    ''' </summary>
    Async Sub OpenEassistantModul(moduleName As String)
        If user = "" Or password = "" Then
            If MsgBox(lang.getText("msg_data_eassistant1") + vbCrLf + lang.getText("msg_data_eassistant2") + vbCrLf + lang.getText("msg_data_eassistant3"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, lang.getText("msg_test_eassistant")) = MsgBoxResult.Yes Then
                earegistered = True
                OpenURL(register)
                earegistered = False
            End If
            Return
        End If
        Dim info = New FrmEaLoadingInfo
        info.StartPosition = FormStartPosition.CenterScreen
        info.TopMost = False
        ' The loading form appears only when a session still has to be created, since the first
        ' start takes longest.
        If eaCreateRet <> 0 Then
            info.Show()
        End If

        Try
            Await Task.Run(Sub() OpenEassistantModul2(moduleName))
        Catch ex As Exception
            MsgBox(lang.getText("err_Modulstart"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
        End Try
        If info.Visible Then
            info.Close()
        End If
    End Sub
End Module
End Namespace
