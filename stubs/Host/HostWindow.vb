' Stand-in for the SolidWorks main window. It plays SolidWorks's part for the add-in and no more: it
' loads the add-in, calls ConnectToSW, shows the menus the add-in adds and calls their callbacks and
' update methods by name, keeps the open documents and shows the active one's feature tree (a click
' selects a feature, or a view in a drawing), makes new parts and drawings, puts a view of an open part
' into a drawing, saves and reopens documents in the stand-in's own file format, and calls
' DisconnectFromSW when it closes. The drawing sheet is drawn as boxes and text, nothing more.
Imports System.IO
Imports System.Reflection
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished

Module Program
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Dim addinPath = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SWSKAddin.dll"))
        Application.Run(New HostWindow(addinPath))
    End Sub
End Module

Public Class HostWindow
    Inherits Form
    ' The sheet shows an A3 landscape drawing: 0.42 m by 0.297 m.
    Private Const SheetWidth As Double = 0.42
    Private Const SheetHeight As Double = 0.297
    Private ReadOnly app As New SldWorks
    Private ReadOnly addin As SwAddin
    Private ReadOnly mainMenu As New MenuStrip
    Private documentList As ToolStripComboBox
    Private ReadOnly tree As New TreeView With {.Dock = DockStyle.Left, .Width = 280, .HideSelection = False}
    Private ReadOnly sheet As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
    Private ReadOnly statusLabel As New ToolStripStatusLabel
    Private ReadOnly refresher As New Timer With {.Interval = 300}
    Private shownDocument As ModelDoc2
    Private shownMenuType As Integer = -1

    Public Sub New(addinPath As String)
        Text = "SolidWorks (stand-in)"
        ClientSize = New Size(1100, 700)
        Dim status As New StatusStrip
        status.Items.Add(statusLabel)
        Controls.Add(sheet)
        Controls.Add(tree)
        Controls.Add(mainMenu)
        Controls.Add(status)
        MainMenuStrip = mainMenu
        ' SolidWorks finds add-ins through their registration; here the first class in the given
        ' assembly that implements SwAddin is created instead, so that class needs a parameterless
        ' constructor.
        Dim addinType = Assembly.LoadFrom(addinPath).GetTypes().First(Function(t) GetType(SwAddin).IsAssignableFrom(t) And t.IsClass)
        addin = DirectCast(Activator.CreateInstance(addinType), SwAddin)
        AddHandler tree.NodeMouseClick, AddressOf SelectNode
        AddHandler sheet.MouseClick, AddressOf ClickSheet
        AddHandler sheet.Paint, AddressOf PaintSheet
        AddHandler refresher.Tick, Sub() ShowState()
        AddHandler app.DocumentsChanged, Sub() ShowState()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        app.Visible = True
        ' SolidWorks hands each add-in its own cookie when it connects; here the cookie is always
        ' 1.
        addin.ConnectToSW(app, 1)
        refresher.Start()
        ShowState()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        refresher.Stop()
        addin.DisconnectFromSW()
        MyBase.OnFormClosing(e)
    End Sub

    Private ReadOnly Property ActiveDocument As ModelDoc2
        Get
            Return DirectCast(app.ActiveDoc, ModelDoc2)
        End Get
    End Property

    ''' <summary>Brings menus, document list, tree, sheet and status bar up to the application's state.</summary>
    Private Sub ShowState()
        Dim doc = ActiveDocument
        Dim menuType = If(doc Is Nothing, swDocumentTypes_e.swDocNONE, doc.GetType())
        If menuType <> shownMenuType Or mainMenu.Items.Count = 0 Then BuildMenus(menuType)
        If doc IsNot shownDocument Or documentList.Items.Count <> app.Documents.Count Then
            ' Set first: choosing the item below activates the document again, which calls back here.
            shownDocument = doc
            documentList.Items.Clear()
            For Each d In app.Documents
                documentList.Items.Add(d.GetTitle())
            Next
            documentList.SelectedIndex = app.Documents.IndexOf(doc)
        End If
        FillTree(doc)
        statusLabel.Text = app.Frame().StatusBarText
        sheet.Invalidate()
    End Sub

    Private Sub BuildMenus(menuType As Integer)
        shownMenuType = menuType
        mainMenu.Items.Clear()
        ' A new box each time: the cleared menu strip leaves the old one blank and closed.
        documentList = New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
        AddHandler documentList.SelectedIndexChanged, AddressOf ChooseDocument
        Dim file As New ToolStripMenuItem("File")
        file.DropDownItems.Add("New Part", Nothing, Sub() app.NewDocument(app.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart), 0, 0, 0))
        file.DropDownItems.Add("New Drawing", Nothing, Sub() app.NewDocument(app.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplateDrawing), 0, 0, 0))
        Dim insertView As New ToolStripMenuItem("Insert View of Part")
        AddHandler insertView.DropDownOpening, Sub() ListParts(insertView)
        insertView.DropDownItems.Add("")
        file.DropDownItems.Add(insertView)
        file.DropDownItems.Add("Open...", Nothing, Sub() OpenDocument())
        file.DropDownItems.Add("Save As...", Nothing, Sub() SaveDocument())
        file.DropDownItems.Add("Close", Nothing, Sub() If ActiveDocument IsNot Nothing Then app.CloseDoc(ActiveDocument.GetTitle()))
        file.DropDownItems.Add("Exit", Nothing, Sub() Close())
        mainMenu.Items.Add(file)
        mainMenu.Items.Add(documentList)
        Dim items As New Dictionary(Of String, ToolStripMenuItem)
        For Each entry In app.Menus.FindAll(Function(m) m.DocumentType = menuType)
            Dim parts = entry.Path.Split("@"c)
            Dim parentPath = String.Join("@", parts, 1, parts.Length - 1)
            If entry.Callback Is Nothing Then
                Dim submenu As New ToolStripMenuItem(parts(0))
                items(entry.Path) = submenu
                If parts.Length = 1 Then
                    mainMenu.Items.Add(submenu)
                ElseIf items.ContainsKey(parentPath) Then
                    items(parentPath).DropDownItems.Add(submenu)
                End If
            ElseIf items.ContainsKey(parentPath) Then
                items(parentPath).DropDownItems.Add(MenuItemFor(entry, parts(0)))
            End If
        Next
        For Each submenu In items.Values
            AddHandler submenu.DropDownOpening, AddressOf UpdateItems
        Next
    End Sub

    ''' <summary>Activates the chosen document; by its path where it has one, as titles may repeat.</summary>
    Private Sub ChooseDocument(sender As Object, e As EventArgs)
        If documentList.SelectedIndex < 0 Then Return
        Dim d = app.Documents(documentList.SelectedIndex)
        app.ActivateDoc2(If(d.GetPathName() <> "", d.GetPathName(), d.GetTitle()), True, 0)
    End Sub

    Private Function MenuItemFor(entry As MenuEntry, text As String) As ToolStripItem
        If text = "" Then Return New ToolStripSeparator With {.Tag = entry}
        Dim item As New ToolStripMenuItem(text) With {.Tag = entry}
        ' As in SolidWorks, the callback runs once the menu has closed.
        AddHandler item.Click, Sub() BeginInvoke(New Action(Sub()
                                                                app.RunCallback(entry.Callback)
                                                                ShowState()
                                                            End Sub))
        Return item
    End Function

    ''' <summary>The update method's value: 1 enables the item, 2 more ticks it.</summary>
    Private Sub UpdateItems(sender As Object, e As EventArgs)
        For Each item In DirectCast(sender, ToolStripMenuItem).DropDownItems.OfType(Of ToolStripMenuItem)()
            Dim entry = TryCast(item.Tag, MenuEntry)
            If entry IsNot Nothing AndAlso Not String.IsNullOrEmpty(entry.Update) Then
                Dim state = CInt(app.RunCallback(entry.Update))
                ' SolidWorks also reads 4 from an update method as hiding the item; here 4 sets
                ' neither bit 1 nor bit 2, so the item stays shown, disabled and unticked.
                item.Enabled = (state And 1) <> 0
                item.Checked = (state And 2) <> 0
            End If
        Next
    End Sub

    Private Sub ListParts(partsMenu As ToolStripMenuItem)
        partsMenu.DropDownItems.Clear()
        Dim drawing = TryCast(ActiveDocument, DrawingDoc)
        For Each doc In app.Documents.FindAll(Function(d) d.GetType() = swDocumentTypes_e.swDocPART)
            Dim part = doc
            Dim item = partsMenu.DropDownItems.Add(part.GetTitle(), Nothing, Sub() drawing.CreateDrawViewFromModelView3(If(part.GetPathName() <> "", part.GetPathName(), part.GetTitle()), "*Isometric", 0.1 + 0.12 * drawing.Views.Count, 0.2, 0))
            item.Enabled = drawing IsNot Nothing
        Next
    End Sub

    Private Sub FillTree(doc As ModelDoc2)
        Dim lines As New List(Of String)
        If doc IsNot Nothing Then
            For Each f In doc.Features
                lines.Add(f.Name & "|" & f.Suppressed)
            Next
            Dim drawing = TryCast(doc, DrawingDoc)
            If drawing IsNot Nothing Then lines.Add(drawing.Views.Count & "|" & drawing.Tables.Count)
        End If
        Dim key = String.Join(";", lines)
        If Equals(tree.Tag, key) Then Return
        tree.Tag = key
        tree.Nodes.Clear()
        If doc Is Nothing Then Return
        Dim top = tree.Nodes.Add(doc.GetTitle())
        For Each f In doc.Features
            Dim node = top.Nodes.Add(f.Name & If(f.Suppressed, " (suppressed)", ""))
            node.Tag = f
            For Each subFeature In f.SubFeatures
                node.Nodes.Add(subFeature.Name).Tag = subFeature
            Next
        Next
        Dim drawingDoc = TryCast(doc, DrawingDoc)
        If drawingDoc IsNot Nothing Then
            For Each v In drawingDoc.Views
                top.Nodes.Add(v.Name & " (" & v.GetReferencedModelName() & ")").Tag = v
            Next
            For i = 0 To drawingDoc.Tables.Count - 1
                top.Nodes.Add("Table" & (i + 1))
            Next
        End If
        top.Expand()
    End Sub

    Private Sub SelectNode(sender As Object, e As TreeNodeMouseClickEventArgs)
        Dim entity = TryCast(e.Node.Tag, Entity)
        If entity IsNot Nothing Then entity.Select2(False, 0)
    End Sub

    ''' <summary>A click on a view selects it; a click elsewhere picks a point of the sheet.</summary>
    Private Sub ClickSheet(sender As Object, e As MouseEventArgs)
        Dim drawing = TryCast(ActiveDocument, DrawingDoc)
        If drawing Is Nothing Then Return
        Dim x = e.X / sheet.Width * SheetWidth, y = (1 - e.Y / sheet.Height) * SheetHeight
        For Each v In drawing.Views
            If Math.Abs(x - v.Position(0)) < 0.05 And Math.Abs(y - v.Position(1)) < 0.05 Then
                drawing.Extension.SelectByID2(v.Name, "DRAWINGVIEW", x, y, 0, False, 0, Nothing, 0)
                Return
            End If
        Next
        drawing.ClickAt(x, y)
    End Sub

    Private Function ToScreen(x As Double, y As Double) As PointF
        Return New PointF(CSng(x / SheetWidth * sheet.Width), CSng((1 - y / SheetHeight) * sheet.Height))
    End Function

    Private Sub PaintSheet(sender As Object, e As PaintEventArgs)
        Dim drawing = TryCast(ActiveDocument, DrawingDoc)
        If drawing Is Nothing Then Return
        Dim g = e.Graphics
        Dim font = SystemFonts.DefaultFont
        For Each v In drawing.Views
            Dim p = ToScreen(v.Position(0) - 0.05, v.Position(1) + 0.05)
            ' Unlike SolidWorks, where a view's extent follows its model and scale, every view
            ' here is a fixed 0.1 m square centred on its position, both when drawn and in the
            ' 0.05 m hit test of ClickSheet; ToScreen of (0.1, SheetHeight - 0.1) turns that 0.1 m
            ' into pixels on both axes, since ToScreen flips y.
            Dim size = ToScreen(0.1, SheetHeight - 0.1)
            g.DrawRectangle(If(IsSelected(drawing, v), Pens.Blue, Pens.Gray), p.X, p.Y, size.X, size.Y)
            g.DrawString(v.Name & vbLf & v.GetReferencedModelName(), font, Brushes.Black, p.X + 4, p.Y + 4)
        Next
        For Each table In drawing.Tables
            Dim origin = ToScreen(table.Position(0), table.Position(1))
            Dim rowHeight = font.Height + 4
            Dim x = origin.X
            For c = 0 To table.ColumnCount - 1
                If table.ColumnHidden(c) Then Continue For
                ' A SolidWorks table column always has a width on the sheet; here a column with no
                ' set width is drawn a fixed 60 pixels whatever the sheet size, while set widths
                ' scale, e.g. 0.042 m on a 1000-pixel-wide sheet gives 0.042 / 0.42 * 1000 = 100
                ' pixels.
                Dim width = If(table.ColumnWidths.ContainsKey(c), CSng(table.ColumnWidths(c) / SheetWidth * sheet.Width), 60.0F)
                For r = 0 To table.RowCount - 1
                    g.DrawRectangle(Pens.Black, x, origin.Y + r * rowHeight, width, rowHeight)
                    g.DrawString(table.Text(r, c), font, Brushes.Black, New RectangleF(x + 2, origin.Y + r * rowHeight + 2, width - 2, rowHeight))
                Next
                x += width
            Next
        Next
    End Sub

    Private Shared Function IsSelected(doc As ModelDoc2, entity As Object) As Boolean
        For i = 1 To doc.SelectionManager.GetSelectedObjectCount2(-1)
            If doc.SelectionManager.GetSelectedObject6(i, -1) Is entity Then Return True
        Next
        Return False
    End Function

    Private Sub OpenDocument()
        Using dialog As New OpenFileDialog With {.Filter = "Stand-in documents (*.swdoc)|*.swdoc"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then app.OpenDoc3(dialog.FileName, 0, False, False, False, True, 0)
        End Using
    End Sub

    Private Sub SaveDocument()
        If ActiveDocument Is Nothing Then Return
        Using dialog As New SaveFileDialog With {.Filter = "Stand-in documents (*.swdoc)|*.swdoc", .FileName = ActiveDocument.GetTitle() & ".swdoc"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then ActiveDocument.SaveAs3(dialog.FileName, 0, 0)
        End Using
    End Sub
End Class
