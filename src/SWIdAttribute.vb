Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished

Namespace SyroTec
Partial Module SW
    '-----------------------------------------------------------------------
    'Routinen mit Solidworks Benutzen

    ''' <summary>
    ''' Replaces any earlier tag on swFeat, stores id in a new attribute instance under the first
    ''' unused GALBEDOR_eAssistant name, and releases the COM objects it used.
    ''' </summary>
    Public Sub AddIdAttribute(ByRef part As ModelDoc2, ByRef swFeat As Object, ByRef id As String)
        Dim myAttributeDef As AttributeDef
        Dim nRetval As Boolean
        Dim swEntity As Entity
        Dim status As Boolean
        Dim swAttribute As Object
        Dim swSelAttr As Object
        Dim paramDest As Parameter = Nothing
        Dim swSelMgr As SelectionMgr
        Dim swAttributeName As String
        Dim numAttrib As Integer
        Dim attName As String
        Dim i As Short = 0
        Dim swAttrFeature As Object

        swSelMgr = part.SelectionManager

        swAttributeName = "GWJeA_ID"
        'Declare an attribute definition
        myAttributeDef = SWApp.DefineAttribute(swAttributeName)
        'Add parameters to the attribute definition
        myAttributeDef.AddParameter("GALBEDOR_eA_ID", swParamType_e.swParamTypeString, 0, 0)
        'Register the attribute definition in the database
        nRetval = myAttributeDef.Register
        ' A failed registration only shows a warning; the method still goes on.
        If Not nRetval Then
            MsgBox(lang.getText("err_registerAttr"), MsgBoxStyle.OkOnly, msgboxHeadline)
        End If

        ' Clearing first makes the feature index 1 in the selection, since Select2 with True
        ' appends.
        part.ClearSelection2(True)
        swFeat.Select2(True, 1)
        swEntity = swSelMgr.GetSelectedObject5(1)

        If Not swEntity Is Nothing Then
            'Delete existing attributes belonging to this definition
            numAttrib = 0
            swAttribute = Nothing
            'Find attributes attached to the face or feature
            Do While swAttribute Is Nothing And numAttrib < 100
                swAttribute = swEntity.FindAttribute(myAttributeDef, numAttrib)
                numAttrib += 1
            Loop
            If Not swAttribute Is Nothing Then
                swAttribute.Delete(True)
            End If
        End If

        ' Counts from 1 until a name cannot be selected, e.g. with GALBEDOR_eAssistant1 and 2
        ' present, 3 is used.
        Do
            i = i + 1
            attName = "GALBEDOR_eAssistant" + CStr(i)

            'Auf gleichen Namen prüfen
            If Val(CStr(sldwversion)) < 13 Then
                status = part.SelectByID(attName, "ATTRIBUTE", 0, 0, 0)
            Else
                status = part.Extension.SelectByID2(attName, "ATTRIBUTE", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)
            End If
        Loop While status = True 'Solange wiederholen bis freie Feature Nummer


        swAttribute = myAttributeDef.CreateInstance5(part, swFeat, attName, 0, swInConfigurationOpts_e.swAllConfiguration)
        ' Only a warning; the method does not stop here.
        If swAttribute Is Nothing Then
            MsgBox(lang.getText("err_Attr_not_defined"), MsgBoxStyle.OkOnly, msgboxHeadline)
        End If


        'Get the parameter values from the created attribute
        If Val(CStr(sldwversion)) < 13 Then
            status = part.SelectByID(attName, "ATTRIBUTE", 0, 0, 0)
        Else
            status = part.Extension.SelectByID2(attName, "ATTRIBUTE", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)
        End If

        ' Versions below 14 use the older selection call.
        If Val(CStr(sldwversion)) < 14 Then
            swSelAttr = swSelMgr.GetSelectedObject3(1)
        Else
            swSelAttr = swSelMgr.GetSelectedObject6(1, -1)
        End If
        ' Nothing is selected when the attribute could not be made or selected.
        If Not swSelAttr Is Nothing Then swAttrFeature = swSelAttr.GetSpecificFeature()



        ' The id is written only if the new attribute could be selected by its name.
        If status Then
            swSelMgr = part.SelectionManager
            If Val(CStr(sldwversion)) < 14 Then
                swSelAttr = swSelMgr.GetSelectedObject3(1)
            Else
                swSelAttr = swSelMgr.GetSelectedObject6(1, -1)
            End If
            swAttrFeature = swSelAttr.GetSpecificFeature()
            paramDest = swAttrFeature.GetParameter("GALBEDOR_eA_ID")

            paramDest.SetStringValue(id)


        End If



        'Release the COM objects
        If (Not myAttributeDef Is Nothing) Then
            ReleaseComObject(myAttributeDef)
            myAttributeDef = Nothing
        End If
        If (Not swSelAttr Is Nothing) Then
            ReleaseComObject(swSelAttr)
            swSelAttr = Nothing
        End If
        If (Not swAttrFeature Is Nothing) Then
            ReleaseComObject(swAttrFeature)
            swAttrFeature = Nothing
        End If
        If (Not paramDest Is Nothing) Then
            ReleaseComObject(paramDest)
            paramDest = Nothing
        End If
        If (Not swSelMgr Is Nothing) Then
            ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If
    End Sub

End Module
End Namespace
