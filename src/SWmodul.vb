' Draws a shaft's bore profile into the open SolidWorks sketch, segment by segment from the origin
' along X. Each radius is half the segment diameter, and sizes are divided by 1000 to give metres.
' MakeSkizzeBohrung walks the hollow segments of Allgemeines.shaft, drawing vertical steps, bore
' contour lines and axis lines that close each bore run, and appends the sketch IDs of these lines
' to the XML root as HollowSegment and HollowEnde elements. It then adds length and radius
' dimensions named from the segment IDs, ties the axis lines together and to the origin point, and
' releases its COM wrappers.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports System.Xml

Namespace SyroTec
Partial Module SW

    ''' <summary>
    ''' The API call depends on Val(sldwversion). Below 16, lines come from ModelDoc2.CreateLine2,
    ''' otherwise from SketchManager.CreateLine. Below 14, a new dimension is read with
    ''' GetSelectedObject2, otherwise through GetSelectedObject6(...).GetDimension.
    ''' </summary>
    Sub MakeSkizzeBohrung(ByRef part As SolidWorks.Interop.sldworks.ModelDoc2, ByRef xmlDoc As XmlDocument)
        Dim swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr
        Dim swSelectData As SolidWorks.Interop.sldworks.SelectData
        Dim lines(0) As Object
        Dim swSketchP As SolidWorks.Interop.sldworks.SketchPoint
        Dim rootnode As System.Xml.XmlElement
        Dim attr As System.Xml.XmlAttribute
        Dim inHollowline(0) As Object
        Dim swDimension As Object = Nothing
        Dim swVHLines() As SolidWorks.Interop.sldworks.SketchLine
        Dim scount As Short
        Dim LineID As Short
        Dim startx As Double
        Dim VorhandenY As Double
        Dim flag As Boolean
        Dim hflag As Boolean
        Dim x As Short
        Dim seglength As Double
        Dim segd1 As Double
        Dim segd2 As Double
        Dim startxdim As Double
        Dim hLineCount As Short
        Dim IDarray() As Integer
        Dim wDimension As Double
        Dim VorID() As Integer
        Dim EndID() As Integer

        ' IDarray runs parallel to inHollowline: entry k holds the SegID of the k-th bore contour
        ' line and is used later to name its radius dimensions.
        ReDim IDarray(0)

        swSelMgr = part.SelectionManager
        swSelectData = swSelMgr.CreateSelectData
        startx = 0
        VorhandenY = 0
        LineID = 0
        flag = False
        startxdim = 0
        hflag = False
        wDimension = 0
        scount = 0
        hLineCount = 0

        '-------------------Mittelpunktgeraden messen startpositionen---------------------------
        For i As Integer = 0 To Allgemeines.shaft.CountHollowSegments - 1
            ' Finds the largest bore radius. Dividing by 2000 halves the diameter and scales it in
            ' one step, so a SegD1 of 40 becomes 0.02.
            If Allgemeines.shaft.GetHollowSegment(i).SegD1 / 2000 > wDimension Then wDimension = Allgemeines.shaft.GetHollowSegment(i).SegD1 / 2000
            If Allgemeines.shaft.GetHollowSegment(i).SegD2 / 2000 > wDimension Then wDimension = Allgemeines.shaft.GetHollowSegment(i).SegD2 / 2000
        Next i

        ' With the +0.02 at the top of each pass, the first segment's length dimension sits 0.01
        ' above the largest radius and each later one 0.02 higher. For example, a largest radius
        ' of 0.015 gives heights 0.025, 0.045 and 0.065.
        wDimension = wDimension - 0.01
        ' Selects the external sketch point at the origin by position. It is the reference for
        ' every horizontal dimension and for the final horizontal-points and coincident
        ' constraints.
        part.SelectByID("", "EXTSKETCHPOINT", 0, 0, 0)
        swSketchP = swSelMgr.GetSelectedObject6(1, -1)

        For x = 0 To Allgemeines.shaft.CountHollowSegments - 1
            wDimension = wDimension + 0.02
            seglength = Allgemeines.shaft.GetHollowSegment(x).SegLength / 1000
            segd1 = Allgemeines.shaft.GetHollowSegment(x).SegD1 / 2000
            ' Equal diameters reuse segd1, so the contour line comes out exactly horizontal.
            If Allgemeines.shaft.GetHollowSegment(x).SegD1 = Allgemeines.shaft.GetHollowSegment(x).SegD2 Then
                segd2 = segd1
            Else
                segd2 = Allgemeines.shaft.GetHollowSegment(x).SegD2 / 2000
            End If

            'XML
            rootnode = xmlDoc.CreateElement("HollowSegment")
            attr = xmlDoc.CreateAttribute("ID")
            attr.Value = Allgemeines.shaft.GetHollowSegment(x).SegID
            rootnode.SetAttributeNode(attr)
            ' vID stays empty when no step line is needed, but it is still attached, so every
            ' HollowSegment carries the attribute.
            attr = xmlDoc.CreateAttribute("vID")
            'Zeichnen der Linien
            If Not VorhandenY = segd1 Then
                ' A step is drawn only where this segment's start radius differs from the previous
                ' end radius (VorhandenY, 0 before the first segment). It joins the two radii at x
                ' = startx.
                If Val(sldwversion) < 16 Then
                    lines(LineID) = part.CreateLine2(startx, VorhandenY, 0, startx, segd1, 0)
                Else
                    lines(LineID) = part.SketchManager.CreateLine(startx, VorhandenY, 0, startx, segd1, 0)
                End If
                lines(LineID).select4(False, swSelectData)
                part.SketchAddConstraints("sgVERTICAL2D")

                ' GetID yields an ID pair, stored as "a,b" so the line can be located again from
                ' the XML.
                VorID = lines(LineID).GetID
                attr.Value = VorID(0) & "," & VorID(1)
                LineID += 1
                ' lines grows by one slot after every created line, so lines(LineID) is always the
                ' free slot for the next line.
                ReDim Preserve lines(LineID)
            End If
            rootnode.SetAttributeNode(attr)
            'wenn Bohrungsdurchmesser wie Wellendurchmesser ist (gerader Teil)
            If segd1 = 0 And segd2 = 0 Then
                flag = True 'beim nächsten Segment entsteht kein senkrechter Strich
                hflag = True 'Vertikale Linien sind bereits gezeichnet
            End If
            ' A segment with a bore gets a contour line from (startx, segd1) to (startx +
            ' seglength, segd2). Bore-free segments take the Else branch.
            If Not flag Then
                'Linien
                If Val(sldwversion) < 16 Then
                    lines(LineID) = part.CreateLine2(startx, segd1, 0, startx + seglength, segd2, 0)
                Else
                    lines(LineID) = part.SketchManager.CreateLine(startx, segd1, 0, startx + seglength, segd2, 0)
                End If
                attr = xmlDoc.CreateAttribute("hID")

                VorID = lines(LineID).GetID
                attr.Value = VorID(0) & "," & VorID(1)

                rootnode.SetAttributeNode(attr)
                xmlDoc.DocumentElement.AppendChild(rootnode)

                ' Only contour lines go into inHollowline; the radius-dimension loop further down
                ' works on this list.
                ReDim Preserve inHollowline(hLineCount)
                ReDim Preserve IDarray(hLineCount)
                inHollowline(hLineCount) = lines(LineID)
                IDarray(hLineCount) = Allgemeines.shaft.GetHollowSegment(x).SegID
                hLineCount += 1

                'Bemaßung
                If startxdim = startx And Not startxdim = 0 And VorhandenY = 0 Then
                    ' This fires only when a bore run starts right after a bore-free segment. Then
                    ' startxdim equals startx, VorhandenY is 0, and the nonzero test skips a run
                    ' that starts at the origin. The dimension is placed 0.01 lower and named
                    ' after the previous segment, which gives that bore-free segment its "_l" as
                    ' well.
                    wDimension = wDimension - 0.01
                    ' The origin point is selected first without appending and the line point is
                    ' then appended, so the dimension spans exactly these two entities.
                    swSketchP.Select4(False, swSelectData)
                    lines(LineID).GetStartPoint2.Select4(True, swSelectData)
                    If Val(sldwversion) < 14 Then
                        part.AddHorizontalDimension2(lines(LineID).GetStartPoint2.X / 2, wDimension, 0)
                        swSelMgr = part.SelectionManager
                        swDimension = swSelMgr.GetSelectedObject2(1)
                    Else
                        part.AddHorizontalDimension2(lines(LineID).GetStartPoint2.X / 2, wDimension, 0)
                        swSelMgr = part.SelectionManager
                        swDimension = swSelMgr.GetSelectedObject6(1, -1).GetDimension
                    End If
                    swDimension.name = "eA_ID" & Allgemeines.shaft.GetHollowSegment(x - 1).SegID & "_l"
                    wDimension = wDimension + 0.01
                End If

                ' Every contour line is dimensioned from the origin to its end point. Each "_l"
                ' value is therefore the absolute X of the segment end, not the segment's own
                ' length. The text sits halfway along at height wDimension.
                swSketchP.Select4(False, swSelectData)
                lines(LineID).GetEndPoint2.Select4(True, swSelectData)
                If Val(sldwversion) < 14 Then
                    part.AddHorizontalDimension2(lines(LineID).GetEndPoint2.X / 2, wDimension, 0)
                    swSelMgr = part.SelectionManager
                    swDimension = swSelMgr.GetSelectedObject2(1)
                Else
                    part.AddHorizontalDimension2(lines(LineID).GetEndPoint2.X / 2, wDimension, 0)
                    swSelMgr = part.SelectionManager
                    swDimension = swSelMgr.GetSelectedObject6(1, -1).GetDimension
                End If
                swDimension.name = "eA_ID" & Allgemeines.shaft.GetHollowSegment(x).SegID & "_l"

                LineID += 1
                ReDim Preserve lines(LineID)
            Else
                'wenn 2 Bohrungen gleichen Durchmessers aufeinanderfolgen
                If Not startx = 0 And Not startx = startxdim Then
                    ' On entering a bore-free segment after a bore run, an axis line is drawn from
                    ' startx back to startxdim, the start of that run; segd1 and segd2 are 0 here.
                    ' For example, a bore from 0 to 0.05 followed by a bore-free segment gives
                    ' (0.05,0) to (0,0). Because it is drawn right to left, its start point is its
                    ' right end, which the dimension loop relies on.
                    attr = xmlDoc.CreateAttribute("hID")
                    rootnode.SetAttributeNode(attr)
                    xmlDoc.DocumentElement.AppendChild(rootnode)

                    If Val(sldwversion) < 16 Then
                        lines(LineID) = part.CreateLine2(startx, segd1, 0, startxdim, segd2, 0)
                    Else
                        lines(LineID) = part.SketchManager.CreateLine(startx, segd1, 0, startxdim, segd2, 0)
                    End If

                    lines(LineID).select4(False, swSelectData)
                    part.SketchAddConstraints("sgHORIZONTAL2D")

                    ReDim Preserve swVHLines(scount)
                    swVHLines(swVHLines.Length - 1) = lines(LineID)
                    LineID += 1
                    scount += 1
                    ReDim Preserve lines(LineID)
                Else
                    'gibt Bohrungen mit gleichem Durchmesser hintereinander
                    attr = xmlDoc.CreateAttribute("hID")
                    ' This branch covers a bore-free segment at the very start or right after
                    ' another bore-free segment. Only the element, with an empty hID, is written.
                    rootnode.SetAttributeNode(attr)
                    xmlDoc.DocumentElement.AppendChild(rootnode)
                End If
            End If
            ' VorhandenY carries this segment's end radius into the next pass, where it decides
            ' whether a step line is needed.
            startx = startx + seglength
            VorhandenY = segd2
            If segd1 = 0 And segd2 = 0 Then
                ' After a bore-free segment, startxdim marks where the next bore run can begin;
                ' the axis line closing that run ends here.
                startxdim = startx
            End If
            ' flag applies to one segment only, while hflag stays set once any bore-free segment
            ' has been seen.
            flag = False
        Next x
        ' Closes the last bore run with a vertical line down to the axis. Its ID is kept in EndID
        ' for the last HollowEnde element.
        If VorhandenY > 0 Then
            If Val(sldwversion) < 16 Then
                lines(LineID) = part.CreateLine2(startx, VorhandenY, 0, startx, 0, 0)
            Else
                lines(LineID) = part.SketchManager.CreateLine(startx, VorhandenY, 0, startx, 0, 0)
            End If
            lines(LineID).select4(False, swSelectData)
            part.SketchAddConstraints("sgVERTICAL2D")

            EndID = lines(LineID).GetID
            LineID += 1
            ReDim Preserve lines(LineID)

        End If
        'Strich am Ende
        If hflag = False And startx > 0 Then
            ' If no segment was bore-free, a single axis line runs from the shaft end back to the
            ' origin.
            If Val(sldwversion) < 16 Then
                lines(LineID) = part.CreateLine2(startx, 0, 0, 0, 0, 0)

            Else
                lines(LineID) = part.SketchManager.CreateLine(startx, 0, 0, 0, 0, 0)
            End If
            lines(LineID).select4(False, swSelectData)
            part.SketchAddConstraints("sgHORIZONTAL2D")

            ReDim Preserve swVHLines(scount)
            swVHLines(swVHLines.Length - 1) = lines(LineID)
        Else
            ' Otherwise the closing axis line runs only back to startxdim. It is skipped when the
            ' shaft ends with a bore-free segment, because then startx equals startxdim.
            If Not startx = startxdim And startx > 0 Then
                If Val(sldwversion) < 16 Then
                    lines(LineID) = part.CreateLine2(startx, 0, 0, startxdim, 0, 0)
                Else
                    lines(LineID) = part.SketchManager.CreateLine(startx, 0, 0, startxdim, 0, 0)
                End If
                lines(LineID).select4(False, swSelectData)
                part.SketchAddConstraints("sgHORIZONTAL2D")
                ReDim Preserve swVHLines(scount)
                swVHLines(swVHLines.Length - 1) = lines(LineID)
            End If
        End If

        'Bemassungen aus Welle Übernehmen          obere Bemaßung ---------------------------------------
        For i As Integer = 0 To hLineCount - 1
            ' A start point off the axis gets a "_d1" dimension down to the axis line beneath it,
            ' placed at y = -0.02.
            If Not inHollowline(i).GetStartPoint2.Y = 0 Then
                inHollowline(i).GetStartPoint2.Select4(False, swSelectData)
                For z As Integer = 0 To swVHLines.Length - 1
                    ' Axis lines are stored left to right, and each one's start point is its right
                    ' end. The first whose right end is not left of the point lies beneath it. For
                    ' example, with axis lines ending at 0.05 and 0.12, a point at x = 0.08 skips
                    ' the first and uses the second.
                    If Not inHollowline(i).GetStartPoint2.X > swVHLines(z).GetStartPoint2.X Then
                        swVHLines(z).Select4(True, swSelectData)
                        Exit For
                    End If
                Next
                If Val(sldwversion) < 14 Then
                    part.AddVerticalDimension2((inHollowline(i).GetStartPoint2.X), -0.02, 0)
                    swSelMgr = part.SelectionManager
                    swDimension = swSelMgr.GetSelectedObject2(1)
                Else
                    part.AddVerticalDimension2((inHollowline(i).GetStartPoint2.X), -0.02, 0)
                    swSelMgr = part.SelectionManager
                    swDimension = swSelMgr.GetSelectedObject6(1, -1).GetDimension
                End If
                swDimension.name = "eA_ID" & IDarray(i) & "_d1"
            End If
            If i < hLineCount - 1 Then
                ' The end point is dimensioned only when it is neither shared with the next
                ' contour line's start nor on the axis. A shared point already gets the next
                ' line's "_d1". The placement 0.01 to the left and at -0.04 keeps it apart from
                ' the "_d1" texts at -0.02.
                If Not (inHollowline(i).GetEndPoint2.Y = inHollowline(i + 1).GetStartPoint2.Y And inHollowline(i).GetEndPoint2.X = inHollowline(i + 1).GetStartPoint2.X Or inHollowline(i).GetEndPoint2.Y = 0) Then
                    inHollowline(i).GetEndPoint2.Select4(False, swSelectData)
                    For z As Integer = 0 To swVHLines.Length - 1
                        If Not inHollowline(i).GetEndPoint2.X > swVHLines(z).GetStartPoint2.X Then
                            swVHLines(z).Select4(True, swSelectData)
                            Exit For
                        End If
                    Next
                    If Val(sldwversion) < 14 Then
                        part.AddVerticalDimension2((inHollowline(i).GetEndPoint2.X - 0.01), -0.04, 0)
                        swSelMgr = part.SelectionManager
                        swDimension = swSelMgr.GetSelectedObject2(1)
                    Else
                        part.AddVerticalDimension2((inHollowline(i).GetEndPoint2.X - 0.01), -0.04, 0)
                        swSelMgr = part.SelectionManager
                        swDimension = swSelMgr.GetSelectedObject6(1, -1).GetDimension
                    End If

                    swDimension.name = "eA_ID" & IDarray(i) & "_d2"

                End If
            Else
                ' For the last contour line there is no successor to share the point with, so only
                ' a point on the axis is skipped.
                If Not inHollowline(i).GetEndPoint2.Y = 0 Then
                    inHollowline(i).GetEndPoint2.Select4(False, swSelectData)
                    For z As Integer = 0 To swVHLines.Length - 1
                        If Not inHollowline(i).GetEndPoint2.X > swVHLines(z).GetStartPoint2.X Then
                            swVHLines(z).Select4(True, swSelectData)
                            Exit For
                        End If
                    Next
                    If Val(sldwversion) < 14 Then
                        part.AddVerticalDimension2((inHollowline(i).GetEndPoint2.X), -0.02, 0)
                        swSelMgr = part.SelectionManager
                        swDimension = swSelMgr.GetSelectedObject2(1)
                    Else
                        part.AddVerticalDimension2((inHollowline(i).GetEndPoint2.X), -0.02, 0)
                        swSelMgr = part.SelectionManager
                        swDimension = swSelMgr.GetSelectedObject6(1, -1).GetDimension
                    End If

                    swDimension.name = "eA_ID" & IDarray(i) & "_d2"

                End If
            End If
        Next i


        'Untere Bemaßung
        For i As Integer = 0 To swVHLines.Length - 1
            ' There is one HollowEnde per axis line, with its index as ID. vID is filled only on
            ' the last one, and only when the closing vertical line was drawn.
            rootnode = xmlDoc.CreateElement("HollowEnde")
            attr = xmlDoc.CreateAttribute("ID")
            attr.Value = i
            rootnode.SetAttributeNode(attr)
            attr = xmlDoc.CreateAttribute("vID")
            If i = swVHLines.Length - 1 And Not EndID Is Nothing Then
                attr.Value = EndID(0) & "," & EndID(1)
            End If
            rootnode.SetAttributeNode(attr)
            attr = xmlDoc.CreateAttribute("hID")
            VorID = swVHLines(i).GetID
            attr.Value = VorID(0) & "," & VorID(1)
            rootnode.SetAttributeNode(attr)
            xmlDoc.DocumentElement.AppendChild(rootnode)
        Next


        'Colinear für alle Linien


        part.ClearSelection2(True)

        ' The collinear constraint keeps all axis lines on one line.
        For i As Integer = 0 To swVHLines.Length - 1
            swVHLines(i).Select4(True, swSelectData)
        Next

        part.SketchAddConstraints("sgCOLINEAR")
        swSketchP.Select4(False, swSelectData)
        ' Making the first axis line's end point horizontal with the origin point puts it, and
        ' through the collinear constraint all axis lines, at the origin's height.
        swVHLines(0).GetEndPoint2.Select4(True, swSelectData)
        part.SketchAddConstraints("sgHORIZONTALPOINTS2D")
        ' When the first created line starts at x = 0, its start point is pinned coincident to the
        ' origin point.
        If lines(0).GetStartPoint2.X = 0 Then
            swSketchP.Select4(False, swSelectData)
            lines(0).GetStartPoint2.Select4(True, swSelectData)
            part.SketchAddConstraints("sgCOINCIDENT")
        End If

        If Not swSketchP Is Nothing Then
            ' Each wrapper is set to Nothing right after ReleaseComObject so that it is not used
            ' again after release.
            ReleaseComObject(swSketchP)
            swSketchP = Nothing
        End If
        If Not swDimension Is Nothing Then
            ReleaseComObject(swDimension)
            swDimension = Nothing
        End If

        If Not swSelectData Is Nothing Then
            ReleaseComObject(swSelectData)
            swSelectData = Nothing
        End If
        If Not swSelMgr Is Nothing Then
            ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If
        ' Every created line is followed by a ReDim Preserve, so the last slot of lines is always
        ' empty; hence the Nothing check. Lines also held in inHollowline or swVHLines are the same
        ' wrappers and are released once, by those loops below.
        If Not lines Is Nothing Then
            For i As Integer = 0 To lines.Length - 1
                If Not lines(i) Is Nothing And Array.IndexOf(inHollowline, lines(i)) < 0 And Array.IndexOf(If(swVHLines, {}), lines(i)) < 0 Then
                    ReleaseComObject(lines(i))
                    lines(i) = Nothing
                End If
            Next
        End If
        If Not inHollowline Is Nothing Then
            For i As Integer = 0 To inHollowline.Length - 1
                If Not inHollowline(i) Is Nothing Then
                    ReleaseComObject(inHollowline(i))
                    inHollowline(i) = Nothing
                End If
            Next
        End If
        If Not swVHLines Is Nothing Then
            For i As Integer = 0 To swVHLines.Length - 1
                If Not swVHLines(i) Is Nothing Then
                    ReleaseComObject(swVHLines(i))
                    swVHLines(i) = Nothing
                End If
            Next
        End If
    End Sub

End Module
End Namespace
