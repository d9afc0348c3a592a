Namespace SyroTec
''' <summary>
''' A point of a gear profile in the plane. PointK holds the coordinates as an array (x, y); the
''' setter copies the values, so the caller may reuse its array.
''' </summary>
Class ClGearPoint
    Public x As Double
    Public y As Double

    Sub New()
    End Sub

    Sub New(ByVal x As Double, ByVal y As Double)
        Me.x = x
        Me.y = y
    End Sub

    Public Property PointK() As Double()
        Get
            PointK = New Double() {x, y}
        End Get
        Set(ByVal Value As Double())
            x = Value(0)
            y = Value(1)
        End Set
    End Property

    Public ReadOnly Property xCoord() As Double
        Get
            xCoord = x
        End Get
    End Property

    Public ReadOnly Property yCoord() As Double
        Get
            yCoord = y
        End Get
    End Property

    Public Function distance(ByVal point As ClGearPoint) As Double
        distance = Math.Sqrt((x - point.x) ^ 2 + (y - point.y) ^ 2)
    End Function

    ''' <summary>
    ''' Direction of this point seen from center, in degrees from 0 up to 360.
    ''' </summary>
    Public Function angle(ByVal center As ClGearPoint) As Double
        angle = Math.Atan2(y - center.y, x - center.x) * 180 / Math.PI
        If angle < 0 Then angle = angle + 360
    End Function

    ''' <summary>
    ''' The perpendicular bisector of this point and point, or Nothing when both are the same.
    ''' </summary>
    Public Function bisectorSide(ByVal point As ClGearPoint) As ClLine
        Dim mx As Double = (x + point.x) / 2
        Dim my As Double = (y + point.y) / 2
        If distance(point) = 0 Then
            bisectorSide = Nothing
        ElseIf y = point.y Then
            bisectorSide = New ClLine(mx, Double.PositiveInfinity, 0)
        ElseIf x = point.x Then
            bisectorSide = New ClLine(0, 0, my)
        Else
            Dim m As Double = -(point.x - x) / (point.y - y)
            bisectorSide = New ClLine(0, m, my - m * mx)
        End If
    End Function
End Class
End Namespace
