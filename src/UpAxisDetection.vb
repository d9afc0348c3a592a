' Guesses whether the active document is modelled Y-up or Z-up. It shows the named views *Front,
' *Right and *Top in turn and maps a view-space unit vector back into model coordinates. Each view
' that maps successfully adds its Y and Z shares to two running scores. The function returns "Y",
' "Z", or "" when there is no document or the scores are too close. The document's active view is
' left at *Top.
Option Explicit On

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Module UpAxisDetection
    ''' <summary>
    ''' Selects which unit vector is mapped: view Y (up on screen) or view Z (out of the screen).
    ''' </summary>
    Private Enum AxisToProbe
        AxisViewY = 1
        AxisViewZ = 2
    End Enum

    Public Function DetectUpAxisRobust(swApp As SldWorks) As String
        Dim swModel As ModelDoc2
        swModel = swApp.ActiveDoc


        If swModel Is Nothing Then
            ' An empty result stands both for no document and for an undecided score, so callers
            ' cannot tell the two apart.
            DetectUpAxisRobust = ""
            Exit Function
        End If

        Dim scoreY As Double
        Dim scoreZ As Double

        AddYZScoreFromNamedView(swApp, swModel, "*Front", AxisToProbe.AxisViewY, scoreY, scoreZ)
        AddYZScoreFromNamedView(swApp, swModel, "*Right", AxisToProbe.AxisViewY, scoreY, scoreZ)
        AddYZScoreFromNamedView(swApp, swModel, "*Top", AxisToProbe.AxisViewZ, scoreY, scoreZ)

        ' Each view adds at most 1, so scores range from 0 to 3. For a Y-up model all three views
        ' map to model Y, giving scoreY 3 and scoreZ 0, so the result is "Y". If every view fails,
        ' both scores are 0 and the result is "".
        If Math.Abs(scoreZ - scoreY) < 0.25 Then
            DetectUpAxisRobust = ""
        ElseIf scoreZ > scoreY Then
            DetectUpAxisRobust = "Z"
        Else
            DetectUpAxisRobust = "Y"
        End If
    End Function

    Private Sub AddYZScoreFromNamedView(swApp As SldWorks, swModel As ModelDoc2, viewName As String, axis As AxisToProbe, ByRef scoreY As Double, ByRef scoreZ As Double)
        Dim modelVector As Object

        modelVector = GetModelVectorFromNamedView(swApp, swModel, viewName, axis)

        If modelVector Is Nothing Then Exit Sub

        Dim yMag As Double
        Dim zMag As Double
        Dim totalMag As Double

        ' Only indices 1 and 2 (Y and Z) are used and X is ignored. For example, a vector of (0.7,
        ' 0.1, 0.3) adds 0.25 to Y and 0.75 to Z.
        yMag = Math.Abs(CDbl(modelVector(1)))
        zMag = Math.Abs(CDbl(modelVector(2)))
        totalMag = yMag + zMag

        ' A vector lying along X carries no Y/Z information, so it is skipped. This check also
        ' prevents division by zero.
        If totalMag < 1e-9 Then Exit Sub

        scoreY = scoreY + (yMag / totalMag)
        scoreZ = scoreZ + (zMag / totalMag)
    End Sub

    Private Function GetModelVectorFromNamedView(swApp As SldWorks, swModel As ModelDoc2, viewName As String, axis As AxisToProbe) As Object
        Dim swView As ModelView
        Dim swOrient As MathTransform
        Dim swInverse As MathTransform
        Dim swMathUtil As MathUtility
        Dim swViewVector As MathVector
        Dim swModelVector As MathVector

        ' Any failure, thrown or detected, returns Nothing, so that view adds nothing to the
        ' scores.
        On Error GoTo Failed

        swModel.ShowNamedView2(viewName, -1)

        swView = swModel.ActiveView
        If swView Is Nothing Then GoTo Failed

        swOrient = swView.Orientation3
        If swOrient Is Nothing Then GoTo Failed

        ' The inverse of the view's orientation takes a view-space vector into model space.
        swInverse = swOrient.IInverse
        If swInverse Is Nothing Then GoTo Failed

        swMathUtil = swApp.GetMathUtility
        If swMathUtil Is Nothing Then GoTo Failed

        Select Case axis
            Case AxisToProbe.AxisViewY
                swViewVector = swMathUtil.CreateVector(New Double() {0#, 1#, 0#})
            Case AxisToProbe.AxisViewZ
                swViewVector = swMathUtil.CreateVector(New Double() {0#, 0#, 1#})
            ' Not reachable with the two enum values; it falls back to view Y.
            Case Else
                swViewVector = swMathUtil.CreateVector(New Double() {0#, 1#, 0#})
        End Select

        swModelVector = swViewVector.MultiplyTransform(swInverse)
        GetModelVectorFromNamedView = swModelVector.ArrayData
        Exit Function

Failed:
        GetModelVectorFromNamedView = Nothing
    End Function
End Module
End Namespace
