' Stores an XML document on a SolidWorks part as a named attribute, and cuts a bore into a hollow
' shaft by revolving a sketch. SaveLinienXMLtoCAD finds the first free attribute name, defines and
' registers an attribute with one string parameter, and attaches an instance to the given feature.
' It then selects that instance by name again to reach its parameter and writes the XML into it.
' MakeBohrung checks the shaft's hollow segments, then sketches the profile on the given plane
' through MakeSkizzeBohrung and revolve-cuts it. Both methods choose between older and newer API
' calls by comparing sldwversion against thresholds, and release every COM reference they still
' hold at the end.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SyroTec
Partial Module SW

    ''' <summary>
    ''' swFeat is the feature that the new attribute instance is attached to; objXML is written in
    ''' full, not merged with any earlier attribute.
    ''' </summary>
    Public Sub SaveLinienXMLtoCAD(ByRef SWPart As ModelDoc2, ByRef swFeat As Object, ByRef objXML As System.Xml.XmlDocument)
        Dim swAttrObject, FeatureData
        Dim objParameter As Object = Nothing
        Dim objSelMgr As SelectionMgr
        Dim strAttrName As String
        Dim boolstatus As Boolean
        Dim iCheck As Integer
        Dim namecounter As Short = 0
        Dim strFeatureName As String

        ' Tries GALBEDOR_eAssistant1, 2, … until selecting the attribute by that name fails, so the
        ' first free name is used; if 1 and 2 exist, 3 is taken.
        Do
            namecounter = namecounter + 1
            strFeatureName = "GALBEDOR_eAssistant" & CStr(namecounter)
            ' The selection call differs by sldwversion: below 13 the older SelectByID is used,
            ' otherwise Extension.SelectByID2.
            If Val(sldwversion) < 13 Then
                boolstatus = SWPart.SelectByID(strFeatureName, "ATTRIBUTE", 0, 0, 0)
            Else
                boolstatus = SWPart.Extension.SelectByID2(strFeatureName, "ATTRIBUTE", 0, 0, 0, False, iCheck, Nothing, swSelectOption_e.swSelectOptionDefault)
            End If
        Loop Until boolstatus = False

        strAttrName = "GALBEDOR_LinienXML"
        ' The attribute is defined and registered on every call. A failed register only shows a
        ' message, and the method goes on to create the instance anyway.
        swAttrObject = SWApp.DefineAttribute(strAttrName)
        boolstatus = swAttrObject.AddParameter("GALBEDOR_Linien", swParamType_e.swParamTypeString, 0, 0)
        boolstatus = swAttrObject.register
        If Not boolstatus Then
            MsgBox(lang.getText("err_registerAttr"), , msgboxHeadline)
        End If
        ' The instance gets the free name found by the loop and applies to all configurations. If
        ' it comes back as Nothing, a message is shown but the steps below still run.
        FeatureData = swAttrObject.CreateInstance5(SWPart, swFeat, strFeatureName, 0, swInConfigurationOpts_e.swAllConfiguration)
        If FeatureData Is Nothing Then
            MsgBox(lang.getText("err_Attr_not_defined"), , msgboxHeadline)
        End If

        ' The instance is selected again by its name so that it can be read back through the
        ' selection manager.
        If Val(sldwversion) < 13 Then
            boolstatus = SWPart.SelectByID(strFeatureName, "ATTRIBUTE", 0, 0, 0)
        Else
            boolstatus = SWPart.Extension.SelectByID2(strFeatureName, "ATTRIBUTE", 0, 0, 0, False, iCheck, Nothing, swSelectOption_e.swSelectOptionDefault)
        End If

        objSelMgr = SWPart.SelectionManager
        If Val(sldwversion) < 14 Then
            swAttrObject = objSelMgr.GetSelectedObject3(1)
        Else
            swAttrObject = objSelMgr.GetSelectedObject6(1, -1)
        End If
        ' If the first read of the selection fails, FeatureData keeps the value from
        ' CreateInstance5. The block below reads the selection again, and the XML is written only
        ' when the selection by name succeeded.
        If Not swAttrObject Is Nothing Then FeatureData = swAttrObject.GetSpecificFeature
        If boolstatus Then
            objSelMgr = SWPart.SelectionManager
            If Val(sldwversion) < 14 Then
                swAttrObject = objSelMgr.GetSelectedObject3(1)
            Else
                swAttrObject = objSelMgr.GetSelectedObject6(1, -1)
            End If
            FeatureData = swAttrObject.GetSpecificFeature
            objParameter = FeatureData.GetParameter("GALBEDOR_Linien")
            ' The whole XML document is kept as one string in the GALBEDOR_Linien parameter.
            objParameter.SetStringValue(objXML.OuterXml)
        End If

        ' Each COM reference that is still set is released and cleared, so the part does not keep
        ' these objects alive.
        If Not swAttrObject Is Nothing Then
            ReleaseComObject(swAttrObject)
            swAttrObject = Nothing
        End If
        If Not FeatureData Is Nothing Then
            ReleaseComObject(FeatureData)
            FeatureData = Nothing
        End If
        If Not objParameter Is Nothing Then
            ReleaseComObject(objParameter)
            objParameter = Nothing
        End If
        If Not objSelMgr Is Nothing Then
            ReleaseComObject(objSelMgr)
            objSelMgr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Ebene1 is the name of the plane the bore sketch is placed on. xmlDoc is only passed on to
    ''' MakeSkizzeBohrung.
    ''' </summary>
    Public Sub MakeBohrung(ByRef part As ModelDoc2, ByRef Ebene1 As String, ByRef xmlDoc As System.Xml.XmlDocument)
        Dim objExt As ModelDocExtension = Nothing
        Dim objCallout As Callout = Nothing
        Dim objSelData As SelectData = Nothing
        Dim objSelMgr As SelectionMgr = Nothing
        Dim objLine As SketchLine = Nothing

        Dim hasBore As Boolean = False
        Dim intnullContainer As Integer
        '###########################################################################################################################################
        '##########################       Bohrung oder zylindrischer Absatz für Hohlwelle erstellen       ##########################################
        '###########################################################################################################################################
        'Bohrung für Hohlwelle überprüfen und erstellen

        If shaft.CountHollowSegments > 0 Then
            ' hasBore becomes true if any segment has SegD1 or SegD2 above 0. For example, a
            ' single segment with both diameters 0 leaves it false, and then no sketch or cut is
            ' made.
            For j = 0 To shaft.CountHollowSegments - 1
                If (shaft.GetHollowSegment(j).SegD1 > 0) Or (shaft.GetHollowSegment(j).SegD2 > 0) Then
                    hasBore = True
                End If
            Next
        End If
        'select Plane on which to create bore for hollow shaft
        objSelMgr = part.SelectionManager
        objSelData = objSelMgr.CreateSelectData
        objExt = part.Extension

        If hasBore Then
            If Val(SW.sldwversion) < 13 Then
                objExt.SelectByID(Ebene1, "PLANE", 0, 0, 0, False, intnullContainer, objCallout)
            Else
                objExt.SelectByID2(Ebene1, "PLANE", 0, 0, 0, False, intnullContainer, objCallout, 0)
            End If
            If Val(sldwversion) < 16 Then
                part.InsertSketch2(True)
            Else
                part.SketchManager.InsertSketch(True)
            End If
            MakeSkizzeBohrung(part, xmlDoc)
            If Val(sldwversion) < 16 Then
                ' This line runs along the x-axis at y = 0, from -0.01 to -0.005, which is 5 mm
                ' long because API lengths are in meters. It is marked below as construction
                ' geometry.
                objLine = part.CreateLine2(-0.01, 0, 0, -0.005, 0, 0)
            Else
                objLine = part.SketchManager.CreateLine(-0.01, 0, 0, -0.005, 0, 0)
            End If
            objLine.ConstructionGeometry = True
            ' The second Select4 call appends to the current selection, so both endpoints are
            ' selected when sgFIXED fixes them in place.
            objLine.GetStartPoint2.Select4(False, objSelData)
            objLine.GetEndPoint2.Select4(True, objSelData)
            part.SketchAddConstraints("sgFIXED")
            If Val(sldwversion) < 13 Then
                ' 2 * Pi gives a full 360° cut, since the angle is given in radians.
                part.FeatureRevolveCut(2 * Allgemeines.Pi, 0, 0, 0)
            Else
                part.FeatureManager.FeatureRevolveCut(2 * Allgemeines.Pi, False, 0.0, 0, 0, False, True)
            End If
        End If

        If Not objExt Is Nothing Then
            ReleaseComObject(objExt)
            objExt = Nothing
        End If
        If Not objCallout Is Nothing Then
            ReleaseComObject(objCallout)
            objCallout = Nothing
        End If
        If Not objSelData Is Nothing Then
            ReleaseComObject(objSelData)
            objSelData = Nothing
        End If
        If Not objSelMgr Is Nothing Then
            ReleaseComObject(objSelMgr)
            objSelMgr = Nothing
        End If
        If Not objLine Is Nothing Then
            ReleaseComObject(objLine)
            objLine = Nothing
        End If
    End Sub

End Module
End Namespace
