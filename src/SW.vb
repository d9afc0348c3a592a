' Keeps module-wide state and helpers that work on SolidWorks through SWApp, with sldwversion
' choosing older or newer API calls. MakeCnote updates a named note on the current drawing sheet,
' or inserts and formats a new one. Getpreftoggle records four user preference toggles and turns
' off any that are on. Setpreftoggle writes the recorded values back, so the two are meant to wrap
' other work in that order. SavedatatoCAD stores an XML document as a string parameter of a
' uniquely named attribute on a feature. The note and attribute routines release the COM objects
' they obtained before returning.
Imports System.Xml
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW
    Public Const SWMinVersion = "2026 SP5"
    Public Const SWMaxVersion = "2027"
    Public Const sldver As Short = 35 'sldworks.exe Version
    Public Const msgdebug As Boolean = False

    Public klickpoint As Boolean

    ''' <summary>
    ''' The running version number, compared against 13, 14 and 16 to choose between older and newer
    ''' API calls.
    ''' </summary>
    Public sldwversion As Short

    Public bUserdata As Boolean
    Public bMessageGE As Boolean
    Public bManufactoringDataOptions As Boolean
    Public bfrmOffset As Boolean

    Public abbruch As Boolean
    Public bAbout As Boolean
    Public bOptions As Boolean
    Public auslauf1 As Double
    Public auslauf2 As Double
    Public fraeserRadius As Double

    Public auslaufAnfang As Boolean
    Public auslaufEnde As Boolean

    ''' <summary>
    ''' Hold the preference states read by Getpreftoggle so that Setpreftoggle can restore them;
    ''' until Getpreftoggle runs they are False.
    ''' </summary>
    Private swDisplayTemporaryAxestoggle As Boolean
    Private swinputdimtoggle As Boolean
    Private swsinglecommandtoggle As Boolean
    Private swfullyconstrainedtoggle As Boolean
    Private swAutoNormalToSketchMode As Boolean

    ''' <summary>
    ''' Getpreftoggle and Setpreftoggle do nothing while this is Nothing, but SavedatatoCAD calls
    ''' DefineAttribute on it directly, so it must be set before that call.
    ''' </summary>
    Public SWApp As SolidWorks.Interop.sldworks.SldWorks = Nothing

    ''' <summary>
    ''' If a note called notename already exists on the current sheet, only its text is changed.
    ''' Otherwise a new note is inserted and named, and it is positioned at posx, posy. Parameters
    ''' are ByRef, so changes to notetext and texth reach the caller.
    ''' </summary>
    Private Sub MakeCnote(ByRef drawing As Object, ByRef posx As Double, ByRef posy As Double, ByRef notename As String, ByRef notetext As String, ByRef userstyle As Boolean, ByRef texth As Double, ByRef vert As Boolean, ByRef bold As Boolean, ByRef italic As Boolean, ByRef underlined As Boolean, ByRef fontName As String, ByRef fontcolor As String, ByRef CharHeightInPts As Boolean)

        Dim boolstatus As Boolean
        Dim SWNote As SolidWorks.Interop.sldworks.Note
        Dim selmgr As SolidWorks.Interop.sldworks.SelectionMgr = Nothing
        Dim selobj As Object = Nothing
        Dim seltxtformat As SolidWorks.Interop.sldworks.TextFormat = Nothing
        Dim swAnnot As SolidWorks.Interop.sldworks.Annotation = Nothing
        Dim swCallout As SolidWorks.Interop.sldworks.Callout = Nothing
        Dim selobjtyp As Integer
        Dim errs As Integer
        Dim swModelExt As SolidWorks.Interop.sldworks.ModelDocExtension
        Dim sellength As Integer


        ' An empty text becomes two spaces, so neither the existing note nor the inserted one is
        ' given an empty string.
        If notetext = "" Then notetext = "  "

        swModelExt = drawing.Extension


        ' Notes must be added straight into the model, without snapping or inference, while
        ' AddToDB is on; it is switched off again at NoteDone on every path.
        If Val(sldwversion) < 16 Then
            drawing.SetAddToDB(True)
        Else
            drawing.SketchManager.AddToDB = True
        End If

        ' markierung aufheben

        drawing.ClearSelection2(True)

        'testen ob der Name schon vergeben ist
        Dim sheetName As String = drawing.GetCurrentSheet().GetName()

        If Val(sldwversion) < 13 Then
            ' Notes are addressed as name@sheet, for example "Title@Sheet1", so the lookup is
            ' limited to the current sheet.
            boolstatus = swModelExt.SelectByID(notename & "@" & sheetName, "NOTE", 0, 0, 0, False, errs, swCallout)
        Else
            boolstatus = swModelExt.SelectByID2(notename & "@" & sheetName, "NOTE", 0, 0, 0, False, errs, swCallout, 0)
        End If

        If boolstatus Then
            selmgr = drawing.SelectionManager
            If Val(sldwversion) < 14 Then
                sellength = selmgr.GetSelectedObjectCount
            Else
                sellength = selmgr.GetSelectedObjectCount2(-1)
            End If
            ', markierte Objekte rausholen
            If sellength Then
                ' Index 1 is the first selected object, and with nothing appended it is the note
                ' selected just above.
                If Val(sldwversion) < 14 Then
                    selobj = selmgr.GetSelectedObject2(1)
                Else
                    selobj = selmgr.GetSelectedObject6(1, -1)
                End If

                'Rausfinden um was es sich handelt

                If Val(sldwversion) < 14 Then
                    selobjtyp = selmgr.GetSelectedObjectType(1)     '? Der Typ des Auswahlsatzes: Ein Punkt1,Text15 etc.
                Else
                    selobjtyp = selmgr.GetSelectedObjectType3(1, -1)
                End If
                ' An existing note is reused only when the selection is a note and its name
                ' matches exactly; any other outcome falls through and inserts a new note.
                If selobjtyp = swSelectType_e.swSelNOTES Then

                    'Rausfinden ob Text

                    If selobj.GetName = notename Then

                        'Text verändern
                        If notetext <> "" Then
                            selobj.SetText(notetext)
                        Else
                            ' This hidden-note path only runs for an empty text; with the
                            ' substitution at the top, notetext is never empty here.
                            selobj.SetText(" ")
                            selobj.Visible = False
                        End If

                        ' The selection is cleared before the early return, so the drawing is not
                        ' left with the note selected; AddToDB is switched off and the objects are
                        ' released at the end as for a new note.
                        drawing.ClearSelection2(True)

                        'zum Ende der Funktion
                        GoTo NoteDone
                    End If
                End If
            End If
        End If

        'Note einfügen und Eigenschaften vergeben
        SWNote = drawing.InsertNote(notetext)

        If IsNothing(SWNote) = False Then

            ' The angle, color, font and size are only applied when userstyle is set; otherwise
            ' the note keeps the formatting InsertNote gave it.
            If userstyle Then
                If vert Then
                    SWNote.Angle = Pi() / 2
                Else
                    SWNote.Angle = 0
                End If
            End If

            ' Passing zeros to SetBalloon leaves the note as plain text without a balloon border.
            SWNote.SetBalloon(0, 0)
            SWNote.SetName(notename)
            swAnnot = SWNote.GetAnnotation()
            If IsNothing(swAnnot) = False Then

                If userstyle Then
                    swAnnot.Color = fontcolor


                    swAnnot.SetPosition(posx, posy, 0)
                    ' Index 0 reads the note's first text format; it is changed in place and
                    ' written back with SetTextFormat, and the False keeps the document default
                    ' from being used.
                    seltxtformat = swAnnot.GetTextFormat(0)

                    ' CharHeightInPts chooses the unit of texth: points when set, otherwise model
                    ' units through CharHeight.
                    If CharHeightInPts Then
                        seltxtformat.CharHeightInPts = texth
                    Else
                        seltxtformat.CharHeight = texth
                    End If

                    seltxtformat.Bold = bold
                    seltxtformat.Italic = italic
                    seltxtformat.Underline = underlined
                    seltxtformat.TypeFaceName = fontName

                    swAnnot.SetTextFormat(0, False, seltxtformat)
                    swAnnot.SetName(notename)


                Else
                    ' When no height was passed, the note's current height is written back to the
                    ' caller through the ByRef texth.
                    If texth = 0 Then texth = swAnnot.GetTextFormat(0).CharHeight

                    swAnnot.SetPosition(posx, posy, 0)
                    swAnnot.SetName(notename)

                End If

            End If

        End If

        ' Clears the selection left by the name lookup before AddToDB is switched off.
        drawing.ClearSelection2(True)

NoteDone:
        If Val(sldwversion) < 16 Then
            drawing.SetAddToDB(False)
        Else
            drawing.SketchManager.AddToDB = False
        End If


        'Release objects
        If IsNothing(SWNote) = False Then
            ReleaseComObject(SWNote)
            SWNote = Nothing
        End If

        If IsNothing(selmgr) = False Then
            ReleaseComObject(selmgr)
            selmgr = Nothing
        End If

        If IsNothing(selobj) = False Then
            ReleaseComObject(selobj)
            selobj = Nothing
        End If

        If IsNothing(seltxtformat) = False Then
            ReleaseComObject(seltxtformat)
            seltxtformat = Nothing
        End If

        If IsNothing(swAnnot) = False Then
            ReleaseComObject(swAnnot)
            swAnnot = Nothing
        End If

        If IsNothing(swModelExt) = False Then
            ReleaseComObject(swModelExt)
            swModelExt = Nothing
        End If

        If IsNothing(swCallout) = False Then
            ReleaseComObject(swCallout)
            swCallout = Nothing
        End If

    End Sub 'Zum einfügen von Texten

    ''' <summary>
    ''' Switches off the input-dimension toggle and the toggles numbered 75, 11 and 477, remembering
    ''' their earlier states. A toggle that was already off is left untouched.
    ''' </summary>
    Private Sub Getpreftoggle()

        ' Standardvorgeben werden. Benutzereinstellungen in Prüfung
        If IsNothing(SWApp) = False Then

            swinputdimtoggle = SWApp.GetUserPreferenceToggle(swUserPreferenceToggle_e.swInputDimValOnCreate)
            swsinglecommandtoggle = SWApp.GetUserPreferenceToggle(75)
            swfullyconstrainedtoggle = SWApp.GetUserPreferenceToggle(11)
            swAutoNormalToSketchMode = SWApp.GetUserPreferenceToggle(477)

            If swinputdimtoggle = True Then
                SWApp.SetUserPreferenceToggle(swUserPreferenceToggle_e.swInputDimValOnCreate, False)
            End If

            If swsinglecommandtoggle = True Then
                SWApp.SetUserPreferenceToggle(75, False)
            End If

            If swfullyconstrainedtoggle = True Then
                SWApp.SetUserPreferenceToggle(11, False)
            End If

            If swAutoNormalToSketchMode = True Then
                SWApp.SetUserPreferenceToggle(477, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes back the states saved by Getpreftoggle. If Getpreftoggle has not run first, all four
    ''' toggles are set to False.
    ''' </summary>
    Private Sub Setpreftoggle()

        If IsNothing(SWApp) = False Then

            SWApp.SetUserPreferenceToggle(swUserPreferenceToggle_e.swInputDimValOnCreate, swinputdimtoggle)
            SWApp.SetUserPreferenceToggle(75, swsinglecommandtoggle)
            SWApp.SetUserPreferenceToggle(11, swfullyconstrainedtoggle)
            SWApp.SetUserPreferenceToggle(477, swAutoNormalToSketchMode)
        End If
    End Sub

    ''' <summary>
    ''' Speichert ein XML-Objekt als Attribut und als Parameter eines Merkmals in einer angegebenen, aktiven Datei.
    ''' Als Attribut wird zur eindeutigen Identifizierung GALBEDOR_eAssistant und eine fortlaufende Zahl vergeben.
    ''' </summary>
    Public Sub SavedatatoCAD(ByRef SWPart As SolidWorks.Interop.sldworks.ModelDoc2, ByRef swFeat As Object, ByRef objXML As XmlDocument)
        ' swAttC first holds the new attribute instance and is later replaced by the specific
        ' feature reached through the selection.
        Dim Attributname As String, swAttDefC As SolidWorks.Interop.sldworks.AttributeDef, swAttC As Object
        Dim swSelAttr As Object, swParameterC As SolidWorks.Interop.sldworks.Parameter
        Dim swSelMgrC As SolidWorks.Interop.sldworks.SelectionMgr, boolstatus As Boolean
        Dim errs As Integer
        Dim attNumberUnique As Short
        Dim AttNameUnique As String
        '---Zählen der Attribute
        Do
            ' Counts up from 1 until a name cannot be selected. For example, if the attributes
            ' numbered 1 and 2 exist, the loop stops at 3 and uses that name.
            attNumberUnique = attNumberUnique + 1S

            AttNameUnique = "GALBEDOR_eAssistant" & CStr(attNumberUnique)
            If Val(sldwversion) < 13 Then
                boolstatus = SWPart.SelectByID(AttNameUnique, "ATTRIBUTE", 0, 0, 0)
            Else
                boolstatus = SWPart.Extension.SelectByID2(AttNameUnique, "ATTRIBUTE", 0, 0, 0, False, errs, Nothing, 0)
            End If

        Loop While boolstatus

        ' The definition holds a single string parameter. Registering it is needed before
        ' instances can be created; a failure is only reported, and the routine goes on.
        Attributname = "GWJeA"
        swAttDefC = SWApp.DefineAttribute(Attributname)
        swAttDefC.AddParameter("GALBEDOR_eACalculation_Data", swParamType_e.swParamTypeString, 0.0000, 0)
        boolstatus = swAttDefC.Register()

        If boolstatus = False Then
            MsgBox(lang.getText("err_registerAttr"), , msgboxHeadline)
        End If

        ' The instance is attached to swFeat under the unique name and applies to all
        ' configurations; the False leaves it visible.
        swAttC = swAttDefC.CreateInstance5(SWPart, swFeat, AttNameUnique, False, swInConfigurationOpts_e.swAllConfiguration)

        If swAttC Is Nothing Then
            MsgBox(lang.getText("err_Attr_not_defined"), , msgboxHeadline)
        End If

        ' Reselecting by name checks that the attribute exists, and the result decides whether the
        ' XML is written.
        If Val(sldwversion) < 13 Then
            boolstatus = SWPart.SelectByID(AttNameUnique, "ATTRIBUTE", 0, 0, 0)
        Else
            boolstatus = SWPart.Extension.SelectByID2(AttNameUnique, "ATTRIBUTE", 0, 0, 0, False, errs, Nothing, 0)
        End If

        swSelMgrC = SWPart.SelectionManager

        'rausfinden auf welches feature das attribut gezeichnet wurde
        If Val(sldwversion) < 14 Then
            swSelAttr = swSelMgrC.GetSelectedObject3(1)
        Else
            swSelAttr = swSelMgrC.GetSelectedObject6(1, -1)
        End If

        ' Nothing is selected when the attribute could not be made or selected.
        If IsNothing(swSelAttr) = False Then swAttC = swSelAttr.GetSpecificFeature

        ' The parameter is reached through the selected attribute's specific feature and not
        ' through the definition, and it receives the XML as a single string.
        If boolstatus Then
            swSelMgrC = SWPart.SelectionManager

            'rausfinden auf welches feature das attribut gezeichnet wurde
            If Val(sldwversion) < 14 Then
                swSelAttr = swSelMgrC.GetSelectedObject3(1)
            Else
                swSelAttr = swSelMgrC.GetSelectedObject6(1, -1)
            End If
            swAttC = swSelAttr.GetSpecificFeature
            swParameterC = swAttC.GetParameter("GALBEDOR_eACalculation_Data")
            swParameterC.SetStringValue(objXML.OuterXml)
        End If

        'Release objects
        If IsNothing(swAttDefC) = False Then
            ReleaseComObject(swAttDefC)
            swAttDefC = Nothing
        End If

        If IsNothing(swSelAttr) = False Then
            ReleaseComObject(swSelAttr)
            swSelAttr = Nothing
        End If

        If IsNothing(swAttC) = False Then
            ReleaseComObject(swAttC)
            swAttC = Nothing
        End If

        If IsNothing(swParameterC) = False Then
            ReleaseComObject(swParameterC)
            swParameterC = Nothing
        End If

        If IsNothing(swSelMgrC) = False Then
            ReleaseComObject(swSelMgrC)
            swSelMgrC = Nothing
        End If

    End Sub

End Module
End Namespace
