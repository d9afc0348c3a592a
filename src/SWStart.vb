' Looks up a calculation record stored as a string attribute on a feature of the active SolidWorks
' part, or of the part referenced by the selected drawing view, and hands it back to the caller.
' LoaddataCAD first resolves the part and records the user's selection. It then walks every
' feature, collecting each attached attribute string and its owning entity into two parallel
' arrays. The strings are filtered by calctype, hstype and bevel gear subtype. A single match, a
' single selected feature or several matches decide whether the user is asked and what is
' returned; a drawing session ends by reactivating the drawing, and held COM references are
' released on the normal path.
Imports SolidWorks.Interop
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW


    ''' <summary>
    ''' Returns one of: the chosen attribute string; "---" when nothing is loaded or the user
    ''' declines; "NOVIEWSELECTED" when a drawing has no view selected; "import" for the shaft
    ''' import cases; or "BREAK" when several calculations match and the user answered yes. Although
    ''' every parameter is ByRef, none is assigned here. An hstype of 0 turns off the typ filter,
    ''' and bevelgearSubtype is consulted only for "BevelGearPair" with herstelldaten False.
    ''' </summary>
    Public Function LoaddataCAD(ByRef calctype As String, Optional ByRef hstype As Short = 0, Optional ByRef FromDrawing As Boolean = False, Optional ByRef herstelldaten As Boolean = False,
                                Optional ByRef bevelgearSubtype As String = "") As String
        Dim swParam As Object = Nothing
        Dim swSelMgr As SldWorks.SelectionMgr = Nothing
        Dim swModel As SldWorks.ModelDoc2
        Dim dropref As Object = Nothing
        Dim openpart As Object = Nothing
        ' feat and att_param are grown together starting at index 1. Element 0 of each is never
        ' filled, and index i in one belongs to index i in the other.
        Dim feat(0) As Object
        Dim swFeature As SldWorks.Feature = Nothing
        Dim Att As SldWorks.Attribute = Nothing
        Dim attrdef As SldWorks.AttributeDef = Nothing
        Dim alteattrdef As SldWorks.AttributeDef
        Dim aEntity As SldWorks.Entity = Nothing
        Dim Bodies() As Object = Nothing
        Dim answer As MsgBoxResult
        Dim att_param(0) As String
        Dim count As Short
        Dim erg As String
        Dim i As Short
        Dim visible As Boolean
        Dim errors As Integer
        Dim searchstring As String
        Dim searchstring2 As String
        Dim searchstring4 As String
        Dim x As String = ""
        Dim LoadRefFilePat As String = ""
        Dim activeDrawFilePath As String = ""
        Dim actseltype As String
        Dim anzahl As Integer = 0
        Dim anzGeselect As Integer = 0
        Dim myfeature As SldWorks.Feature = Nothing

        If SWApp Is Nothing = False Then
            SWApp.Visible = True
        End If
        ' The active document is the starting point; from a drawing it is later swapped for the
        ' referenced part and then swapped back.
        swModel = SWApp.ActiveDoc
        ' "---" is the default result, kept whenever no branch below replaces it.
        erg = "---"
        anzahl = 0
        anzGeselect = 0

        If swModel Is Nothing = False Then

            If FromDrawing = True Then                     ' Laden der Drawing Daten
                ' The drawing title is kept so the drawing can be reactivated once the part has
                ' been read.
                activeDrawFilePath = swModel.GetTitle

                swSelMgr = swModel.SelectionManager()

                ' When Val(sldwversion) is below 14 the older selection-manager calls are used;
                ' otherwise the calls taking a mark of -1 (any mark) are used. The same split
                ' appears for the part selection below.
                If Val(sldwversion) < 14 Then
                    dropref = swSelMgr.GetSelectedObject3(1)
                    actseltype = swSelMgr.GetSelectedObjectType2(1)
                Else
                    dropref = swSelMgr.GetSelectedObject6(1, -1)
                    actseltype = swSelMgr.GetSelectedObjectType3(1, -1)
                End If

                ' actseltype is a String, so the enum is converted to its numeric text for this
                ' comparison.
                If actseltype = CStr(swSelectType_e.swSelDRAWINGVIEWS) Then
                    LoadRefFilePat = dropref.GetReferencedModelName
                    x = dropref.name
                Else
                    erg = "NOVIEWSELECTED"
                    MsgBox(lang.getText("err_noView_selected"), , msgboxHeadline)
                    GoTo Exitmodule
                End If

                ' The referenced model must already be open; if it is not, the user is told and
                ' the function returns "---" without activating anything.
                openpart = SWApp.GetOpenDocumentByName(LoadRefFilePat)
                If openpart Is Nothing Then
                    MsgBox(lang.getText("err_refpartnotopen"), , msgboxHeadline)
                    GoTo Exitmodule
                Else
                    ' The part's current visibility is stored so the drawing restore step can
                    ' choose how to treat the part.
                    visible = openpart.Visible
                End If

                ' Activating the referenced part makes it swModel, so the part checks and feature
                ' walk below run on it instead of on the drawing.
                swModel = SWApp.ActivateDoc2(LoadRefFilePat, True, errors)
            End If

            ' Collection starts at index 1, leaving index 0 of both arrays empty.
            count = 1

            ' Only part documents are searched; any other document type leaves erg at "---".
            If swModel Is Nothing = False AndAlso swModel.GetType = swDocumentTypes_e.swDocPART Then
                swSelMgr = swModel.SelectionManager()
                ' The user's first selected object is captured here, before the feature walk,
                ' because the walk replaces and finally clears the selection. If reading it
                ' throws, myfeature is Nothing and anzGeselect stays 0.
                If Val(sldwversion) < 14 Then
                    Try
                        myfeature = swSelMgr.GetSelectedObject3(1)
                    Catch
                        myfeature = Nothing
                    End Try
                    If myfeature Is Nothing = False Then
                        anzGeselect = swSelMgr.GetSelectedObjectCount
                    End If
                Else
                    Try
                        myfeature = swSelMgr.GetSelectedObject6(1, -1)
                    Catch
                        myfeature = Nothing
                    End Try
                    If myfeature Is Nothing = False Then
                        anzGeselect = swSelMgr.GetSelectedObjectCount2(-1)
                    End If

                End If

                ' Bodies acts only as a guard: a part without bodies skips the feature walk, so no
                ' attributes are collected.
                Bodies = swModel.GetBodies2(swBodyType_e.swAllBodies, True)

                ' A shaft with more than one selected object is returned as "import" at once,
                ' without reading any attributes.
                If String.Compare(calctype, "Shaft") = 0 And anzGeselect > 1 Then
                    erg = "import"        ' Multiimport in KFA
                Else

                    If swModel.GetFeatureCount > 0 And Bodies Is Nothing = False Then
                        swFeature = swModel.FirstFeature
                        ' Two attribute definitions under the same name are registered. The second
                        ' also carries the GALBEDOR_eA_ID parameter and is tried only when the
                        ' first finds nothing on an entity.
                        attrdef = SWApp.DefineAttribute("GWJeA")
                        attrdef.AddParameter("GALBEDOR_eACalculation_Data", swParamType_e.swParamTypeString, 0, 0)
                        attrdef.Register()
                        alteattrdef = SWApp.DefineAttribute("GWJeA")
                        alteattrdef.AddParameter("GALBEDOR_eACalculation_Data", swParamType_e.swParamTypeString, 0, 0)
                        alteattrdef.AddParameter("GALBEDOR_eA_ID", swParamType_e.swParamTypeString, 0, 0)
                        alteattrdef.Register()

                        ' Each feature in tree order is made the sole selection, then read back as
                        ' an Entity so its attributes can be searched.
                        Do
                            swModel.ClearSelection2(True)
                            swFeature.Select2(True, 1)

                            aEntity = swSelMgr.GetSelectedObject5(1)
                            If aEntity Is Nothing = False Then
                                i = 0
                                Att = Nothing
                                ' Instance numbers 0 to 99 are tried, with both definitions per
                                ' number, stopping at the first hit. At most one attribute string
                                ' is therefore taken from each feature.
                                Do Until (Att Is Nothing = False) Or i >= 100

                                    Att = aEntity.FindAttribute(attrdef, i)
                                    If Att Is Nothing Then
                                        Att = aEntity.FindAttribute(alteattrdef, i)
                                    End If
                                    i += 1
                                Loop

                                If Att Is Nothing = False Then
                                    ' Both arrays are extended by one element together, which
                                    ' keeps their indices aligned for the selected-feature lookup
                                    ' later.
                                    ReDim Preserve att_param(0 To count)
                                    ReDim Preserve feat(0 To count)
                                    swParam = Att.GetParameter("GALBEDOR_eACalculation_Data")
                                    att_param(count) = swParam.GetStringValue
                                    feat(count) = Att.GetEntity
                                    count = count + 1
                                End If
                            End If

                            swFeature = swFeature.GetNextFeature
                        Loop Until swFeature Is Nothing

                        ' This clearing also removes the user's original selection, which is why
                        ' myfeature was read before the walk.
                        swModel.ClearSelection2(True)

                    End If

                    ' Counts the strings that contain type="<calctype>" as a substring. Example:
                    ' with calctype "Shaft" and hstype 3, the strings 'type="Shaft" typ="3"' and
                    ' 'type="Shaft" typ="2"' give anzahl 1. With hstype 0 both would count, giving
                    ' 2.
                    For i = 1 To UBound(att_param)
                        searchstring = "type=""" & calctype & """"
                        If InStr(att_param(i), searchstring) > 0 Then
                            ' hstype is a Short, so any nonzero value switches on the extra typ
                            ' filter.
                            If hstype Then
                                searchstring2 = "typ=""" & hstype & """"
                                If InStr(att_param(i), searchstring2) > 0 Then
                                    anzahl = anzahl + 1
                                End If
                            ElseIf calctype.Equals("BevelGearPair") And herstelldaten = False Then
                                searchstring4 = "subType=""" & bevelgearSubtype & """"
                                If InStr(att_param(i), searchstring4) > 0 Then
                                    anzahl = anzahl + 1
                                End If
                            Else
                                anzahl = anzahl + 1
                            End If
                        End If
                    Next i

                    ' The branch order matters. A single match wins first. If that fails, exactly
                    ' one selected object is tried, even when several strings matched. Only after
                    ' that is the multiload question asked.
                    If anzahl = 1 Then
                        ' Non-matching entries set erg to "---" and the loop continues. The first
                        ' full match asks the user, or loads directly from a drawing, and leaves
                        ' the loop.
                        For i = 1 To UBound(att_param)
                            searchstring = "type=""" & calctype & """"
                            If InStr(att_param(i), searchstring) > 0 Then
                                If hstype Then
                                    searchstring2 = "typ=""" & hstype & """"
                                    If InStr(att_param(i), searchstring2) > 0 Then
                                        answer = MsgBox(lang.getText("msg_opencalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_loadcalc"))
                                        If answer = vbYes Then
                                            erg = att_param(i)
                                            Exit For
                                        Else
                                            erg = "---"
                                            Exit For
                                        End If
                                    Else
                                        erg = "---"
                                    End If
                                Else
                                    ' From a drawing the single match is loaded without a prompt;
                                    ' a bevel gear pair of another subtype is passed over, as in the
                                    ' count above.
                                    If FromDrawing = True And Not (calctype.Equals("BevelGearPair") And herstelldaten = False And InStr(att_param(i), "subType=""" & bevelgearSubtype & """") = 0) Then
                                        erg = att_param(i)
                                        Exit For
                                    Else
                                        If calctype.Equals("BevelGearPair") And herstelldaten = False Then
                                            searchstring4 = "subType=""" & bevelgearSubtype & """"
                                            If InStr(att_param(i), searchstring4) > 0 Then
                                                answer = MsgBox(lang.getText("msg_opencalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_loadcalc"))
                                                If answer = vbYes Then
                                                    erg = att_param(i)
                                                    Exit For
                                                Else
                                                    erg = "---"
                                                    Exit For
                                                End If
                                            Else
                                                erg = "---"
                                            End If
                                        Else
                                            If herstelldaten Then
                                                answer = MsgBox(lang.getText("msg_loadcalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_herstelldaten"))
                                            Else
                                                answer = MsgBox(lang.getText("msg_opencalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_loadcalc"))
                                            End If
                                            If answer = vbYes Then
                                                erg = att_param(i)
                                                Exit For
                                            Else
                                                erg = "---"
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                erg = "---"
                            End If
                        Next i
                    ElseIf anzGeselect = 1 Then
                        ' The selected object's name is compared with the name of each entity that
                        ' carried an attribute, so only the calculation stored on the selected
                        ' feature can be offered.
                        For i = 1 To UBound(feat)
                            If feat(i) Is Nothing = False Then
                                ' anzGeselect reaches 1 only after myfeature was obtained, so
                                ' myfeature is set whenever this comparison runs.
                                If feat(i).Name = myfeature.Name Then
                                    searchstring = "type=""" & calctype & """"
                                    If InStr(att_param(i), searchstring) > 0 Then
                                        If hstype Then
                                            searchstring2 = "typ=""" & hstype & """"
                                            If InStr(att_param(i), searchstring2) > 0 Then
                                                answer = MsgBox(lang.getText("msg_opencalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_loadcalc"))
                                                If answer = vbYes Then
                                                    erg = att_param(i)
                                                    Exit For
                                                Else
                                                    erg = "---"
                                                    Exit For
                                                End If
                                            Else
                                                erg = "---"
                                            End If
                                        Else
                                            ' From a drawing, the selected feature's calculation
                                            ' is returned without a prompt, and no subtype test is
                                            ' made on this path.
                                            If FromDrawing = True Then
                                                erg = att_param(i)
                                                Exit For
                                            Else
                                                If calctype.Equals("BevelGearPair") And herstelldaten = False Then
                                                    searchstring4 = "subType=""" & bevelgearSubtype & """"
                                                    If InStr(att_param(i), searchstring4) > 0 Then
                                                        answer = MsgBox(lang.getText("msg_opencalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_loadcalc"))
                                                        If answer = vbYes Then
                                                            erg = att_param(i)
                                                            Exit For
                                                        Else
                                                            erg = "---"
                                                            Exit For
                                                        End If
                                                    Else
                                                        erg = "---"
                                                    End If
                                                Else
                                                    If herstelldaten Then
                                                        answer = MsgBox(lang.getText("msg_loadcalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_herstelldaten"))
                                                    Else
                                                        answer = MsgBox(lang.getText("msg_opencalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_loadcalc"))
                                                    End If
                                                    If answer = vbYes Then
                                                        erg = att_param(i)
                                                        Exit For
                                                    Else
                                                        erg = "---"
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        erg = "---"
                                    End If
                                Else
                                    erg = "---"
                                End If
                            Else
                                erg = "---"
                            End If
                        Next i
                        ' A shaft whose single selection yields no calculation is re-selected,
                        ' because the walk cleared it, and returned as "import". The same applies
                        ' when no attributes were collected at all, since the loop above then does
                        ' not run.
                        If String.Compare(calctype, "Shaft") = 0 And String.Compare(erg, "---") = 0 Then
                            myfeature.Select2(False, 0)
                            erg = "import"
                        End If
                    ElseIf anzahl > 1 Then     'multiload

                        ' With several matches nothing is loaded. On yes, the user is told a
                        ' calculation type-specific message and the caller receives "BREAK"; on no
                        ' it receives "---".
                        If herstelldaten Then
                            answer = MsgBox(lang.getText("msg_loadcalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_herstelldaten"))
                        Else
                            answer = MsgBox(lang.getText("msg_opencalcfrompart"), vbYesNo + vbQuestion, lang.getText("msg_loadcalc"))
                        End If


                        If answer = vbYes Then
                            Select Case calctype
                                Case "Shaft"

                                    MsgBox(lang.getText("msg_multishaftcalc"), Microsoft.VisualBasic.MsgBoxStyle.OkOnly, msgboxHeadline)
                                Case Else

                                    MsgBox(lang.getText("msg_multigearcalc"), Microsoft.VisualBasic.MsgBoxStyle.OkOnly, msgboxHeadline)
                            End Select
                            erg = "BREAK"
                        Else
                            erg = "---"
                        End If
                    Else
                        erg = "---"
                    End If

                    ' The selection is left in place only for "import". Every other result clears
                    ' it.
                    If String.Compare(erg, "import") <> 0 Then
                        swModel.ClearSelection2(True)
                    End If
                End If

            End If
            ' The drawing is reactivated first. The referenced part is then either made visible
            ' and closed, or reopened, depending on the visibility recorded before activation.
            If FromDrawing = True Then
                swModel = SWApp.ActivateDoc2(activeDrawFilePath, True, errors)

                If visible = False Then
                    openpart.Visible = True

                    SWApp.CloseDoc(LoadRefFilePat)
                Else
                    swModel = SWApp.OpenDoc3(LoadRefFilePat, swDocumentTypes_e.swDocPART, True, True, False, False, errors)
                End If


                swModel.Visible = True

                ' Turns document visibility for part documents back on for SolidWorks as a whole.
                SWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)

                ' The drawing is activated again so it is the active document when control
                ' returns.
                swModel = SWApp.ActivateDoc2(activeDrawFilePath, True, errors)
            End If
        End If

        ' Each COM reference still held is passed to ReleaseComObject and its variable cleared.
        ' Early exits to Exitmodule do not pass through here.
        If swParam Is Nothing = False Then
            ReleaseComObject(swParam)
            swParam = Nothing
        End If
        If swSelMgr Is Nothing = False Then
            ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If
        If swModel Is Nothing = False Then
            ReleaseComObject(swModel)
            swModel = Nothing
        End If
        If dropref Is Nothing = False Then
            ReleaseComObject(dropref)
            dropref = Nothing
        End If
        If openpart Is Nothing = False Then
            ReleaseComObject(openpart)
            openpart = Nothing
        End If
        If myfeature Is Nothing = False Then
            ReleaseComObject(myfeature)
            myfeature = Nothing
        End If
        If swFeature Is Nothing = False Then
            ReleaseComObject(swFeature)
            swFeature = Nothing
        End If
        If Att Is Nothing = False Then
            ReleaseComObject(Att)
            Att = Nothing
        End If
        If attrdef Is Nothing = False Then
            ReleaseComObject(attrdef)
            attrdef = Nothing
        End If
        If aEntity Is Nothing = False Then
            ReleaseComObject(aEntity)
            aEntity = Nothing
        End If
        ' Element 0 of feat is always Nothing and is skipped by the check inside the loop.
        If feat Is Nothing = False Then
            For i = 0 To feat.Length - 1
                If feat(i) Is Nothing = False Then
                    ReleaseComObject(feat(i))
                    feat(i) = Nothing
                End If
            Next
        End If
        If Bodies Is Nothing = False Then
            For i = 0 To Bodies.Length - 1
                If Bodies(i) Is Nothing = False Then
                    ReleaseComObject(Bodies(i))
                    Bodies(i) = Nothing
                End If
            Next
        End If

' Both the "no view selected" and "part not open" exits jump here and return the erg value set at
' that point.
Exitmodule:
        LoaddataCAD = erg

    End Function

End Module
End Namespace
