' Supports placing a gear or spline manufacturing-data table in a SolidWorks drawing, together
' with geometry and selection helpers for that work. SetProdProperty is the entry point: it makes
' sure a drawing is open, lets the user pick a table template or takes the standard one for the
' given type, waits for a click on the insertion point through Getselpoint and hands off to
' MakeTable. Getselpoint and NewSelectionNotify share the module flag klickpoint, and
' Settgltempaxis and Setbacktgltempaxis share swDisplayTemporaryAxestoggle, so each pair must run
' in that order. GetMittelpunkt solves for a circle centre from two profile points, and Getaxis
' builds a reference axis from two named planes.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW

    ''' <summary>
    ''' Finds the centre of a circle of radius gear.rho_ao * gear.m through the start and end points
    ''' of the constructed involute, with both x values mirrored; array(0) receives the centre's x
    ''' and array(1) its y, so array needs at least two elements.
    ''' </summary>
    Private Sub GetMittelpunkt(ByRef array() As Double)
        Dim PitchRadius_m As Double ' Teilkreisdurchmesser  
        Dim Sx As Double
        Dim Sy As Double
        Dim Ex As Double
        Dim Ey As Double


        PitchRadius_m = gear.rho_ao * gear.m

        Sx = gear.StartKonstruierteEvolvente.x * -1
        Sy = gear.StartKonstruierteEvolvente.y

        Ex = gear.EndeKonstruierteEvolvente.x * -1
        Ey = gear.EndeKonstruierteEvolvente.y

        Dim SxQ As Double = Math.Pow(Sx, 2)
        Dim SyQ As Double = Math.Pow(Sy, 2)
        Dim ExQ As Double = Math.Pow(Ex, 2)
        Dim EyQ As Double = Math.Pow(Ey, 2)

        ' Subtracting the two circle equations leaves the line y = ccd + bcd * x for the centre;
        ' dc is zero when Sy equals Ey, which makes the fractions infinite or NaN.
        Dim cc As Double = SxQ + SyQ - ExQ - EyQ
        Dim bc As Double = -2 * Sx + 2 * Ex
        Dim dc As Double = 2 * Sy - 2 * Ey

        Dim bcd As Double = bc / dc 'Bruch
        Dim bcdQ As Double = bcd * bcd
        Dim ccd As Double = cc / dc 'Bruch
        Dim ccdQ As Double = ccd * ccd
        ' Substituting that line into the circle about S gives the quadratic A1*x² + B1*x + C1 =
        ' 0.
        Dim A1 As Double = 1 + bcdQ
        Dim B1 As Double = -2 * Sx - 2 * Sy * bcd + 2 * ccd * bcd
        Dim C1 As Double = SxQ + SyQ - 2 * Sy * ccd + ccdQ - PitchRadius_m * PitchRadius_m

        Dim P As Double = B1 / A1 ' bruch
        Dim Q As Double = C1 / A1 ' bruch
        Dim D As Double
        Dim Xm As Double
        ' The p-q formula with the minus root picks the centre with the smaller x; if the points
        ' lie more than two radii apart, the root is taken of a negative number and D becomes NaN.
        ' Example: S = (0, 0), E = (0, 2) and radius squared 2 give P = 0, Q = -1, D = -1 and Xm =
        ' 1, the centre (-1, 1).
        D = -(P / 2) - Math.Sqrt((P / 2) * (P / 2) - Q)
        ' Back-substitutes x into the line to get the centre's y.
        Xm = ccd + bc * D / dc

        array(0) = D
        array(1) = Xm
        Exit Sub

    End Sub

    Private Sub Settgltempaxis(ByRef part As Object)
        'v 6
        If Not part Is Nothing Then
            ' Saves the current temporary-axes display setting in the module field so
            ' Setbacktgltempaxis can restore it; a second call before restoring overwrites the
            ' saved value with True.
            swDisplayTemporaryAxestoggle = part.GetUserPreferenceToggle(swUserPreferenceToggle_e.swDisplayTemporaryAxes)
            part.SetUserPreferenceToggle(swUserPreferenceToggle_e.swDisplayTemporaryAxes, True)
        End If
    End Sub
    Private Sub Setbacktgltempaxis(ByRef part As ModelDoc2)
        'v 6
        If Not part Is Nothing Then
            part.SetUserPreferenceToggle(swUserPreferenceToggle_e.swDisplayTemporaryAxes, swDisplayTemporaryAxestoggle)
        End If
    End Sub
    ''' <summary>
    ''' Selects plane1, adds plane2 to the selection and inserts a reference axis at their
    ''' intersection; returns that axis, or Nothing when insertion fails, when the newest feature is
    ''' not a RefAxis, or after an error message.
    ''' </summary>
    Private Function Getaxis(ByRef part As ModelDoc2, ByRef plane1 As String, ByRef plane2 As String) As Object
        Dim l As Integer
        Getaxis = Nothing

        Dim swAxis As Object = Nothing, swFeat As Object = Nothing
        On Error GoTo Err_

        Getaxis = Nothing

        part.Extension.SelectByID2(plane1, "PLANE", 0, 0, 0, False, l, Nothing, 0)
        part.Extension.SelectByID2(plane2, "PLANE", 0, 0, 0, True, l, Nothing, 0)

        '@ Insert reference axis

        'v 5
        If part.InsertAxis2(True) Then
            ' Walks the feature tree up to the rollback bar, so swAxis ends as the last active
            ' feature, which is where the new axis is expected.
            swFeat = part.FirstFeature
            While Not swFeat Is Nothing
                If swFeat.IsRolledBack = True Then
                    Exit While
                Else
                    swAxis = swFeat 'Save the feature 
                End If
                swFeat = swFeat.GetNextFeature
            End While

            ' Guards against the last active feature being something other than a reference axis.
            If Not (swAxis.GetTypeName = "RefAxis") Then swAxis = Nothing

        End If

        Return swAxis
        Exit Function
