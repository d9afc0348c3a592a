' Builds a chain of arcs from rows of x, y coordinates: the first three rows define one arc, and
' each further row adds an arc continuing from the previous arc's end, with its center on that
' arc's radius line. Any failed arc leaves the list empty.
Namespace SyroTec
Class ClArcs
    Inherits List(Of ClArc)

    Sub New(ByVal pointArray(,) As Double)
        MyBase.New()
        MyBase.Clear()

        Dim i As Integer
        Dim tmpStartPoint As SyroTec.ClGearPoint = Nothing
        Dim tmpMidPoint As SyroTec.ClGearPoint = Nothing
        Dim tmpEndPoint As SyroTec.ClGearPoint = Nothing
        Dim tmpArc As SyroTec.ClArc = Nothing
        Dim preArc As SyroTec.ClArc = Nothing

        i = pointArray.GetUpperBound(0)
        If i < 2 Then Exit Sub

        tmpStartPoint = New SyroTec.ClGearPoint(pointArray(0, 0), pointArray(0, 1))
        tmpMidPoint = New SyroTec.ClGearPoint(pointArray(1, 0), pointArray(1, 1))
        tmpEndPoint = New SyroTec.ClGearPoint(pointArray(2, 0), pointArray(2, 1))

        tmpArc = New SyroTec.ClArc(tmpStartPoint, tmpMidPoint, tmpEndPoint)
        If tmpArc.isArc = True Then
            MyBase.Add(tmpArc)
            If i > 2 Then
                tmpStartPoint = Nothing
                tmpMidPoint = Nothing
                tmpEndPoint = Nothing
                preArc = tmpArc
                ' The bound i is evaluated once before the loop takes over i; five rows (upper
                ' bound 4) give arcs over rows 0 to 2, 2 to 3 and 3 to 4.
                For i = 3 To i
                    tmpEndPoint = New SyroTec.ClGearPoint(pointArray(i, 0), pointArray(i, 1))
                    tmpArc = New SyroTec.ClArc(preArc, tmpEndPoint)
                    If tmpArc.isArc = True Then
                        MyBase.Add(tmpArc)
                        preArc = tmpArc
                    Else
                        MyBase.Clear()
                        Exit Sub
                    End If
                Next
            End If
        End If

    End Sub

End Class
End Namespace
