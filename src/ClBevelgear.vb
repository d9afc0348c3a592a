' Loads one bevel gear's data from a gear calculation XmlDocument into public fields and builds
' its cutter-generated tooth contours as Point3D arrays. SetData is the only public method. It
' walks every BevelGear element, storing per-gear results of the first element in the _ritzel
' fields and of any later element in the _rad fields. It then reads extra attributes only from the
' element whose nr matches gearnr, followed by pair-level, backlash and userInfo data. Next it
' follows the matching ToothShape element, loads one further XML document per profile, collects
' left/right segment and patch point lists, and hands each list to CreatePoint3DArray, which thins
' out near-duplicate points. The fields are meaningful only after SetData returned True; any
' exception makes it return False and leaves already written fields changed.
Imports System.Math

Namespace SyroTec
''' <summary>
''' All state is held in public fields filled by SetData; one instance describes the gear chosen by
''' gearnr but also carries the per-gear results of both gears of the pair.
''' </summary>
Friend Class ClBevelgear
    'angelehnt an class gear

    '[bk]    = Kopfkürzung 
    '[d_aik] = exeringster Kopfkürzungsdurchmesser des Rades
    '[delta_aik] = Achsverlagerung
    Public Const ANZAHLPROFILE As Integer = 5 'Anzahl der durch den Fräser erzeugten Profile je Zahnlücke zur Ermittlung der Kontur
    Public Const SPIRALMODULNAME As String = "SpiralBevelGearApplet"
    ''' <summary>
    ''' The fields from here down to toothTraceName are written only from the BevelGear element
    ''' whose nr attribute matches gearnr, so they describe the selected gear alone.
    ''' </summary>
    Public bk As Double
    Public dB As Double
    Public dR As Double
    Public delta_aik As Double
    Public d_aik As Double
    Public innerTipCone As Double
    Public outerTipCone As Double
    Public innerRootCone As Double
    Public outerRootCone As Double
    ''' <summary>
    ''' Set to True only when the selected gear's AdendumReduction element carries a bk attribute;
    ''' if that element is absent entirely, the flag keeps whatever value it had before.
    ''' </summary>
    Public kopfkuerzung As Boolean 'Sonderdaten aus Dialog Kopfkürzung
    Public LA As Double
    Public lB As Double
    Public lR As Double
    Public LW As Double
    Public tB As Double
    Public tBB As Double
    Public tE As Double
    Public tH As Double
    Public toothTraceName As String

    ''' <summary>
    ''' Filled from the first BevelGear element; the value comes back as Double and is implicitly
    ''' converted to Integer, which rounds to the nearest even number on a tie (12.5 becomes 12).
    ''' </summary>
    Public teethCount_ritzel As Integer 'Anzahl der Zähne am Ritzel
    ''' <summary>
    ''' Filled from every BevelGear element after the first, so with more than two such elements the
    ''' last one wins.
    ''' </summary>
    Public teethCount_rad As Integer  'Anzahl der Zähne am Rad
    Public shaftAngle As Double
    Public hypoidOffset As Double
    Public meanNormalModule As Double
    Public outerTransverseModule As Double 'Stirnmodul am Außenkonus
    ''' <summary>
    ''' Derived from gearnr alone (0 gives True), not from anything in the XML.
    ''' </summary>
    Public isRitzel As Boolean  'das Zahnrad ist ein Ritzel
    Public pitchDiameter_outer_ritzel As Double 'Außenteilkreisdurchmesser
    Public pitchDiameter_outer_rad As Double
    Public pitchDiameter_mean_ritzel As Double  'Mittenteilkreisdurchmesser
    Public pitchDiameter_mean_rad As Double
    Public faceWidth As Double
    Public helixAngle As Double
    ''' <summary>
    ''' The attribute text is implicitly converted to Boolean, so it must be text VB can convert
    ''' (such as True/False or a number); anything else throws and SetData returns False.
    ''' </summary>
    Public helixAngleDirection_ritzel As Boolean 'rechts = True
    Public helixAngleDirection_rad As Boolean 'rechts = True
    Public thicknessModificationCoefficient As Double
    Public profileShift As Double
    Public pressureAngle As Double
    ''' <summary>
    ''' Read from the selected gear's Accuracy element; the Double result is implicitly rounded to
    ''' Integer.
    ''' </summary>
    Public accuracy_grade As Integer
    Public backlash_j_et_min As Double
    Public backlash_j_et_max As Double
    ''' <summary>
    ''' Read from the MillingHead element under MachineData of the first (ritzel) or later (rad)
    ''' BevelGear element.
    ''' </summary>
    Public numberOfBladeGroups_ritzel As Integer
    Public numberOfBladeGroups_rad As Integer
    Public cutterRadius As Double

    ''' <summary>
    ''' Each of these arrays has one slot per profile, index 0 to ANZAHLPROFILE - 1; each slot holds
    ''' the CreatePoint3DArray result, which is Nothing when the list had no point elements and
    ''' otherwise has at least two entries.
    ''' </summary>
    Public kopfabrundungLeftPunkteArray(ANZAHLPROFILE - 1)() As Point3D
    Public protuberanzgeradeLeftPunkteArray(ANZAHLPROFILE - 1)() As Point3D
    Public hauptschneideLeftPunkteArray(ANZAHLPROFILE - 1)() As Point3D
    Public kopfabrundungRightPunkteArray(ANZAHLPROFILE - 1)() As Point3D
    Public protuberanzgeradeRightPunkteArray(ANZAHLPROFILE - 1)() As Point3D
    Public hauptschneideRightPunkteArray(ANZAHLPROFILE - 1)() As Point3D

    ''' <summary>
    ''' Filled per profile from the first Patch and TipPatch element of each loaded profile
    ''' document, with the same Nothing or at-least-two-entries rule.
    ''' </summary>
    Public tipPatchPunkteArray(ANZAHLPROFILE - 1)() As Point3D
    Public patchPunkteArray(ANZAHLPROFILE - 1)() As Point3D
    ''' <summary>
    ''' Assigned only as the last step of a successful SetData, so after a failed call it still
    ''' holds Nothing or the document of an earlier successful call.
    ''' </summary>
    Public XML_Data As System.Xml.XmlDocument
    ''' <summary>
    ''' Read from the first userInfo element; if that element or its modulName attribute is missing,
    ''' the read throws and SetData returns False.
    ''' </summary>
    Public modulName As String

    ''' <summary>
    ''' Reference profile values come from the ReferenceProfile element of each gear, first element
    ''' into _ritzel and later ones into _rad.
    ''' </summary>
    Public kopfrundungsradius_rho_ao_ritzel As Double
    Public kopfhoehe_h_aP_ritzel As Double
    Public fusshoehe_h_fP_ritzel As Double
    Public kopfrundungsradius_rho_ao_rad As Double
    Public kopfhoehe_h_aP_rad As Double
    Public fusshoehe_h_fP_rad As Double
    Public bohrungsdurchmesser As Double
    ''' <summary>
    ''' From here the _ritzel/_rad pairs are filled for both gears regardless of gearnr, from the
    ''' Result, MouldingBody and Accuracy children of each BevelGear element.
    ''' </summary>
    Public faceAngle_ritzel As Double
    Public faceAngle_rad As Double
    Public rootAngle_ritzel As Double
    Public rootAngle_rad As Double
    Public pitchAngle_ritzel As Double
    Public pitchAngle_rad As Double
    Public wholeDepth_mean_ritzel As Double
    Public wholeDepth_mean_rad As Double
    Public wholeDepth_outer_ritzel As Double
    Public wholeDepth_outer_rad As Double
    Public wholeDepth_inner_ritzel As Double
    Public wholeDepth_inner_rad As Double
    Public addendum_mean_ritzel As Double
    Public addendum_mean_rad As Double
    Public addendum_outer_ritzel As Double
    Public addendum_outer_rad As Double
    Public addendum_inner_ritzel As Double
    Public addendum_inner_rad As Double
    Public dedendum_mean_ritzel As Double
    Public dedendum_mean_rad As Double
    Public dedendum_outer_ritzel As Double
    Public dedendum_outer_rad As Double
    Public dedendum_inner_ritzel As Double
    Public dedendum_inner_rad As Double
    Public circularToothThickness_outer_ritzel As Double
    Public circularToothThickness_outer_rad As Double
    Public circularToothThickness_mean_ritzel As Double
    Public circularToothThickness_mean_rad As Double
    Public adendumReduction_s_vam_ritzel As Double
    Public adendumReduction_s_vam_rad As Double
    Public coneDistance_outer_ritzel As Double
    Public coneDistance_outer_rad As Double
    Public coneDistance_mean_ritzel As Double
    Public coneDistance_mean_rad As Double
    Public coneDistance_inner_ritzel As Double
    Public coneDistance_inner_rad As Double
    Public accuracy_F_rT_ritzel As Double
    Public accuracy_F_rT_rad As Double
    ''' <summary>
    ''' Two entries: index 0 takes the comment of the first BevelGear element, index 1 that of any
    ''' later element.
    ''' </summary>
    Public comments(1) As String

    ''' <summary>
    ''' These String fields receive the Integer literals 1 and 2, so they hold the text "1" or "2";
    ''' their order is swapped depending on whether gearnr selects the pinion.
    ''' </summary>
    Public steuerungszeichen0Replacement As String
    Public steuerungszeichen1Replacement As String
    ''' <summary>
    ''' Filled from the Distances element under the selected gear's Result element.
    ''' </summary>
    Public distances_faceApexBeyondCrossingPoint As Double
    Public distances_pitchApexBeyondCrossingPoint As Double
    Public distances_rootApexBeyondCrossingPoint As Double

    ''' <summary>
    ''' Returns True only when every step succeeded. Every BevelGear element's per-gear results are
    ''' read first, then the selected gear's attributes. The BevelGearPair and Backlash_j_et
    ''' elements are optional, while userInfo, a matching ToothShape element and all its profile
    ''' documents are required. Fields read before a failure are not reset.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As System.Xml.XmlDocument, ByRef gearnr As Int16) As Boolean
        Try
            Dim knotenBevelGearList As System.Xml.XmlNodeList
            Dim punkteKopfabrundungLeftNodeList(ClBevelgear.ANZAHLPROFILE - 1) As System.Xml.XmlNodeList
            Dim punkteProtuberanzgeradeLeftNodeList(ClBevelgear.ANZAHLPROFILE - 1) As System.Xml.XmlNodeList
            Dim punkteHauptschneideLeftNodeList(ClBevelgear.ANZAHLPROFILE - 1) As System.Xml.XmlNodeList
            Dim punkteKopfabrundungRightNodeList(ClBevelgear.ANZAHLPROFILE - 1) As System.Xml.XmlNodeList
            Dim punkteProtuberanzgeradeRightNodeList(ClBevelgear.ANZAHLPROFILE - 1) As System.Xml.XmlNodeList
            Dim punkteHauptschneideRightNodeList(ClBevelgear.ANZAHLPROFILE - 1) As System.Xml.XmlNodeList
            Dim punktePatchNodeList(ClBevelgear.ANZAHLPROFILE - 1) As System.Xml.XmlNodeList
            Dim punkteTipPatchNodeList(ClBevelgear.ANZAHLPROFILE - 1) As System.Xml.XmlNodeList
            Dim childNodes As System.Xml.XmlNodeList
            Dim grandchildNodes As System.Xml.XmlNodeList
            Dim innerNodeList As System.Xml.XmlNodeList
            Dim objUserDefDoc As System.Xml.XmlDocument
            Dim toothShapeNode As System.Xml.XmlNode = Nothing
            Dim nodeIndex As Integer
            Dim childIndex As Integer

            ' GetElementsByTagName returns all BevelGear descendants in document order; position 0
            ' is treated as the pinion throughout this loop.
            knotenBevelGearList = objCalcXML.GetElementsByTagName("BevelGear")


            ' Only gearnr 0 marks the pinion; any other value, including 2 or negative numbers, is
            ' treated as the wheel.
            If gearnr = 0 Then  'Zahnrad ist das Ritzel
                Me.isRitzel = True
                Me.steuerungszeichen0Replacement = 1
                Me.steuerungszeichen1Replacement = 2
            Else
                Me.isRitzel = False
                Me.steuerungszeichen0Replacement = 2
                Me.steuerungszeichen1Replacement = 1
            End If

            ' Every BevelGear element is visited, not only the selected one, because the _ritzel
            ' and _rad result fields are needed for both gears.
            For nodeIndex = 0 To knotenBevelGearList.Count - 1
                If nodeIndex = 0 Then
                    Me.teethCount_ritzel = XML.GetAttrValuedbl(knotenBevelGearList.Item(nodeIndex), "teethCount")
                    Me.helixAngleDirection_ritzel = XML.GetAttrValue(knotenBevelGearList.Item(nodeIndex), "helixAngleDirection")
                    Me.comments(0) = XML.GetAttrValue(knotenBevelGearList.Item(nodeIndex), "comment")
                Else
                    Me.teethCount_rad = XML.GetAttrValuedbl(knotenBevelGearList.Item(nodeIndex), "teethCount")
                    Me.helixAngleDirection_rad = XML.GetAttrValue(knotenBevelGearList.Item(nodeIndex), "helixAngleDirection")
                    Me.comments(1) = XML.GetAttrValue(knotenBevelGearList.Item(nodeIndex), "comment")
                End If
                ' These child-node comparisons below use exact, case-sensitive names; an element
                ' with a differing name is silently skipped and its fields keep their previous
                ' values.
                childNodes = knotenBevelGearList.Item(nodeIndex).ChildNodes
                '#####################################################################################################################
                'dependent results
                '#####################################################################################################################
                For childIndex = 0 To childNodes.Count - 1
                    If childNodes.Item(childIndex).Name = "Result" Then
                        grandchildNodes = childNodes.Item(childIndex).ChildNodes
                        For i = 0 To grandchildNodes.Count - 1
                            'pitch diameter

                            If grandchildNodes.Item(i).Name = "PitchDiameter" Then
                                If nodeIndex = 0 Then
                                    Me.pitchDiameter_mean_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.pitchDiameter_outer_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                Else
                                    Me.pitchDiameter_mean_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.pitchDiameter_outer_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                End If
                            End If
                            'wholeDepth
                            If grandchildNodes.Item(i).Name = "WholeDepth" Then
                                If nodeIndex = 0 Then
                                    Me.wholeDepth_mean_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.wholeDepth_outer_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                    Me.wholeDepth_inner_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "inner")
                                Else
                                    Me.wholeDepth_mean_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.wholeDepth_outer_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                    Me.wholeDepth_inner_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "inner")
                                End If
                            End If
                            'addendum
                            If grandchildNodes.Item(i).Name = "Addendum" Then
                                If nodeIndex = 0 Then
                                    Me.addendum_mean_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.addendum_outer_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                    Me.addendum_inner_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "inner")
                                Else
                                    Me.addendum_mean_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.addendum_outer_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                    Me.addendum_inner_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "inner")
                                End If
                            End If
                            'dedendum
                            If grandchildNodes.Item(i).Name = "Dedendum" Then
                                If nodeIndex = 0 Then
                                    Me.dedendum_mean_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.dedendum_outer_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                    Me.dedendum_inner_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "inner")
                                Else
                                    Me.dedendum_mean_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.dedendum_outer_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                    Me.dedendum_inner_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "inner")
                                End If
                            End If
                            'circularToothThickness
                            If grandchildNodes.Item(i).Name = "CircularToothThickness" Then
                                If nodeIndex = 0 Then
                                    Me.circularToothThickness_mean_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.circularToothThickness_outer_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                Else
                                    Me.circularToothThickness_mean_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.circularToothThickness_outer_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                End If
                            End If
                            'coneDistance
                            If grandchildNodes.Item(i).Name = "ConeDistance" Then
                                If nodeIndex = 0 Then
                                    Me.coneDistance_inner_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "inner")
                                    Me.coneDistance_mean_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.coneDistance_outer_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                Else
                                    Me.coneDistance_inner_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "inner")
                                    Me.coneDistance_mean_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "mean")
                                    Me.coneDistance_outer_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "outer")
                                End If
                            End If
                        Next
                        'pitchAngle
                        If nodeIndex = 0 Then
                            ' The three angles are attributes of the Result element itself, not of
                            ' its children, so they are read once per Result element after its
                            ' children have been scanned.
                            Me.pitchAngle_ritzel = XML.GetAttrValuedbl(childNodes.Item(childIndex), "pitchAngle")
                            Me.faceAngle_ritzel = XML.GetAttrValuedbl(childNodes.Item(childIndex), "faceAngle")
                            Me.rootAngle_ritzel = XML.GetAttrValuedbl(childNodes.Item(childIndex), "rootAngle")
                        Else
                            Me.pitchAngle_rad = XML.GetAttrValuedbl(childNodes.Item(childIndex), "pitchAngle")
                            Me.faceAngle_rad = XML.GetAttrValuedbl(childNodes.Item(childIndex), "faceAngle")
                            Me.rootAngle_rad = XML.GetAttrValuedbl(childNodes.Item(childIndex), "rootAngle")
                        End If


                    End If
                    '#####################################################################################################################
                    'Bearbeitungseinheiten
                    '#####################################################################################################################
                    If childNodes.Item(childIndex).Name = "MachineData" Then
                        grandchildNodes = childNodes.Item(childIndex).ChildNodes
                        For i = 0 To grandchildNodes.Count - 1
                            If grandchildNodes.Item(i).Name = "MillingHead" Then
                                If nodeIndex = 0 Then
                                    numberOfBladeGroups_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "numberOfBladeGroups")
                                Else
                                    numberOfBladeGroups_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "numberOfBladeGroups")
                                End If
                            End If
                        Next
                    End If
                    '##########################
                    'Referenzprofil
                    '##########################

                    If childNodes.Item(childIndex).Name = "ReferenceProfile" Then

                        If nodeIndex = 0 Then
                            Me.kopfrundungsradius_rho_ao_ritzel = XML.GetAttrValuedbl(childNodes.Item(childIndex), "kopfrundungsradius_rho_ao")
                            Me.kopfhoehe_h_aP_ritzel = XML.GetAttrValuedbl(childNodes.Item(childIndex), "kopfhoehe_h_aP")
                            Me.fusshoehe_h_fP_ritzel = XML.GetAttrValuedbl(childNodes.Item(childIndex), "fusshoehe_h_fP")
                        Else
                            Me.kopfrundungsradius_rho_ao_rad = XML.GetAttrValuedbl(childNodes.Item(childIndex), "kopfrundungsradius_rho_ao")
                            Me.kopfhoehe_h_aP_rad = XML.GetAttrValuedbl(childNodes.Item(childIndex), "kopfhoehe_h_aP")
                            Me.fusshoehe_h_fP_rad = XML.GetAttrValuedbl(childNodes.Item(childIndex), "fusshoehe_h_fP")
                        End If

                    End If
                    '#####################################################################################################################
                    'Moulding Body
                    '#####################################################################################################################
                    If childNodes.Item(childIndex).Name = "MouldingBody" Then
                        grandchildNodes = childNodes.Item(childIndex).ChildNodes
                        For i = 0 To grandchildNodes.Count - 1
                            If grandchildNodes.Item(i).Name = "AdendumReduction" Then
                                If nodeIndex = 0 Then
                                    Me.adendumReduction_s_vam_ritzel = XML.GetAttrValuedbl(grandchildNodes.Item(i), "s_vam")
                                Else
                                    Me.adendumReduction_s_vam_rad = XML.GetAttrValuedbl(grandchildNodes.Item(i), "s_vam")
                                End If
                            End If
                        Next
                    End If
                    '#####################################################################################################################
                    'Accuracy
                    '#####################################################################################################################
                    If childNodes.Item(childIndex).Name = "Accuracy" Then
                        If nodeIndex = 0 Then
                            Me.accuracy_F_rT_ritzel = XML.GetAttrValuedbl(childNodes.Item(childIndex), "F_rT")
                        Else
                            Me.accuracy_F_rT_rad = XML.GetAttrValuedbl(childNodes.Item(childIndex), "F_rT")
                        End If
                    End If
                Next
                '#####################################################################################################################
                If knotenBevelGearList.Item(nodeIndex).Attributes.GetNamedItem("nr").Value = gearnr Then

                    Me.toothTraceName = XML.GetAttrValue(knotenBevelGearList.Item(nodeIndex), "toothTraceName")
                    Me.meanNormalModule = XML.GetAttrValuedbl(knotenBevelGearList.Item(nodeIndex), "meanNormalModule")
                    Me.pressureAngle = XML.GetAttrValuedbl(knotenBevelGearList.Item(nodeIndex), "pressureAngle")
                    Me.helixAngle = XML.GetAttrValuedbl(knotenBevelGearList.Item(nodeIndex), "helixAngle")
                    Me.faceWidth = XML.GetAttrValuedbl(knotenBevelGearList.Item(nodeIndex), "faceWidth")
                    Me.thicknessModificationCoefficient = XML.GetAttrValuedbl(knotenBevelGearList.Item(nodeIndex), "thicknessModificationCoefficient")
                    Me.profileShift = XML.GetAttrValuedbl(knotenBevelGearList.Item(nodeIndex), "profileShift")
                    childNodes = knotenBevelGearList.Item(nodeIndex).ChildNodes

                    For i = 0 To childNodes.Count - 1
                        If childNodes.Item(i).Name = "MouldingBody" Then

                            ' LA, LW, tB and tBB are attributes on the MouldingBody element, while
                            ' the GearBody values below come from its child element.
                            Me.LA = XML.GetAttrValuedbl(childNodes.Item(i), "LA")
                            Me.LW = XML.GetAttrValuedbl(childNodes.Item(i), "LW")
                            Me.tB = XML.GetAttrValuedbl(childNodes.Item(i), "tB")
                            Me.tBB = XML.GetAttrValuedbl(childNodes.Item(i), "tBB")

                            grandchildNodes = childNodes.Item(i).ChildNodes
                            For j = 0 To grandchildNodes.Count - 1
                                If grandchildNodes.Item(j).Name = "GearBody" Then
                                    Me.dB = XML.GetAttrValuedbl(grandchildNodes.Item(j), "dB")
                                    Me.dR = XML.GetAttrValuedbl(grandchildNodes.Item(j), "dR")
                                    Me.lB = XML.GetAttrValuedbl(grandchildNodes.Item(j), "lB")
                                    Me.lR = XML.GetAttrValuedbl(grandchildNodes.Item(j), "lR")
                                    Me.tE = XML.GetAttrValuedbl(grandchildNodes.Item(j), "tE")
                                    Me.tH = XML.GetAttrValuedbl(grandchildNodes.Item(j), "tH")
                                    Me.bohrungsdurchmesser = XML.GetAttrValuedbl(grandchildNodes.Item(j), "B") '#9302
                                    ' A negative B attribute is clamped, so -1 is stored as 0;
                                    ' positive values pass through unchanged.
                                    If Me.bohrungsdurchmesser < 0 Then Me.bohrungsdurchmesser = 0
                                End If
                                'Sonderdaten aus Dialog Kopfkürzung
                                If grandchildNodes.Item(j).Name = "AdendumReduction" Then
                                    ' The cast assumes an element node, which holds because only
                                    ' elements carry a name like AdendumReduction; the presence of
                                    ' bk alone decides whether the three extra values are read.
                                    If DirectCast(grandchildNodes.Item(j), System.Xml.XmlElement).HasAttribute("bk") Then
                                        Me.kopfkuerzung = True
                                        Me.bk = XML.GetAttrValuedbl(grandchildNodes.Item(j), "bk")
                                        Me.d_aik = XML.GetAttrValuedbl(grandchildNodes.Item(j), "d_aik")
                                        Me.delta_aik = XML.GetAttrValuedbl(grandchildNodes.Item(j), "delta_aik")
                                    Else
                                        ' Only the flag is cleared here; bk, d_aik and delta_aik
                                        ' keep the values of any earlier call.
                                        Me.kopfkuerzung = False
                                    End If
                                End If
                            Next
                        End If
                        If childNodes.Item(i).Name = "Result" Then
                            ' outerTransverseModule is an attribute of Result, while the cone and
                            ' distance values come from its named children.
                            Me.outerTransverseModule = XML.GetAttrValuedbl(childNodes.Item(i), "outerTransverseModule")
                            grandchildNodes = childNodes.Item(i).ChildNodes
                            For j = 0 To grandchildNodes.Count - 1
                                If grandchildNodes.Item(j).Name = "TipCone" Then
                                    Me.innerTipCone = XML.GetAttrValuedbl(grandchildNodes.Item(j), "inner")
                                    Me.outerTipCone = XML.GetAttrValuedbl(grandchildNodes.Item(j), "outer")
                                End If
                                If grandchildNodes.Item(j).Name = "RootCone" Then
                                    Me.innerRootCone = XML.GetAttrValuedbl(grandchildNodes.Item(j), "inner")
                                    Me.outerRootCone = XML.GetAttrValuedbl(grandchildNodes.Item(j), "outer")
                                End If
                                If grandchildNodes.Item(j).Name = "Distances" Then
                                    Me.distances_faceApexBeyondCrossingPoint = XML.GetAttrValuedbl(grandchildNodes.Item(j), "faceApexBeyondCrossingPoint")
                                    Me.distances_pitchApexBeyondCrossingPoint = XML.GetAttrValuedbl(grandchildNodes.Item(j), "pitchApexBeyondCrossingPoint")
                                    Me.distances_rootApexBeyondCrossingPoint = XML.GetAttrValuedbl(grandchildNodes.Item(j), "rootApexBeyondCrossingPoint")

                                End If

                            Next
                        End If
                        If childNodes.Item(i).Name = "Accuracy" Then
                            Me.accuracy_grade = XML.GetAttrValuedbl(childNodes.Item(i), "grade")
                        End If
                        'werkzeug radius
                        If childNodes.Item(i).Name = "MachineData" Then
                            grandchildNodes = childNodes.Item(i).ChildNodes
                            For j = 0 To grandchildNodes.Count - 1
                                If grandchildNodes.Item(j).Name = "MillingHead" Then
                                    Me.cutterRadius = XML.GetAttrValuedbl(grandchildNodes.Item(j), "cutterRadius")
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            ' The pair element is optional; without it shaftAngle and hypoidOffset keep their
            ' previous values.
            knotenBevelGearList = objCalcXML.GetElementsByTagName("BevelGearPair")
            If Not knotenBevelGearList.Item(0) Is Nothing Then
                Me.shaftAngle = XML.GetAttrValuedbl(knotenBevelGearList.Item(0), "shaftAngle")
                Me.hypoidOffset = XML.GetAttrValuedbl(knotenBevelGearList.Item(0), "hypoidOffset")
            End If

            'spiel
            knotenBevelGearList = objCalcXML.GetElementsByTagName("Backlash_j_et")
            ' Backlash limits are likewise optional and read only from the first Backlash_j_et
            ' element.
            If Not knotenBevelGearList.Item(0) Is Nothing Then
                Me.backlash_j_et_min = XML.GetAttrValuedbl(knotenBevelGearList.Item(0), "min")
                Me.backlash_j_et_max = XML.GetAttrValuedbl(knotenBevelGearList.Item(0), "max")
            End If

            'modulname for userchoice
            knotenBevelGearList = objCalcXML.GetElementsByTagName("userInfo")
            ' Unlike the optional elements above, userInfo is required: a missing element makes
            ' Item(0) Nothing and the attribute access throws.
            modulName = knotenBevelGearList.Item(0).Attributes.GetNamedItem("modulName").Value
            '############################################################
            'toothshape holen
            '############################################################
            knotenBevelGearList = objCalcXML.GetElementsByTagName("ToothShape")
            ' With no ToothShape element at all the method returns False before any contour data
            ' is built.
            If Not knotenBevelGearList.Item(0) Is Nothing Then
                For nodeIndex = 0 To knotenBevelGearList.Count - 1
                    ' The loop keeps running after a match, so the last ToothShape whose parent nr
                    ' equals gearnr and that has child nodes is used. And does not short-circuit,
                    ' so a parent without nr throws even when the node has no children.
                    If knotenBevelGearList.Item(nodeIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr And knotenBevelGearList.Item(nodeIndex).HasChildNodes Then
                        toothShapeNode = knotenBevelGearList.Item(nodeIndex)
                    End If
                Next
            Else
                Return False
            End If
            ' No matching ToothShape means no contour data, so the call fails.
            If Not toothShapeNode Is Nothing Then
                childNodes = toothShapeNode.ChildNodes
                If Not childNodes.Item(0) Is Nothing Then
                    ' Child i of the ToothShape element supplies profile i, so the element needs
                    ' at least ANZAHLPROFILE child nodes; a shorter list makes Item(i) Nothing and
                    ' the access throws, ending in False.
                    For i = 0 To ClBevelgear.ANZAHLPROFILE - 1
                        objUserDefDoc = New System.Xml.XmlDocument

                        ' XmlDocument.Load with a String treats it as a file path or URL, so each
                        ' child's text must name a loadable XML document rather than contain the
                        ' XML itself.
                        objUserDefDoc.Load(childNodes.Item(i).InnerText)
                        knotenBevelGearList = objUserDefDoc.GetElementsByTagName("CADDATA")
                        If Not knotenBevelGearList.Item(0) Is Nothing Then
                            For j = 0 To knotenBevelGearList.Count - 1
                                innerNodeList = knotenBevelGearList.Item(j).ChildNodes

                                ' The side comes from the CADDATA element's parent. A parent
                                ' without a side attribute throws, sides other than left or right
                                ' are ignored, and a second CADDATA for the same side overwrites
                                ' the first one's lists for this profile.
                                If knotenBevelGearList.Item(j).ParentNode.Attributes.GetNamedItem("side").Value = "left" Then
                                    For k = 0 To innerNodeList.Count - 1

                                        Select Case innerNodeList.Item(k).Name
                                            Case "Kopfabrundung"
                                                punkteKopfabrundungLeftNodeList(i) = innerNodeList.Item(k).ChildNodes
                                            Case "Protuberanzgerade"
                                                punkteProtuberanzgeradeLeftNodeList(i) = innerNodeList.Item(k).ChildNodes
                                            Case "Hauptschneide"
                                                punkteHauptschneideLeftNodeList(i) = innerNodeList.Item(k).ChildNodes
                                        End Select
                                    Next
                                ElseIf knotenBevelGearList.Item(j).ParentNode.Attributes.GetNamedItem("side").Value = "right" Then

                                    For k = 0 To innerNodeList.Count - 1

                                        Select Case innerNodeList.Item(k).Name
                                            Case "Kopfabrundung"
                                                punkteKopfabrundungRightNodeList(i) = innerNodeList.Item(k).ChildNodes
                                            Case "Protuberanzgerade"
                                                punkteProtuberanzgeradeRightNodeList(i) = innerNodeList.Item(k).ChildNodes
                                            Case "Hauptschneide"
                                                punkteHauptschneideRightNodeList(i) = innerNodeList.Item(k).ChildNodes
                                        End Select
                                    Next
                                End If
                            Next
                        End If

                        ' Only the first Patch and first TipPatch element of each profile document
                        ' are used; a missing one leaves that profile's list Nothing.
                        knotenBevelGearList = objUserDefDoc.GetElementsByTagName("Patch")
                        If Not knotenBevelGearList(0) Is Nothing Then
                            punktePatchNodeList(i) = knotenBevelGearList.Item(0).ChildNodes
                        End If
                        knotenBevelGearList = objUserDefDoc.GetElementsByTagName("TipPatch")
                        If Not knotenBevelGearList(0) Is Nothing Then
                            punkteTipPatchNodeList(i) = knotenBevelGearList.Item(0).ChildNodes
                        End If


                    Next
                End If
            Else
                Return False
            End If

            ' CreatePoint3DArray reads Count on each list, so all eight lists must have been found
            ' for every profile; one Nothing list throws here and SetData returns False after all
            ' scalar fields were already written.
            For i = 0 To ClBevelgear.ANZAHLPROFILE - 1
                Me.kopfabrundungLeftPunkteArray(i) = Me.CreatePoint3DArray(punkteKopfabrundungLeftNodeList(i))
                Me.protuberanzgeradeLeftPunkteArray(i) = Me.CreatePoint3DArray(punkteProtuberanzgeradeLeftNodeList(i))
                Me.hauptschneideLeftPunkteArray(i) = Me.CreatePoint3DArray(punkteHauptschneideLeftNodeList(i))
                Me.kopfabrundungRightPunkteArray(i) = Me.CreatePoint3DArray(punkteKopfabrundungRightNodeList(i))
                Me.protuberanzgeradeRightPunkteArray(i) = Me.CreatePoint3DArray(punkteProtuberanzgeradeRightNodeList(i))
                Me.hauptschneideRightPunkteArray(i) = Me.CreatePoint3DArray(punkteHauptschneideRightNodeList(i))
                Me.patchPunkteArray(i) = Me.CreatePoint3DArray(punktePatchNodeList(i))
                Me.tipPatchPunkteArray(i) = Me.CreatePoint3DArray(punkteTipPatchNodeList(i))
            Next

            ' Storing the document only after all conversions succeeded keeps XML_Data from
            ' pointing at a document whose data failed to load.
            XML_Data = objCalcXML
            Return True

        Catch ex As Exception
            ' Any exception from XML loading, attribute access or type conversion ends here; no
            ' field written before the failure is rolled back.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Turns the point child elements of a list into a Point3D array, dropping any point closer
    ''' than Allgemeines.accuracy to the last kept point while keeping the last point read as the
    ''' final entry. Example with P1 within tolerance of P0 and P2 far away: P0, P1, P2 gives {P0,
    ''' P2}. A single point P0 gives {P0, P0}, and two close points P0, P1 give {P1, P1}. A list
    ''' without point elements gives Nothing. Non-point nodes are skipped.
    ''' </summary>
    Private Function CreatePoint3DArray(ByRef punkteNodeList As System.Xml.XmlNodeList) As Point3D()
        Dim returnArray() As Point3D = Nothing
        Dim testPunkt As Point3D
        Dim letzterPunkt As Point3D = Nothing
        Dim aktuellerPunkt As Point3D = Nothing
        ' gleich starts False and is only recomputed when a kept point exists, so its value
        ' carries over between iterations until the next comparison.
        Dim gleich As Boolean
        Dim anzahl As Int16 = 0

        For i = 0 To punkteNodeList.Count - 1
            If punkteNodeList.Item(i).Name = "point" Then
                testPunkt = New Point3D(XML.GetAttrValuedbl(punkteNodeList.Item(i), "x"), XML.GetAttrValuedbl(punkteNodeList.Item(i), "y"), XML.GetAttrValuedbl(punkteNodeList.Item(i), "z"))
                ' letzterPunkt is the last point kept, not the last one read, so a run of points
                ' each within tolerance of the same kept point is dropped as a whole.
                If Not letzterPunkt Is Nothing Then
                    'abstand zum Vorgänger
                    If testPunkt.Distance(letzterPunkt) < Allgemeines.accuracy Then
                        gleich = True
                    Else : gleich = False
                    End If
                End If
                ' The final node gets special handling so the end of the contour is preserved
                ' exactly: a final near-duplicate replaces the last kept point instead of being
                ' dropped. This applies only when the last node of the list is itself a point
                ' element.
                If i = punkteNodeList.Count - 1 Then
                    If Not gleich Then
                        letzterPunkt = testPunkt
                        ReDim Preserve returnArray(anzahl)
                        returnArray(anzahl) = testPunkt
                        anzahl += 1
                    Else
                        ' anzahl is at least 1 here, because gleich can only be True after a point
                        ' was kept and counted.
                        returnArray(anzahl - 1) = testPunkt
                    End If
                ElseIf Not gleich Then
                    letzterPunkt = testPunkt
                    ReDim Preserve returnArray(anzahl)
                    returnArray(anzahl) = testPunkt
                    anzahl += 1
                End If
                ' aktuellerPunkt follows every point read, including dropped ones, so after the
                ' loop it is the last point element of the list.
                aktuellerPunkt = testPunkt
            End If
        Next
        If Not returnArray Is Nothing Then
            ' A single kept point is padded to two entries, the second being the last point read,
            ' so callers always get at least two points.
            If returnArray.Length < 2 Then
                ReDim Preserve returnArray(1)
                returnArray(anzahl) = aktuellerPunkt
            Else
                ' Is compares references, so this catches the case where the last point read was
                ' dropped, for example when the list ends with a non-point node. Example: P0, P1
                ' far, P2 close to P1, then a text node gives {P0, P1} after the loop, which this
                ' step turns into {P0, P2}.
                If Not (returnArray(anzahl - 1) Is aktuellerPunkt) Then
                    returnArray(anzahl - 1) = aktuellerPunkt
                End If
            End If
        End If

        CreatePoint3DArray = returnArray
    End Function


End Class
End Namespace
