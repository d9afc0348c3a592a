Namespace SyroTec
''' <summary>
''' Checks the bevel gear's cutter profiles before a part is built from them.
''' </summary>
Module PointDataCheck
    ''' <summary>
    ''' True when the point data has faults. In each profile the left flank line (tip rounding,
    ''' protuberance, main cutting edge) must keep clear of the right one by more than the accuracy;
    ''' crossing lines add the text key "err_pointdata_flanks".
    ''' </summary>
    Public Function CheckBevelGearPointData(ByVal messages As List(Of String)) As Boolean
        For i As Integer = 0 To ClBevelgear.ANZAHLPROFILE - 1
            Dim left As List(Of Point3D) = FlankLine(bevelgear.kopfabrundungLeftPunkteArray(i), bevelgear.protuberanzgeradeLeftPunkteArray(i), bevelgear.hauptschneideLeftPunkteArray(i))
            Dim right As List(Of Point3D) = FlankLine(bevelgear.kopfabrundungRightPunkteArray(i), bevelgear.protuberanzgeradeRightPunkteArray(i), bevelgear.hauptschneideRightPunkteArray(i))
            If IntersectionCheck.SearchIntersection(left, right, accuracy) Then
                messages.Add("err_pointdata_flanks")
                Exit For
            End If
        Next
        Return messages.Count > 0
    End Function

    Private Function FlankLine(ByVal ParamArray parts As Point3D()()) As List(Of Point3D)
        Dim line As New List(Of Point3D)
        For Each part In parts
            If part IsNot Nothing Then line.AddRange(part)
        Next
        Return line
    End Function
End Module
End Namespace
