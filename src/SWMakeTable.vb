' Builds a table annotation on a SolidWorks drawing from an XML style file, optionally with a
' picture placed beside, above or below it. MakeTable finds the style file in the user's
' application-data folder, copying it from the install folder when it is missing. It then reads
' the fonts, the table layout (the TABLE, COLUMNTYPE, ROWTYPE and CELLTYPE children of TABLETYPE)
' and the visible DATA/INSERT rows. Next it inserts the table and writes the title, an optional
' header row and one row per visible INSERT, applying per-cell fonts and merges, then hides
' columns and positions the picture. Cell text comes from lang.getText, literal text, GetTableData
' (version 1 files) or XPath lookups through xPathNavigator. InitXPathNavigator must set up
' xPathNavigator before any XPath value is read, and it is cleared afterwards.
Imports System.Environment
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports System.Xml
Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices

Namespace SyroTec
Partial Module SW
    ''' <summary>
    ''' x and y are the top-left anchor for the table, or for the picture when that sits left or
    ''' top. typ picks the default style file and is passed on to GetTableData,
    ''' ReplaceControlCharacter and InitXPathNavigator. A non-empty templateFileName overrides typ
    ''' for choosing the file. Failures are not returned to the caller: any exception ends in a
    ''' message box, and whatever was already inserted into the drawing stays there.
    ''' </summary>
    Private Sub MakeTable(ByRef drawing As DrawingDoc, ByRef x As Double, ByRef y As Double, ByRef typ As Integer, ByRef templateFileName As String)
        Dim rowNumber, cell, insertCount As Integer
        Dim showheadline, usingUserStyle, hasHeaderRow As Boolean
        Dim valueName, styleFile, styleName, filename As String
        Dim headlineValue As String = ""
        Dim headlineFont, borderwidth, gridwidth As Integer
        Dim version, defaultsize As Double
        Dim fnt As TextFormat = Nothing
        Dim xnodes, celldata As XmlNodeList
        Dim attributes As XmlAttribute = Nothing
        Dim tableFontNode As XmlNode
        Dim tableTypeNodes As XmlNodeList
        Dim tableTypeNode, tableNode, rowNode, cellNode, columnNode, insertRowNode As XmlNode
        Dim fontNode As XmlNode = Nothing
        Dim styleformat, cellType As String
        Dim columnList As List(Of XmlNode) = Nothing
        Dim rowList As List(Of XmlNode) = Nothing
        Dim cellList As List(Of XmlNode) = Nothing
        Dim fontList As List(Of XmlNode) = Nothing
        Dim insertList As New List(Of XmlNode)
        Dim columnNameList As New List(Of XmlNode)
        Dim dataList As List(Of XmlNode) = Nothing
        Dim tbkTable As TableAnnotation
        Dim styleXcolumnNode As XmlNode = Nothing
        Dim styleXCellFormatNode As XmlNode = Nothing
        Dim tableheadlinejustification As swTextJustification_e = swTextJustification_e.swTextJustificationNone
        Dim sketchPic As SketchPicture = Nothing
        Dim image As String = ""
        Dim cellValue As String
        Dim usePointFont As Boolean
        Dim colFontIDList As String
        Dim rowID As Integer
        Dim contentHidden As New List(Of String)
        Dim headlinetextstyle As String = ""
        Dim cellFormat As String = ""
        Dim fontSize As Double
        Dim fontBold, fontItalic, fontUnderline, fontVertical As Boolean
        Dim fontName As String = ""
        Dim cellFontIDList As New List(Of Integer)
        Dim iCol As Integer
        Dim cellFontID As Integer
        Dim value As String
        Dim j As Int16
        Dim fromcell, tocell As String()
        Dim iFromcell, iTocell As Integer

        ' rowheight sums the heights (in metres) of the title, header and data rows, so that a
        ' picture placed at the bottom can be put under the last row.
        Dim rowheight As Double = 0
        Dim tablewidth As Double
        Dim insertRowHeight As Double = 0
        Dim picheight As Double = 0
        Dim cellnodeheight As Double
        Dim picwidth As Double = 0
        ' Without an IMAGE node in a version 2 file, the picture goes to the right of the table
        ' with a 1 mm gap (0.001 m).
        Dim imageposition As String = "right"
        Dim imagemargin As Double = 0.001
        ' imageShift moves the table right and tableShift moves it down to make room for a picture
        ' on the left or on top; both stay 0 for right and bottom.
        Dim imageShift As Double = 0
        Dim tableShift As Double = 0

        Try

            ' The folder path ends in a backslash so that style and image file names can be
            ' appended to it directly.
            filename = Environment.GetFolderPath(SpecialFolder.ApplicationData) + "\eAssistant\"

            ' A template name is given without its extension; ".xml" is added here.
            If (templateFileName IsNot Nothing) AndAlso (templateFileName.Length > 0) Then
                styleName = templateFileName + ".xml"
            Else
                ' Values of typ not listed below, such as 2, fall through to the check on
                ' bevelgear.modulName to choose between the two remaining files.
                If typ = 0 Then 'Zahnrad
                    styleName = "Manufacturingdata.xml"
                ElseIf typ = 1 Then 'ZW
                    styleName = "ManufacturingdataZW.xml"
                ElseIf typ = 3 Then 'Einzelrad
                    styleName = "ManufacturingdataEinzelrad.xml"
                ElseIf typ = 4 Then 'Zahnstange
                    styleName = "ManufacturingdataZahnstange.xml"
                ElseIf typ = 5 Then 'Zahnstange Ritzel
                    styleName = "ManufacturingdataZahnstangeRitzel.xml"
                ElseIf typ = 6 Then 'Planetengetriebe
                    styleName = "ManufacturingdataGearTrain.xml"
                ElseIf typ = 8 Then 'Verzahnungsdaten
                    styleName = "Manufacturingdata.xml"
                ElseIf typ = 7 Then 'Hirth
                    styleName = "ManufacturingdataHirth.xml"
                ElseIf bevelgear.modulName = ClBevelgear.SPIRALMODULNAME Then 'Kegelrad
                    styleName = "ManufacturingdataSpiralBG.xml"
                Else
                    styleName = "ManufacturingdataBG.xml"
                End If
            End If

            styleFile = filename + styleName
            If Not Directory.Exists(filename) Then
                Directory.CreateDirectory(filename)
            End If
            ' The file is copied only when it is missing, so a user-edited copy in the
            ' application-data folder is kept. If the install folder lacks the file, File.Copy
            ' throws and the catch block reports it.
            If Not File.Exists(styleFile) Then
                File.Copy(My.Application.Info.DirectoryPath + "\" + styleName, styleFile)
            End If

            usePointFont = False

            ' Dir returns an empty string when no file matches, so the whole table build is
            ' skipped if the style file still does not exist.
            If Dir(styleFile) <> "" Then
                Dim doc As New XmlDocument
                doc.Load(styleFile)
                xnodes = doc.GetElementsByTagName("FONTTYPE")

                If xnodes IsNot Nothing Then
                    ' Attribute strings are assigned to Boolean variables through VB's implicit
                    ' string-to-Boolean conversion, so values like "True" or "False" are expected.
                    ' If the userstyle attribute is missing, GetNamedItem returns Nothing and
                    ' reading its Value throws.
                    usingUserStyle = xnodes(0).Attributes.GetNamedItem("userstyle").Value
                    ' charHeightInPts is optional. When it is true, FONT sizes are applied as
                    ' points; otherwise they are millimetres and are divided by 1000 when applied.
                    attributes = xnodes(0).Attributes.GetNamedItem("charHeightInPts")
                    If attributes IsNot Nothing Then usePointFont = attributes.Value
                    xnodes = xnodes(0).ChildNodes

                    fontList = New List(Of XmlNode)
                    ' Only FONT children are kept. The headline, header and data cells later look
                    ' them up by their id attribute.
                    For Each tableFontNode In xnodes
                        If tableFontNode.Name = "FONT" Then fontList.Add(tableFontNode)
                    Next
                End If

                xnodes = doc.GetElementsByTagName("DATA")
                If xnodes IsNot Nothing Then
                    ' A missing version attribute counts as 1. A version of 1 or less uses the
                    ' legacy attribute layout (TABLE attributes, col1..colN on INSERT); anything
                    ' higher uses HEADLINE/IMAGE child nodes and typed cell children.
                    If xnodes(0).Attributes.GetNamedItem("version") IsNot Nothing Then
                        version = Val(xnodes(0).Attributes.GetNamedItem("version").Value)
                    Else
                        version = 1
                    End If
                End If

                ' This must run before the HEADLINE and cell XPath lookups below, because both
                ' read xPathNavigator.
                If version > 1 Then
                    InitXPathNavigator(typ)
                End If

                ' Only the first TABLETYPE element is read. Its children set the table, column,
                ' row and cell definitions, whatever order they appear in.
                tableTypeNodes = doc.GetElementsByTagName("TABLETYPE")

                If tableTypeNodes IsNot Nothing Then
                    xnodes = tableTypeNodes(0).ChildNodes
                    If xnodes IsNot Nothing Then
                        For Each tableTypeNode In xnodes
                            Select Case tableTypeNode.Name
                                Case "TABLE"
                                    If version <= 1 Then
                                        headlineValue = lang.getText(tableTypeNode.Attributes.GetNamedItem("headline").Value)
                                        ' For typ 2 only, the headline gets ": " and the
                                        ' GetTableData value for bevelgear_toothTraceName appended
                                        ' to it.
                                        If typ = 2 Then headlineValue = headlineValue + ": " + GetTableData("bevelgear_toothTraceName", typ)
                                        attributes = tableTypeNode.Attributes.GetNamedItem("showheadline")
                                        If attributes IsNot Nothing Then
                                            showheadline = attributes.Value
                                        Else
                                            showheadline = True
                                        End If
                                        headlineFont = Convert.ToInt32(tableTypeNode.Attributes.GetNamedItem("font").Value)
                                        attributes = tableTypeNode.Attributes.GetNamedItem("headlineHeight")
                                        If attributes IsNot Nothing Then
                                            ' The headline height is stored in millimetres and
                                            ' converted to metres, with a default of 5 mm (0.005).
                                            ' For example, headlineHeight="6" gives a title row
                                            ' 0.006 high.
                                            defaultsize = CDbl(attributes.Value) / 1000
                                        Else
                                            defaultsize = 0.005
                                        End If
                                        If tableTypeNode.Attributes.GetNamedItem("image") IsNot Nothing Then
                                            image = tableTypeNode.Attributes.GetNamedItem("image").Value
                                        End If
                                    Else
                                        ' In version 2 files, HEADLINE and IMAGE children replace
                                        ' the TABLE attributes that version 1 files use; other
                                        ' children are ignored.
                                        celldata = tableTypeNode.ChildNodes
                                        If celldata IsNot Nothing Then
                                            For i = 0 To celldata.Count - 1
                                                tableNode = celldata.Item(i)
                                                If tableNode.Name = "HEADLINE" Then
                                                    ' When visible is false, the headline text is not
                                                    ' resolved. The font and height attributes are still
                                                    ' read, and font is required.
                                                    showheadline = tableNode.Attributes.GetNamedItem("visible").Value
                                                    If showheadline Then
                                                        headlinetextstyle = tableNode.Attributes.GetNamedItem("type").Value
                                                        headlineValue = tableNode.Attributes.GetNamedItem("value").Value
                                                        ' The type attribute decides how value is read:
                                                        ' "lang" translates it, "xpath" evaluates it against
                                                        ' the navigator after ReplaceControlCharacter, and
                                                        ' "text" or any other type uses it as literal text.
                                                        If headlinetextstyle = "lang" Then
                                                            headlineValue = lang.getText(tableNode.Attributes.GetNamedItem("value").Value)
                                                        ElseIf headlinetextstyle = "text" Then
                                                            headlineValue = tableNode.Attributes.GetNamedItem("value").Value
                                                        ElseIf headlinetextstyle = "xpath" Then
                                                            valueName = ReplaceControlCharacter(tableNode.Attributes.GetNamedItem("value").Value, typ)
                                                            headlineValue = GetValueFromXpath(xPathNavigator, valueName)
                                                        Else
                                                            headlineValue = tableNode.Attributes.GetNamedItem("value").Value
                                                        End If
                                                    End If
                                                    headlineFont = Convert.ToInt32(tableNode.Attributes.GetNamedItem("font").Value)
                                                    attributes = tableNode.Attributes.GetNamedItem("height")
                                                    If attributes IsNot Nothing Then
                                                        defaultsize = CDbl(attributes.Value) / 1000
                                                    Else
                                                        defaultsize = 0.005
                                                    End If
                                                ElseIf tableNode.Name = "IMAGE" Then
                                                    ' filename, position and margin are required, while
                                                    ' height and width are optional. If either size is
                                                    ' left at 0, the picture's own size is read back
                                                    ' after insertion.
                                                    image = tableNode.Attributes.GetNamedItem("filename").Value
                                                    imageposition = tableNode.Attributes.GetNamedItem("position").Value
                                                    imagemargin = (Val(tableNode.Attributes.GetNamedItem("margin").Value)) / 1000
                                                    attributes = tableNode.Attributes.GetNamedItem("height")
                                                    If attributes IsNot Nothing Then
                                                        picheight = (Val(tableNode.Attributes.GetNamedItem("height").Value)) / 1000
                                                    End If
                                                    attributes = tableNode.Attributes.GetNamedItem("width")
                                                    If attributes IsNot Nothing Then
                                                        picwidth = (Val(tableNode.Attributes.GetNamedItem("width").Value) / 1000)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' borderwidth is required on the TABLE node in both versions,
                                    ' and reading it throws if it is absent. gridwidth falls back
                                    ' to 1.
                                    borderwidth = Convert.ToInt32(tableTypeNode.Attributes.GetNamedItem("borderwidth").Value)
                                    attributes = tableTypeNode.Attributes.GetNamedItem("gridwidth")
                                    If attributes IsNot Nothing Then
                                        gridwidth = attributes.Value
                                    Else
                                        gridwidth = 1
                                    End If
                                Case "COLUMNTYPE"
                                    ' The COLUMNTYPE node is kept so that its optional headerRow
                                    ' attribute can choose the ROW used for the header row.
                                    styleXcolumnNode = tableTypeNode
                                    celldata = tableTypeNode.ChildNodes
                                    'Spaltenformate ermitteln
                                    columnList = New List(Of XmlNode)
                                    For Each columnNode In celldata
                                        If columnNode.Name = "COLUMN" Then columnList.Add(columnNode)
                                    Next
                                Case "ROWTYPE"
                                    celldata = tableTypeNode.ChildNodes
                                    'Musterzeile ermitteln
                                    rowList = New List(Of XmlNode)
                                    For Each rowNode In celldata
                                        If rowNode.Name = "ROW" Then rowList.Add(rowNode)
                                    Next
                                Case "CELLTYPE"
                                    celldata = tableTypeNode.ChildNodes
                                    'Zelleigenschaften
                                    cellList = New List(Of XmlNode)
                                    For Each cellNode In celldata
                                        If cellNode.Name = "CELL" Then cellList.Add(cellNode)
                                    Next
                            End Select
                        Next
                    End If
                End If

                ' The image name is relative. A copy from the install folder is made only when the
                ' application-data folder has no file of that name and the install folder has one.
                If image.Length > 0 Then
                    'Grafik aus install Ordner in ApplikationData kopieren
                    If (Not System.IO.File.Exists(filename + image)) AndAlso (System.IO.File.Exists(My.Application.Info.DirectoryPath + "\" + image)) Then
                        File.Copy(My.Application.Info.DirectoryPath + "\" + image, filename + image)
                    End If
                    If System.IO.File.Exists(filename + image) Then
                        ' InsertSketch(True) toggles sketch editing. The first call opens a sketch
                        ' to hold the picture and the second call closes it again.
                        drawing.SketchManager.InsertSketch(True)
                        sketchPic = drawing.SketchManager.InsertSketchPicture2((filename + image), False)
                        ' GetSize writes the picture's actual size back into picwidth and
                        ' picheight, so the placement code at the end uses real dimensions. If
                        ' both sizes were given, the picture is resized to them instead.
                        If ((picwidth = 0) Or (picheight = 0)) Then
                            sketchPic.GetSize(picwidth, picheight)
                        Else
                            sketchPic.SetSize(picwidth, picheight, True)
                        End If
                        drawing.SketchManager.InsertSketch(True)
                    End If
                End If

                ' columnCount counts every COLUMN, visible or hidden, because hidden columns
                ' still become table columns and are only hidden at the end. tablewidth sums only
                ' the visible widths and is used to place an image on the right. A header row is
                ' added when any visible column has a non-empty header.
                Dim columnCount = 0
                If columnList IsNot Nothing Then
                    insertCount = 0
                    hasHeaderRow = False
                    For Each columnNode In columnList
                        If columnNode.Name = "COLUMN" Then
                            If columnNode.Attributes.GetNamedItem("visible").Value Then
                                If (columnNode.Attributes.GetNamedItem("header").Value <> "") And Not (hasHeaderRow) Then hasHeaderRow = True
                                tablewidth = tablewidth + (Val(columnNode.Attributes.GetNamedItem("width").Value)) / 1000
                            Else
                                ' Hidden columns are recorded by id. They are still created, sized
                                ' and filled, and are hidden only after all rows are written.
                                contentHidden.Add(columnNode.Attributes.GetNamedItem("id").Value)
                            End If
                            columnNameList.Add(columnNode)
                        End If
                        columnCount = columnCount + 1
                    Next
                End If

                ' Version 1 tables are capped at four columns. For example, six COLUMN entries in
                ' a version 1 file give a four-column table built from the first four entries in
                ' columnNameList.
                If (columnCount > 4) And (version <= 1) Then
                    columnCount = 4
                End If

                ' add row information
                xnodes = doc.GetElementsByTagName("DATA")
                ' Only INSERT nodes whose visible attribute converts to True become table rows, in
                ' document order; invisible ones get no row at all.
                If xnodes IsNot Nothing Then
                    xnodes = xnodes(0).ChildNodes
                    dataList = New List(Of XmlNode)
                    For Each tableNode In xnodes
                        If tableNode.Name = "INSERT" Then
                            If tableNode.Attributes.GetNamedItem("visible").Value Then
                                dataList.Add(tableNode)
                            End If
                        End If
                    Next
                    For Each tableNode In dataList
                        If tableNode.Name = "INSERT" Then
                            ' insertCount is the number of data rows, and it sets the row count
                            ' passed to InsertTableAnnotation2.
                            insertCount = insertCount + 1
                            rowNumber = Convert.ToInt32(tableNode.Attributes.GetNamedItem("row").Value)
                            For Each rowNode In rowList
                                If Convert.ToInt32(rowNode.Attributes.GetNamedItem("id").Value) = rowNumber Then
                                    Exit For
                                End If
                            Next
                            insertList.Add(tableNode)
                        End If
                    Next
                End If

                ' The headline font is the FONT whose id equals the font attribute read from TABLE
                ' or HEADLINE. If no FONT matches, reading its attributes throws.
                If usingUserStyle Then
                    For Each tableFontNode In fontList
                        If Convert.ToInt32(tableFontNode.Attributes.GetNamedItem("id").Value) = headlineFont Then
                            fontNode = tableFontNode
                            Exit For
                        End If
                    Next
                    fontSize = Val(fontNode.Attributes.GetNamedItem("size").Value)
                    fontBold = fontNode.Attributes.GetNamedItem("bold").Value
                    fontItalic = fontNode.Attributes.GetNamedItem("italic").Value
                    fontUnderline = fontNode.Attributes.GetNamedItem("underlined").Value
                    fontVertical = fontNode.Attributes.GetNamedItem("vertical").Value
                    fontName = fontNode.Attributes.GetNamedItem("name").Value
                    attributes = fontNode.Attributes.GetNamedItem("justification")
                    If attributes IsNot Nothing Then
                        ' Only the exact strings "left", "center" and "right" map to a
                        ' justification; any other value, or no attribute, gives
                        ' swTextJustificationNone.
                        If attributes.Value = "left" Then
                            tableheadlinejustification = swTextJustification_e.swTextJustificationLeft
                        ElseIf attributes.Value = "center" Then
                            tableheadlinejustification = swTextJustification_e.swTextJustificationCenter
                        ElseIf attributes.Value = "right" Then
                            tableheadlinejustification = swTextJustification_e.swTextJustificationRight
                        Else
                            tableheadlinejustification = swTextJustification_e.swTextJustificationNone
                        End If
                    Else
                        tableheadlinejustification = swTextJustification_e.swTextJustificationNone
                    End If
                End If

                ' For example, a 0.03 m wide picture with a 0.001 m margin on the left moves the
                ' table to x + 0.031. A 0.02 m high picture on top moves it to y - 0.021.
                Select Case imageposition
                    Case "left"
                        imageShift = imagemargin + picwidth
                    Case "top"
                        tableShift = imagemargin + picheight
                    Case Else
                        imageShift = 0
                        tableShift = 0
                End Select

                ' The header row adds one row to the count. The title row is not counted here; it
                ' comes from TitleVisible below.
                If hasHeaderRow Then
                    tbkTable = drawing.InsertTableAnnotation2(False, x + imageShift, y - tableShift, swBOMConfigurationAnchorType_e.swBOMConfigurationAnchor_TopLeft, "", insertCount + 1, columnCount)
                Else
                    tbkTable = drawing.InsertTableAnnotation2(False, x + imageShift, y - tableShift, swBOMConfigurationAnchorType_e.swBOMConfigurationAnchor_TopLeft, "", insertCount, columnCount)
                End If

                tbkTable.BorderLineWeight = borderwidth
                tbkTable.GridLineWeight = gridwidth

                ' Every column, hidden or not, gets its width from the matching entry of
                ' columnNameList, converted from millimetres to metres.
                For columnNumber = 0 To columnCount - 1
                    tbkTable.SetColumnWidth(columnNumber, (Val(columnNameList(columnNumber).Attributes.GetNamedItem("width").Value)) / 1000, swTableRowColChange_e.swTableRowColChange_TableSizeCanChange)
                Next

                ' cell is the index of the first row after the title and header. It is 0, plus 1
                ' when the title is shown, plus 1 when there is a header row, and data row i is
                ' written to row i + cell. For example, with a title and a header, the first
                ' INSERT lands in row 2.
                cell = 0

                If showheadline Then

                    ' The title's height and font are set through row 0 and cell (0, 0), which the
                    ' code treats as the title row once a title is shown.
                    tbkTable.Title = headlineValue

                    tbkTable.SetRowHeight(0, defaultsize, swTableRowColChange_e.swTableRowColChange_TableSizeCanChange)
                    rowheight = defaultsize

                    tbkTable.TitleVisible = True
                    If usingUserStyle Then
                        fnt = tbkTable.GetCellTextFormat(0, 0)
                        tbkTable.CellTextHorizontalJustification(0, 0) = tableheadlinejustification
                        fnt.Vertical = fontVertical
                        fnt.Bold = fontBold
                        fnt.Italic = fontItalic
                        fnt.Underline = fontUnderline
                        fnt.TypeFaceName = fontName
                        If usePointFont Then
                            fnt.CharHeightInPts = fontSize
                        Else
                            fnt.CharHeight = fontSize / 1000
                        End If

                        tbkTable.SetCellTextFormat(0, 0, False, fnt)
                    End If
                    cell = 1
                End If

                ' The header row's ROW is chosen by COLUMNTYPE's headerRow attribute, or else by
                ' the row attribute of the first column. That ROW's cell attribute then selects
                ' the CELL whose font list gives one font id per column.
                If hasHeaderRow Then
                    'txt-Feld bestimmen
                    attributes = styleXcolumnNode.Attributes.GetNamedItem("headerRow")
                    If attributes Is Nothing Then
                        columnNode = columnList(0)
                        attributes = columnNode.Attributes.GetNamedItem("row")
                    End If
                    rowNumber = Convert.ToInt32(attributes.Value)
                    For Each rowNode In rowList
                        If Convert.ToInt32(rowNode.Attributes.GetNamedItem("id").Value) = rowNumber Then
                            Exit For
                        End If
                    Next
                    cellFontID = Convert.ToInt32(rowNode.Attributes.GetNamedItem("cell").Value)
                    For Each cellNode In cellList
                        If Convert.ToInt32(cellNode.Attributes.GetNamedItem("id").Value) = cellFontID Then
                            Exit For
                        End If
                    Next
                    ' The font list is split at ";", and each id must be followed by a semicolon
                    ' to be kept. For example, "1;2;3;" gives [1, 2, 3], while "1;2;3" gives only
                    ' [1, 2].
                    colFontIDList = cellNode.Attributes.GetNamedItem("font").Value
                    rowID = 0
                    For i = 0 To colFontIDList.Length - 1
                        If (colFontIDList(i) = ";") Then
                            cellFontIDList.Add(Convert.ToInt32(colFontIDList.Substring(rowID, i - rowID)))
                            rowID = i + 1
                        End If
                    Next
                    ' Columns with an empty header are left blank and get no font. Non-empty
                    ' headers are translated with lang.getText.
                    For iCol = 0 To columnCount - 1
                        columnNode = columnNameList(iCol)
                        value = columnNode.Attributes.GetNamedItem("header").Value
                        If (value <> "") Then
                            If usingUserStyle Then
                                ' The font id is taken by column index, so the list needs at least
                                ' columnCount entries when user styles are on.
                                cellFontID = cellFontIDList(iCol)
                                For Each fontNode In fontList
                                    If Convert.ToInt32(fontNode.Attributes.GetNamedItem("id").Value) = cellFontID Then
                                        Exit For
                                    End If
                                Next
                                fontBold = fontNode.Attributes.GetNamedItem("bold").Value
                                fontItalic = fontNode.Attributes.GetNamedItem("italic").Value
                                fontUnderline = fontNode.Attributes.GetNamedItem("underlined").Value
                                fontVertical = fontNode.Attributes.GetNamedItem("vertical").Value
                                fontSize = Val(fontNode.Attributes.GetNamedItem("size").Value)
                                fontName = fontNode.Attributes.GetNamedItem("name").Value
                                attributes = fontNode.Attributes.GetNamedItem("justification")
                                If attributes IsNot Nothing Then
                                    If attributes.Value = "left" Then
                                        tableheadlinejustification = swTextJustification_e.swTextJustificationLeft
                                    ElseIf attributes.Value = "center" Then
                                        tableheadlinejustification = swTextJustification_e.swTextJustificationCenter
                                    ElseIf attributes.Value = "right" Then
                                        tableheadlinejustification = swTextJustification_e.swTextJustificationRight
                                    Else
                                        tableheadlinejustification = swTextJustification_e.swTextJustificationNone
                                    End If
                                Else
                                    tableheadlinejustification = swTextJustification_e.swTextJustificationNone
                                End If
                            End If
                            tbkTable.Text(cell, iCol) = lang.getText(value)
                            If usingUserStyle Then
                                tbkTable.CellTextHorizontalJustification(cell, iCol) = tableheadlinejustification
                                fnt = tbkTable.GetCellTextFormat(cell, iCol)
                                fnt.Vertical = fontVertical
                                fnt.Bold = fontBold
                                fnt.Italic = fontItalic
                                fnt.Underline = fontUnderline
                                fnt.TypeFaceName = fontName

                                If usePointFont Then
                                    fnt.CharHeightInPts = fontSize
                                Else
                                    fnt.CharHeight = fontSize / 1000
                                End If

                                tbkTable.SetCellTextFormat(cell, iCol, False, fnt)
                            End If
                        End If
                    Next

                    For Each rowNode In rowList
                        If Convert.ToInt32(rowNode.Attributes.GetNamedItem("id").Value) = rowNumber Then
                            Exit For
                        End If
                    Next
                    ' The header row's height comes from the same ROW that supplied its fonts, and
                    ' it is added to rowheight.
                    cellnodeheight = (Val(rowNode.Attributes.GetNamedItem("height").Value)) / 1000

                    tbkTable.SetRowHeight(cell, cellnodeheight, swTableRowColChange_e.swTableRowColChange_TableSizeCanChange)
                    rowheight = rowheight + cellnodeheight
                    cell = cell + 1
                End If

                ' Each visible INSERT names a ROW by id. That ROW supplies the row height and,
                ' through its cell attribute, the CELL that gives the per-column fonts and the
                ' merge format.
                For i = 0 To insertCount - 1
                    tableNode = insertList(i)
                    rowNumber = Convert.ToInt32(tableNode.Attributes.GetNamedItem("row").Value)

                    For Each rowNode In rowList
                        If Convert.ToInt32(rowNode.Attributes.GetNamedItem("id").Value) = rowNumber Then
                            Exit For
                        End If
                    Next

                    rowNumber = Convert.ToInt32(tableNode.Attributes.GetNamedItem("row").Value)

                    ' insertRowNode keeps this INSERT's ROW so that the row height below still
                    ' comes from it.
                    insertRowNode = rowNode

                    cellFontID = Convert.ToInt32(rowNode.Attributes.GetNamedItem("cell").Value)

                    For Each cellNode In cellList
                        If Convert.ToInt32(cellNode.Attributes.GetNamedItem("id").Value) = cellFontID Then
                            Exit For
                        End If
                    Next

                    colFontIDList = cellNode.Attributes.GetNamedItem("font").Value

                    ' The CELL's format attribute is required and holds the merge ranges applied
                    ' to this row after its cells are filled.
                    styleformat = cellNode.Attributes.GetNamedItem("format").Value

                    For iCol = 0 To columnCount - 1
                        rowID = 0
                        ' The font id list is rebuilt from the same string for each column, so
                        ' every column sees the same list and picks the entry at its own index.
                        cellFontIDList.Clear()
                        For j = 0 To colFontIDList.Length - 1
                            If (colFontIDList(j) = ";") Then
                                cellFontIDList.Add(Convert.ToInt32(colFontIDList.Substring(rowID, j - rowID)))
                                rowID = j + 1
                            End If
                        Next

                        If usingUserStyle Then
                            cellFontID = cellFontIDList(iCol)
                            For Each fontNode In fontList
                                If Convert.ToInt32(fontNode.Attributes.GetNamedItem("id").Value) = cellFontID Then
                                    Exit For
                                End If
                            Next
                            fontBold = fontNode.Attributes.GetNamedItem("bold").Value
                            fontItalic = fontNode.Attributes.GetNamedItem("italic").Value
                            fontUnderline = fontNode.Attributes.GetNamedItem("underlined").Value
                            fontVertical = fontNode.Attributes.GetNamedItem("vertical").Value
                            fontSize = Val(fontNode.Attributes.GetNamedItem("size").Value)
                            fontName = fontNode.Attributes.GetNamedItem("name").Value
                            attributes = fontNode.Attributes.GetNamedItem("justification")
                            If attributes IsNot Nothing Then
                                If attributes.Value = "left" Then
                                    tableheadlinejustification = swTextJustification_e.swTextJustificationLeft
                                ElseIf attributes.Value = "center" Then
                                    tableheadlinejustification = swTextJustification_e.swTextJustificationCenter
                                ElseIf attributes.Value = "right" Then
                                    tableheadlinejustification = swTextJustification_e.swTextJustificationRight
                                Else
                                    tableheadlinejustification = swTextJustification_e.swTextJustificationNone
                                End If
                            Else
                                tableheadlinejustification = swTextJustification_e.swTextJustificationNone
                            End If
                        End If

                        ' In version 1, a column's value comes from the INSERT attribute named
                        ' "col" plus (column id + 1). For example, a column with id 2 reads col3,
                        ' passes its content to GetTableData, and writes the result into column 2.
                        If version <= 1 Then
                            j = Convert.ToInt16(columnNameList(iCol).Attributes.GetNamedItem("id").Value)
                            j = j + 1
                            valueName = "col" & CStr(j)
                            cellValue = tableNode.Attributes.GetNamedItem(valueName).Value

                            Select Case valueName
                                Case "col1"
                                    If (cellValue <> "") Then
                                        ' col1 is translated and col2 is literal, and these always
                                        ' go to table columns 0 and 1. Any other colN holds a key
                                        ' that GetTableData resolves for typ.
                                        tbkTable.Text(i + cell, 0) = lang.getText(cellValue)
                                    End If
                                Case "col2"
                                    If (cellValue <> "") Then
                                        tbkTable.Text(i + cell, 1) = cellValue
                                    End If
                                Case Else
                                    If (cellValue <> "") Then
                                        tbkTable.Text(i + cell, j - 1) = GetTableData(cellValue, typ)
                                    End If
                            End Select
                        Else
                            ' In version 2, cells are matched by position: the iCol-th child of
                            ' INSERT fills column iCol. If there is no such child, the cell stays
                            ' empty, although the font below is still applied.
                            cellNode = tableNode.ChildNodes.Item(iCol)
                            If cellNode IsNot Nothing Then
                                cellType = cellNode.Attributes.GetNamedItem("type").Value
                                styleXCellFormatNode = cellNode.Attributes.GetNamedItem("format")
                                If styleXCellFormatNode IsNot Nothing Then
                                    cellFormat = styleXCellFormatNode.Value
                                Else
                                    cellFormat = ""
                                End If

                                ' The same type rules as the headline apply. Only xpath values can
                                ' also take the cell's optional number format.
                                If cellType = "lang" Then
                                    cellValue = lang.getText(cellNode.Attributes.GetNamedItem("value").Value)
                                ElseIf cellType = "text" Then
                                    cellValue = cellNode.Attributes.GetNamedItem("value").Value
                                ElseIf cellType = "xpath" Then
                                    valueName = ReplaceControlCharacter(cellNode.Attributes.GetNamedItem("value").Value, typ)
                                    cellValue = GetValueFromXpath(xPathNavigator, valueName)
                                    ' The format is applied only when the XPath lookup did not
                                    ' return the "xPathError" marker and the value is numeric. Val
                                    ' parses only "." as a decimal separator, while
                                    ' ToString(cellFormat) formats with the current culture. For
                                    ' example, format "0.00" on 12.3456 gives "12.35" or "12,35".
                                    If (Not cellValue.Equals("xPathError")) And (Not cellFormat.Equals("")) Then
                                        If IsNumeric(cellValue) And (Not cellFormat.Equals("")) Then
                                            cellValue = (Val(Testdezimal(cellValue))).ToString(cellFormat)
                                        End If

                                    End If
                                Else
                                    cellValue = cellNode.Attributes.GetNamedItem("value").Value
                                End If
                                tbkTable.Text(i + cell, iCol) = cellValue
                            End If
                            ' j holds the 1-based column number for the font block below. In
                            ' version 1, j is set from the column id instead, so there the font
                            ' goes to the column whose index equals that id.
                            j = iCol + 1
                        End If

                        ' Each data cell gets the justification and font chosen for its column
                        ' from the CELL font list. The size is in points or in millimetres
                        ' converted to metres, depending on charHeightInPts.
                        If usingUserStyle Then
                            'texteinstellungen festlegen
                            tbkTable.CellTextHorizontalJustification(i + cell, j - 1) = tableheadlinejustification
                            fnt = tbkTable.GetCellTextFormat(i + cell, j - 1)
                            fnt.Vertical = fontVertical
                            fnt.Bold = fontBold
                            fnt.Italic = fontItalic
                            fnt.Underline = fontUnderline
                            fnt.TypeFaceName = fontName
                            If usePointFont Then
                                fnt.CharHeightInPts = fontSize
                            Else
                                fnt.CharHeight = fontSize / 1000
                            End If
                            tbkTable.SetCellTextFormat(i + cell, j - 1, False, fnt)
                        End If
                    Next

                    'Verbinden
                    If (styleformat <> "") Then
                        ' Merge ranges are 1-based and separated by ";". For example, "1-2;4-5"
                        ' merges columns 0–1 and 3–4 of this row. Entries that do not split into
                        ' exactly two parts at "-" are skipped.
                        fromcell = styleformat.Split(";")
                        For j = 0 To fromcell.Length - 1
                            tocell = fromcell(j).Split("-")
                            If (tocell.Length = 2) Then
                                iFromcell = Convert.ToInt32(tocell(0))
                                iTocell = Convert.ToInt32(tocell(1))
                                tbkTable.MergeCells(i + cell, iFromcell - 1, i + cell, iTocell - 1)
                            End If
                        Next
                    End If

                    ' insertRowNode keeps the ROW found for this INSERT, since rowNode may be reused.
                    ' Its height is in millimetres.
                    insertRowHeight = (Val(insertRowNode.Attributes.GetNamedItem("height").Value)) / 1000

                    ' Each data row's height is set after its cells are filled and is added to
                    ' rowheight for placing a picture at the bottom.
                    tbkTable.SetRowHeight(i + cell, insertRowHeight, swTableRowColChange_e.swTableRowColChange_TableSizeCanChange)
                    rowheight = rowheight + insertRowHeight

                Next


                ' The navigator is cleared so that the next call builds a fresh one through
                ' InitXPathNavigator.
                xPathNavigator = Nothing
                ' Each hidden id hides the first column whose id matches it. Columns are hidden
                ' only now, after their widths and contents have been set.
                If (contentHidden.Count > 0) Then
                    For i = 0 To contentHidden.Count - 1
                        For iCol = 0 To columnCount - 1
                            If (contentHidden(i) = columnNameList(iCol).Attributes.GetNamedItem("id").Value) Then
                                tbkTable.ColumnHidden(iCol) = True
                                Exit For
                            End If
                        Next
                    Next
                End If

                ' For left, top or right, the picture's origin y is y - picheight; right also
                ' shifts it by tablewidth + imagemargin. For bottom, it goes below all rows. For
                ' example, with rowheight 0.035, picheight 0.02 and margin 0.001, the origin y is
                ' y - 0.056.
                If (sketchPic IsNot Nothing) Then
                    If (imageposition <> "bottom") Then
                        If (imageposition = "left") OrElse (imageposition = "top") Then
                            sketchPic.SetOrigin(x, y - picheight)
                        Else
                            sketchPic.SetOrigin(x + tablewidth + imagemargin, y - picheight)
                        End If
                    Else
                        sketchPic.SetOrigin(x, y - rowheight - picheight - imagemargin)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure in reading the file, the XML or the table calls ends here with
            ' Err.Description shown under msgboxHeadline. Rows and pictures inserted before the
            ' failure are not removed.
            MsgBox(Err.Description, , msgboxHeadline)
        End Try


        ' The picture's COM reference is released outside the Try, so this also runs after an
        ' exception.
        If (sketchPic IsNot Nothing) Then
            ReleaseComObject(sketchPic)
            sketchPic = Nothing
        End If
    End Sub
End Module
End Namespace
