' Stand-in for the SolidWorks application object (SolidWorks.Interop.sldworks.SldWorks). It is not a
' CAD system: it keeps the open documents, user preferences, menus and attribute definitions that
' the add-in uses, so that a job's result can be read back. Written from the add-in's calls.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class SldWorks
        ''' <summary>Open documents in the order they were opened or made.</summary>
        Public ReadOnly Documents As New List(Of ModelDoc2)
        Private activeDocument As ModelDoc2
        Private ReadOnly toggles As New Dictionary(Of Integer, Boolean)
        Private ReadOnly preferenceStrings As New Dictionary(Of Integer, String) From {
            {swUserPreferenceStringValue_e.swDefaultTemplatePart, "templates\Part.prtdot"},
            {swUserPreferenceStringValue_e.swDefaultTemplateDrawing, "templates\Drawing.drwdot"}}
        Private ReadOnly counters As New Dictionary(Of String, Integer)
        Private ReadOnly statusFrame As New Frame
        Private callbacks As Object
        ''' <summary>The menus and items added by the add-in, for each document type.</summary>
        Public ReadOnly Menus As New List(Of MenuEntry)

        Public Property Visible As Boolean

        ''' <summary>Raised when documents are opened, closed or activated (for the host window).</summary>
        Public Event DocumentsChanged()

        Public ReadOnly Property ActiveDoc As Object
            Get
                Return activeDocument
            End Get
        End Property

        Public Function RevisionNumber() As String
            Return "35.0.0"
        End Function

        Public Function Frame() As Frame
            Return statusFrame
        End Function

        ''' <summary>A part from a .prtdot template, a drawing from a .drwdot template, otherwise Nothing.</summary>
        Public Function NewDocument(TemplateName As String, PaperSize As Integer, Width As Double, Height As Double) As Object
            Dim doc As ModelDoc2
            If TemplateName Is Nothing Then Return Nothing
            If TemplateName.EndsWith(".prtdot", StringComparison.OrdinalIgnoreCase) Then
                doc = New PartDoc(Me, "Part" & NextNumber("Part"))
            ElseIf TemplateName.EndsWith(".drwdot", StringComparison.OrdinalIgnoreCase) Then
                doc = New DrawingDoc(Me, "Draw" & NextNumber("Draw"))
            Else
                Return Nothing
            End If
            AddDocument(doc)
            Return doc
        End Function

        Friend Function NextNumber(prefix As String) As Integer
            Dim n As Integer
            counters.TryGetValue(prefix, n)
            counters(prefix) = n + 1
            Return n + 1
        End Function

        Public Sub AddDocument(doc As ModelDoc2)
            Documents.Add(doc)
            activeDocument = doc
            RaiseEvent DocumentsChanged()
        End Sub

        Public Function GetUserPreferenceStringValue(UserPreferenceValue As Integer) As String
            Dim value As String = ""
            preferenceStrings.TryGetValue(UserPreferenceValue, value)
            Return value
        End Function

        Public Function SetUserPreferenceStringValue(UserPreferenceValue As Integer, Value As String) As Boolean
            preferenceStrings(UserPreferenceValue) = Value
            Return True
        End Function

        Public Function GetUserPreferenceToggle(UserPreferenceToggle As Integer) As Boolean
            Dim value As Boolean
            toggles.TryGetValue(UserPreferenceToggle, value)
            Return value
        End Function

        Public Sub SetUserPreferenceToggle(UserPreferenceToggle As Integer, OnFlag As Boolean)
            toggles(UserPreferenceToggle) = OnFlag
        End Sub

        Public Function DefineAttribute(Name As String) As AttributeDef
            Return New AttributeDef(Name)
        End Function

        ''' <summary>Finds an open document by its path or its title.</summary>
        Public Function GetOpenDocumentByName(DocumentName As String) As Object
            For Each doc In Documents
                If String.Equals(doc.GetPathName(), DocumentName, StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(doc.GetTitle(), DocumentName, StringComparison.OrdinalIgnoreCase) Then Return doc
            Next
            Return Nothing
        End Function

        Public Function ActivateDoc2(Name As String, Silent As Boolean, ByRef Errors As Integer) As Object
            Dim doc As ModelDoc2 = GetOpenDocumentByName(Name)
            If doc Is Nothing Then
                Errors = 1
                Return Nothing
            End If
            activeDocument = doc
            RaiseEvent DocumentsChanged()
            Return doc
        End Function

        Public Sub CloseDoc(Name As String)
            Dim doc As ModelDoc2 = GetOpenDocumentByName(Name)
            If doc Is Nothing Then Return
            Documents.Remove(doc)
            If activeDocument Is doc Then activeDocument = If(Documents.Count > 0, Documents(Documents.Count - 1), Nothing)
            RaiseEvent DocumentsChanged()
        End Sub

        ''' <summary>An open document is returned as it is; otherwise the file is read in the stand-in's format.</summary>
        Public Function OpenDoc3(FileName As String, Type As Integer, [ReadOnly] As Boolean, ViewOnly As Boolean, RapidDraft As Boolean, Silent As Boolean, ByRef Errors As Integer) As Object
            Dim doc As ModelDoc2 = GetOpenDocumentByName(FileName)
            If doc Is Nothing Then
                doc = DocumentFile.Load(Me, FileName)
                If doc Is Nothing Then
                    Errors = 2
                    Return Nothing
                End If
                Documents.Add(doc)
            End If
            activeDocument = doc
            RaiseEvent DocumentsChanged()
            Return doc
        End Function

        Public Sub DocumentVisible(Visible As Boolean, Type As Integer)
        End Sub

        Public Function GetMathUtility() As MathUtility
            Return New MathUtility
        End Function

        Public Function SetAddinCallbackInfo(ModuleHandle As Long, AddinCallbacks As Object, Cookie As Integer) As Boolean
            callbacks = AddinCallbacks
            Return True
        End Function

        ''' <summary>Adds a menu ("Menu" or "Submenu@Menu") once per document type.</summary>
        Public Function AddMenu(DocumentType As Integer, Menu As String, Position As Integer) As Integer
            Dim index = Menus.FindIndex(Function(m) m.DocumentType = DocumentType And m.Path = Menu)
            If index >= 0 Then Return index
            Menus.Add(New MenuEntry With {.DocumentType = DocumentType, .Path = Menu})
            Return Menus.Count - 1
        End Function

        ''' <summary>Adds an item "Text@Menu" whose callback and update method the add-in names.</summary>
        Public Function AddMenuItem2(DocumentType As Integer, Cookie As Integer, MenuItem As String, Position As Integer, MenuCallback As String, MenuEnableMethod As String, HintString As String) As Boolean
            Menus.Add(New MenuEntry With {.DocumentType = DocumentType, .Path = MenuItem, .Callback = MenuCallback, .Update = MenuEnableMethod})
            Return True
        End Function

        ''' <summary>Removes the menu with everything in it from one document type.</summary>
        Public Function RemoveMenu(DocType As Integer, MenuItemString As String, CallbackFcnAndModule As String) As Boolean
            Return Menus.RemoveAll(Function(m) m.DocumentType = DocType And (m.Path = MenuItemString Or m.Path.EndsWith("@" & MenuItemString))) > 0
        End Function

        ''' <summary>What SolidWorks does for a menu item: calls the add-in's method of that name.</summary>
        Public Function RunCallback(name As String) As Object
            Return CallByName(callbacks, name, CallType.Method)
        End Function
    End Class

    ''' <summary>A menu (no callback) or menu item of the add-in; Path is "Text@Menu@...".</summary>
    Public Class MenuEntry
        Public DocumentType As Integer
        Public Path As String
        Public Callback As String
        Public Update As String
    End Class

    ''' <summary>The main window's frame; the add-in writes prompts to its status bar.</summary>
    Public Class Frame
        Public StatusBarText As String = ""

        Public Sub SetStatusBarText(Text As String)
            StatusBarText = Text
        End Sub
    End Class

End Namespace
