' Reads one gear's data out of a calculation XmlDocument and turns that gear's CAD point lists
' into ordered point sequences mirrored about x = 0. SetData selects the elements whose parent
' carries the requested nr, fills the public fields from the geometry, tool, test-measure,
' tolerance, material, load and pair sections, and collects the CAD point lists by child name. It
' then stitches root, flank, tip-edge and tip-rounding sequences and passes them to the private
' Create routines. Those routines must run as feet, then flank, then the tip routines, because
' each reads arrays the one before it filled. All output goes through the array properties: their
' setters append copies using a per-object index that is never reset, and their getters hand out
' copies of the backing arrays.
Imports SyroTec

Namespace SyroTec
''' <summary>
''' The public fields are plain values written by SetData. A field whose element or attribute is
''' absent is usually left as it was, so a second SetData call on the same object can keep values
''' from the first one.
''' </summary>
Friend Class ClGear
    ''' <summary>
    ''' Values of toleranznormID. SetData reads toleranznormID as a number from a Zahnwelle's
    ''' Pruefmasse element.
    ''' </summary>
    Public Const DIN5480_ID As Integer = 0
    Public Const ISO4156_ID As Integer = 1
    Public Const ANSI_B92_2M_ID As Integer = 2

    ''' <summary>
    ''' Filled from attribute text by implicit conversion, so the attribute must hold text that
    ''' converts to Boolean, such as True, False or a number.
    ''' </summary>
    Public schraegungsrichtung As Boolean
    Public z As Double
    Public b As Double
    Public x As Double
    Public m As Double
    Public alpha_n As Double
    Public beta As Double
    Public Innendurchmesser As Double
    Public fase As Double
    Public Kopfkantenbruch As Double
    ''' <summary>
    ''' Set when the geometry gives a nonzero Kopfkantenbruch. SetData clears it again when the same
    ''' geometry element has a TipArea with a positive tip radius, so tip rounding takes precedence
    ''' and the KK arrays are then not built.
    ''' </summary>
    Public KK As Boolean
    Public d As Double
    Public d_f As Double
    Public d_a As Double
    Public p_x As Double
    Public p_name As String
    Public h_ap As Double
    Public h_fp As Double
    Public rho_ao As Double
    Public alpha_nk As Double
    Public h_ko As Double
    Public alpha_p As Double
    Public p_rpo As Double
    Public bearbeitungszugabe_q As Double
    Public zd_name As String
    Public A_sne As Double
    Public A_sni As Double
    Public sn_q_nom As Double
    Public sn_q_min As Double
    Public sn_q_max As Double
    Public s_vq_nom As Double
    Public s_vq_min As Double
    Public s_vq_max As Double
    Public d_amin As Double
    Public d_amax As Double
    Public WK_min As Double
    Public WK As Double
    Public WK_max As Double
    Public WK_min_mB As Double
    Public WK_mB As Double
    Public WK_max_mB As Double
    Public h_aq As Double
    Public h_vq As Double
    Public k As Double
    Public dm As Double
    Public dm1 As Double
    Public Mdk As Double
    Public Mdk_min As Double
    Public Mdk_max As Double
    Public MdR As Double
    Public MdR_min As Double
    Public MdR_max As Double
    Public MdR_mB As Double
    Public MdR_min_mB As Double
    Public MdR_max_mB As Double
    Public Mdk_mB As Double
    Public Mdk_min_mB As Double
    Public Mdk_max_mB As Double
    Public quality As String
    Public toleranceStandard As String = ""
    ''' <summary>
    ''' Tooth counts of the first and second mating gear, chosen per calculation type and gear
    ''' number in SetData. A value is set to 0 where the layout has no such partner.
    ''' </summary>
    Public z_GegenRad As Double
    Public z_GegenRad2 As Double
    Public kopfhoehenaenderung As Double
    Public d_Fa As Double
    Public d_Na As Double
    Public d_Ff As Double
    Public d_Ffmin As Double
    Public d_Ffmax As Double
    Public d_Nf As Double
    ''' <summary>
    ''' Read only for GearTrain3 and GearTrain4. It feeds LNf_pinion, just as d_Nf feeds LNf.
    ''' </summary>
    Public d_Nf_pinion As Double
    Public d_b As Double
    ''' <summary>
    ''' Tangent lengths from the base circle out to a given circle, computed as sqrt(r² − rb²) in
    ''' SetData. A length is 0 when its circle does not lie outside the base circle.
    ''' </summary>
    Public LNf As Double
    Public LNf_pinion As Double
    Public LFf As Double
    Public zahnhoehe_h As Double
    Public diagrammlaenge As Double
    Public material_name As String
    Public Hardness As Double
    Public Hardness_Unit As String
    Public DINTreatmentType As String
    Public EHT_H As Double
    Public a As Double
    Public a2 As Double
    Public a_GearRack As Double
    Public A_ae As Double
    Public A_ai As Double
    Public A_ae2 As Double
    Public A_ai2 As Double
    Public type As String
    Public m_t As Double
    Public d_w As Double
    Public c As Double
    Public j_ti As Double
    Public j_te As Double
    Public j_ti2 As Double
    Public j_te2 As Double
    Public rho_F As Double
    Public F_beta As Double
    Public rauhtiefeFlanke As Double
    Public rauhtiefeFuss As Double
    Public A_da_userDefined As Double
    Public werkzeugKommentar As String
    Public j_ni As Double
    Public j_ne As Double
    Public j_ni2 As Double
    Public j_ne2 As Double
    ''' <summary>
    ''' Tool kind from the Werkzeug element. The value 2 makes SetData take the Kopfabrundung
    ''' endpoints as the constructed involute and skip the root spline; every other value stitches
    ''' the root from the CAD lists.
    ''' </summary>
    Public tool_index As Integer
    ''' <summary>
    ''' Only assigned on the tool-index-2 path when extra Kopfabrundung points exist. It is True
    ''' when the Kopfabrundung end and the first Hauptschneide point lie 10^-3 or more apart, and it
    ''' decides whether the first flank point is dropped and later re-added.
    ''' </summary>
    Public hasZPKA As Boolean
    Public d_fmin As Double
    Public d_fmax As Double
    Public material_type As String = "---"
    Public d_Bezug As Double
    Public pName As String
    Public f_p_einzel As Double
    Public F_p_gesamt As Double
    Public F_r As Double
    Public F_alpha As Double
    Public F_f As Double
    Public f_H_beta As Double
    Public F_i_ss As Double
    Public kleinF_i_ss As Double
    Public hasWidthModifications As Boolean
    Public radialesEinkugelMass_nom As Double
    Public radialesEinkugelMass_min As Double
    Public radialesEinkugelMass_max As Double
    Public radialesEinkugelMass_nom_mB As Double
    Public radialesEinkugelMass_min_mB As Double
    Public radialesEinkugelMass_max_mB As Double
    Public tangentialesZweiRollenmassIMO_nom As Double
    Public tangentialesZweiRollenmassIMO_min As Double
    Public tangentialesZweiRollenmassIMO_max As Double
    Public tangentialesZweiRollenmassIMO_nom_mB As Double
    Public tangentialesZweiRollenmassIMO_min_mB As Double
    Public tangentialesZweiRollenmassIMO_max_mB As Double
    Public zustellmassIMO_min As Double
    Public zustellmassIMO_max As Double
    Public zustellmassIMO_min_mB As Double
    Public zustellmassIMO_max_mB As Double
    Public kopfhoehenAenderungsfaktor As Double
    Public d_v As Double
    Public kopfradius As Double
    Public hasEHT As Boolean
    Public toleranznormID As Integer
    Public pName2 As String
    Public messungsart As String
    'Zahnstange
    Public hoeheZahnstange As Double
    ''' <summary>
    ''' Filled from the RzOrHz attribute text by implicit conversion to Boolean.
    ''' </summary>
    Public radiusOrHoehe As Boolean
    Public laengeZahnstange As Double
    Public stirnteilung As Double
    Public d_a_Zahnstange As Double
    Public d_Ff_Zahnstange As Double
    Public d_Ffmax_Zahnstange As Double
    Public d_Nf_Zahnstange As Double
    Public d_Zahnstange As Double
    Public d_f_Zahnstange As Double
    Public d_b_Zahnstange As Double
    Public d_w_Zahnstange As Double
    Public LNf_Zahnstange As Double
    Public LFf_Zahnstange As Double
    ' Kopfkantenrundung
    Public hasKopfkantenrundung As Boolean
    Public KopfkantenrundungRadius As Double
    ''' <summary>
    ''' Becomes True when at least one Kopfkantenerzeuger point is read. It triggers
    ''' CreateKopfkantenerzeuger.
    ''' </summary>
    Public hasKopfkantenerzeuger As Boolean
    ' Kommentar
    Public comments() As String

    ' Intern 

    Private intKKE1array() As ClGearPoint
    Private intKKE2array() As ClGearPoint
    Private intFL1array() As ClGearPoint
    Private intFL2array() As ClGearPoint
    Private intFUarray() As ClGearPoint
    Private intKK1array() As ClGearPoint
    Private intKK2array() As ClGearPoint
    Private intKRCenter1 As ClGearPoint
    Private intKRCenter2 As ClGearPoint
    Private intKR1array() As ClGearPoint
    Private intKR2array() As ClGearPoint

    ''' <summary>
    ''' Element counts kept by the KKE1, KKE2, FL1, FL2 and FU setters. The KK and KR arrays have no
    ''' such field, so their size has to be taken with UBound.
    ''' </summary>
    Public KKE1length As Short
    Public KKE2length As Short
    Public FL1length As Short
    Public FL2length As Short
    Public FUlength As Short
    Public KPoint As ClGearPoint = New ClGearPoint

    ''' <summary>
    ''' Set to the source document only when a Hauptschneide list is found. For gears without flank
    ''' data it stays Nothing or keeps the document from an earlier call.
    ''' </summary>
    Public XML_Data As System.Xml.XmlDocument

    ''' <summary>
    ''' Working list that CreateFeetSpline fills with the deduplicated root points. ReDim Preserve
    ''' sizes it to exactly the kept count on each call.
    ''' </summary>
    Dim feetpoints() As ClGearPoint
    ''' <summary>
    ''' First and last Kopfabrundung points, set only when tool_index is 2. CreateFlankSpline
    ''' compares the flank with EndeKonstruierteEvolvente and may append it, so it must exist
    ''' whenever that path runs.
    ''' </summary>
    Public StartKonstruierteEvolvente As ClGearPoint
    Public EndeKonstruierteEvolvente As ClGearPoint

    Public id As String

    ''' <summary>
    ''' 1-based positions stored as text through implicit conversion. 0 is this gear's place among
    ''' the non-MasterGear Geometrie elements, 1 and 2 are the places of the first and second mating
    ''' gears, and 3 and 4 are the places of the GearPair elements used for a and a2. Nothing means
    ''' no such element applies.
    ''' </summary>
    Public steuerungszeichen0Replacement As String
    Public steuerungszeichen1Replacement As String
    Public steuerungszeichen2Replacement As String
    Public steuerungszeichen3Replacement As String
    Public steuerungszeichen4Replacement As String
    ''' <summary>
    ''' The gear number passed to the last SetData call.
    ''' </summary>
    Public gearID As Short

    Public hoeheAbflachung As Double

    ''' <summary>
    ''' Kopfgerade point list of the current gear. It is cleared on every SetData call and exposed
    ''' through GetKopfgeradeXML.
    ''' </summary>
    Private KGpointList As System.Xml.XmlNodeList
    ''' <summary>
    ''' Unlike the other CAD lists, this one is not cleared at the start of SetData. It only changes
    ''' when a PunktAmKopfkreis list is found, so it can still hold a list from an earlier call.
    ''' </summary>
    Private PointamKList As System.Xml.XmlNodeList = Nothing


    ''' <summary>
    ''' Fills the fields for gear gearnr and returns True only when the CAD data contain a
    ''' Hauptschneide list; only then are the outline arrays built. Every scan matches elements by
    ''' the nr attribute of their parent, compared numerically with gearnr through implicit
    ''' conversion, and a later match overwrites an earlier one. Every parent tested this way needs
    ''' an nr attribute, because GetNamedItem returns Nothing otherwise and reading Value then
    ''' raises.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As System.Xml.XmlDocument, ByRef gearnr As Short) As Boolean
        Dim iqIndex As Short
        Dim hasFlank As Boolean
        Dim nodes As System.Xml.XmlNodeList
        Dim childNodes As System.Xml.XmlNodeList
        Dim subNodes As System.Xml.XmlNodeList
        Dim kopfabrundungNodes As System.Xml.XmlNodeList
        Dim zusatzKopfabrundungNodes As System.Xml.XmlNodeList
        Dim protuberanzNodes As System.Xml.XmlNodeList
        Dim rootReliefNodes As System.Xml.XmlNodeList
        Dim tipReliefNodes As System.Xml.XmlNodeList
        Dim hauptschneideNodes As System.Xml.XmlNodeList
        Dim kopfkantenerzeugerNodes As Object
        Dim kopfkantenbruchNodes As System.Xml.XmlNodeList
        Dim kopffaseNodes As Object
        Dim zusatzKopfgeradeNodes As Object
        Dim zusatzKopffaseNodes As System.Xml.XmlNodeList
        Dim kopfrundungNodes As System.Xml.XmlNodeList
        ' Locals built from the CAD lists: root points, flank points, tip-edge generator points,
        ' tip-break and tip-rounding points with their x-mirrored twins, and the two rounding
        ' centres.
        Dim footPoints() As ClGearPoint = Nothing
        Dim flankPoints() As ClGearPoint = Nothing
        Dim kkePoints() As ClGearPoint = Nothing
        Dim kk1Points() As ClGearPoint = Nothing
        Dim kk2Points() As ClGearPoint = Nothing
        Dim krCenter1 As ClGearPoint = Nothing
        Dim krCenter2 As ClGearPoint = Nothing
        Dim kr1Points() As ClGearPoint = Nothing
        Dim kr2Points() As ClGearPoint = Nothing
        Dim item As Object
        ' Scratch buffers reused for every point read. Each point receives coords.Clone, a new
        ' array, so later writes to the buffer cannot change points already stored.
        Dim coords(1) As Double
        Dim evolventeCoords(1) As Double
        Dim mirrorCoords(1) As Double
        Dim point As ClGearPoint
        Dim mirrorPoint As ClGearPoint

        gearID = gearnr
        hasFlank = False

        ' Indexing an XmlNodeList past its end returns Nothing, so nodes(0) Is Nothing is the test
        ' for no matching element. In that case type keeps its previous value.
        nodes = objCalcXML.GetElementsByTagName("Calculation")
        If Not nodes(0) Is Nothing Then
            type = nodes(0).Attributes.GetNamedItem("type").Value
        End If

        nodes = objCalcXML.GetElementsByTagName("Geometrie")
        ' The replacement positions are cleared first. A gear whose layout has no partner of some
        ' kind therefore ends with Nothing and not with a position from an earlier call.
        steuerungszeichen0Replacement = Nothing
        steuerungszeichen1Replacement = Nothing
        steuerungszeichen2Replacement = Nothing
        steuerungszeichen3Replacement = Nothing
        steuerungszeichen4Replacement = Nothing
        If Not nodes(0) Is Nothing Then
            Dim ksI As Integer = 0
            ' The loop bound is held in a Short, so more than 32768 Geometrie elements would
            ' overflow CShort.
            Dim endQuery As Short = CShort(nodes.Count - 1)
            iqIndex = 0
            While iqIndex <= endQuery
                ' MasterGear geometry is skipped entirely, so ksI counts only the other Geometrie
                ' elements and comments(ksI) follows that count. Example: elements under Gear nr
                ' 0, MasterGear and Gear nr 1 give comments(0) and comments(1), and gear 1 gets
                ' steuerungszeichen0Replacement 2.
                If Not nodes(iqIndex).ParentNode.Name.Equals("MasterGear") Then

                    ReDim Preserve comments(ksI)
                    comments(ksI) = XML.GetAttrValue(nodes(iqIndex), "Kommentar")

                    If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr Then
                        steuerungszeichen0Replacement = ksI + 1
                        ' For a GearRack, gear 1 is the rack. Its tooth count comes from
                        ' zaehnezahlZahnstange, and the rack diameters, height, length and
                        ' transverse pitch are read only here.
                        If type = "GearRack" And gearnr = 1 Then
                            hoeheZahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "hoeheZahnstange")
                            radiusOrHoehe = XML.GetAttrValue(nodes(iqIndex), "RzOrHz")
                            hoeheAbflachung = XML.GetAttrValuedbl(nodes(iqIndex), "flatteningHeight")
                            laengeZahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "laengeZahnstange")
                            z = XML.GetAttrValuedbl(nodes(iqIndex), "zaehnezahlZahnstange")
                            d_Zahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "d_Zahnstange")
                            d_a_Zahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "d_a_Zahnstange")
                            d_f_Zahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "zahnstangen_d_f")
                            d_b_Zahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "d_b_Zahnstange")
                            d_w_Zahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "d_w_Zahnstange")
                            stirnteilung = XML.GetAttrValuedbl(nodes(iqIndex), "p_t")
                            d_Ff_Zahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "d_Ff_Zahnstange")
                            d_Ffmax_Zahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "d_Ffmax_Zahnstange")
                            d_Nf_Zahnstange = XML.GetAttrValuedbl(nodes(iqIndex), "d_Nf_Zahnstange")
                        Else
                            z = XML.GetAttrValuedbl(nodes(iqIndex), "z")
                        End If
                        b = XML.GetAttrValuedbl(nodes(iqIndex), "b")
                        beta = XML.GetAttrValuedbl(nodes(iqIndex), "beta")
                        p_x = XML.GetAttrValuedbl(nodes(iqIndex), "p_x")
                        schraegungsrichtung = XML.GetAttrValue(nodes(iqIndex), "schraegungsrichtung")
                        m_t = XML.GetAttrValuedbl(nodes(iqIndex), "m_t")

                        ' A Zahnwelle always gets fase 0, whatever the Fase attribute holds.
                        If type = "Zahnwelle" Then
                            fase = 0
                        Else
                            fase = XML.GetAttrValuedbl(nodes(iqIndex), "Fase")
                        End If

                        d = XML.GetAttrValuedbl(nodes(iqIndex), "d")
                        d_v = XML.GetAttrValuedbl(nodes(iqIndex), "d_v")
                        d_f = XML.GetAttrValuedbl(nodes(iqIndex), "d_f")
                        d_fmin = XML.GetAttrValuedbl(nodes(iqIndex), "d_fMin")
                        d_fmax = XML.GetAttrValuedbl(nodes(iqIndex), "d_fMax")
                        d_a = XML.GetAttrValuedbl(nodes(iqIndex), "d_a")
                        d_amin = XML.GetAttrValuedbl(nodes(iqIndex), "d_aMin")
                        d_amax = XML.GetAttrValuedbl(nodes(iqIndex), "d_aMax")
                        x = XML.GetAttrValuedbl(nodes(iqIndex), "x")
                        Kopfkantenbruch = XML.GetAttrValuedbl(nodes(iqIndex), "Kopfkantenbruch")
                        ' Any nonzero break size, positive or negative, turns KK on. The TipArea
                        ' check further down can turn it off again.
                        KK = False
                        If Not (Kopfkantenbruch = 0) Then
                            KK = True
                        End If
                        Innendurchmesser = XML.GetAttrValuedbl(nodes(iqIndex), "Innendurchmesser")
                        m = XML.GetAttrValuedbl(nodes(iqIndex), "m")
                        alpha_n = XML.GetAttrValuedbl(nodes(iqIndex), "alpha_n")
                        kopfhoehenaenderung = XML.GetAttrValuedbl(nodes(iqIndex), "kopfhoehenaenderung")
                        d_Fa = XML.GetAttrValuedbl(nodes(iqIndex), "d_Fa")
                        d_Na = XML.GetAttrValuedbl(nodes(iqIndex), "d_Na")
                        d_Ff = XML.GetAttrValuedbl(nodes(iqIndex), "d_Ff")
                        d_Ffmin = XML.GetAttrValuedbl(nodes(iqIndex), "d_Ffmin")
                        d_Ffmax = XML.GetAttrValuedbl(nodes(iqIndex), "d_Ffmax")
                        d_Nf = XML.GetAttrValuedbl(nodes(iqIndex), "d_Nf")
                        ' d_Nf_pinion is read only for the two gear-train types, and any exception
                        ' from that read leaves it at 0. For other types it keeps its earlier
                        ' value.
                        Try
                            If type = "GearTrain3" Or type = "GearTrain4" Then d_Nf_pinion = XML.GetAttrValuedbl(nodes(iqIndex), "d_Nf_pinion")
                        Catch ex As Exception
                            d_Nf_pinion = 0
                        End Try
                        d_b = XML.GetAttrValuedbl(nodes(iqIndex), "d_b")
                        d_w = XML.GetAttrValuedbl(nodes(iqIndex), "d_w")
                        c = XML.GetAttrValuedbl(nodes(iqIndex), "c")
                        A_da_userDefined = XML.GetAttrValuedbl(nodes(iqIndex), "A_da_userDefined")
                    ElseIf type = "GearPair" Or type = "Zahnwelle" Or type = "GearRack" And gearnr = 1 Then
                        z_GegenRad = XML.GetAttrValuedbl(nodes(iqIndex), "z")
                        z_GegenRad2 = 0
                        steuerungszeichen1Replacement = ksI + 1
                    ElseIf type = "GearRack" And gearnr = 0 Then
                        z_GegenRad = XML.GetAttrValuedbl(nodes(iqIndex), "zaehnezahlZahnstange")
                        z_GegenRad2 = 0
                        steuerungszeichen1Replacement = ksI + 1
                    ElseIf type = "PlanetaryGearTrain" Then
                        If gearnr = 0 Then
                            Dim ksI2 As Integer = 0
                            For iqst As Integer = 0 To nodes.Count - 1
                                If Not nodes(iqst).ParentNode.Name.Equals("MasterGear") Then
                                    If nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 1 Then
                                        z_GegenRad = XML.GetAttrValuedbl(nodes(iqst), "z")
                                        steuerungszeichen1Replacement = ksI2 + 1
                                    ElseIf nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 2 Then
                                        ' Gear 0 has no second partner, so meeting gear 2 only
                                        ' clears the second slot.
                                        z_GegenRad2 = 0
                                        steuerungszeichen2Replacement = Nothing
                                    End If
                                    ksI2 += 1
                                End If
                            Next
                        ElseIf gearnr = 1 Then
                            Dim ksI2 As Integer = 0
                            For iqst As Integer = 0 To nodes.Count - 1
                                If Not nodes(iqst).ParentNode.Name.Equals("MasterGear") Then
                                    If nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 0 Then
                                        z_GegenRad = XML.GetAttrValuedbl(nodes(iqst), "z")
                                        steuerungszeichen1Replacement = ksI2 + 1
                                    ElseIf nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 2 Then
                                        z_GegenRad2 = XML.GetAttrValuedbl(nodes(iqst), "z")

                                        steuerungszeichen2Replacement = ksI2 + 1
                                    End If
                                    ksI2 += 1
                                End If
                            Next
                        Else
                            Dim ksI2 As Integer = 0
                            For iqst As Integer = 0 To nodes.Count - 1
                                If Not nodes(iqst).ParentNode.Name.Equals("MasterGear") Then
                                    If nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 0 Then
                                        ' For the outer gear, meeting gear 0 only clears the
                                        ' second slot; its single partner is gear 1.
                                        z_GegenRad2 = 0
                                        steuerungszeichen2Replacement = Nothing
                                    ElseIf nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 1 Then
                                        z_GegenRad = XML.GetAttrValuedbl(nodes(iqst), "z")
                                        steuerungszeichen1Replacement = ksI2 + 1
                                    End If
                                    ksI2 += 1
                                End If
                            Next
                        End If
                    ElseIf type = "GearTrain3" Or type = "GearTrain4" Then
                        If gearnr = 0 Then
                            z_GegenRad = 0
                            steuerungszeichen1Replacement = Nothing
                            Dim ksI2 As Integer = 0
                            For iqst As Integer = 0 To nodes.Count - 1
                                If Not nodes(iqst).ParentNode.Name.Equals("MasterGear") Then
                                    If nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 1 Then
                                        z_GegenRad2 = XML.GetAttrValuedbl(nodes(iqst), "z")
                                        steuerungszeichen2Replacement = ksI2 + 1
                                    End If
                                    ksI2 += 1
                                End If
                            Next
                        ElseIf gearnr = 1 Then
                            Dim ksI2 As Integer = 0
                            For iqst As Integer = 0 To nodes.Count - 1
                                If Not nodes(iqst).ParentNode.Name.Equals("MasterGear") Then
                                    If nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 0 Then
                                        z_GegenRad = XML.GetAttrValuedbl(nodes(iqst), "z")
                                        steuerungszeichen1Replacement = ksI2 + 1
                                    ElseIf nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 2 Then
                                        z_GegenRad2 = XML.GetAttrValuedbl(nodes(iqst), "z")

                                        steuerungszeichen2Replacement = ksI2 + 1
                                    End If
                                    ksI2 += 1
                                End If
                            Next
                        ElseIf gearnr = 2 Then
                            Dim ksI2 As Integer = 0
                            For iqst As Integer = 0 To nodes.Count - 1
                                If Not nodes(iqst).ParentNode.Name.Equals("MasterGear") Then
                                    If nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 1 Then
                                        z_GegenRad = XML.GetAttrValuedbl(nodes(iqst), "z")
                                        steuerungszeichen1Replacement = ksI2 + 1
                                    ElseIf nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 3 Then
                                        z_GegenRad2 = XML.GetAttrValuedbl(nodes(iqst), "z")

                                        steuerungszeichen2Replacement = ksI2 + 1
                                    End If
                                    ksI2 += 1
                                End If
                            Next
                            ' A GearTrain3 ends at gear 2, so the second slot is cleared whatever
                            ' the scan found for nr 3.
                            If type = "GearTrain3" Then
                                z_GegenRad2 = 0
                                steuerungszeichen2Replacement = Nothing
                            End If
                        ElseIf gearnr = 3 Then
                            Dim ksI2 As Integer = 0
                            For iqst As Integer = 0 To nodes.Count - 1
                                If Not nodes(iqst).ParentNode.Name.Equals("MasterGear") Then
                                    If nodes(iqst).ParentNode.Attributes.GetNamedItem("nr").Value = 2 Then
                                        z_GegenRad = XML.GetAttrValuedbl(nodes(iqst), "z")
                                        steuerungszeichen1Replacement = ksI2 + 1
                                    End If
                                    ksI2 += 1
                                End If
                            Next
                            z_GegenRad2 = 0
                            steuerungszeichen2Replacement = Nothing
                        End If
                    ElseIf type = "GearRack" Then
                        steuerungszeichen1Replacement = ksI + 1
                    End If

                    ' The tip-area settings are worked out again for each matching element. The
                    ' radius is reset to 0 first, and only a mode of Tip Radius (Radius) or Tip
                    ' Radius (Radial Size) with a positive radius turns tip rounding on and KK
                    ' off. Every TipArea child needs a mode attribute.
                    If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr Then
                        KopfkantenrundungRadius = 0
                        hasKopfkantenrundung = False
                        childNodes = nodes(iqIndex).ChildNodes
                        If Not (childNodes(0) Is Nothing) Then
                            For ksJ As Integer = 0 To childNodes.Count - 1
                                If childNodes(ksJ).Name = "TipArea" Then
                                    If childNodes(ksJ).Attributes.GetNamedItem("mode").Value = "Tip Radius (Radius)" Or childNodes(ksJ).Attributes.GetNamedItem("mode").Value = "Tip Radius (Radial Size)" Then
                                        KopfkantenrundungRadius = XML.GetAttrValuedbl(childNodes(ksJ), "radius")
                                        If KopfkantenrundungRadius > 0 Then
                                            hasKopfkantenrundung = True
                                            KK = False
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' ksI advances only for non-MasterGear elements, whether or not they match
                    ' gearnr, which keeps the positions 1-based over that set.
                    ksI += 1
                End If
                iqIndex += 1
            End While
        End If
        ' Gear-train members can need two lengths: LNf from d_Nf and LNf_pinion from d_Nf_pinion.
        ' Gear 0 gets only LNf_pinion, and gear 3 (or gear 2 of a GearTrain3) gets only LNf; the
        ' other length is set to 0.
        If type = "GearTrain3" Or type = "GearTrain4" Then
            If gearnr = 0 Then
                ' Each length is sqrt((d/2)² − (d_b/2)²), the tangent from the base circle to
                ' circle d. Example: d_Nf_pinion 60 and d_b 50 give sqrt(900 − 625) ≈ 16.58. The
                ' guard keeps the root argument positive, so a circle on or inside the base circle
                ' gives 0.
                If Math.Abs(d_Nf_pinion) > Math.Abs(d_b) Then
                    LNf_pinion = Math.Sqrt((d_Nf_pinion / 2) ^ 2 - (d_b / 2) ^ 2)
                Else
                    LNf_pinion = 0
                End If
                LNf = 0
            ElseIf gearnr = 1 Then
                If Math.Abs(d_Nf_pinion) > Math.Abs(d_b) Then
                    LNf_pinion = Math.Sqrt((d_Nf_pinion / 2) ^ 2 - (d_b / 2) ^ 2)
                Else
                    LNf_pinion = 0
                End If
                If Math.Abs(d_Nf) > Math.Abs(d_b) Then
                    LNf = Math.Sqrt((d_Nf / 2) ^ 2 - (d_b / 2) ^ 2)
                Else
                    LNf = 0
                End If
            ElseIf gearnr = 2 Then
                If type = "GearTrain3" Then
                    LNf_pinion = 0
                    If Math.Abs(d_Nf) > Math.Abs(d_b) Then
                        LNf = Math.Sqrt((d_Nf / 2) ^ 2 - (d_b / 2) ^ 2)
                    Else
                        LNf = 0
                    End If
                Else
                    If Math.Abs(d_Nf_pinion) > Math.Abs(d_b) Then
                        LNf_pinion = Math.Sqrt((d_Nf_pinion / 2) ^ 2 - (d_b / 2) ^ 2)
                    Else
                        LNf_pinion = 0
                    End If
                    If Math.Abs(d_Nf) > Math.Abs(d_b) Then
                        LNf = Math.Sqrt((d_Nf / 2) ^ 2 - (d_b / 2) ^ 2)
                    Else
                        LNf = 0
                    End If
                End If
            ElseIf gearnr = 3 Then
                LNf_pinion = 0
                If Math.Abs(d_Nf) > Math.Abs(d_b) Then
                    LNf = Math.Sqrt((d_Nf / 2) ^ 2 - (d_b / 2) ^ 2)
                Else
                    LNf = 0
                End If
            End If
        Else
            ' Every other type has a single LNf, computed the same way.
            If Math.Abs(d_Nf) > Math.Abs(d_b) Then
                LNf = Math.Sqrt((d_Nf / 2) ^ 2 - (d_b / 2) ^ 2)
            Else
                LNf = 0
            End If
        End If
        ' The guard tests d_Ff, while the length itself uses d_Ffmax. Example: d_Ffmax 58 and d_b
        ' 50 give sqrt(841 − 625) ≈ 14.70.
        If Math.Abs(d_Ff) > Math.Abs(d_b) Then
            LFf = Math.Sqrt((d_Ffmax / 2) ^ 2 - (d_b / 2) ^ 2)
        Else
            LFf = 0
        End If
        ' The rack lengths are zeroed on every call and computed only for the rack, gear 1 of a
        ' GearRack, using the same formula on the rack diameters.
        LNf_Zahnstange = 0
        LFf_Zahnstange = 0
        If type = "GearRack" And gearnr = 1 Then
            If Math.Abs(d_Nf_Zahnstange) > Math.Abs(d_b_Zahnstange) Then
                LNf_Zahnstange = Math.Sqrt((d_Nf_Zahnstange / 2) ^ 2 - (d_b_Zahnstange / 2) ^ 2)
            End If
            If Math.Abs(d_Ff_Zahnstange) > Math.Abs(d_b_Zahnstange) Then
                LFf_Zahnstange = Math.Sqrt((d_Ffmax_Zahnstange / 2) ^ 2 - (d_b_Zahnstange / 2) ^ 2)
            End If
        End If

        ' Tool data: the last Werkzeug element whose parent matches gearnr wins. tool_index read
        ' here later picks the CAD point path.
        nodes = objCalcXML.GetElementsByTagName("Werkzeug")
        If Not nodes(0) Is Nothing Then
            Dim searchEnd As Short = CShort(nodes.Count - 1)
            iqIndex = 0
            While iqIndex <= searchEnd
                If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr Then
                    tool_index = XML.GetAttrValuedbl(nodes(iqIndex), "tool_index")
                    p_name = XML.GetAttrValue(nodes(iqIndex), "name")

                    h_ap = XML.GetAttrValuedbl(nodes(iqIndex), "h_aP")
                    h_fp = XML.GetAttrValuedbl(nodes(iqIndex), "h_fP")
                    rho_ao = XML.GetAttrValuedbl(nodes(iqIndex), "rho_ao")
                    alpha_nk = XML.GetAttrValuedbl(nodes(iqIndex), "alpha_nk")
                    h_ko = XML.GetAttrValuedbl(nodes(iqIndex), "h_ko")
                    alpha_p = XML.GetAttrValuedbl(nodes(iqIndex), "alpha_p")
                    p_rpo = XML.GetAttrValuedbl(nodes(iqIndex), "p_rpo")
                    bearbeitungszugabe_q = XML.GetAttrValuedbl(nodes(iqIndex), "bearbeitungszugabe_q")
                    werkzeugKommentar = XML.GetAttrValue(nodes(iqIndex), "Kommentar")
                End If
                iqIndex += 1
            End While
        End If

        ' Test measures are read only from Pruefmasse elements directly under a Gear element. The
        ' Pruefmasse elements under GearPair are read in the pair section further down.
        nodes = objCalcXML.GetElementsByTagName("Pruefmasse")
        If Not nodes(0) Is Nothing Then
            Dim searchEnd As Short = CShort(nodes.Count - 1)
            iqIndex = 0
            While iqIndex <= searchEnd
                If nodes(iqIndex).ParentNode.Name = "Gear" Then
                    If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr Then
                        If type = "Zahnwelle" Then
                            Dim attrNode As System.Xml.XmlNode
                            ' toleranznormID is DIN5480_ID when the attribute is absent.
                            attrNode = nodes(iqIndex).Attributes.GetNamedItem("toleranznormID")
                            If Not attrNode Is Nothing Then
                                toleranznormID = XML.GetAttrValuedbl(nodes(iqIndex), "toleranznormID")
                            Else
                                toleranznormID = DIN5480_ID
                            End If
                            zd_name = XML.GetAttrValue(nodes(iqIndex), "abmassreihe")
                            ' messungsart changes only when messungsartID is present: 0 selects
                            ' the text for txtActual, and any other number selects the text for
                            ' txtEffective.
                            attrNode = nodes(iqIndex).Attributes.GetNamedItem("messungsartID")
                            If Not attrNode Is Nothing Then
                                ' Messungsart ACTUAL
                                If XML.GetAttrValuedbl(nodes(iqIndex), "messungsartID") = 0 Then
                                    messungsart = lang.getText("txtActual")
                                Else
                                    messungsart = lang.getText("txtEffective")
                                End If
                            End If
                        Else
                            ' For other types the designation is the two attributes joined with no
                            ' separator, e.g. "A" and "B" give "AB".
                            zd_name = XML.GetAttrValue(nodes(iqIndex), "abmassreihe") & XML.GetAttrValue(nodes(iqIndex), "toleranzreihe")
                        End If

                        A_sne = XML.GetAttrValuedbl(nodes(iqIndex), "a_sne")
                        A_sni = XML.GetAttrValuedbl(nodes(iqIndex), "a_sni")

                        ' diagrammlaenge is read from the Pruefmasse element itself, not from a
                        ' child, so it is set even when the element has no children.
                        childNodes = nodes(iqIndex).ChildNodes

                        diagrammlaenge = XML.GetAttrValuedbl(nodes(iqIndex), "diagrammlaenge")

                        ' Each child is tested against every known name. A name that appears twice
                        ' overwrites the values of its first occurrence.
                        If Not (childNodes(0) Is Nothing) Then

                            For ksJ As Integer = 0 To childNodes.Count - 1

                                If childNodes(ksJ).Name = "s_nq" Then
                                    sn_q_nom = XML.GetAttrValuedbl(childNodes(ksJ), "nom")
                                    sn_q_min = XML.GetAttrValuedbl(childNodes(ksJ), "min")
                                    sn_q_max = XML.GetAttrValuedbl(childNodes(ksJ), "max")
                                End If

                                If childNodes(ksJ).Name = "s_vq" Then
                                    s_vq_nom = XML.GetAttrValuedbl(childNodes(ksJ), "nom")
                                    s_vq_min = XML.GetAttrValuedbl(childNodes(ksJ), "min")
                                    s_vq_max = XML.GetAttrValuedbl(childNodes(ksJ), "max")
                                End If

                                If childNodes(ksJ).Name = "W_k" Then
                                    WK = XML.GetAttrValuedbl(childNodes(ksJ), "nom")
                                    WK_min = XML.GetAttrValuedbl(childNodes(ksJ), "min")
                                    WK_max = XML.GetAttrValuedbl(childNodes(ksJ), "max")
                                    WK_mB = XML.GetAttrValuedbl(childNodes(ksJ), "nom_mB")
                                    WK_min_mB = XML.GetAttrValuedbl(childNodes(ksJ), "min_mB")
                                    WK_max_mB = XML.GetAttrValuedbl(childNodes(ksJ), "max_mB")
                                End If
                                If childNodes(ksJ).Name = "RadialesEinkugelMass" Then
                                    radialesEinkugelMass_nom = XML.GetAttrValuedbl(childNodes(ksJ), "nom")
                                    radialesEinkugelMass_min = XML.GetAttrValuedbl(childNodes(ksJ), "min")
                                    radialesEinkugelMass_max = XML.GetAttrValuedbl(childNodes(ksJ), "max")
                                End If
                                ' mitBearbeitungsZugabe holds its own RadialesEinkugelMass, whose
                                ' values go to the _mB fields and not to the plain ones.
                                If childNodes(ksJ).Name = "mitBearbeitungsZugabe" Then
                                    subNodes = childNodes(ksJ).ChildNodes

                                    If Not (subNodes(0) Is Nothing) Then
                                        For ksA As Integer = 0 To subNodes.Count - 1
                                            If subNodes(ksA).Name = "RadialesEinkugelMass" Then
                                                radialesEinkugelMass_nom_mB = XML.GetAttrValuedbl(subNodes(ksA), "nom")
                                                radialesEinkugelMass_min_mB = XML.GetAttrValuedbl(subNodes(ksA), "min")
                                                radialesEinkugelMass_max_mB = XML.GetAttrValuedbl(subNodes(ksA), "max")
                                            End If
                                        Next ksA
                                    End If
                                End If
                                If childNodes(ksJ).Name = "TangentialesZweiRollenmassIMO" Then
                                    tangentialesZweiRollenmassIMO_nom = XML.GetAttrValuedbl(childNodes(ksJ), "nominal")
                                    tangentialesZweiRollenmassIMO_min = XML.GetAttrValuedbl(childNodes(ksJ), "minimal")
                                    tangentialesZweiRollenmassIMO_max = XML.GetAttrValuedbl(childNodes(ksJ), "maximal")
                                End If
                                If childNodes(ksJ).Name = "TangentialesZweiRollenmassIMOMitBearbeitungszugabe" Then
                                    tangentialesZweiRollenmassIMO_nom_mB = XML.GetAttrValuedbl(childNodes(ksJ), "nominal")
                                    tangentialesZweiRollenmassIMO_min_mB = XML.GetAttrValuedbl(childNodes(ksJ), "minimal")
                                    tangentialesZweiRollenmassIMO_max_mB = XML.GetAttrValuedbl(childNodes(ksJ), "maximal")
                                End If
                                If childNodes(ksJ).Name = "ZustellmassIMO" Then
                                    zustellmassIMO_min = XML.GetAttrValuedbl(childNodes(ksJ), "minimal")
                                    zustellmassIMO_max = XML.GetAttrValuedbl(childNodes(ksJ), "maximal")
                                End If
                                If childNodes(ksJ).Name = "ZustellmassIMOMitBearbeitungszugabe" Then
                                    zustellmassIMO_min_mB = XML.GetAttrValuedbl(childNodes(ksJ), "minimal")
                                    zustellmassIMO_max_mB = XML.GetAttrValuedbl(childNodes(ksJ), "maximal")
                                End If
                                If childNodes(ksJ).Name = "Zahnkopfhoehe" Then


                                    h_aq = XML.GetAttrValuedbl(childNodes(ksJ), "h_aq")
                                    h_vq = XML.GetAttrValuedbl(childNodes(ksJ), "h_vq")

                                    ' zahnhoehe_h is only overwritten when the attribute exists;
                                    ' otherwise it keeps its earlier value.
                                    If (CType(childNodes(ksJ), System.Xml.XmlElement).HasAttribute("zahnhoehe_h")) Then

                                        zahnhoehe_h = XML.GetAttrValuedbl(childNodes(ksJ), "zahnhoehe_h")

                                    End If

                                End If
                                ' dm and dm1 are both read from the same D_M attribute.
                                If childNodes(ksJ).Name = "Messkoerper" Then
                                    k = XML.GetAttrValuedbl(childNodes(ksJ), "k")
                                    dm = XML.GetAttrValuedbl(childNodes(ksJ), "D_M")
                                    dm1 = XML.GetAttrValuedbl(childNodes(ksJ), "D_M")

                                    ' Ball and roller dimensions are skipped only for the rack,
                                    ' gear 1 of a GearRack. Every other type and gear reads them.
                                    If Not (type = "GearRack") Or gearnr = 0 Then
                                        Mdk = XML.GetAttrValuedbl(childNodes(ksJ), "M_dK")
                                        Mdk_min = XML.GetAttrValuedbl(childNodes(ksJ), "M_dK_min")
                                        Mdk_max = XML.GetAttrValuedbl(childNodes(ksJ), "M_dK_max")
                                        Mdk_mB = XML.GetAttrValuedbl(childNodes(ksJ), "M_dK_mB")
                                        Mdk_min_mB = XML.GetAttrValuedbl(childNodes(ksJ), "M_dK_min_mB")
                                        Mdk_max_mB = XML.GetAttrValuedbl(childNodes(ksJ), "M_dK_max_mB")
                                        MdR = XML.GetAttrValuedbl(childNodes(ksJ), "M_dR")
                                        MdR_min = XML.GetAttrValuedbl(childNodes(ksJ), "M_dR_min")
                                        MdR_max = XML.GetAttrValuedbl(childNodes(ksJ), "M_dR_max")
                                        MdR_mB = XML.GetAttrValuedbl(childNodes(ksJ), "M_dR_mB")
                                        MdR_min_mB = XML.GetAttrValuedbl(childNodes(ksJ), "M_dR_min_mB")
                                        MdR_max_mB = XML.GetAttrValuedbl(childNodes(ksJ), "M_dR_max_mB")
                                    End If
                                End If
                            Next ksJ
                        End If
                    End If
                End If
                iqIndex += 1
            End While
        End If

        ' Tolerances: for a Zahnwelle, toleranceStandard is not read and keeps its current value
        ' (initially empty), so whether the two-part grade below applies depends on that earlier
        ' value.
        nodes = objCalcXML.GetElementsByTagName("Toleranzen")
        If Not nodes(0) Is Nothing Then
            Dim searchEnd As Short = CShort(nodes.Count - 1)
            iqIndex = 0
            While iqIndex <= searchEnd
                If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr Then
                    If (type <> "Zahnwelle") Then
                        toleranceStandard = XML.GetAttrValue(nodes(iqIndex), "standard")
                    End If
                    quality = XML.GetAttrValue(nodes(iqIndex), "qualitaet")
                    ' These two standards use a two-part grade. Example: qualitaet "6" and
                    ' gradePart2 "7" give "6 / 7".
                    If toleranceStandard = "ISO_1328" Or toleranceStandard = "ANSI_AGMA_2015" Then
                        quality = quality & " / " & XML.GetAttrValue(nodes(iqIndex), "gradePart2")
                    End If
                    F_beta = XML.GetAttrValuedbl(nodes(iqIndex), "F_beta")
                    F_r = XML.GetAttrValuedbl(nodes(iqIndex), "F_r")
                    f_p_einzel = XML.GetAttrValuedbl(nodes(iqIndex), "f_p")
                    F_p_gesamt = XML.GetAttrValuedbl(nodes(iqIndex), "F_p")
                    f_H_beta = XML.GetAttrValuedbl(nodes(iqIndex), "f_Hbeta")
                    ' Rad-Rad Spezifisch
                    If type = "Zahnwelle" Then
                        ' A Zahnwelle reads only F_alpha, and other types read only the composite
                        ' deviations and F_f, so each type leaves the other's fields unchanged.
                        F_alpha = XML.GetAttrValuedbl(nodes(iqIndex), "F_alpha")
                    Else
                        F_i_ss = XML.GetAttrValuedbl(nodes(iqIndex), "F_i_ss")
                        kleinF_i_ss = XML.GetAttrValuedbl(nodes(iqIndex), "f_i_ss")
                        F_f = XML.GetAttrValuedbl(nodes(iqIndex), "F_f")
                    End If
                End If

                iqIndex += 1
            End While
        End If

        ' Material: only attributes that are present are copied. When one is absent, material_type
        ' stays "---" and the other fields keep their earlier values.
        nodes = objCalcXML.GetElementsByTagName("material")
        If Not nodes(0) Is Nothing Then
            Dim searchEnd As Short = CShort(nodes.Count - 1)
            iqIndex = 0
            While iqIndex <= searchEnd
                If nodes(iqIndex).ParentNode.Name = "Gear" Then
                    If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr Then
                        Dim materialNode As System.Xml.XmlNode = nodes.Item(iqIndex)
                        If materialNode.Attributes.Count > 0 Then
                            For attrIndex As Integer = 0 To materialNode.Attributes.Count - 1
                                Select Case materialNode.Attributes.Item(attrIndex).Name
                                    Case "name"
                                        material_name = XML.GetAttrValue(nodes(iqIndex), "name")
                                    Case "Hardness"
                                        Hardness = XML.GetAttrValuedbl(nodes(iqIndex), "Hardness")
                                    Case "HardnessUnit"
                                        Hardness_Unit = XML.GetAttrValue(nodes(iqIndex), "HardnessUnit")
                                    Case "sDINTreatmentType"
                                        DINTreatmentType = XML.GetAttrValue(nodes(iqIndex), "sDINTreatmentType")
                                    Case "sMaterialType"
                                        material_type = XML.GetAttrValue(nodes(iqIndex), "sMaterialType")
                                End Select
                            Next
                        End If
                    End If
                End If
                iqIndex += 1
            End While
        End If
        ' ZahnwellenVariable
        If Not type = "Zahnwelle" Then
            ' Load-capacity values are read for every type except Zahnwelle, which gets zeros in
            ' the Else branch. hasEHT becomes True only when a CaseDepth element holds a Flank
            ' child.
            nodes = objCalcXML.GetElementsByTagName("tragfaehigkeit")
            hasEHT = False
            If Not nodes(0) Is Nothing Then
                Dim searchEnd As Short = CShort(nodes.Count - 1)
                iqIndex = 0
                While iqIndex <= searchEnd

                    ' Only tragfaehigkeit elements directly under a Gear element count.
                    If nodes(iqIndex).ParentNode.Name = "Gear" Then

                        If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr Then

                            rho_F = XML.GetAttrValuedbl(nodes(iqIndex), "rho_F")
                            childNodes = nodes(iqIndex).ChildNodes
                            If Not (childNodes(0) Is Nothing) Then
                                For ksJ As Integer = 0 To childNodes.Count - 1
                                    If childNodes(ksJ).Name = "CaseDepth" Then
                                        subNodes = childNodes(ksJ).ChildNodes

                                        If Not (subNodes(0) Is Nothing) Then
                                            For ksA As Integer = 0 To subNodes.Count - 1

                                                If subNodes(ksA).Name = "Flank" Then
                                                    EHT_H = XML.GetAttrValuedbl(subNodes(ksA), "Eht_H")
                                                    hasEHT = True
                                                End If
                                            Next ksA
                                        End If

                                    ElseIf childNodes(ksJ).Name = "Roughness" Then

                                        rauhtiefeFlanke = XML.GetAttrValuedbl(childNodes(ksJ), "rauhtiefeFlanke")
                                        rauhtiefeFuss = XML.GetAttrValuedbl(childNodes(ksJ), "rauhtiefeFuss")

                                    End If
                                Next ksJ
                            End If

                        End If
                    End If

                    iqIndex += 1
                End While
            End If
        Else
            rho_F = 0
            rauhtiefeFlanke = 0
            rauhtiefeFuss = 0
            hasEHT = False
            EHT_H = 0

        End If
        ' hasWidthModifications follows the last WidthModification child: True when it has
        ' children, False when it is empty. Without such a child the flag keeps its earlier value.
        nodes = objCalcXML.GetElementsByTagName("Modifications")
        If Not nodes(0) Is Nothing Then
            Dim searchEnd As Short = CShort(nodes.Count - 1)
            iqIndex = 0
            While iqIndex <= searchEnd
                If (nodes(iqIndex).ParentNode.Name = "Gear") Then

                    If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr Then

                        childNodes = nodes(iqIndex).ChildNodes
                        If Not (childNodes(0) Is Nothing) Then
                            For ksJ As Integer = 0 To childNodes.Count - 1
                                If childNodes(ksJ).Name = "WidthModification" Then
                                    If (childNodes(ksJ).HasChildNodes) Then
                                        hasWidthModifications = True
                                    Else
                                        hasWidthModifications = False
                                    End If
                                End If
                            Next ksJ
                        End If

                    End If

                End If

                iqIndex += 1
            End While
        End If
        ' GearPair elements carry the centre distance and the pair's test measures. Which element
        ' belongs to this gear depends on type and gearnr, and steuerungszeichen3Replacement and
        ' steuerungszeichen4Replacement record the 1-based position of the elements used for a and
        ' a2.
        nodes = objCalcXML.GetElementsByTagName("GearPair")
        If type = "GearPair" Then
            If Not nodes(0) Is Nothing Then
                ' A simple gear pair has one GearPair element, so its position is always 1.
                a = XML.GetAttrValuedbl(nodes(0), "a")
                steuerungszeichen3Replacement = 1
                childNodes = nodes(0).ChildNodes
                If Not childNodes(0) Is Nothing Then
                    For ksJ As Integer = 0 To childNodes.Count - 1
                        If childNodes(ksJ).Name = "Pruefmasse" Then
                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                        End If
                    Next
                End If
            End If
        ElseIf type = "Zahnwelle" Then

            ' For a Zahnwelle the first GearPair element supplies the reference diameter and
            ' designation. The centre distance and allowances are forced to 0, while the backlash
            ' limits are read.
            If Not nodes(0) Is Nothing Then
                a = 0
                d_Bezug = XML.GetAttrValuedbl(nodes(0), "db")
                pName = XML.GetAttrValue(nodes(0), "normbezeichnung")

                Dim attrNode As System.Xml.XmlNode
                attrNode = nodes(0).Attributes.GetNamedItem("normbezeichnung2")
                If Not attrNode Is Nothing Then
                    pName2 = XML.GetAttrValue(nodes(0), "normbezeichnung2")
                Else
                    pName2 = ""
                End If


                ' Gear 1 uses normbezeichnung2 in place of normbezeichnung when it is not empty.
                If Not pName2.Equals("") And gearnr = 1 Then
                    pName = pName2
                End If
                childNodes = nodes(0).ChildNodes
                If Not childNodes(0) Is Nothing Then
                    For ksJ As Integer = 0 To childNodes.Count - 1
                        If childNodes(ksJ).Name = "Pruefmasse" Then
                            A_ae = 0
                            A_ai = 0
                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                        End If
                    Next
                End If
            End If
            ' Planetendreisatz
        ElseIf type = "PlanetaryGearTrain" Then

            ' Gear 0 takes the Sun - Planet pair, gear 1 takes both (Sun - Planet into a, Planet -
            ' Annulus into a2), and any other gear takes the Planet - Annulus pair. Second-pair
            ' fields are zeroed for gears with one pair, and every GearPair element needs a pair
            ' attribute.
            If Not nodes Is Nothing Then
                If gearnr = 0 Then
                    a2 = 0
                    A_ae2 = 0
                    A_ai2 = 0
                    j_ti2 = 0
                    j_te2 = 0
                    j_ni2 = 0
                    j_ne2 = 0
                    steuerungszeichen4Replacement = Nothing
                    ' The loop reuses iqIndex, so the stored position is the element's index among
                    ' all GearPair elements plus one.
                    For iqIndex = 0 To nodes.Count - 1
                        If Not (nodes(iqIndex) Is Nothing) Then
                            If nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "Sun - Planet" Then
                                a = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen3Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                ElseIf gearnr = 1 Then

                    For iqIndex = 0 To nodes.Count - 1

                        If Not (nodes(iqIndex) Is Nothing) Then
                            If nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "Sun - Planet" Then
                                a = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen3Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            ElseIf nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "Planet - Annulus" Then
                                a2 = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen4Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae2 = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai2 = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                Else

                    a2 = 0
                    A_ae2 = 0
                    A_ai2 = 0
                    j_ti2 = 0
                    j_te2 = 0
                    j_ni2 = 0
                    j_ne2 = 0
                    steuerungszeichen4Replacement = Nothing
                    For iqIndex = 0 To nodes.Count - 1
                        If Not (nodes(iqIndex) Is Nothing) Then
                            If nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "Planet - Annulus" Then
                                a = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen3Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        ElseIf type = "GearRack" Then
            If Not nodes(0) Is Nothing Then
                a = XML.GetAttrValuedbl(nodes(0), "a")
                a_GearRack = XML.GetAttrValuedbl(nodes(0), "a_GearRack")
                steuerungszeichen3Replacement = 1
                childNodes = nodes(0).ChildNodes
                If Not childNodes(0) Is Nothing Then
                    For ksJ As Integer = 0 To childNodes.Count - 1
                        If childNodes(ksJ).Name = "Pruefmasse" Then
                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                        End If
                    Next
                End If
            End If
        ElseIf type = "GearTrain3" Or type = "GearTrain4" Then
            ' Gear trains name their pairs "0", "1" and "2" for the meshes 0–1, 1–2 and 2–3. The
            ' first pair of a gear goes to a and the unsuffixed allowances, the second to the
            ' fields ending in 2; gears 0 and 3 have only a first pair.
            If Not nodes Is Nothing Then
                If gearnr = 0 Then
                    a2 = 0
                    steuerungszeichen4Replacement = Nothing
                    A_ae2 = 0
                    A_ai2 = 0
                    j_ti2 = 0
                    j_te2 = 0
                    j_ni2 = 0
                    j_ne2 = 0
                    For iqIndex = 0 To nodes.Count - 1
                        If Not (nodes(iqIndex) Is Nothing) Then
                            If nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "0" Then
                                a = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen3Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                ElseIf gearnr = 1 Then
                    For iqIndex = 0 To nodes.Count - 1

                        If Not (nodes(iqIndex) Is Nothing) Then
                            If nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "0" Then
                                a = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen3Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            ElseIf nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "1" Then
                                a2 = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen4Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae2 = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai2 = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                ElseIf gearnr = 2 Then
                    For iqIndex = 0 To nodes.Count - 1
                        If Not (nodes(iqIndex) Is Nothing) Then
                            If nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "1" Then
                                a = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen3Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            ElseIf nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "2" Then
                                a2 = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen4Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae2 = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai2 = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne2 = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                    ' A GearTrain3 has no mesh 2–3, so gear 2's second-pair values are reset even
                    ' if a pair "2" element exists.
                    If type = "GearTrain3" Then
                        a2 = 0
                        steuerungszeichen4Replacement = Nothing
                        A_ae2 = 0
                        A_ai2 = 0
                        j_ti2 = 0
                        j_te2 = 0
                        j_ni2 = 0
                        j_ne2 = 0
                    End If
                ElseIf gearnr = 3 Then

                    For iqIndex = 0 To nodes.Count - 1
                        If Not (nodes(iqIndex) Is Nothing) Then
                            If nodes(iqIndex).Attributes.GetNamedItem("pair").Value = "2" Then
                                a = XML.GetAttrValuedbl(nodes(iqIndex), "a")
                                steuerungszeichen3Replacement = iqIndex + 1
                                childNodes = nodes(iqIndex).ChildNodes
                                If Not childNodes(0) Is Nothing Then
                                    For ksJ As Integer = 0 To childNodes.Count - 1
                                        If childNodes(ksJ).Name = "Pruefmasse" Then
                                            A_ae = XML.GetAttrValuedbl(childNodes(ksJ), "A_ae")
                                            A_ai = XML.GetAttrValuedbl(childNodes(ksJ), "A_ai")
                                            j_ti = XML.GetAttrValuedbl(childNodes(ksJ), "j_ti")
                                            j_te = XML.GetAttrValuedbl(childNodes(ksJ), "j_te")
                                            j_ni = XML.GetAttrValuedbl(childNodes(ksJ), "j_ni")
                                            j_ne = XML.GetAttrValuedbl(childNodes(ksJ), "j_ne")
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                    ' Gear 3 is at the end of the chain, so its second-pair values are always
                    ' zero.
                    a2 = 0
                    steuerungszeichen4Replacement = Nothing
                    A_ae2 = 0
                    A_ai2 = 0
                    j_ti2 = 0
                    j_te2 = 0
                    j_ni2 = 0
                    j_ne2 = 0
                End If
            End If
        End If ' type =GearPair ... planetaryGear Gear Rack Zahnwelle GearTrains
        ' id comes from the first userInfo element. Without one, id keeps its earlier value.
        nodes = objCalcXML.GetElementsByTagName("userInfo")

        If Not nodes(0) Is Nothing Then

            id = nodes(0).Attributes.GetNamedItem("id").Value

        End If

        ' Example: kopfhoehenaenderung 0.5 and m 2 give 0.25. With m 0 the Double division gives
        ' NaN or an infinity and does not raise.
        kopfhoehenAenderungsfaktor = kopfhoehenaenderung / m

        ' Example: rho_ao 0.38 and m 2 give 0.76.
        kopfradius = rho_ao * m 'Neu für Radius bei Flachrolle und Spitzzahnrolle

        ' CAD point data are taken from CADDATA, or from CAD when no CADDATA element exists.
        nodes = objCalcXML.GetElementsByTagName("CADDATA")
        If nodes(0) Is Nothing Then

            nodes = objCalcXML.GetElementsByTagName("CAD")

        End If

        ' All CAD lists except PointamKList are cleared before the scan, so a gear without a list
        ' of some name does not reuse one from an earlier call.
        KGpointList = Nothing
        kopfabrundungNodes = Nothing
        zusatzKopfabrundungNodes = Nothing
        protuberanzNodes = Nothing
        rootReliefNodes = Nothing
        hauptschneideNodes = Nothing
        tipReliefNodes = Nothing
        kopfkantenerzeugerNodes = Nothing
        kopfkantenbruchNodes = Nothing
        kopfrundungNodes = Nothing
        kopffaseNodes = Nothing
        zusatzKopfgeradeNodes = Nothing
        zusatzKopffaseNodes = Nothing
        hasKopfkantenerzeuger = False

        If Not nodes(0) Is Nothing Then

            Dim searchEnd As Short = CShort(nodes.Count - 1)
            iqIndex = 0

            While iqIndex <= searchEnd

                ' Only this gear's CAD elements that have children are scanned. Each child name
                ' maps to one list, and a later element with the same name replaces the earlier
                ' list.
                If nodes(iqIndex).ParentNode.Attributes.GetNamedItem("nr").Value = gearnr And nodes(iqIndex).HasChildNodes Then

                    For ksJ As Integer = 0 To nodes(iqIndex).ChildNodes.Count - 1

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "Kopfgerade") Then

                            KGpointList = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "Kopfabrundung") Then

                            kopfabrundungNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "ZusatzPunkteKopfabrundung") Then

                            zusatzKopfabrundungNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "Protuberanzgerade") Then

                            protuberanzNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "RootRelief") Then

                            rootReliefNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "Hauptschneide") Then

                            ' Finding the main cutting edge is what makes SetData return True,
                            ' build the outlines and keep the document in XML_Data.
                            hauptschneideNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes
                            hasFlank = True
                            XML_Data = objCalcXML

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "TipRelief") Then

                            tipReliefNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If


                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "Kopfkantenerzeuger") Then

                            kopfkantenerzeugerNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "Kopfkantenbruch") Then

                            kopfkantenbruchNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "Kopfrundung") Then

                            kopfrundungNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "PunktAmKopfkreis") Then

                            ' Stored in the field so GetPunktAmKopfkreisXML can return it.
                            PointamKList = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "Kopffase") Then

                            kopffaseNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "ZusatzPunkteKopffase") Then

                            zusatzKopffaseNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                        If (nodes(iqIndex).ChildNodes(ksJ).Name = "ZusatzPunkteKopfgerade") Then

                            zusatzKopfgeradeNodes = nodes(iqIndex).ChildNodes(ksJ).ChildNodes

                        End If

                    Next ksJ

                End If

                iqIndex += 1

            End While

            ' footPoints starts with one empty slot so UBound can be taken before any point is
            ' read. The first list read fills that slot.
            iqIndex = 0

            ReDim Preserve footPoints(iqIndex)

            ' With tool_index 2 no root points are stitched. The Kopfabrundung endpoints become
            ' the constructed-involute start and end, and hasZPKA is set only when
            ' ZusatzPunkteKopfabrundung holds points.
            If tool_index = 2 Then

                If Not (kopfabrundungNodes Is Nothing) Then

                    ' Point 1

                    StartKonstruierteEvolvente = New ClGearPoint

                    ' Both endpoints come from the first and last Kopfabrundung nodes, so the list
                    ' must hold at least one node.
                    evolventeCoords(0) = XML.GetAttrValuedbl(kopfabrundungNodes(0), "x")
                    evolventeCoords(1) = XML.GetAttrValuedbl(kopfabrundungNodes(0), "y")

                    StartKonstruierteEvolvente.PointK = evolventeCoords

                    ' Point 2

                    EndeKonstruierteEvolvente = New ClGearPoint

                    evolventeCoords(0) = XML.GetAttrValuedbl(kopfabrundungNodes(kopfabrundungNodes.Count - 1), "x")
                    evolventeCoords(1) = XML.GetAttrValuedbl(kopfabrundungNodes(kopfabrundungNodes.Count - 1), "y")

                    EndeKonstruierteEvolvente.PointK = evolventeCoords

                End If

                If Not (zusatzKopfabrundungNodes Is Nothing) Then

                    If Not zusatzKopfabrundungNodes.Count = 0 Then

                        'Verify if Evolvententyp = KneedGestreckt is true (Anfangspunkt Evolvente = Anfangspunkt Zusatzpunkte = k.A.) 

                        Dim tempClGearPoint As New SyroTec.ClGearPoint

                        evolventeCoords(0) = XML.GetAttrValuedbl(hauptschneideNodes(0), "x")
                        evolventeCoords(1) = XML.GetAttrValuedbl(hauptschneideNodes(0), "y")

                        tempClGearPoint.PointK = evolventeCoords

                        ' Needs both a Kopfabrundung and a Hauptschneide list. Example: an end at
                        ' (1.0000, 5.0000) and a first edge point at (1.0004, 5.0000) lie 0.0004
                        ' apart, below 10^-3, so hasZPKA is False. The first flank point is then
                        ' dropped and CreateFlankSpline can append the constructed end in its
                        ' place.
                        If EndeKonstruierteEvolvente.distance(tempClGearPoint) < 10 ^ -3 Then
                            hasZPKA = False
                        Else
                            hasZPKA = True
                        End If

                    End If
                End If

            Else

                ' Otherwise the root is stitched from up to six lists in a fixed order:
                ' Kopfgerade, ZusatzPunkteKopfgerade, Kopfabrundung, Kopffase,
                ' ZusatzPunkteKopffase, Protuberanzgerade. Changing the order changes the outline.
                If Not KGpointList Is Nothing Then

                    For Each item In KGpointList

                        point = New ClGearPoint
                        ReDim Preserve footPoints(iqIndex)

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point.PointK = coords.Clone

                        footPoints(iqIndex) = point

                        iqIndex = iqIndex + 1

                    Next item
                End If

                If Not zusatzKopfgeradeNodes Is Nothing Then

                    ' When a non-empty list follows at least two stored points, the write position
                    ' steps back one, so the list's first point overwrites the previous list's
                    ' last point and adjacent lists share their joint. Example: 3 Kopfgerade
                    ' points fill indices 0 to 2, then 4 Kopfabrundung points fill 2 to 5, giving
                    ' 6 points.
                    If zusatzKopfgeradeNodes.count > 0 And UBound(footPoints) > 0 Then

                        iqIndex = iqIndex - 1

                    End If

                    ' ReDim Preserve to the current index grows the array by one, or keeps its
                    ' size when the index points at the joint being overwritten.
                    For Each item In zusatzKopfgeradeNodes

                        point = New ClGearPoint
                        ReDim Preserve footPoints(iqIndex)

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point.PointK = coords.Clone

                        footPoints(iqIndex) = point

                        iqIndex = iqIndex + 1

                    Next item

                End If


                If Not kopfabrundungNodes Is Nothing Then


                    If kopfabrundungNodes.Count > 0 And UBound(footPoints) > 0 Then

                        iqIndex = iqIndex - 1

                    End If
                    ' Same joint rule. With only the initial empty slot present (UBound 0), there
                    ' is no step back and the first point fills that slot.
                    For Each item In kopfabrundungNodes

                        point = New ClGearPoint
                        ReDim Preserve footPoints(iqIndex)

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point.PointK = coords.Clone

                        footPoints(iqIndex) = point

                        iqIndex = iqIndex + 1

                    Next item
                End If
                If Not kopffaseNodes Is Nothing Then
                    ' kopffaseNodes is declared As Object, so Count here is reached through late
                    ' binding.
                    If kopffaseNodes.count > 0 And UBound(footPoints) > 0 Then

                        iqIndex = iqIndex - 1

                    End If
                    For Each item In kopffaseNodes

                        point = New ClGearPoint
                        ReDim Preserve footPoints(iqIndex)

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point.PointK = coords.Clone

                        footPoints(iqIndex) = point

                        iqIndex = iqIndex + 1

                    Next item

                End If
                If Not zusatzKopffaseNodes Is Nothing Then
                    If zusatzKopffaseNodes.Count > 0 And UBound(footPoints) > 0 Then

                        iqIndex = iqIndex - 1

                    End If
                    For Each item In zusatzKopffaseNodes

                        point = New ClGearPoint
                        ReDim Preserve footPoints(iqIndex)

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point.PointK = coords.Clone

                        footPoints(iqIndex) = point

                        iqIndex = iqIndex + 1

                    Next item

                End If
                If Not protuberanzNodes Is Nothing Then
                    If protuberanzNodes.Count > 0 And UBound(footPoints) > 0 Then

                        iqIndex = iqIndex - 1

                    End If
                    For Each item In protuberanzNodes

                        point = New ClGearPoint
                        ReDim Preserve footPoints(iqIndex)

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point.PointK = coords.Clone

                        footPoints(iqIndex) = point

                        iqIndex = iqIndex + 1

                    Next item
                End If

                mirrorCoords(0) = coords(0) * -1
                mirrorCoords(1) = coords(1)

            End If

            ' Flank points are read as root relief first, then the main cutting edge, then tip
            ' relief. Starting at -1 when hasZPKA is False discards the first point of that
            ' sequence. Example: 2 root-relief and 3 main-edge points with hasZPKA False store 4
            ' points at indices 0 to 3.
            If Not hauptschneideNodes Is Nothing Then

                If hasZPKA Then
                    iqIndex = 0
                Else
                    iqIndex = -1
                End If

                ' Root relief and main edge are joined without overlap, so a shared point appears
                ' twice and is only removed by CreateFlankSpline's duplicate test.
                If Not rootReliefNodes Is Nothing Then

                    For Each item In rootReliefNodes

                        If iqIndex > -1 Then

                            point = New ClGearPoint
                            ReDim Preserve flankPoints(iqIndex)

                            coords(0) = XML.GetAttrValuedbl(item, "x")
                            coords(1) = XML.GetAttrValuedbl(item, "y")

                            point.PointK = coords.Clone

                            flankPoints(iqIndex) = point

                        End If

                        iqIndex = iqIndex + 1

                    Next item

                End If

                For Each item In hauptschneideNodes

                    If iqIndex > -1 Then

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point = New ClGearPoint
                        ReDim Preserve flankPoints(iqIndex)

                        point.PointK = coords.Clone

                        flankPoints(iqIndex) = point

                    End If

                    iqIndex = iqIndex + 1

                Next item

            End If

            ' The first tip-relief point overwrites the last stored flank point, so the two lists
            ' share their joint.
            If Not tipReliefNodes Is Nothing Then

                If tipReliefNodes.Count > 0 Then

                    iqIndex = iqIndex - 1

                End If

                For Each item In tipReliefNodes

                    point = New ClGearPoint
                    ReDim Preserve flankPoints(iqIndex)

                    coords(0) = XML.GetAttrValuedbl(item, "x")
                    coords(1) = XML.GetAttrValuedbl(item, "y")

                    point.PointK = coords.Clone

                    flankPoints(iqIndex) = point

                    iqIndex = iqIndex + 1

                Next item

            End If

            ' Tip-edge generator points are copied in the order read. Any point at all turns
            ' hasKopfkantenerzeuger on.
            If Not kopfkantenerzeugerNodes Is Nothing Then

                iqIndex = 0

                For Each item In kopfkantenerzeugerNodes

                    point = New ClGearPoint
                    ReDim Preserve kkePoints(iqIndex)

                    coords(0) = XML.GetAttrValuedbl(item, "x")
                    coords(1) = XML.GetAttrValuedbl(item, "y")

                    point.PointK = coords.Clone

                    kkePoints(iqIndex) = point

                    iqIndex = iqIndex + 1

                Next item

                If iqIndex > 0 Then
                    hasKopfkantenerzeuger = True
                End If

            End If

            ' Each tip-break point is stored twice, once as read and once with x negated, so
            ' kk2Points is kk1Points mirrored about the y axis.
            If Not kopfkantenbruchNodes Is Nothing Then

                iqIndex = 0

                For Each item In kopfkantenbruchNodes

                    point = New ClGearPoint
                    mirrorPoint = New ClGearPoint
                    ReDim Preserve kk1Points(iqIndex)
                    ReDim Preserve kk2Points(iqIndex)

                    coords(0) = XML.GetAttrValuedbl(item, "x")
                    coords(1) = XML.GetAttrValuedbl(item, "y")

                    point.PointK = coords.Clone
                    ' Negating the buffer after the Clone leaves the first point's copy unchanged.
                    coords(0) = coords(0) * -1
                    mirrorPoint.PointK = coords.Clone

                    kk1Points(iqIndex) = point
                    kk2Points(iqIndex) = mirrorPoint

                    iqIndex = iqIndex + 1

                Next item

            End If

            ' Tip rounding: the first CenterPoint child gives both centres and ends the first
            ' scan. Every child named point, in document order, feeds kr1Points and its mirror
            ' kr2Points, and other child names are ignored.
            If Not kopfrundungNodes Is Nothing Then

                For Each item In kopfrundungNodes

                    If item.Name = "CenterPoint" Then

                        point = New ClGearPoint
                        mirrorPoint = New ClGearPoint

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point.PointK = coords.Clone
                        coords(0) = coords(0) * -1
                        mirrorPoint.PointK = coords.Clone

                        krCenter1 = point
                        krCenter2 = mirrorPoint

                        Exit For

                    End If

                Next item

                ' The point counter restarts so kr1Points and kr2Points are indexed from 0,
                ' independently of the lists handled before.
                iqIndex = 0

                For Each item In kopfrundungNodes

                    If item.Name = "point" Then

                        point = New ClGearPoint
                        mirrorPoint = New ClGearPoint
                        ReDim Preserve kr1Points(iqIndex)
                        ReDim Preserve kr2Points(iqIndex)

                        coords(0) = XML.GetAttrValuedbl(item, "x")
                        coords(1) = XML.GetAttrValuedbl(item, "y")

                        point.PointK = coords.Clone
                        coords(0) = coords(0) * -1
                        mirrorPoint.PointK = coords.Clone

                        kr1Points(iqIndex) = point
                        kr2Points(iqIndex) = mirrorPoint

                        iqIndex = iqIndex + 1

                    End If

                Next item

            End If

            If Not PointamKList Is Nothing Then

                For Each item In PointamKList

                    coords(0) = XML.GetAttrValuedbl(item, "x")
                    coords(1) = XML.GetAttrValuedbl(item, "y")

                Next item

            End If

        End If

        ' The outlines need a main cutting edge. The calls run in this order because
        ' CreateFlankSpline reads FUarray, which CreateFeetSpline fills, and
        ' CreateKopfkantenerzeuger reads FL1array and FL2array, which CreateFlankSpline fills.
        If hasFlank Then

            ' alle Fußkreispunkte ausgeben

            If tool_index <> 2 Then
                ' footPoints must hold at least one point here; its elements are read through x
                ' and y.
                CreateFeetSpline(footPoints)
            End If

            'vorerst alle flankenpunkte ausgeben

            CreateFlankSpline(flankPoints)

            If KK Then

                ' CreateKK reads indices 0 and 1 of both lists, so a gear with KK set needs at
                ' least two Kopfkantenbruch points.
                CreateKK(kk1Points, kk2Points)

            End If

            If hasKopfkantenerzeuger Then

                CreateKopfkantenerzeuger(kkePoints)

            End If

            If hasKopfkantenrundung Then

                ' Needs a CenterPoint and at least one point child in the Kopfrundung list.
                CreateKopfkantenrundung(krCenter1, krCenter2, kr1Points, kr2Points)

            End If

        End If

        SetData = hasFlank

    End Function

    ''' <summary>
    ''' Builds the tip-edge generator outlines for both sides. KKE1array receives the generator
    ''' points in reverse input order, leaving out the first input point when it lies within
    ''' accuracy of FL1array(0), and then FL1array(0) itself. KKE2array starts with FL2array's last
    ''' point and goes on with KKE1array's points, except its last, mirrored and walked backwards.
    ''' Example: input Q0, Q1, Q2 with Q0 on F = FL1array(0) gives KKE1 = Q2, Q1, F and KKE2 = F',
    ''' Q1', Q2'.
    ''' </summary>
    Private Sub CreateKopfkantenerzeuger(ByRef KKEpoints() As ClGearPoint)
        ' Creating of KKE1array and KKE2array {Version 4}

        Dim k1Point() As ClGearPoint = Nothing

        ' Declaration
        Dim point2 As SyroTec.ClGearPoint

        Dim am(1) As Double

        Dim kkePoint As Object

        Dim pointIndex As Object
        Dim keptCount As Short

        ' Inserting and Checking

        pointIndex = UBound(KKEpoints)

        keptCount = 0

        Dim Iscopy As Boolean


        ' pointIndex counts down from UBound while For Each walks forward. Only the counter
        ' picks the point, so points are handled last to first.
        For Each kkePoint In KKEpoints

            ' Iscopy is reset per point, so only the checks below decide whether this point is
            ' kept.
            Iscopy = False

            ' Only the first input point is compared, and only with FL1array(0). Neighbouring
            ' generator points are never compared with each other.
            If pointIndex = 0 Then
                If Math.Sqrt((FL1array(0).x - KKEpoints(pointIndex).x) ^ 2 + (FL1array(0).y - KKEpoints(pointIndex).y) ^ 2) < accuracy Then
                    ' point already inserted
                    Iscopy = True
                End If
            End If

            ' The first point handled, which is the last input point, is always kept. With a
            ' single input point this also overrides the test above, so that point is kept even
            ' when it lies on FL1array(0).
            If pointIndex = UBound(KKEpoints) Then
                Iscopy = False
            End If

            If Not Iscopy Then

                point2 = New SyroTec.ClGearPoint
                ' k1Point grows by one per kept point and holds fresh copies in reverse input
                ' order.
                ReDim Preserve k1Point(keptCount)
                am(0) = KKEpoints(pointIndex).x
                am(1) = KKEpoints(pointIndex).y

                point2.PointK = am.Clone
                k1Point(keptCount) = point2

                keptCount = keptCount + 1

            End If

            pointIndex = pointIndex - 1

        Next kkePoint

        pointIndex = 0

        For Each kkePoint In k1Point

            ' Allocate Points to KKE1array

            KKE1array = kkePoint

        Next kkePoint

        ' Allocate Points to KKE2array ( Mirroring )

        KKE1array = FL1array(0)
        ' FL2array's last point is the mirror of FL1array(0), so KKE2array starts at the mirror of
        ' the point where KKE1array ends.
        KKE2array = FL2array(UBound(FL2array))

        ' Starting at UBound − 1 skips FL1array(0) at the end of KKE1array, whose mirror was just
        ' added.
        For pointIndex = UBound(KKE1array) - 1 To 0 Step -1

            point2 = New SyroTec.ClGearPoint

            am(0) = CDbl((KKE1array(pointIndex).x) * -1)
            am(1) = CDbl(KKE1array(pointIndex).y)

            point2.PointK = am

            KKE2array = point2

        Next

    End Sub

    ''' <summary>
    ''' Stores only the centre and the two end points of each rounding arc. KR1array gets the
    ''' centre, the last point and the first point; KR2array gets the mirrored centre, the first
    ''' point and the last point, so the two sides run in opposite directions. Intermediate arc
    ''' points are not used. KRp2 is indexed with KRp1's upper bound, which matches because SetData
    ''' fills both lists together.
    ''' </summary>
    Private Sub CreateKopfkantenrundung(ByRef KRCenterp1 As ClGearPoint, ByRef KRCenterp2 As ClGearPoint, ByRef KRp1() As ClGearPoint, ByRef KRp2() As ClGearPoint)

        Dim limit As Integer

        limit = UBound(KRp1)

        KR1array = KRCenterp1
        KR1array = KRp1(limit)
        KR1array = KRp1(0)
        KR2array = KRCenterp2
        KR2array = KRp2(0)
        KR2array = KRp2(limit)

    End Sub

    ''' <summary>
    ''' Appends only the first two tip-break points, in opposite orders: KK1array gets point 1 then
    ''' point 0, and KK2array gets mirrored point 0 then mirrored point 1. Any further points are
    ''' ignored.
    ''' </summary>
    Private Sub CreateKK(ByRef KKp1() As ClGearPoint, ByRef KKp2() As ClGearPoint)

        KK1array = KKp1(1)
        KK1array = KKp1(0)
        KK2array = KKp2(0)
        KK2array = KKp2(1)

    End Sub

    ''' <summary>
    ''' Removes consecutive near-duplicates from the root points, then writes FUarray as the kept
    ''' points reversed, followed by their x-mirrored copies going outward from point 0. Example:
    ''' kept P0, P1, P2 give FUarray = P2, P1, P0, P1', P2', where ' negates x and P0 is not
    ''' mirrored.
    ''' </summary>
    Private Sub CreateFeetSpline(ByRef feetpoints1() As ClGearPoint)

        Dim lengthfeetpoints1 As Short
        Dim keptCount As Short
        Dim Iscopy As Boolean
        Dim i As Short
        Dim old_x As Object = Nothing
        Dim old_y As Double
        Dim MYPOINT_AM(1) As Double
        Dim MYPOINT As SyroTec.ClGearPoint

        ' Inserting and Checking

        lengthfeetpoints1 = UBound(feetpoints1)
        keptCount = 0
        Iscopy = False

        For i = 0 To lengthfeetpoints1

            ' A point is dropped when it lies closer than accuracy to the last kept point, not to
            ' its input neighbour. The first point is always kept, and the last input point is
            ' kept even when it is close.
            If keptCount > 0 Then

                If Math.Sqrt((feetpoints1(i).x - old_x) ^ 2 + (feetpoints1(i).y - old_y) ^ 2) < accuracy Then
                    Iscopy = True
                End If

                If i = lengthfeetpoints1 Then
                    Iscopy = False
                End If

            End If

            If Not Iscopy Then
                old_x = feetpoints1(i).x
                old_y = feetpoints1(i).y
                Iscopy = False
                ' feetpoints is a class field. Resizing it with each kept point leaves it exactly
                ' keptCount long, so a shorter later call leaves no old entries behind.
                ReDim Preserve feetpoints(keptCount)
                feetpoints(keptCount) = feetpoints1(i)
                keptCount = keptCount + 1
            Else
                Iscopy = False
            End If

        Next i

        ' Kept points go into FUarray from last to first, so FUarray(0) is the last kept point and
        ' the pivot feetpoints(0) sits in the middle.
        For i = keptCount - 1 To 0 Step -1

            FUarray = feetpoints(i)

        Next

        ' Mirroring starts at index 1 so the pivot, already placed, is not duplicated, and
        ' FUarray's last point is the mirror of FUarray(0).
        For i = 1 To keptCount - 1

            MYPOINT_AM(0) = -1 * feetpoints(i).x
            MYPOINT_AM(1) = feetpoints(i).y
            MYPOINT = New SyroTec.ClGearPoint
            MYPOINT.PointK = MYPOINT_AM.Clone
            FUarray = MYPOINT

        Next

    End Sub

    ''' <summary>
    ''' Builds both flank outlines. The input is read last to first, and a point closer than
    ''' accuracy to the previously kept one is dropped; the first input point is also dropped when
    ''' it meets FUarray(0) or, with tool index 2, the constructed involute end. FL1array gets the
    ''' result plus, except for tool index 2 with hasZPKA True, a closing point. FL2array gets the
    ''' mirrored sequence in the opposite direction.
    ''' </summary>
    Private Sub CreateFlankSpline(ByRef flankpoints1() As ClGearPoint)

        Dim fl1Points() As ClGearPoint = Nothing
        Dim point2 As SyroTec.ClGearPoint
        Dim flankPoint, pointIndex As Object
        Dim lastMirrorIndex As Double
        Dim more(1) As Double
        Dim keptCount As Short
        Dim Iscopy As Boolean
        Dim last_x As Object = Nothing
        Dim last_y As Double

        ' pointIndex is late bound (As Object), and so is the arithmetic on it below.
        pointIndex = UBound(flankpoints1)
        keptCount = 0

        ' pointIndex counts down from UBound while For Each walks forward. Only pointIndex picks the point,
        ' so points are read last to first.
        For Each flankPoint In flankpoints1
            Iscopy = False
            ' The first input point is handled last and is compared with the outline it joins, not
            ' with the previously kept point.
            If pointIndex = 0 Then

                ' Dies ist eine geänderte Version welche den Fehler der fehlenden Zähne beheben soll. ( Modul Kopfkantengravur und Kopfbruch  ===> KK - Array
                ' ===> Es wird nun der Endpunkt der ersten unsimulierten XY- Evolventen
                '     linie verwendet, um den Punktzusammenfall zu überprüfen.

                If tool_index <> 2 Then

                    If Math.Sqrt((FUarray(0).x - flankpoints1(pointIndex).x) ^ 2 + (FUarray(0).y - flankpoints1(pointIndex).y) ^ 2) < accuracy Then
                        ' point already inserted
                        Iscopy = True
                    End If

                Else
                    If (Math.Sqrt((EndeKonstruierteEvolvente.x - flankpoints1(pointIndex).x) ^ 2 +
                                (EndeKonstruierteEvolvente.y - flankpoints1(pointIndex).y) ^ 2) < accuracy) Then

                        Iscopy = True

                    End If
                End If


            Else
                ' On the first pass last_x is still Nothing and counts as 0 in this late-bound
                ' arithmetic. Any result is discarded below, because that point is always kept.
                If Math.Sqrt((flankpoints1(pointIndex).x - last_x) ^ 2 + (flankpoints1(pointIndex).y - last_y) ^ 2) < accuracy Then
                    ' point already inserted
                    Iscopy = True
                End If
            End If

            ' The first point handled, the last input point, is always kept; with a single input
            ' point this also beats the join test above.
            If pointIndex = UBound(flankpoints1) Then

                Iscopy = False

            End If

            If Not Iscopy Then
                last_x = flankpoints1(pointIndex).x
                last_y = flankpoints1(pointIndex).y
                point2 = New SyroTec.ClGearPoint
                ReDim Preserve fl1Points(keptCount)
                more(0) = flankpoints1(pointIndex).x
                more(1) = flankpoints1(pointIndex).y
                point2.PointK = more.Clone
                fl1Points(keptCount) = point2
                keptCount = keptCount + 1
            End If

            pointIndex = pointIndex - 1

        Next flankPoint

        ' fl1Points already holds the points in reverse input order. The test below reads
        ' Allgemeines.gear.tool_index, not this object's tool_index, which the loop above used.
        For Each flankPoint In fl1Points
            FL1array = flankPoint
        Next

        ' Neuberechnung von FL1array und FL2array

        If Allgemeines.gear.tool_index = 2 Then

            ' With hasZPKA False the flank input lost its first point, so the constructed involute
            ' end closes FL1array and its mirror opens FL2array. The mirror loop then starts one
            ' index lower so that end is not mirrored twice.
            If hasZPKA = False Then

                point2 = New SyroTec.ClGearPoint

                more(0) = EndeKonstruierteEvolvente.x
                more(1) = EndeKonstruierteEvolvente.y

                ' point2 is reused for both sides. This is harmless because each setter copies x
                ' and y into a new point.
                point2.PointK = more
                FL1array = point2

                more(0) = EndeKonstruierteEvolvente.x * -1
                point2.PointK = more
                FL2array = point2

                lastMirrorIndex = UBound(FL1array) - 1
            Else

                ' With hasZPKA True nothing is appended, so every FL1array point is mirrored.
                lastMirrorIndex = UBound(FL1array)

            End If

        Else

            ' FUarray(0) and FUarray's last point are mirror images (see CreateFeetSpline), so
            ' both flanks end on the root spline. Example: fl1Points = A, B, C gives FL1 = A, B, C, F
            ' and FL2 = F', C', B', A', where F' is FUarray's last point.
            FL1array = FUarray(0)
            FL2array = FUarray(UBound(FUarray))
            ' Minus one skips the appended FUarray(0), whose mirror already opens FL2array.
            lastMirrorIndex = UBound(FL1array) - 1

        End If


        ' lastMirrorIndex is the last FL1array index to mirror. The loop walks backwards, so FL2array
        ' runs in the opposite direction to FL1array.
        For pointIndex = lastMirrorIndex To 0 Step -1

            point2 = New SyroTec.ClGearPoint

            more(0) = CDbl((FL1array(pointIndex).x) * -1)
            more(1) = CDbl(FL1array(pointIndex).y)

            point2.PointK = more

            FL2array = point2

        Next

    End Sub


    ''' <summary>
    ''' Array property. Assigning a point appends a copy of its x and y to the backing array.
    ''' Reading returns an Array.Clone shallow copy, so FL1array(0) and the like index that copy,
    ''' which shares the point objects but cannot resize the store. Reading before any assignment
    ''' fails because the backing array is still Nothing.
    ''' </summary>
    Public Property KKE1array() As Object
        Get

            KKE1array = intKKE1array.Clone

        End Get
        Set(ByVal value As Object)
            ' A Static local in an instance property belongs to the object and is never reset, so
            ' the position keeps growing across all assignments, including repeated SetData calls.
            ' It starts as Nothing, which counts as 0 both in ReDim and in the addition below.
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            ' value is late bound, so any object with x and y members is accepted.
            myarr(0) = value.x
            myarr(1) = value.y
            newp.PointK = myarr.Clone

            ReDim Preserve intKKE1array(index)

            intKKE1array(index) = newp
            index = index + 1

            ' After each append KKE1length equals the number of stored points, e.g. 3 after three
            ' assignments.
            KKE1length = index

        End Set
    End Property ' KKE1array()

    ''' <summary>
    ''' Same append-and-copy scheme as KKE1array, with its own counter that KKE2length follows.
    ''' </summary>
    Public Property KKE2array() As Object
        Get

            KKE2array = intKKE2array.Clone

        End Get
        Set(ByVal value As Object)
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            myarr(0) = value.x
            myarr(1) = value.y

            newp.PointK = myarr.Clone

            ReDim Preserve intKKE2array(index)
            intKKE2array(index) = newp

            index = index + 1

            KKE2length = index

        End Set
    End Property ' KKE2array()

    ''' <summary>
    ''' Same scheme. FL1length follows the count, and CreateKopfkantenerzeuger reads this array, so
    ''' CreateFlankSpline must have filled it first.
    ''' </summary>
    Public Property FL1array() As Object
        Get

            FL1array = intFL1array.Clone

        End Get
        Set(ByVal value As Object)
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            myarr(0) = value.x
            myarr(1) = value.y

            newp.PointK = myarr.Clone

            ' befülle das array mit den übergebenen werten
            ReDim Preserve intFL1array(index)
            intFL1array(index) = newp

            index = index + 1

            FL1length = index

        End Set
    End Property ' FL1array()

    ''' <summary>
    ''' Same scheme. FL2length follows the count, and its last point is the mirror of FL1array(0).
    ''' </summary>
    Public Property FL2array() As Object
        Get

            FL2array = intFL2array.Clone

        End Get
        Set(ByVal value As Object)
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            myarr(0) = value.x
            myarr(1) = value.y

            newp.PointK = myarr.Clone

            ReDim Preserve intFL2array(index)
            intFL2array(index) = newp

            index = index + 1

            FL2length = index

        End Set
    End Property ' FL2array()

    ''' <summary>
    ''' Same scheme. FUlength follows the count, and CreateFlankSpline reads its first and last
    ''' points.
    ''' </summary>
    Public Property FUarray() As Object
        Get

            FUarray = intFUarray.Clone

        End Get
        Set(ByVal value As Object)
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            myarr(0) = value.x
            myarr(1) = value.y

            newp.PointK = myarr.Clone

            ReDim Preserve intFUarray(index)
            intFUarray(index) = newp

            index = index + 1

            FUlength = index

        End Set
    End Property ' FUarray()

    ''' <summary>
    ''' Same scheme, with no length field, so callers size it with UBound.
    ''' </summary>
    Public Property KK1array() As Object
        Get

            KK1array = intKK1array.Clone

        End Get
        Set(ByVal value As Object)
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            myarr(0) = value.x
            myarr(1) = value.y

            newp.PointK = myarr.Clone

            ReDim Preserve intKK1array(index)
            intKK1array(index) = newp

            index = index + 1

        End Set
    End Property ' KK1array()

    ''' <summary>
    ''' Same scheme as KK1array. It holds the mirrored tip-break points.
    ''' </summary>
    Public Property KK2array() As Object
        Get

            KK2array = intKK2array.Clone

        End Get
        Set(ByVal value As Object)
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            myarr(0) = value.x
            myarr(1) = value.y

            newp.PointK = myarr.Clone

            ReDim Preserve intKK2array(index)
            intKK2array(index) = newp

            index = index + 1

        End Set
    End Property ' KK2array()


    ''' <summary>
    ''' Same scheme, with no length field. CreateKopfkantenrundung adds three points per call.
    ''' </summary>
    Public Property KR1array() As Object
        Get

            KR1array = intKR1array.Clone

        End Get
        Set(ByVal value As Object)
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            myarr(0) = value.x
            myarr(1) = value.y

            newp.PointK = myarr.Clone

            ReDim Preserve intKR1array(index)
            intKR1array(index) = newp

            index = index + 1

        End Set
    End Property ' KR1array()


    ''' <summary>
    ''' Same scheme as KR1array. It holds the mirrored centre and arc ends.
    ''' </summary>
    Public Property KR2array() As Object
        Get

            KR2array = intKR2array.Clone

        End Get
        Set(ByVal value As Object)
            Static index As Object

            Dim newp As New SyroTec.ClGearPoint
            Dim myarr(1) As Double

            myarr(0) = value.x
            myarr(1) = value.y

            newp.PointK = myarr.Clone

            ReDim Preserve intKR2array(index)
            intKR2array(index) = newp

            index = index + 1

        End Set
    End Property ' KR2array()

    ''' <summary>
    ''' Returns the Kopfgerade nodes found by the latest SetData call, or Nothing when that call
    ''' found none.
    ''' </summary>
    Public Function GetKopfgeradeXML() As System.Xml.XmlNodeList


        GetKopfgeradeXML = KGpointList

    End Function

    ''' <summary>
    ''' Returns the latest PunktAmKopfkreis list seen by any SetData call on this object, because
    ''' the field is not cleared between calls.
    ''' </summary>
    Public Function GetPunktAmKopfkreisXML() As System.Xml.XmlNodeList


        GetPunktAmKopfkreisXML = PointamKList

    End Function


End Class
End Namespace