Err_:
        MsgBox(lang.getText("msg_noAxisfound"), MsgBoxStyle.OkOnly, msgboxHeadline)
        Getaxis = Nothing
    End Function
    Public Sub SetProdProperty(ByRef type As Integer)
        'type = 0: gear: normal tooth system with reference profile, type = 1: gear: ascending tooth system with reference profil 
        'type = 2: spline; type = 3 : gear according to ISO

        Dim swModel As ModelDoc2
        Dim swDraw As DrawingDoc = Nothing

        Dim templateTBK As String
        Dim templateDrawing As String = ""
        Dim StartX As Double
        Dim StartY As Double

        If Not SWApp Is Nothing Then
            SWApp.Visible = True
        Else
            MsgBox(lang.getText("msg_swnotfound"), MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If

        ' An active drawing is reused; any other active document, or none, leads to a new document
        ' from the user's default drawing template.
        swModel = SWApp.ActiveDoc

        If Not swModel Is Nothing Then
            If Not (swModel.GetType = swDocumentTypes_e.swDocDRAWING) Then
                templateDrawing = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplateDrawing)
                swModel = SWApp.NewDocument(templateDrawing, 0, 0, 0)
            End If
        Else
            templateDrawing = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplateDrawing)
            swModel = SWApp.NewDocument(templateDrawing, 0, 0, 0)
        End If

        If swModel Is Nothing Then
            'no drawing could be opened or created from the template
            MsgBox(lang.getText("err_drawing") + vbCrLf + lang.getText("err_template") + " " + templateDrawing, MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If

        Try
            'v 5
            If Not SWApp Is Nothing Then Getpreftoggle()

            If Not swModel Is Nothing Then
                ' Not binds tighter than And, so the template dialog appears only when
                ' bManufactoringDataOptions is False and showManufactoringdataDialog is True;
                ' otherwise the standard template for type is taken.
                If Not bManufactoringDataOptions And showManufactoringdataDialog Then
                    Dim manufactoringDataForm As New FrmManufactoringdata()
                    manufactoringDataForm.TopMost = True
                    manufactoringDataForm.SetTemplates(XML.GetTemplateFiles(type))

                    If manufactoringDataForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        templateTBK = manufactoringDataForm.GetSelectedTemplateFileName
                        manufactoringDataForm.Dispose()
                    Else
                        manufactoringDataForm.Dispose()
                        ' Cancel leaves without inserting a table.
                        Exit Sub
                    End If
                Else
                    templateTBK = XML.GetStandardTemplateFile(type)
                End If

                ' MakeTable works on the active document, which after the steps above is expected
                ' to be the drawing held in swModel.
                swDraw = SWApp.ActiveDoc '  swModel ',swDraw als drawingDoc
                Call Getselpoint(swModel, StartX, StartY, lang.getText("select_insert_point"))
                Call MakeTable(swDraw, StartX, StartY, type, templateTBK)

                swModel.ForceRebuild3(True)
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , msgboxHeadline)
        Finally
            ' Restores the preferences on every way out, Cancel in the template dialog included.
            Setpreftoggle()
        End Try

        If Not swModel Is Nothing Then
            ' Releases the COM references held by this method once the work has finished or
            ' failed.
            ReleaseComObject(swModel) : swModel = Nothing
        End If
        If Not swDraw Is Nothing Then
            ReleaseComObject(swDraw) : swDraw = Nothing
        End If

    End Sub
    Private Function Getprop(ByRef name As String, ByRef drawing As Object) As String
        'v 5
        Getprop = drawing.CustomInfo2("", name)
    End Function
    ''' <summary>
    ''' Event handler for the drawing's selection event; it only raises the flag that Getselpoint
    ''' polls, and returns 0.
    ''' </summary>
    Private Function NewSelectionNotify() As Integer
        klickpoint = True
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the prompt and waits for the user's click in the drawing; x and y get the picked point.
    ''' </summary>
    Private Sub Getselpoint(ByRef model As ModelDoc2, ByRef x As Double, ByRef y As Double, ByRef prompt As String)
        Dim drawing As DrawingDoc = model
        Dim point As Object
        ' The delegate is kept in a variable so the same instance can be detached after the click.
        Dim handler As DDrawingDocEvents_NewSelectionNotifyEventHandler = AddressOf NewSelectionNotify
        klickpoint = False
        AddHandler drawing.NewSelectionNotify, handler
        SWApp.Frame.SetStatusBarText(prompt)
        ' Busy-waits while pumping Windows messages so the SolidWorks event can be delivered; the
        ' loop has no timeout and ends only on a selection.
        Do While Not klickpoint
            System.Windows.Forms.Application.DoEvents()
        Loop
        RemoveHandler drawing.NewSelectionNotify, handler
        ' The selection count serves as the 1-based index of the newest selection, and the first
        ' two coordinates of its picked point are returned.
        point = model.SelectionManager.GetSelectionPoint2(model.SelectionManager.GetSelectedObjectCount2(-1), -1)
        x = point(0)
        y = point(1)
    End Sub

End Module
End Namespace
