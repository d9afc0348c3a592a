Namespace SyroTec
    ''' <summary>
    ''' Orders line segments by the smaller x of their first two points.
    ''' </summary>
    Public Class Point3DLine_XKoord_Comparer
        Implements IComparer(Of Point3D())

        Public Function Compare(ByVal line1 As Point3D(), ByVal line2 As Point3D()) As Integer Implements IComparer(Of Point3D()).Compare
            ' do check.. if the one of the two lines is nothing....
            Dim result As Integer
            ' A Nothing line compares as equal, so its position in the sort is unspecified.
            If line1 Is Nothing Or line2 Is Nothing Then
                ' sollte nie passieren .. sind aber teilelemente verdreht in ihrer abfolge.
                result = 0
            Else
                ' Only elements 0 and 1 are read. A Nothing point makes the pair compare as equal.
                If line1(0) IsNot Nothing And line1(1) IsNot Nothing And line2(0) IsNot Nothing And line2(1) IsNot Nothing Then
                    ' find the min value
                    Dim minValue1 As Double = Math.Min(line1(0).x, line1(1).x)
                    Dim minValue2 As Double = Math.Min(line2(0).x, line2(1).x)
                    result = minValue1.CompareTo(minValue2)
                Else
                    result = 0
                End If
            End If
            Return result
        End Function
    End Class
End Namespace
