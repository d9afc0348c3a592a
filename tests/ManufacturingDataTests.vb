Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SyroTec
Imports SyroTec.SWSKAddin
Imports Xunit

''' <summary>
''' Manufacturing-data tables from the part shown in a drawing view: the add-in started the way
''' SolidWorks starts it, a part built from a calculation file, a drawing with a view of it, and the
''' view-based menu command run as the user runs it.
''' </summary>
Public Class ManufacturingDataTests
    Private templateDialogs As Integer

    ''' <summary>
    ''' Runs action as the user would answer it: closes the bevel-gear note, takes the template
    ''' dialog with OK (ticking "do not show again" when dontShowAgain), clicks the sheet at
    ''' (0.25, 0.15) once the add-in asks for the insertion point, answers message boxes with OK;
    ''' returns the messages.
    ''' </summary>
    Private Function AsUser(action As Action, Optional dontShowAgain As Boolean = False) As List(Of String)
        Dim clicked = False
        Dim user As New Timer With {.Interval = 50}
        AddHandler user.Tick, Sub()
                                  Dim note = Application.OpenForms.OfType(Of frmMessageGE)().FirstOrDefault(Function(f) f.Visible)
                                  Dim dialog = Application.OpenForms.OfType(Of FrmManufactoringdata)().FirstOrDefault(Function(f) f.Visible)
                                  If note IsNot Nothing Then
                                      note.Close()
                                  ElseIf dialog IsNot Nothing Then
                                      templateDialogs += 1
                                      dialog.ShowManufacturingDataDialogCheckBox.Checked = dontShowAgain
                                      dialog.OKButton.PerformClick()
                                  ElseIf Not clicked AndAlso SW.SWApp.Frame().StatusBarText = lang.getText("select_insert_point") Then
                                      clicked = True
                                      DirectCast(SW.SWApp.ActiveDoc, DrawingDoc).ClickAt(0.25, 0.15)
                                  End If
                              End Sub
        user.Start()
        Try
            Return Answering(DialogResult.OK, action)
        Finally
            user.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Starts the add-in, reads part 0 of the calculation file type.xml as the part commands do
    ''' after the licence check, runs build and makes a drawing with a view of the part it made.
    ''' </summary>
    Private Function DrawingOfPart(type As String, build As Action) As DrawingDoc
        Dim app = TestEnvironment.Start()
        Answering(DialogResult.OK, Sub() Assert.True(New SWSKAddin().ConnectToSW(app, 7)))
        calcfile = DataFile(type & ".xml")
        gear = New ClGear
        bevelgear = New ClBevelgear
        hirth = New ClHirth
        Assert.True(PartDataFile(type, 0, "---"))
        Assert.Empty(AsUser(build))
        Dim part As ModelDoc2 = app.ActiveDoc
        Dim drawing As DrawingDoc = app.NewDocument(app.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplateDrawing), 0, 0, 0)
        drawing.CreateDrawViewFromModelView3(part.GetTitle(), "*Isometric", 0.1, 0.2, 0)
        Return drawing
    End Function

    ''' <summary>The cells after the label of the table's row labelled with the text of key.</summary>
    Private Shared Function Row(table As TableAnnotation, key As String) As String()
        For r = 0 To table.RowCount - 1
            If table.Text(r, 0) = lang.getText(key) Then Return Enumerable.Range(1, table.ColumnCount - 1).Select(Function(c) table.Text(r, c)).ToArray()
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ExternalGearViewGetsTheGearsTableAtTheClickedPoint()
        Dim drawing = DrawingOfPart("ExternalGear", AddressOf SW.Swgear)
        drawing.Views(0).Select2(False, 0)
        Assert.Empty(AsUser(Sub() SW.SWApp.RunCallback("mnuprodatExternalGearAnsicht")))

        Assert.Equal(1, templateDialogs)
        Dim table = Assert.Single(drawing.Tables)
        Assert.Equal({0.25, 0.15}, table.Position)
        Assert.Equal(lang.getText("tpl_gear"), table.Text(0, 0))
        Assert.True(table.GetCellTextFormat(0, 0).Bold)
        Assert.Equal({"mn", "2", "mm"}, Row(table, "tbl_module"))
        Assert.Equal({"z", "20", ""}, Row(table, "tbl_teethCount"))
        Assert.Equal({"da", "44", "mm"}, Row(table, "tbl_tipDiameter"))
        Assert.Equal({"", "7", ""}, Row(table, "tbl_quality"))
        Assert.Equal(0.0025, table.GetCellTextFormat(1, 2).CharHeight)
    End Sub

    <Fact>
    Public Sub GearRackTableOfAVersion2TemplateFindsTheRacksPairByXPath()
        Dim app = TestEnvironment.Start()
        Answering(DialogResult.OK, Sub() Assert.True(New SWSKAddin().ConnectToSW(app, 7)))
        ' The user's own rack template: one cell, the centre distance of the pair at position %3%.
        File.Copy(DataFile("GearRackPairTemplate.xml"), Path.Combine(UserDir, "eAssistant", "ManufacturingdataZahnstange.xml"))
        calcfile = DataFile("GearRack.xml")
        gear = New ClGear
        Assert.True(PartDataFile("GearRack", 1, "---"))
        Assert.Empty(AsUser(Sub() SW.SetProdProperty(4)))

        Assert.Equal("20.5", Assert.Single(DirectCast(app.ActiveDoc, DrawingDoc).Tables).Text(0, 0))
    End Sub

    <Fact>
    Public Sub BevelPinionViewGetsBothMembersWithTheWheelInBrackets()
        Dim drawing = DrawingOfPart("BevelGearPair", AddressOf SW.Swbevelgear)
        drawing.Views(0).Select2(False, 0)
        Assert.Empty(AsUser(Sub() SW.SWApp.RunCallback("mnuprodatKegelradAnsicht1")))

        Dim table = Assert.Single(drawing.Tables)
        Assert.Equal(lang.getText("tpl_bevelgear") & ": gerade", table.Text(0, 0))
        Assert.Equal({"", lang.getText("tbl_pinion"), lang.getText("tbl_wheel")}, Row(table, ""))
        Assert.Equal({"z", "18", "(27)"}, Row(table, "tbl_teethCount"))
        Assert.Equal({"de", "54", "(81)"}, Row(table, "tbl_outerPitchDiameter"))
        ' A value both members share spans their two columns.
        Assert.Equal({"met", "3", ""}, Row(table, "tbl_outerModule"))
        Dim moduleRow = Enumerable.Range(0, table.RowCount).First(Function(r) table.Text(r, 1) = "met")
        Assert.Contains({moduleRow, 2, moduleRow, 3}, table.MergedCells)
    End Sub

    <Fact>
    Public Sub HirthCouplingViewGetsItsTable()
        Dim drawing = DrawingOfPart("Hirth", AddressOf SW.SwHirth)
        drawing.Views(0).Select2(False, 0)
        Assert.Empty(AsUser(Sub() SW.SWApp.RunCallback("mnuprodatHirthAnsicht1")))

        Dim table = Assert.Single(drawing.Tables)
        Assert.Equal(lang.getText("tpl_hirth"), table.Text(0, 0))
        Assert.Equal({"z", "24", ""}, Row(table, "tbl_teethCount"))
        Assert.Equal({"Da", "100", "mm"}, Row(table, "tbl_outerDiameter"))
        Assert.Equal({"Di", "60", "mm"}, Row(table, "tbl_innerDiameter"))
    End Sub

    <Fact>
    Public Sub WithoutASelectedViewTheUserIsToldAndNothingIsInserted()
        Dim drawing = DrawingOfPart("Hirth", AddressOf SW.SwHirth)
        Assert.Equal({lang.getText("err_noView_selected")}, AsUser(Sub() SW.SWApp.RunCallback("mnuprodatHirthAnsicht1")))
        Assert.Empty(drawing.Tables)
        Assert.Equal(0, templateDialogs)
    End Sub

    <Fact>
    Public Sub DoNotShowAgainIsSavedAndTheNextTableTakesTheStandardTemplate()
        Dim drawing = DrawingOfPart("Hirth", AddressOf SW.SwHirth)
        drawing.Views(0).Select2(False, 0)
        Assert.Empty(AsUser(Sub() SW.SWApp.RunCallback("mnuprodatHirthAnsicht1"), dontShowAgain:=True))
        Assert.Equal(1, templateDialogs)
        XML.IniXML()
        Assert.False(showManufactoringdataDialog)

        drawing.Views(0).Select2(False, 0)
        Assert.Empty(AsUser(Sub() SW.SWApp.RunCallback("mnuprodatHirthAnsicht1")))
        Assert.Equal(1, templateDialogs)
        Assert.Equal(2, drawing.Tables.Count)
        Assert.Equal({"z", "24", ""}, Row(drawing.Tables(1), "tbl_teethCount"))
    End Sub

    <Fact>
    Public Sub TableCommandRestoresTheUsersPreferences()
        Dim drawing = DrawingOfPart("Hirth", AddressOf SW.SwHirth)
        drawing.Views(0).Select2(False, 0)
        For Each toggle In {10, 75, 11, 477}
            SW.SWApp.SetUserPreferenceToggle(toggle, True)
        Next
        Assert.Empty(AsUser(Sub() SW.SWApp.RunCallback("mnuprodatHirthAnsicht1")))
        Assert.Single(drawing.Tables)
        Assert.All({10, 75, 11, 477}, Sub(toggle) Assert.True(SW.SWApp.GetUserPreferenceToggle(toggle)))
    End Sub

    ''' <summary>From a drawing, a bevel gear pair of the asked subtype is loaded, though a pair of another subtype comes first.</summary>
    <Fact>
    Public Sub BevelPairFromTheViewIsOfTheAskedSubtype()
        Dim drawing = DrawingOfPart("BevelGearPair", AddressOf SW.Swbevelgear)
        Dim part As ModelDoc2 = SW.SWApp.GetOpenDocumentByName(drawing.Views(0).GetReferencedModelName())
        Dim spiral As New XmlDocument
        spiral.Load(DataFile("BevelGearPair.xml"))
        spiral.DocumentElement.SetAttribute("subType", "SpiralBevelGearPair")
        SW.SavedatatoCAD(part, part.Features(part.Features.Count - 1), spiral)
        drawing.Views(0).Select2(False, 0)
        Assert.Equal(spiral.OuterXml, SW.LoaddataCAD("BevelGearPair", 0, True, False, "SpiralBevelGearPair"))
    End Sub

    ''' <summary>An xpath cell whose path finds nothing in the calculation stays empty.</summary>
    <Fact>
    Public Sub XPathThatFindsNothingGivesAnEmptyValue()
        TestEnvironment.Start()
        calcfile = DataFile("BevelGearPair.xml")
        bevelgear = New ClBevelgear
        Assert.True(PartDataFile("BevelGearPair", 0, "---"))
        SW.InitXPathNavigator(2)
        Assert.Equal("StraightBevelGearPair", SW.GetValueFromXpath(xPathNavigator, "/Calculation/@subType"))
        Assert.Equal("", SW.GetValueFromXpath(xPathNavigator, "//Pinion/@noSuchValue"))
    End Sub

    ''' <summary>A note of a name already on the sheet gets the new text, and the drawing leaves the add-to-database mode.</summary>
    <Fact>
    Public Sub NoteOfAnExistingNameIsUpdatedAndAddToDBEnds()
        Dim app = TestEnvironment.Start()
        Dim drawing As DrawingDoc = app.NewDocument(app.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplateDrawing), 0, 0, 0)
        Dim makeNote = GetType(SW).GetMethod("MakeCnote", BindingFlags.NonPublic Or BindingFlags.Static)
        For Each noteText In {"first", "second"}
            makeNote.Invoke(Nothing, {drawing, 0.1, 0.1, "eA_note", noteText, False, 0.0, False, False, False, False, "Arial", "0", False})
            Assert.False(drawing.SketchManager.AddToDB)
        Next
        Assert.Equal("second", Assert.Single(drawing.Notes).GetText())
    End Sub
End Class
