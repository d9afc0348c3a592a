Namespace SyroTec
    ''' <summary>
    ''' Reports whether any segment of one polyline comes closer than a tolerance to any segment of
    ''' the other.
    ''' </summary>
    Module IntersectionCheck

        Const STANDARD_TOL As Double = 0.000001

        Private Class SegResult
            ' Note: only a distance below the tolerance counts, so STANDARD_TOL must stay above zero

            Public ReadOnly P As Point3D
            Public ReadOnly Q As Point3D
            ''' <summary>
            ''' A distance of 0 means the two segments touch or cross.
            ''' </summary>
            Public ReadOnly Dist As Double

            ''' <summary>
            ''' Store the result of the SegmentDistance() function:
            ''' </summary>
            ''' <param name="p">closest point to the first vector between the two vectors, if all the input points were in 2D,
            ''' then this value will be INTERSECTION POINT P</param>
            ''' <param name="q">closest point between the second vector between the two vectors.</param>
            ''' <param name="dist">The distance between P and Q. Note that if this value equals 0, you also have an intersection</param>
            ''' <remarks></remarks>
            Public Sub New(ByVal p As Point3D, ByVal q As Point3D, ByVal dist As Double)
                Me.P = p
                Me.Q = q
                Me.Dist = dist
            End Sub
        End Class

        ''' <summary>
        ''' STANDARD_TOL Intersection Check for 2D or 3D
        ''' </summary>
        ''' <param name="vec1">First List of 3D points</param>
        ''' <param name="vec2">Second List of 3D points</param>
        ''' <returns></returns>
        ''' <remarks>STANDARD_TOL precision up to 6 decimal places only consider the coodinates of dimension you are interested
        ''' in. If you only need to search intersection on the XY plane... don't set the Z value to Zeros, otherwise... well
        ''' note that only a distance below the tolerance counts, so it must stay above 0. </remarks>
        Public Function SearchIntersection(ByVal vec1 As List(Of Point3D), ByVal vec2 As List(Of Point3D), ByRef tol As Double) As Boolean
            ' A list with fewer than two points forms no segment, so the result stays False.
            SearchIntersection = False
            For iVec1 As Integer = 0 To vec1.Count - 2
                ' Segment of the first vector: p1-->p2
                ' Segment of the second vector: q1-->q2

                For iVec2 As Integer = 0 To vec2.Count - 2

                    ' Calculate distance between

                    If SegmentDistance(vec1(iVec1), vec1(iVec1 + 1), vec2(iVec2), vec2(iVec2 + 1)).Dist < tol Then
                        SearchIntersection = True
                        Exit For
                    End If

                Next
                ' The Exit For above leaves only the inner loop, so this check ends the outer one.
                If SearchIntersection = True Then
                    Exit For
                End If
            Next
        End Function

        ''' <summary>
        ''' STANDARD_TOL Intersection Check for 2D or 3D
        ''' </summary>
        ''' <param name="vec1">First List of 3D points</param>
        ''' <param name="vec2">Second List of 3D points</param>
        ''' <returns></returns>
        ''' <remarks>STANDARD_TOL precision up to 6 decimal places only consider the coodinates of dimension you are interested
        ''' in. If you only need to search intersection on the XY plane... don't set the Z value to Zeros, otherwise... well
        ''' note that only a distance below the tolerance counts, so it must stay above 0. </remarks>
        Public Function SearchIntersection(ByVal vec1 As List(Of Point3D), ByVal vec2 As List(Of Point3D)) As Boolean
            Return SearchIntersection(vec1, vec2, STANDARD_TOL)
        End Function

        ''' <summary>
        ''' Calculate the Closest Points between one segment of a vector and other segment of the other vector
        ''' </summary>
        ''' <param name="P0">First Point of the First Vector</param>
        ''' <param name="P1">Second Point of the First Vector</param>
        ''' <param name="Q0">First Point of the Second Vector</param>
        ''' <param name="Q1">Second Point of the Second Vector</param>
        ''' <returns>Instance of the SegResult class, where CPv and CP2 will contain the closest points
        ''' between the two vectors</returns>
        ''' <remarks>Link: http://www.softsurfer.com/Archive/algorithm_0106/algorithm_0106.htm</remarks>
        Private Function SegmentDistance(ByVal P0 As Point3D, ByVal P1 As Point3D, ByVal Q0 As Point3D,
        ByVal Q1 As Point3D) As SegResult

            ' The segments are P(s) = P0 + s·u and Q(t) = Q0 + t·v, with s and t in 0..1.
            Dim u As Point3D = P1.Subtract(P0)
            Dim v As Point3D = Q1.Subtract(Q0)
            Dim w As Point3D = P0.Subtract(Q0)
            Dim a As Double = u.DotProduct(u)
            Dim b As Double = u.DotProduct(v)
            Dim c As Double = v.DotProduct(v)
            Dim d As Double = u.DotProduct(w)
            Dim e As Double = v.DotProduct(w)
            Dim dd As Double = a * c - b * b
            Dim sc As Double, tc As Double

            ' compute the line parameters of the two closest points
            If Math.Abs(dd) < 0.000000000001 Then
                ' Parallel, or a segment of no length: P0 is put onto the second segment and that
                ' point back onto the first, so overlapping segments give distance 0.
                sc = 0.0
                tc = 0.0
                If c > 0 Then tc = System.Math.Max(0.0, System.Math.Min(1.0, e / c))
                If a > 0 Then sc = (b * tc - d) / a
            Else
                ' For (0,0)-(2,0) against (1,-1)-(1,1): a=4, b=0, c=4, d=-2, e=2, dd=16. This
                ' gives sc=tc=0.5, both points are (1,0), and the distance is 0.
                sc = (b * e - c * d) / dd
                tc = (a * e - b * d) / dd
            End If

            ' Clamping keeps both closest points on their segments instead of on the infinite
            ' lines.
            sc = System.Math.Max(0.0, System.Math.Min(1.0, sc))
            tc = System.Math.Max(0.0, System.Math.Min(1.0, tc))

            Dim CP1 As Point3D = P0.Add(u.ScalarMultiply(sc))
            Dim CP2 As Point3D = Q0.Add(v.ScalarMultiply(tc))
            Dim Dist As Double = CP1.Distance(CP2)

            Return New SegResult(CP1, CP2, Dist)

        End Function

    End Module
End Namespace
