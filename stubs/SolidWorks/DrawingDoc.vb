' Stand-in for SolidWorks drawings: the drawing document with its sheet, views of parts, notes,
' tables and pictures, and the NewSelectionNotify event that a pick in the sheet raises. Nothing is
' rendered; the objects keep what the add-in writes into them.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    ''' <summary>The real event handler returns an Integer; VB events take Sub delegates only.</summary>
    Public Delegate Sub DDrawingDocEvents_NewSelectionNotifyEventHandler()

    Public Class DrawingDoc
        Inherits ModelDoc2
        Public Event NewSelectionNotify As DDrawingDocEvents_NewSelectionNotifyEventHandler
        Public ReadOnly Views As New List(Of View)
        Public ReadOnly Tables As New List(Of TableAnnotation)
        Public ReadOnly Notes As New List(Of Note)
        Public ReadOnly Pictures As New List(Of SketchPicture)
        Private ReadOnly sheet As Sheet

        Public Sub New(app As SldWorks, title As String)
            MyBase.New(app, title, swDocumentTypes_e.swDocDRAWING)
            sheet = New Sheet(Me, "Sheet1")
        End Sub

        Public Function GetCurrentSheet() As Object
            Return sheet
        End Function

        ''' <summary>The user's pick on the sheet at (X, Y) in metres.</summary>
        Public Sub ClickAt(X As Double, Y As Double)
            SelectionManager.Add(sheet, False, 0, New Double() {X, Y, 0})
        End Sub

        Friend Overrides Sub OnNewSelection()
            RaiseEvent NewSelectionNotify()
        End Sub

        ''' <summary>
        ''' ViewName and LocZ are ignored here, so the view records only the model, the point and a
        ''' generated name; SolidWorks uses ViewName to choose the model orientation (such as
        ''' *Front) of the new view.
        ''' </summary>
        Public Function CreateDrawViewFromModelView3(ModelName As String, ViewName As String, LocX As Double, LocY As Double, LocZ As Double) As View
            Dim view As New View(Me, "Drawing View" & (Views.Count + 1), ModelName, LocX, LocY)
            Views.Add(view)
            Return view
        End Function

        ''' <summary>
        ''' UseAnchorPoint, AnchorType and TableTemplate are ignored and every cell starts empty;
        ''' SolidWorks builds the table from the template file and, when UseAnchorPoint is True,
        ''' attaches it to the sheet's table anchor.
        ''' </summary>
        Public Function InsertTableAnnotation2(UseAnchorPoint As Boolean, X As Double, Y As Double, AnchorType As Integer, TableTemplate As String, Rows As Integer, Columns As Integer) As TableAnnotation
            Dim table As New TableAnnotation(X, Y, Rows, Columns)
            Tables.Add(table)
            Return table
        End Function

        Public Function InsertNote(Text As String) As Note
            Dim note As New Note(Me, Text)
            Notes.Add(note)
            Return note
        End Function

        Friend Overrides Function FindByID(name As String, type As String) As Object
            Select Case type.ToUpperInvariant()
                Case "DRAWINGVIEW"
                    Return Views.Find(Function(v) String.Equals(v.Name, name, StringComparison.OrdinalIgnoreCase))
                Case "NOTE"
                    Return Notes.Find(Function(n) String.Equals(n.GetName() & "@" & sheet.GetName(), name, StringComparison.OrdinalIgnoreCase))
                Case "SHEET"
                    Return If(String.Equals(name, sheet.GetName(), StringComparison.OrdinalIgnoreCase), sheet, Nothing)
            End Select
            Return MyBase.FindByID(name, type)
        End Function
    End Class

    Public Class Sheet
        Inherits Entity
        Private ReadOnly name As String

        Friend Sub New(doc As ModelDoc2, name As String)
            Me.Doc = doc
            Me.name = name
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelSHEETS
            End Get
        End Property

        Public Function GetName() As String
            Return name
        End Function
    End Class

    ''' <summary>A drawing view of a model, placed at a point of the sheet.</summary>
    Public Class View
        Inherits Entity
        Public ReadOnly Property Name As String
        Private ReadOnly modelName As String
        Public ReadOnly Position As Double()

        Friend Sub New(doc As ModelDoc2, name As String, modelName As String, x As Double, y As Double)
            Me.Doc = doc
            Me.Name = name
            Me.modelName = modelName
            Position = {x, y}
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelDRAWINGVIEWS
            End Get
        End Property

        Public Function GetReferencedModelName() As String
            Return modelName
        End Function
    End Class

    Public Class TextFormat
        Public Property CharHeight As Double = 0.0035
        Public Property CharHeightInPts As Integer = 10
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Underline As Boolean
        Public Property Vertical As Boolean
        Public Property TypeFaceName As String = "Arial"

        Friend Function Copy() As TextFormat
            Return DirectCast(MemberwiseClone(), TextFormat)
        End Function
    End Class

    Public Class Note
        Inherits Entity
        Private name As String = ""
        Private text As String
        Public Property Angle As Double
        Public Property Visible As Boolean = True
        Private ReadOnly annotation As New Annotation

        Friend Sub New(doc As ModelDoc2, text As String)
            Me.Doc = doc
            Me.text = text
        End Sub

        Friend Overrides ReadOnly Property SelectionType As Integer
            Get
                Return swSelectType_e.swSelNOTES
            End Get
        End Property

        Public Function GetName() As String
            Return name
        End Function

        Public Function SetName(NameIn As String) As Boolean
            name = NameIn
            Return True
        End Function

        Public Function GetText() As String
            Return text
        End Function

        Public Function SetText(TextIn As String) As Boolean
            text = TextIn
            Return True
        End Function

        ''' <summary>
        ''' Style and Size are ignored and the note is left unchanged, whereas SolidWorks turns the
        ''' note into a balloon of that style and size.
        ''' </summary>
        Public Function SetBalloon(Style As Integer, Size As Integer) As Boolean
            Return True
        End Function

        Public Function GetAnnotation() As Annotation
            Return annotation
        End Function
    End Class

    Public Class Annotation
        Private name As String = ""
        Private format As New TextFormat
        Public Property Color As Object
        Public ReadOnly Position As Double() = {0, 0, 0}

        Public Function SetPosition(X As Double, Y As Double, Z As Double) As Boolean
            Position(0) = X
            Position(1) = Y
            Position(2) = Z
            Return True
        End Function

        Public Function GetTextFormat(Index As Integer) As TextFormat
            Return format.Copy()
        End Function

        ''' <summary>
        ''' Index and UseDoc are ignored and the given format is always stored; in SolidWorks,
        ''' UseDoc True makes the annotation follow the document's default text format instead.
        ''' </summary>
        Public Function SetTextFormat(Index As Integer, UseDoc As Boolean, TextFormat As Object) As Boolean
            format = DirectCast(TextFormat, TextFormat).Copy()
            Return True
        End Function

        Public Function SetName(Name As String) As Boolean
            Me.name = Name
            Return True
        End Function
    End Class

    ''' <summary>A general table; a visible title adds a row above the others.</summary>
    Public Class TableAnnotation
        Public ReadOnly Position As Double()
        Private ReadOnly rows As New List(Of String())
        Private ReadOnly formats As New Dictionary(Of String, TextFormat)
        Private ReadOnly justifications As New Dictionary(Of String, Integer)
        Public ReadOnly RowHeights As New Dictionary(Of Integer, Double)
        Public ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)
        Public ReadOnly HiddenColumns As New HashSet(Of Integer)
        ''' <summary>Merged ranges as top row, left column, bottom row, right column.</summary>
        Public ReadOnly MergedCells As New List(Of Integer())
        Public Property BorderLineWeight As Integer
        Public Property GridLineWeight As Integer
        Public Property Title As String = ""
        Private titleShown As Boolean

        Friend Sub New(x As Double, y As Double, rowCount As Integer, columnCount As Integer)
            Position = {x, y}
            For i = 1 To rowCount
                rows.Add(New String(columnCount - 1) {})
            Next
        End Sub

        Public ReadOnly Property RowCount As Integer
            Get
                Return rows.Count
            End Get
        End Property

        Public ReadOnly Property ColumnCount As Integer
            Get
                Return If(rows.Count > 0, rows(0).Length, 0)
            End Get
        End Property

        Public Property TitleVisible As Boolean
            Get
                Return titleShown
            End Get
            Set(value As Boolean)
                If value And Not titleShown Then
                    Dim titleRow(ColumnCount - 1) As String
                    titleRow(0) = Title
                    rows.Insert(0, titleRow)
                    MergedCells.Add({0, 0, 0, ColumnCount - 1})
                End If
                titleShown = value
            End Set
        End Property

        Public Property Text(Row As Integer, Column As Integer) As String
            Get
                Return If(rows(Row)(Column), "")
            End Get
            Set(value As String)
                rows(Row)(Column) = value
            End Set
        End Property

        Public Property CellTextHorizontalJustification(Row As Integer, Column As Integer) As Integer
            Get
                Dim value As Integer
                justifications.TryGetValue(Row & "," & Column, value)
                Return value
            End Get
            Set(value As Integer)
                justifications(Row & "," & Column) = value
            End Set
        End Property

        Public Function GetCellTextFormat(Row As Integer, Column As Integer) As TextFormat
            Dim format As TextFormat = Nothing
            If formats.TryGetValue(Row & "," & Column, format) Then Return format.Copy()
            Return New TextFormat
        End Function

        Public Function SetCellTextFormat(Row As Integer, Column As Integer, UseDocTextFormat As Boolean, TextFormat As Object) As Boolean
            formats(Row & "," & Column) = DirectCast(TextFormat, TextFormat).Copy()
            Return True
        End Function

        Public Function SetRowHeight(Index As Integer, Height As Double, Options As Integer) As Boolean
            RowHeights(Index) = Height
            Return True
        End Function

        Public Function SetColumnWidth(Index As Integer, Width As Double, Options As Integer) As Boolean
            ColumnWidths(Index) = Width
            Return True
        End Function

        Public Function MergeCells(TopRow As Integer, LeftColumn As Integer, BottomRow As Integer, RightColumn As Integer) As Boolean
            MergedCells.Add({TopRow, LeftColumn, BottomRow, RightColumn})
            Return True
        End Function

        Public Property ColumnHidden(Index As Integer) As Boolean
            Get
                Return HiddenColumns.Contains(Index)
            End Get
            Set(value As Boolean)
                If value Then HiddenColumns.Add(Index) Else HiddenColumns.Remove(Index)
            End Set
        End Property
    End Class

    ''' <summary>A picture in a drawing sketch, with its size and origin in metres.</summary>
    Public Class SketchPicture
        Public ReadOnly FileName As String
        Private width As Double = 0.03
        Private height As Double = 0.02
        Public ReadOnly Origin As Double() = {0, 0}

        Friend Sub New(fileName As String)
            Me.FileName = fileName
        End Sub

        Public Sub GetSize(ByRef Width As Double, ByRef Height As Double)
            Width = Me.width
            Height = Me.height
        End Sub

        ''' <summary>
        ''' ScaleProportionally is ignored, so both sizes are stored exactly as given; SolidWorks
        ''' keeps the picture's aspect ratio when it is True.
        ''' </summary>
        Public Function SetSize(Width As Double, Height As Double, ScaleProportionally As Boolean) As Boolean
            Me.width = Width
            Me.height = Height
            Return True
        End Function

        Public Function SetOrigin(X As Double, Y As Double) As Boolean
            Origin(0) = X
            Origin(1) = Y
            Return True
        End Function
    End Class

End Namespace
