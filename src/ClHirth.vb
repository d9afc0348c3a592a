' Loads one Hirth serration job from a calculation XmlDocument into public fields that other code
' then reads. SetData first takes the shared gearing dimensions from the first Verzahnung element.
' It then walks every Werkstueck element. The element whose nr matches the requested workpiece
' supplies its angles, comment and sketch point lists, and the others supply the counter-angle.
' createPoint3DArray turns those point lists into Point3D arrays, and the document is kept in
' XML_Data only when everything was found.
Imports System.Xml

Namespace SyroTec
    Class ClHirth

        Public comment As String    ' as Kommentar
        Public outerDiameter As Double ' als aussendurchmesser
        Public innenDiameter As Double ' als innendurchmesser
        Public outertoothdepth As Double ' als outeraufmaß
        Public innertoothdepth As Double ' als inneraufmaß
        Public effectivetoothdepth As Double ' als eingriffsteife
        Public teethCount As Integer    ' als zähnezahl
        Public hoeheRohling As Double    ' als habeli
        Public zahnspitzenSpiel As Double    ' als habel
        Public zahnfussradius As Double    ' als fuhae
        Public fraesbahnwinkel_alpha As Double ' als alpha
        Public fraesbahnwinkel_alpha_gegen As Double ' als alphagegen
        Public flankenwinkel_beta As Double    ' als beta
        Public flankenwinkel_gamma As Double   ' als gamma
        Public angluarPitch As Double  ' als teilung
        Public dreiecksPunkteArray() As Point3D ' als dreieckpunkte
        Public radiusPunkteArray() As Point3D    ' als radiuspunkte
        Public steuerungszeichen0Replacement As String  ' als wert0
        Public steuerungszeichen1Replacement As String  ' als wert1
        Public XML_Data As XmlDocument

        ''' <summary>
        ''' Returns True only when Verzahnung exists, at least one Werkstueck exists, and the
        ''' matched workpiece yields three or more triangle points and three or more radius points.
        ''' Fields are overwritten even when it returns False, so their values after a failed call
        ''' mix old and new data.
        ''' </summary>
        Public Function SetData(ByRef objCalcXML As XmlDocument, ByRef werkstueckNr As Short) As Boolean
            Dim DataOK As Boolean = False
            Dim nodelist As XmlNodeList
            Dim BlockNode As XmlNode
            Dim dreiecksPunkteNode As Object = Nothing
            Dim radiusPunkteNode As Object = Nothing

            ' Daten aus Templates holen
            nodelist = objCalcXML.GetElementsByTagName("Verzahnung")
            If nodelist.Item(0) IsNot Nothing Then
                BlockNode = nodelist.Item(0)
                outerDiameter = XML.GetAttrValuedbl(BlockNode, "outerdiameter")
                innenDiameter = XML.GetAttrValuedbl(BlockNode, "innerdiameter")
                outertoothdepth = XML.GetAttrValuedbl(BlockNode, "outertoothdepth")
                innertoothdepth = XML.GetAttrValuedbl(BlockNode, "innertoothdepth")
                effectivetoothdepth = XML.GetAttrValuedbl(BlockNode, "effectivetoothdepth")
                ' teethCount is an Integer, so the Double read here is converted and rounded
                ' implicitly.
                teethCount = XML.GetAttrValuedbl(BlockNode, "teethCount")
                zahnspitzenSpiel = XML.GetAttrValuedbl(BlockNode, "zahnspitzenspiel")
                zahnfussradius = XML.GetAttrValuedbl(BlockNode, "zahnfussradius")
                angluarPitch = XML.GetAttrValuedbl(BlockNode, "angluarPitch")
                ' alle Daten erfolgreich geladen
                DataOK = True
            End If

            ' Daten aus Berechnunggs XML holen
            nodelist = objCalcXML.GetElementsByTagName("Werkstueck")
            If nodelist.Item(0) IsNot Nothing And DataOK = True Then
                For i As Integer = 0 To nodelist.Count - 1
                    ' The attribute text is compared to the Short by implicit numeric conversion,
                    ' so "02" matches 2.
                    If nodelist(i).Attributes.GetNamedItem("nr").Value = werkstueckNr Then

                        ' Steuerzeichen
                        steuerungszeichen0Replacement = i + 1
                        BlockNode = nodelist(i)
                        hoeheRohling = XML.GetAttrValuedbl(BlockNode, "hoehe_rohling")
                        fraesbahnwinkel_alpha = XML.GetAttrValuedbl(BlockNode, "Fraesbahnwinkel_alpha")
                        flankenwinkel_beta = XML.GetAttrValuedbl(BlockNode, "Flankenwinkel_beta")
                        flankenwinkel_gamma = XML.GetAttrValuedbl(BlockNode, "Flankenwinkel_gamma")
                        comment = XML.GetAttrValue(BlockNode, "Kommentar")
                        ' Koordinaten für skizzen Punkte holen
                        For n As Integer = 0 To nodelist(i).ChildNodes.Count - 1
                            If nodelist(i).ChildNodes(n).Name = "Koordinaten" Then
                                For j As Integer = 0 To nodelist(i).ChildNodes(n).ChildNodes.Count - 1
                                    If nodelist(i).ChildNodes(n).ChildNodes(j).Name = "Dreieckspunkte" Then
                                        dreiecksPunkteNode = nodelist(i).ChildNodes(n).ChildNodes(j).ChildNodes
                                    End If
                                    If nodelist(i).ChildNodes(n).ChildNodes(j).Name = "Radiuspunkte" Then
                                        radiusPunkteNode = nodelist(i).ChildNodes(n).ChildNodes(j).ChildNodes
                                    End If
                                Next
                            End If
                        Next

                    Else

                        ' Every non-matching element overwrites these two values. With nr 1, 2, 3
                        ' and werkstueckNr 2, the result is "3" and the third element's alpha.
                        steuerungszeichen1Replacement = i + 1
                        BlockNode = nodelist(i)
                        fraesbahnwinkel_alpha_gegen = XML.GetAttrValuedbl(BlockNode, "Fraesbahnwinkel_alpha")

                    End If
                Next
            Else
                DataOK = False
            End If

            ' This runs even after a failed lookup. Nothing input gives Nothing, which the
            ' following checks treat as failure.
            dreiecksPunkteArray = createPoint3DArray(dreiecksPunkteNode)
            radiusPunkteArray = createPoint3DArray(radiusPunkteNode)
            If dreiecksPunkteArray Is Nothing OrElse dreiecksPunkteArray.Length < 3 Then
                DataOK = False
            End If
            If radiusPunkteArray Is Nothing OrElse radiusPunkteArray.Length < 3 Then
                DataOK = False
            End If

            If DataOK = True Then
                ' Assigned only on success, so XML_Data still refers to the last good document
                ' after a failed call.
                XML_Data = objCalcXML
            End If
            Return DataOK
        End Function

        ''' <summary>
        ''' Collects a Point3D for each child named Punkt, in document order, and skips any other
        ''' nodes. Returns Nothing when the list is Nothing or holds no Punkt.
        ''' </summary>
        Private Function createPoint3DArray(ByRef punkteNodeList As XmlNodeList) As Point3D()
            Dim pointArray() As Point3D = Nothing
            If punkteNodeList Is Nothing Then
                Return pointArray
            End If
            ' zuerst von der Breite her holen
            Dim actPunkt As Point3D
            Dim counter As Short = 0
            Dim n As XmlNode
            For i As Integer = 0 To punkteNodeList.Count - 1
                n = punkteNodeList.Item(i)

                If n.Name = "Punkt" Then
                    actPunkt = New Point3D(XML.GetAttrValuedbl(n, "x"), XML.GetAttrValuedbl(n, "y"), XML.GetAttrValuedbl(n, "z"))
                    ' The array grows by one element per point, and counter is a Short, which
                    ' bounds the index range.
                    ReDim Preserve pointArray(counter)
                    pointArray(counter) = actPunkt
                    counter += 1
                End If
            Next
            Return pointArray
        End Function

    End Class
End Namespace
