Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Namespace SyroTec
Partial Module SW

#Region "AsmAuswertung"
    ''' <summary>
    ''' Maps one placeholder key from a drawing table to display text for the current gear, bevel
    ''' gear or Hirth coupling. Numeric results are Doubles from Math.Round converted implicitly to
    ''' String, so trailing zeros vanish: with 3 decimals, 12.5 prints as "12.5", not "12.500". The
    ''' conversion uses the current culture's decimal separator. Math.Round rounds half to even, so
    ''' 0.125 with 2 decimals gives 0.12. It throws if nodecimalplaces is outside 0 to 15. value and
    ''' typ are only read here.
    ''' </summary>
    Public Function GetTableData(ByRef value As String, ByRef typ As Integer) As String
        ' Each key is compared with the whole string, in the order listed, and the first equal
        ' Case wins. A duplicate key added further down would therefore never be reached. A
        ' Nothing key compares equal only to "", and no Case here is "", so it falls through to
        ' Case Else and comes back as Nothing. Every branch reads Allgemeines.gear,
        ' Allgemeines.bevelgear or Allgemeines.hirth as they stand at the call, so the object for
        ' the key's family must be filled before its keys are resolved.
        Select Case value
            Case "gear_d_Fa"
                ' Abs is applied after rounding, so a negative stored value prints without its
                ' sign: -45.678 with 2 decimals shows as 45.68. Keys that are returned without Abs
                ' keep their sign.
                Return Abs(Round(Allgemeines.gear.d_Fa, Allgemeines.nodecimalplaces))
            Case "gear_d_Na"
                ' A worked example of Abs after half-to-even rounding: a stored -2.5 with 0
                ' decimals rounds to -2, and Abs turns that into 2. The cell shows "2", not "3".
                Return Abs(Round(Allgemeines.gear.d_Na, Allgemeines.nodecimalplaces))
            Case "gear_d_Ff"
                Return Abs(Round(Allgemeines.gear.d_Ff, Allgemeines.nodecimalplaces))
            Case "gear_d_Ffmax"
                Return Abs(Round(Allgemeines.gear.d_Ffmax, Allgemeines.nodecimalplaces))
            Case "gear_d_amin"
                Return Abs(Round(Allgemeines.gear.d_amin, Allgemeines.nodecimalplaces))
            Case "gear_d_amax"
                ' d_amin and d_amax are rounded one at a time, so two values that differ only
                ' beyond the chosen precision print the same. For example, 50.003 and 50.004 with
                ' 2 decimals both show as "50".
                Return Abs(Round(Allgemeines.gear.d_amax, Allgemeines.nodecimalplaces))
            Case "gear_alpha_nk"
                ' Angles, tolerances and allowances are returned with their sign.
                Return Round(Allgemeines.gear.alpha_nk, Allgemeines.nodecimalplaces)
            Case "gear_h_ko"
                ' Unlike the diameters above, these values can print with a leading minus sign. A
                ' stored zero prints as "0" and is never blanked.
                Return Round(Allgemeines.gear.h_ko, Allgemeines.nodecimalplaces)
            Case "gear_F_i_ss"
                Return Round(Allgemeines.gear.F_i_ss, Allgemeines.nodecimalplaces)
            ' This key differs from gear_F_i_ss above only in letter case. The two stay apart
            ' because string Select Case compares case-sensitively under the default Option
            ' Compare Binary. Under Option Compare Text this branch could never be reached.
            Case "gear_f_i_ss"
                ' This key reads the field kleinF_i_ss, not F_i_ss. Like its upper-case partner,
                ' it keeps the sign.
                Return Round(Allgemeines.gear.kleinF_i_ss, Allgemeines.nodecimalplaces)
            Case "gear_pName"
                ' Text values are returned straight from the gear object, with no rounding and no
                ' Nothing test. A Nothing field therefore comes back as Nothing rather than
                ' dashes, unlike gear_material further down.
                Return Allgemeines.gear.pName
            Case "gear_d_Bezug"
                Return Abs(Round(Allgemeines.gear.d_Bezug, Allgemeines.nodecimalplaces))
            Case "gear_material_type"
                ' Like gear_pName, material_type is passed through unchanged, with no dash
                ' fallback.
                Return Allgemeines.gear.material_type
            ' The _mG keys always print dashes, whatever the gear data holds.
            Case "gear_A_sne_mG"
                Return "---"
            Case "gear_A_sni_mG"
                Return "---"
            Case "gear_WK_min_mG"
                Return "---"
            Case "gear_WK_max_mG"
                Return "---"
            Case "gear_MdR_min_mG"
                Return "---"
            Case "gear_MdR_max_mG"
                Return "---"
            Case "gear_Mdk_min_mG"
                Return "---"
            Case "gear_Mdk_max_mG"
                Return "---"
            Case "gear_messungsart"
                ' messungsart is passed through unchanged, so the cell shows whatever text the
                ' field holds.
                Return Allgemeines.gear.messungsart
            Case "gear_f_p_einzel"
                ' For type Zahnwelle, the single pitch deviation is shown only when toleranznormID
                ' is 0; any other standard prints dashes. All other types always show the rounded
                ' value.
                If Allgemeines.gear.type.Equals("Zahnwelle") Then
                    ' Only the exact value 0 lets a Zahnwelle print this deviation. A
                    ' toleranznormID of 1 or of -1 both give "---".
                    If Allgemeines.gear.toleranznormID = 0 Then
                        Return Round(Allgemeines.gear.f_p_einzel, Allgemeines.nodecimalplaces)
                    Else
                        Return "---"
                    End If
                Else
                    ' For any other type the tolerance standard is ignored. A non-Zahnwelle with
                    ' toleranznormID 2 still prints the rounded value: 0.01234 with 3 decimals
                    ' gives "0.012".
                    Return Round(Allgemeines.gear.f_p_einzel, Allgemeines.nodecimalplaces)
                End If
            Case "gear_F_p_gesamt"
                ' The total pitch deviation has no Zahnwelle or toleranznormID test. It is printed
                ' even where gear_f_p_einzel and gear_F_r show dashes.
                Return Round(Allgemeines.gear.F_p_gesamt, Allgemeines.nodecimalplaces)
            Case "gear_F_alpha"
                Return Round(Allgemeines.gear.F_alpha, Allgemeines.nodecimalplaces)
            Case "gear_F_r"
                ' Same rule as gear_f_p_einzel. A Zahnwelle shows F_r only when toleranznormID is
                ' 0.
                If Allgemeines.gear.type.Equals("Zahnwelle") Then
                    If Allgemeines.gear.toleranznormID = 0 Then
                        Return Round(Allgemeines.gear.F_r, Allgemeines.nodecimalplaces)
                    Else
                        Return "---"
                    End If
                Else
                    Return Round(Allgemeines.gear.F_r, Allgemeines.nodecimalplaces)
                End If
            Case "gear_F_f"
                Return Round(Allgemeines.gear.F_f, Allgemeines.nodecimalplaces)
            Case "gear_f_H_beta"
                Return Round(Allgemeines.gear.f_H_beta, Allgemeines.nodecimalplaces)
            Case "gear_z"
                ' The tooth count is not rounded, only made positive.
                Return Abs(Allgemeines.gear.z)
            Case "gear_b"
                ' The face width keeps its sign, unlike the diameters, so a negative b prints with
                ' a minus.
                Return Round(Allgemeines.gear.b, Allgemeines.nodecimalplaces)
            Case "gear_mn"
                ' The key says mn, but the value comes from the field m.
                Return Round(Allgemeines.gear.m, Allgemeines.nodecimalplaces)
            Case "gear_beta"
                Return Round(Allgemeines.gear.beta, Allgemeines.nodecimalplaces)
            Case "gear_direction"
                ' A zero helix angle has no hand, so dashes are printed instead of a direction.
                If Allgemeines.gear.beta = 0 Then
                    Return "---"
                Else
                    ' typ 4 reverses the meaning of schraegungsrichtung. With typ 4, False prints
                    ' left; with any other typ, False prints right.
                    If typ = 4 Then
                        If Allgemeines.gear.schraegungsrichtung = False Then
                            ' The cell shows whatever lang.getText returns for the fixed keys
                            ' gear_direction_left and gear_direction_right.
                            Return Allgemeines.lang.getText("gear_direction_left")
                        Else
                            Return Allgemeines.lang.getText("gear_direction_right")
                        End If
                    Else
                        ' For example, with schraegungsrichtung True, typ 4 prints the right-hand
                        ' text and typ 2 prints the left-hand text.
                        If Allgemeines.gear.schraegungsrichtung = False Then
                            Return Allgemeines.lang.getText("gear_direction_right")
                        Else
                            Return Allgemeines.lang.getText("gear_direction_left")
                        End If
                    End If
                End If
            Case "gear_alpha_n"
                Return Round(Allgemeines.gear.alpha_n, Allgemeines.nodecimalplaces)
            Case "gear_p_name"
                ' gear_p_name and gear_pName are separate keys that read separate fields, p_name
                ' and pName. They differ by more than letter case, so both branches are reachable.
                Return Allgemeines.gear.p_name
            Case "gear_h_fp"
                ' The values from h_fp through alpha_p all keep their sign. For example, -1.25
                ' with 1 decimal prints "-1.2", because half-to-even rounding picks the even
                ' tenth.
                Return Round(Allgemeines.gear.h_fp, Allgemeines.nodecimalplaces)
            Case "gear_rho_ao"
                Return Round(Allgemeines.gear.rho_ao, Allgemeines.nodecimalplaces)
            Case "gear_h_ap"
                Return Round(Allgemeines.gear.h_ap, Allgemeines.nodecimalplaces)
            Case "gear_p_rpo"
                Return Round(Allgemeines.gear.p_rpo, Allgemeines.nodecimalplaces)
            Case "gear_alpha_p"
                Return Round(Allgemeines.gear.alpha_p, Allgemeines.nodecimalplaces)
            Case "gear_tol_standard"
                ' The stored standard is used as a text key for lang, so the table shows its
                ' translated text rather than the raw value.
                Return Allgemeines.lang.getText(Allgemeines.gear.toleranceStandard)
            Case "gear_quality"
                ' quality is returned as stored, neither rounded nor passed through lang, in
                ' contrast to gear_tol_standard just above.
                Return Allgemeines.gear.quality
            Case "gear_x"
                ' The profile shift x keeps its sign, so -0.3 prints as "-0.3". Applying Abs here
                ' would lose that sign.
                Return Round(Allgemeines.gear.x, Allgemeines.nodecimalplaces)
            Case "gear_d"
                ' Worked example: a stored -84.0 with 2 decimals rounds to -84, and Abs gives 84.
                ' The cell shows "84" with no decimals at all.
                Return Abs(Round(Allgemeines.gear.d, Allgemeines.nodecimalplaces))
            Case "gear_d_a"
                Return Abs(Round(Allgemeines.gear.d_a, Allgemeines.nodecimalplaces))
            Case "gear_d_f"
                Return Abs(Round(Allgemeines.gear.d_f, Allgemeines.nodecimalplaces))
            Case "gear_d_fmin"
                Return Abs(Round(Allgemeines.gear.d_fmin, Allgemeines.nodecimalplaces))
            Case "gear_d_fmax"
                Return Abs(Round(Allgemeines.gear.d_fmax, Allgemeines.nodecimalplaces))
            Case "gear_h"
                ' A zero tooth height leaves the cell empty instead of printing 0.
                If Not Allgemeines.gear.zahnhoehe_h = 0 Then
                    Return Round(Allgemeines.gear.zahnhoehe_h, Allgemeines.nodecimalplaces)
                Else
                    Return ""
                End If
            Case "gear_modification_tip_dia"
                ' The key names a tip diameter but reads kopfhoehenaenderung. Unlike the diameter
                ' keys, it keeps its sign.
                Return Round(Allgemeines.gear.kopfhoehenaenderung, Allgemeines.nodecimalplaces)
            Case "gear_zd_name"
                Return Allgemeines.gear.zd_name
            Case "gear_A_sne"
                ' The plain A_sne and A_sni keys print the stored allowances with their sign,
                ' while their _mG counterparts above always print dashes. A table holding both
                ' shows a number and "---" side by side.
                Return Round(Allgemeines.gear.A_sne, Allgemeines.nodecimalplaces)
            Case "gear_A_sni"
                Return Round(Allgemeines.gear.A_sni, Allgemeines.nodecimalplaces)
            Case "gear_k"
                ' k, WK, WK_max and WK_min, and the _mB variants of WK below, all drop the sign
                ' after rounding, so the min and max values print as magnitudes.
                Return Abs(Round(Allgemeines.gear.k, Allgemeines.nodecimalplaces))
            Case "gear_WK"
                Return Abs(Round(Allgemeines.gear.WK, Allgemeines.nodecimalplaces))
            Case "gear_WK_max"
                Return Abs(Round(Allgemeines.gear.WK_max, Allgemeines.nodecimalplaces))
            Case "gear_WK_min"
                Return Abs(Round(Allgemeines.gear.WK_min, Allgemeines.nodecimalplaces))
            Case "gear_WK_mB"
                Return Abs(Round(Allgemeines.gear.WK_mB, Allgemeines.nodecimalplaces))
            Case "gear_WK_max_mB"
                Return Abs(Round(Allgemeines.gear.WK_max_mB, Allgemeines.nodecimalplaces))
            Case "gear_WK_min_mB"
                Return Abs(Round(Allgemeines.gear.WK_min_mB, Allgemeines.nodecimalplaces))
            Case "gear_dm"
                ' dm and dm1 keep their sign, unlike the MdR and Mdk keys that follow, which all
                ' pass through Abs.
                Return Round(Allgemeines.gear.dm, Allgemeines.nodecimalplaces)
            Case "gear_dm1"
                Return Round(Allgemeines.gear.dm1, Allgemeines.nodecimalplaces)
            Case "gear_MdR"
                ' Worked example for the MdR group: -102.3456 with 3 decimals rounds to -102.346
                ' and prints as "102.346".
                Return Abs(Round(Allgemeines.gear.MdR, Allgemeines.nodecimalplaces))
            Case "gear_MdR_max"
                Return Abs(Round(Allgemeines.gear.MdR_max, Allgemeines.nodecimalplaces))
            Case "gear_MdR_min"
                Return Abs(Round(Allgemeines.gear.MdR_min, Allgemeines.nodecimalplaces))
            Case "gear_MdR_mB"
                Return Abs(Round(Allgemeines.gear.MdR_mB, Allgemeines.nodecimalplaces))
            Case "gear_MdR_max_mB"
                Return Abs(Round(Allgemeines.gear.MdR_max_mB, Allgemeines.nodecimalplaces))
            Case "gear_MdR_min_mB"
                Return Abs(Round(Allgemeines.gear.MdR_min_mB, Allgemeines.nodecimalplaces))
            Case "gear_Mdk"
                Return Abs(Round(Allgemeines.gear.Mdk, Allgemeines.nodecimalplaces))
            Case "gear_Mdk_max"
                Return Abs(Round(Allgemeines.gear.Mdk_max, Allgemeines.nodecimalplaces))
            Case "gear_Mdk_min"
                Return Abs(Round(Allgemeines.gear.Mdk_min, Allgemeines.nodecimalplaces))
            Case "gear_Mdk_mB"
                Return Abs(Round(Allgemeines.gear.Mdk_mB, Allgemeines.nodecimalplaces))
            Case "gear_Mdk_max_mB"
                Return Abs(Round(Allgemeines.gear.Mdk_max_mB, Allgemeines.nodecimalplaces))
            Case "gear_Mdk_min_mB"
                Return Abs(Round(Allgemeines.gear.Mdk_min_mB, Allgemeines.nodecimalplaces))
            Case "gear_s_vq_nom"
                ' The s_vq values keep their sign, as do the sn_q values further down. An s_vq_min
                ' of -0.05 with 2 decimals prints "-0.05".
                Return Round(Allgemeines.gear.s_vq_nom, Allgemeines.nodecimalplaces)
            Case "gear_s_vq_max"
                Return Round(Allgemeines.gear.s_vq_max, Allgemeines.nodecimalplaces)
            Case "gear_s_vq_min"
                Return Round(Allgemeines.gear.s_vq_min, Allgemeines.nodecimalplaces)
            Case "gear_h_vq"
                Return Round(Allgemeines.gear.h_vq, Allgemeines.nodecimalplaces)
            Case "gear_d_Nf"
                ' d_Nf is made positive like the other gear diameters, while its gear rack
                ' counterpart further down keeps its sign.
                Return Abs(Round(Allgemeines.gear.d_Nf, Allgemeines.nodecimalplaces))
            Case "gear_LNf"
                ' A zero LNf prints dashes, whereas the second-value keys further down leave the
                ' cell empty on zero.
                If Allgemeines.gear.LNf = 0 Then
                    Return "---"
                Else
                    Return Round(Allgemeines.gear.LNf, Allgemeines.nodecimalplaces)
                End If
            Case "gear_LNf_pinion"
                ' Same rule as gear_LNf: an exact zero prints "---", and any other value is
                ' rounded with its sign kept. For example, 3.5 with 0 decimals prints "4".
                If Allgemeines.gear.LNf_pinion = 0 Then
                    Return "---"
                Else
                    Return Round(Allgemeines.gear.LNf_pinion, Allgemeines.nodecimalplaces)
                End If
            Case "gear_LFf"
                ' LFf has no zero test, so a zero prints as "0" here, while a zero LNf prints
                ' dashes.
                Return Round(Allgemeines.gear.LFf, Allgemeines.nodecimalplaces)
            Case "gear_diagramlength"
                ' The key is spelled diagramlength and the field diagrammlaenge. The value is made
                ' positive like a diameter.
                Return Abs(Round(Allgemeines.gear.diagrammlaenge, Allgemeines.nodecimalplaces))
            Case "gear_a"
                ' a is printed even when it is zero, whereas a2 just below leaves a zero cell
                ' empty.
                Return Abs(Round(Allgemeines.gear.a, Allgemeines.nodecimalplaces))
            Case "gear_a2"
                ' Zero is treated as "no second value" and leaves the cell empty. A real value of
                ' 0 therefore cannot be printed for this key.
                If Allgemeines.gear.a2 = 0 Then
                    Return ""
                Else
                    Return Abs(Round(Allgemeines.gear.a2, Allgemeines.nodecimalplaces))
                End If
            Case "gear_aAe"
                ' A_ae and A_ai keep their sign and print zero as "0". For example, -0.05 with 3
                ' decimals prints "-0.05" here, while the same value in A_ae2 prints "0.05".
                Return Round(Allgemeines.gear.A_ae, Allgemeines.nodecimalplaces)
            Case "gear_aAi"
                Return Round(Allgemeines.gear.A_ai, Allgemeines.nodecimalplaces)
            ' Unlike gear_aAe, this second allowance is printed without its sign. A zero value
            ' leaves the cell empty.
            Case "gear_aAe2"
                If Allgemeines.gear.A_ae2 = 0 Then
                    Return ""
                Else
                    Return Abs(Round(Allgemeines.gear.A_ae2, Allgemeines.nodecimalplaces))
                End If
            Case "gear_aAi2"
                ' Same rule as gear_aAe2: zero gives an empty cell, and anything else loses its
                ' sign.
                If Allgemeines.gear.A_ai2 = 0 Then
                    Return ""
                Else
                    Return Abs(Round(Allgemeines.gear.A_ai2, Allgemeines.nodecimalplaces))
                End If
            Case "gear_z2"
                ' Counter gear tooth counts are zero when not set and then give an empty cell.
                ' Otherwise the sign is dropped.
                If Allgemeines.gear.z_GegenRad = 0 Then
                    Return ""
                Else
                    Return Abs(Allgemeines.gear.z_GegenRad)
                End If
            Case "gear_z3"
                ' z_GegenRad2 follows the gear_z2 rule: 0 gives an empty cell, and -41 gives "41".
                If Allgemeines.gear.z_GegenRad2 = 0 Then
                    Return ""
                Else
                    Return Abs(Allgemeines.gear.z_GegenRad2)
                End If
            Case "gear_material"
                ' Only Nothing gives dashes; an empty string is returned as it is.
                If Allgemeines.gear.material_name Is Nothing Then
                    Return "---"
                Else
                    Return Allgemeines.gear.material_name
                End If
            Case "gear_treatment_type"
                ' Same test as gear_material: only a Nothing DINTreatmentType gives dashes, and an
                ' empty string gives an empty cell.
                If Allgemeines.gear.DINTreatmentType Is Nothing Then
                    Return "---"
                Else
                    Return Allgemeines.gear.DINTreatmentType
                End If
            Case "gear_hardness"
                ' Presence is judged by the unit alone, not by the hardness value. Value and unit
                ' are joined by one space: 58.46 with 1 decimal and unit HRC gives "58.5 HRC".
                If Allgemeines.gear.Hardness_Unit Is Nothing Then
                    Return "---"
                Else
                    ' The hardness value itself is not tested. A set unit with a zero hardness
                    ' therefore prints "0 HRC" rather than dashes.
                    Return Round(Allgemeines.gear.Hardness, Allgemeines.nodecimalplaces) & " " & Allgemeines.gear.Hardness_Unit
                End If
            Case "gear_hardening_depth"
                ' The hasEHT flag, not the value of EHT_H, decides whether dashes are printed.
                If Allgemeines.gear.hasEHT Then
                    ' Worked example: with hasEHT True, an EHT_H of 0.8 at 2 decimals prints
                    ' "0.8". With hasEHT False the cell shows "---", even if EHT_H holds a value.
                    Return Round(Allgemeines.gear.EHT_H, Allgemeines.nodecimalplaces)
                Else
                    Return "---"
                End If
            Case "gear_m_t"
                Return Round(Allgemeines.gear.m_t, Allgemeines.nodecimalplaces)
            Case "gear_d_b"
                ' d_b and d_w are made positive like the other gear diameters, while c, rho_F and
                ' F_beta below keep their sign.
                Return Abs(Round(Allgemeines.gear.d_b, Allgemeines.nodecimalplaces))
            Case "gear_d_w"
                Return Abs(Round(Allgemeines.gear.d_w, Allgemeines.nodecimalplaces))
            Case "gear_c"
                Return Round(Allgemeines.gear.c, Allgemeines.nodecimalplaces)
            Case "gear_rho_F"
                Return Round(Allgemeines.gear.rho_F, Allgemeines.nodecimalplaces)
            Case "gear_F_beta"
                Return Round(Allgemeines.gear.F_beta, Allgemeines.nodecimalplaces)
            Case "gear_j_ti"
                ' j_ti and j_te always print a number, zero included. Only their counterparts
                ' j_ti2 and j_te2 turn zero into an empty cell.
                Return Round(Allgemeines.gear.j_ti, Allgemeines.nodecimalplaces)
            Case "gear_j_te"
                Return Round(Allgemeines.gear.j_te, Allgemeines.nodecimalplaces)
            Case "gear_j_ti2"
                ' A zero backlash value here leaves the cell empty. A non-zero value keeps its
                ' sign.
                If Allgemeines.gear.j_ti2 = 0 Then
                    Return ""
                Else
                    Return Round(Allgemeines.gear.j_ti2, Allgemeines.nodecimalplaces)
                End If
            Case "gear_j_te2"
                ' Same rule as gear_j_ti2: zero gives an empty cell, and any other value keeps its
                ' sign.
                If Allgemeines.gear.j_te2 = 0 Then
                    Return ""
                Else
                    Return Round(Allgemeines.gear.j_te2, Allgemeines.nodecimalplaces)
                End If
            Case "gear_Kopfkantenbruch"
                Return Round(Allgemeines.gear.Kopfkantenbruch, Allgemeines.nodecimalplaces)
            Case "gear_fase"
                Return Round(Allgemeines.gear.fase, Allgemeines.nodecimalplaces)
            Case "gear_rauhtiefeFlanke"
                ' The single nodecimalplaces setting applies here as well. A roughness of 1.6
                ' shown with 0 decimals prints as "2".
                Return Round(Allgemeines.gear.rauhtiefeFlanke, Allgemeines.nodecimalplaces)
            Case "gear_rauhtiefeFuss"
                Return Round(Allgemeines.gear.rauhtiefeFuss, Allgemeines.nodecimalplaces)
            Case "gear_werkzeugKommentar"
                ' werkzeugKommentar is passed through unchanged, with no Nothing test.
                Return Allgemeines.gear.werkzeugKommentar
            Case "gear_sn_q_nom"
                Return Round(Allgemeines.gear.sn_q_nom, Allgemeines.nodecimalplaces)
            Case "gear_sn_q_max"
                Return Round(Allgemeines.gear.sn_q_max, Allgemeines.nodecimalplaces)
            Case "gear_sn_q_min"
                Return Round(Allgemeines.gear.sn_q_min, Allgemeines.nodecimalplaces)
            Case "gear_h_aq"
                Return Round(Allgemeines.gear.h_aq, Allgemeines.nodecimalplaces)
            Case "gear_j_ne"
                ' j_ne and j_ni print zero as "0", while j_ne2 and j_ni2 below leave a zero cell
                ' empty.
                Return Round(Allgemeines.gear.j_ne, Allgemeines.nodecimalplaces)
            Case "gear_j_ni"
                Return Round(Allgemeines.gear.j_ni, Allgemeines.nodecimalplaces)
            Case "gear_j_ne2"
                ' Worked example for the second backlash value: -0.125 with 2 decimals rounds half
                ' to even to -0.12 and keeps its sign, while 0 gives an empty cell.
                If Allgemeines.gear.j_ne2 = 0 Then
                    Return ""
                Else
                    Return Round(Allgemeines.gear.j_ne2, Allgemeines.nodecimalplaces)
                End If
            Case "gear_j_ni2"
                If Allgemeines.gear.j_ni2 = 0 Then
                    Return ""
                Else
                    Return Round(Allgemeines.gear.j_ni2, Allgemeines.nodecimalplaces)
                End If
            Case "gear_radialesEinkugelMass_nom"
                ' The radialesEinkugelMass and tangentialesZweiRollenmassIMO keys all drop the
                ' sign after rounding, in both their plain and _mB forms.
                Return Abs(Round(Allgemeines.gear.radialesEinkugelMass_nom, Allgemeines.nodecimalplaces))
            Case "gear_radialesEinkugelMass_min"
                Return Abs(Round(Allgemeines.gear.radialesEinkugelMass_min, Allgemeines.nodecimalplaces))
            Case "gear_radialesEinkugelMass_max"
                Return Abs(Round(Allgemeines.gear.radialesEinkugelMass_max, Allgemeines.nodecimalplaces))
            Case "gear_radialesEinkugelMass_nom_mB"
                Return Abs(Round(Allgemeines.gear.radialesEinkugelMass_nom_mB, Allgemeines.nodecimalplaces))
            Case "gear_radialesEinkugelMass_min_mB"
                Return Abs(Round(Allgemeines.gear.radialesEinkugelMass_min_mB, Allgemeines.nodecimalplaces))
            Case "gear_radialesEinkugelMass_max_mB"
                Return Abs(Round(Allgemeines.gear.radialesEinkugelMass_max_mB, Allgemeines.nodecimalplaces))
            Case "gear_tangentialesZweiRollenmassIMO_nom"
                Return Abs(Round(Allgemeines.gear.tangentialesZweiRollenmassIMO_nom, Allgemeines.nodecimalplaces))
            Case "gear_tangentialesZweiRollenmassIMO_min"
                Return Abs(Round(Allgemeines.gear.tangentialesZweiRollenmassIMO_min, Allgemeines.nodecimalplaces))
            Case "gear_tangentialesZweiRollenmassIMO_max"
                Return Abs(Round(Allgemeines.gear.tangentialesZweiRollenmassIMO_max, Allgemeines.nodecimalplaces))
            Case "gear_tangentialesZweiRollenmassIMO_nom_mB"
                Return Abs(Round(Allgemeines.gear.tangentialesZweiRollenmassIMO_nom_mB, Allgemeines.nodecimalplaces))
            Case "gear_tangentialesZweiRollenmassIMO_min_mB"
                Return Abs(Round(Allgemeines.gear.tangentialesZweiRollenmassIMO_min_mB, Allgemeines.nodecimalplaces))
            Case "gear_tangentialesZweiRollenmassIMO_max_mB"
                Return Abs(Round(Allgemeines.gear.tangentialesZweiRollenmassIMO_max_mB, Allgemeines.nodecimalplaces))
            Case "gear_zustellmassIMO_min"
                ' The zustellmassIMO keys keep their sign, unlike the keys just above, so a
                ' negative value prints with a minus.
                Return Round(Allgemeines.gear.zustellmassIMO_min, Allgemeines.nodecimalplaces)
            Case "gear_zustellmassIMO_max"
                Return Round(Allgemeines.gear.zustellmassIMO_max, Allgemeines.nodecimalplaces)
            Case "gear_zustellmassIMO_min_mB"
                Return Round(Allgemeines.gear.zustellmassIMO_min_mB, Allgemeines.nodecimalplaces)
            Case "gear_zustellmassIMO_max_mB"
                Return Round(Allgemeines.gear.zustellmassIMO_max_mB, Allgemeines.nodecimalplaces)
            Case "gear_kopfhoehenAenderungsfaktor"
                ' kopfhoehenAenderungsfaktor is a different field from the kopfhoehenaenderung
                ' read by gear_modification_tip_dia. Both keep their sign.
                Return Round(Allgemeines.gear.kopfhoehenAenderungsfaktor, Allgemeines.nodecimalplaces)
            Case "gear_d_v"
                ' d_v is made positive like the other gear diameters, while kopfradius below keeps
                ' its sign.
                Return Abs(Round(Allgemeines.gear.d_v, Allgemeines.nodecimalplaces))
            Case "gear_kopfradius"
                Return Round(Allgemeines.gear.kopfradius, Allgemeines.nodecimalplaces)
            Case "gear_comment_gear1"
                ' Slot n returns comments(n) only when the array holds more than n entries. A
                ' shorter array gives an empty cell rather than an index error.
                If Allgemeines.gear.comments.Length > 0 Then
                    ' Length is read on gear.comments, so that array must not be Nothing whenever
                    ' a comment key is requested. With two entries, comment keys 1 and 2 return
                    ' them and keys 3 and 4 give "". Entries are returned as stored.
                    Return Allgemeines.gear.comments(0)
                Else
                    Return ""
                End If
            Case "gear_comment_gear2"
                If Allgemeines.gear.comments.Length > 1 Then
                    Return Allgemeines.gear.comments(1)
                Else
                    Return ""
                End If
            Case "gear_comment_gear3"
                If Allgemeines.gear.comments.Length > 2 Then
                    Return Allgemeines.gear.comments(2)
                Else
                    Return ""
                End If
            Case "gear_comment_gear4"
                If Allgemeines.gear.comments.Length > 3 Then
                    Return Allgemeines.gear.comments(3)
                Else
                    Return ""
                End If
            Case "gear_d_Ffmax_gearrack"
                ' Gear rack values are rounded but keep their sign, unlike the matching gear
                ' diameters above.
                Return Round(Allgemeines.gear.d_Ffmax_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_d_Nf_gearrack"
                ' The gear rack keys read fields ending in _Zahnstange, except gear_a_gearrack,
                ' which reads a_GearRack. A negative rack value prints with its minus: -12.5 with
                ' 0 decimals gives "-12".
                Return Round(Allgemeines.gear.d_Nf_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_a_gearrack"
                Return Round(Allgemeines.gear.a_GearRack, Allgemeines.nodecimalplaces)
            Case "gear_d_gearrack"
                Return Round(Allgemeines.gear.d_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_d_a_gearrack"
                Return Round(Allgemeines.gear.d_a_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_d_f_gearrack"
                Return Round(Allgemeines.gear.d_f_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_d_b_gearrack"
                Return Round(Allgemeines.gear.d_b_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_d_w_gearrack"
                Return Round(Allgemeines.gear.d_w_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_LNf_gearrack"
                Return Round(Allgemeines.gear.LNf_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_LFf_gearrack"
                Return Round(Allgemeines.gear.LFf_Zahnstange, Allgemeines.nodecimalplaces)
            Case "gear_hz_gearrack"
                ' The rack height and length read hoeheZahnstange and laengeZahnstange. They are
                ' rounded with their sign kept, like the other rack values.
                Return Round(Allgemeines.gear.hoeheZahnstange, Allgemeines.nodecimalplaces)
            Case "gear_lz_gearrack"
                Return Round(Allgemeines.gear.laengeZahnstange, Allgemeines.nodecimalplaces)
            Case "bevelgear_shaftAngle"
                ' Keys without a _ritzel or _rad suffix, such as shaftAngle, hypoidOffset and the
                ' two modules, are never wrapped in brackets, whatever isRitzel holds.
                Return Round(Allgemeines.bevelgear.shaftAngle, Allgemeines.nodecimalplaces)
            Case "bevelgear_hypoidOffset"
                ' hypoidOffset keeps its sign, so a negative offset prints with its minus.
                Return Round(Allgemeines.bevelgear.hypoidOffset, Allgemeines.nodecimalplaces)
            Case "bevelgear_meanNormalModule"
                Return Round(Allgemeines.bevelgear.meanNormalModule, Allgemeines.nodecimalplaces)
            Case "bevelgear_outerTransverseModule"
                Return Round(Allgemeines.bevelgear.outerTransverseModule, Allgemeines.nodecimalplaces)
            ' For a bevel gear pair, values of the member not being drawn are wrapped in brackets.
            ' For _ritzel keys that happens when isRitzel is False, for _rad keys when it is True.
            ' For example, with isRitzel True and teethCount_rad 37, bevelgear_teethCount_rad
            ' gives "(37)".
            Case "bevelgear_teethCount_ritzel"
                ' Each Case block is its own scope in Visual Basic, so every branch below can
                ' declare its own s without clashing with the others.
                Dim s As String
                ' Round keeps the value a Double until it is assigned to s, so an integral count
                ' such as 37.0 prints as "37".
                s = Round(Allgemeines.bevelgear.teethCount_ritzel, Allgemeines.nodecimalplaces)
                ' Worked example: with isRitzel False and a teethCount_ritzel of 13, the cell
                ' shows "(13)". With isRitzel True it shows "13".
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_teethCount_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.teethCount_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_pitchDiameter_outer_ritzel"
                Dim s As String
                ' Brackets are added after rounding. With isRitzel False, a stored 123.456 at 2
                ' decimals becomes "(123.46)" in a culture whose decimal separator is a point.
                s = Round(Allgemeines.bevelgear.pitchDiameter_outer_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_pitchDiameter_outer_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.pitchDiameter_outer_rad, Allgemeines.nodecimalplaces)
                ' The _rad test has no Not, the reverse of the _ritzel branch. For each numeric
                ' ritzel/rad pair, exactly one of the two is bracketed, whatever isRitzel holds.
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_pitchDiameter_mean_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.pitchDiameter_mean_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_pitchDiameter_mean_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.pitchDiameter_mean_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_faceWidth"
                ' faceWidth and helixAngle are single fields with no _ritzel or _rad form, and
                ' they are never bracketed.
                Return Round(Allgemeines.bevelgear.faceWidth, Allgemeines.nodecimalplaces)
            Case "bevelgear_helixAngle"
                Return Round(Allgemeines.bevelgear.helixAngle, Allgemeines.nodecimalplaces)
            Case "bevelgear_helixAngleDirection_ritzel"
                Dim s As String
                ' Both direction keys test the shared helixAngle. At zero they print dashes
                ' without brackets, for either member.
                If Allgemeines.bevelgear.helixAngle = 0 Then
                    Return "---"
                Else
                    ' True prints left here, the same as the spur gear rule when typ is not 4.
                    If Allgemeines.bevelgear.helixAngleDirection_ritzel Then
                        s = Allgemeines.lang.getText("gear_direction_left")
                    Else
                        s = Allgemeines.lang.getText("gear_direction_right")
                    End If
                    ' When isRitzel is False, the brackets wrap the translated direction word for
                    ' the ritzel.
                    If Not Allgemeines.bevelgear.isRitzel Then
                        s = "(" & s & ")"
                    End If
                End If

                ' s is assigned on every path that reaches this Return, because the zero-angle
                ' case leaves through the earlier Return.
                Return s
            Case "bevelgear_helixAngleDirection_rad"
                Dim s As String
                If Allgemeines.bevelgear.helixAngle = 0 Then
                    Return "---"
                Else
                    ' The mapping matches the ritzel key: True prints the left text and False the
                    ' right text. typ plays no part for bevel gears.
                    If Allgemeines.bevelgear.helixAngleDirection_rad Then
                        s = Allgemeines.lang.getText("gear_direction_left")
                    Else
                        s = Allgemeines.lang.getText("gear_direction_right")
                    End If
                    If Allgemeines.bevelgear.isRitzel Then
                        s = "(" & s & ")"
                    End If
                End If

                Return s
            Case "bevelgear_thicknessModificationCoefficient"
                Return Round(Allgemeines.bevelgear.thicknessModificationCoefficient, Allgemeines.nodecimalplaces)
            Case "bevelgear_profileShift"
                Return Round(Allgemeines.bevelgear.profileShift, Allgemeines.nodecimalplaces)
            Case "bevelgear_pressureAngle"
                Return Round(Allgemeines.bevelgear.pressureAngle, Allgemeines.nodecimalplaces)
            Case "bevelgear_accuracy_grade"
                ' accuracy_grade goes through Round like a measurement, so an integral grade such
                ' as 7 prints as "7" at any precision.
                Return Round(Allgemeines.bevelgear.accuracy_grade, Allgemeines.nodecimalplaces)
            ' Min and max are rounded separately and joined with " - ". For example, 0.084 and
            ' 0.157 with 2 decimals give "0.08 - 0.16".
            Case "bevelgear_backlash_j_et_minmax"
                ' The pair is never bracketed, and min and max are not compared. The text shows
                ' them in stored order even if min is larger than max.
                Return Round(Allgemeines.bevelgear.backlash_j_et_min, Allgemeines.nodecimalplaces).ToString & " - " & Round(Allgemeines.bevelgear.backlash_j_et_max, Allgemeines.nodecimalplaces).ToString
            Case "bevelgear_numberOfBladeGroups_ritzel"
                Dim s As String
                ' Blade group counts are rounded with the table precision, like lengths. A stored
                ' 5 prints "5" or "(5)", depending on isRitzel.
                s = Round(Allgemeines.bevelgear.numberOfBladeGroups_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_numberOfBladeGroups_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.numberOfBladeGroups_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_cutterRadius"
                Return Round(Allgemeines.bevelgear.cutterRadius, Allgemeines.nodecimalplaces)
            Case "bevelgear_toothTraceName"
                ' toothTraceName is returned as stored and is never bracketed.
                Return Allgemeines.bevelgear.toothTraceName
            Case "bevelgear_kopfrundungsradius_rho_ao_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.kopfrundungsradius_rho_ao_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_kopfrundungsradius_rho_ao_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.kopfrundungsradius_rho_ao_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_kopfhoehe_h_aP_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.kopfhoehe_h_aP_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_kopfhoehe_h_aP_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.kopfhoehe_h_aP_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_fusshoehe_h_fP_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.fusshoehe_h_fP_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_fusshoehe_h_fP_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.fusshoehe_h_fP_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_pitchAngle_ritzel"
                Dim s As String
                ' Angles are rounded to nodecimalplaces like lengths. A pitch angle of 22.4987
                ' with 2 decimals prints "22.5", or "(22.5)" when isRitzel is False.
                s = Round(Allgemeines.bevelgear.pitchAngle_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_pitchAngle_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.pitchAngle_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_faceAngle_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.faceAngle_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_faceAngle_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.faceAngle_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_rootAngle_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.rootAngle_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_rootAngle_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.rootAngle_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_accuracy_F_rT_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.accuracy_F_rT_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_accuracy_F_rT_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.accuracy_F_rT_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_wholeDepth_mean_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.wholeDepth_mean_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_wholeDepth_mean_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.wholeDepth_mean_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_wholeDepth_outer_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.wholeDepth_outer_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_wholeDepth_outer_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.wholeDepth_outer_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_wholeDepth_inner_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.wholeDepth_inner_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_wholeDepth_inner_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.wholeDepth_inner_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            ' The addendum and dedendum keys for the ritzel are spelled _rizel, while their fields
            ' end in _ritzel. Matching is exact, so tables must use the key exactly as written
            ' here.
            Case "bevelgear_addendum_mean_rizel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.addendum_mean_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_addendum_mean_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.addendum_mean_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_addendum_outer_rizel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.addendum_outer_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_addendum_outer_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.addendum_outer_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_addendum_inner_rizel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.addendum_inner_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_addendum_inner_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.addendum_inner_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_dedendum_mean_rizel"
                Dim s As String
                ' Despite the _rizel spelling, the bracket test is the one used for every ritzel
                ' key: the value is bracketed when isRitzel is False.
                s = Round(Allgemeines.bevelgear.dedendum_mean_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_dedendum_mean_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.dedendum_mean_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_dedendum_outer_rizel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.dedendum_outer_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_dedendum_outer_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.dedendum_outer_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_dedendum_inner_rizel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.dedendum_inner_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_dedendum_inner_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.dedendum_inner_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_circularToothThickness_outer_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.circularToothThickness_outer_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_circularToothThickness_outer_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.circularToothThickness_outer_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_circularToothThickness_mean_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.circularToothThickness_mean_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_circularToothThickness_mean_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.circularToothThickness_mean_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_adendumReduction_s_vam_ritzel"
                Dim s As String
                ' The key and the field share the spelling adendumReduction, so tables must use it
                ' as written here. The usual ritzel bracket rule applies.
                s = Round(Allgemeines.bevelgear.adendumReduction_s_vam_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_adendumReduction_s_vam_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.adendumReduction_s_vam_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_coneDistance_outer_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.coneDistance_outer_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_coneDistance_outer_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.coneDistance_outer_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_coneDistance_mean_ritzel"
                Dim s As String
                s = Round(Allgemeines.bevelgear.coneDistance_mean_ritzel, Allgemeines.nodecimalplaces)
                If Not Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_coneDistance_mean_rad"
                Dim s As String
                s = Round(Allgemeines.bevelgear.coneDistance_mean_rad, Allgemeines.nodecimalplaces)
                If Allgemeines.bevelgear.isRitzel Then
                    s = "(" & s & ")"
                End If

                Return s
            Case "bevelgear_comment_ritzel"
                ' Unlike the gear comment keys, these two index comments directly, with no Length
                ' test. bevelgear.comments must therefore hold at least one entry for the ritzel
                ' key and two for the rad key. Neither comment is ever bracketed.
                Return Allgemeines.bevelgear.comments(0)
            Case "bevelgear_comment_rad"
                Return Allgemeines.bevelgear.comments(1)
            Case "hirth_outerDiameter"
                ' Hirth values are rounded with their sign kept and are never bracketed.
                Return Round(Allgemeines.hirth.outerDiameter, Allgemeines.nodecimalplaces)
            Case "hirth_innerDiameter"
                ' The key says innerDiameter, while the field read is innenDiameter.
                Return Round(Allgemeines.hirth.innenDiameter, Allgemeines.nodecimalplaces)
            Case "hirth_teethCount"
                ' The tooth count is returned as stored, without rounding or Abs.
                Return Allgemeines.hirth.teethCount
            Case "hirth_outertoothdepth"
                Return Round(Allgemeines.hirth.outertoothdepth, Allgemeines.nodecimalplaces)
            Case "hirth_innertoothdepth"
                Return Round(Allgemeines.hirth.innertoothdepth, Allgemeines.nodecimalplaces)
            Case "hirth_effectivetoothdepth"
                Return Round(Allgemeines.hirth.effectivetoothdepth, Allgemeines.nodecimalplaces)
            Case "hirth_zahnspitzenspiel"
                ' The key is all lower case, while the field is zahnspitzenSpiel. Matching is
                ' case-sensitive, so tables must use the key exactly as written.
                Return Round(Allgemeines.hirth.zahnspitzenSpiel, Allgemeines.nodecimalplaces)
            Case "hirth_zahnfussradius"
                Return Round(Allgemeines.hirth.zahnfussradius, Allgemeines.nodecimalplaces)
            Case "hirth_fraesbahnwinkel_alpha"
                Return Round(Allgemeines.hirth.fraesbahnwinkel_alpha, Allgemeines.nodecimalplaces)
            Case "hirth_flankenwinkel_beta"
                ' The flank angles follow the usual rounding, so a stored 30.0 prints as "30" at
                ' any precision.
                Return Round(Allgemeines.hirth.flankenwinkel_beta, Allgemeines.nodecimalplaces)
            Case "hirth_flankenwinkel_gamma"
                Return Round(Allgemeines.hirth.flankenwinkel_gamma, Allgemeines.nodecimalplaces)
            Case "hirth_teilungswinkel_phi_t"
                ' The key says phi_t, but the value comes from angluarPitch.
                Return Round(Allgemeines.hirth.angluarPitch, Allgemeines.nodecimalplaces)
            Case "hirth_kommentar"
                ' The comment is returned as stored, with no Nothing test, unlike gear_material.
                Return Allgemeines.hirth.comment
            ' Unknown keys come back unchanged, so ordinary text in a table cell passes through as
            ' it is.
            Case Else
                Return value
        End Select
    End Function

#End Region

End Module
End Namespace
