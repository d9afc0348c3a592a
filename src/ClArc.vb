' Models a circular arc by center, start, end and turn direction, computing the center from the
' construction input. Constructors set isArc only when the bisector and line intersections they
' request return a point, so callers such as ClArcs test isArc first. The chaining constructor
' puts the new center on the previous arc's radius line at its end point so that arcs join. The
' angle methods read the points counterclockwise whatever the direction.
Namespace SyroTec
Class ClArc
    ''' <summary>
    ''' Constructors set this only after finding a center, and they assign start and end together
    ''' with it.
    ''' </summary>
    Private isArcOfCircle As Boolean = False
    Private centerP As SyroTec.ClGearPoint = Nothing
    Private startP As SyroTec.ClGearPoint = Nothing
    Private endP As SyroTec.ClGearPoint = Nothing
    Private ccwDir As Boolean = True

    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal centerPoint As SyroTec.ClGearPoint, ByVal startPoint As SyroTec.ClGearPoint, ByVal endPoint As SyroTec.ClGearPoint, ByVal ccw As Boolean)
        ' The given center only fixes a line through it and the start point; the stored center is
        ' where the start-end bisector meets that line.
        MyClass.New(startPoint, endPoint, ccw, centerPoint, startPoint)
    End Sub

    Sub New(ByVal preArc As SyroTec.ClArc, ByVal endPoint As SyroTec.ClGearPoint)
        ' Starts at the previous end and seeks the center on the line through the previous end and
        ' previous center.
        MyClass.New(preArc.endPoint, endPoint, preArc.ccw, New SyroTec.ClLine(preArc.endPoint, preArc.centerPoint))
        ' Both centers lie on that line, so the start's angle differs beyond 1e-6 only when the
        ' new center sits on the far side; the curve then bends the other way, and Me.ccw,
        ' inherited from preArc, is flipped.
        If Me.isArcOfCircle AndAlso Not (Math.Abs(Me.startPoint.angle(preArc.centerPoint) - Me.startPoint.angle(Me.centerPoint)) < (1.0E-06)) Then
            Me.ccw = Not ccw
        End If
    End Sub

    Sub New(ByVal startPoint As SyroTec.ClGearPoint, ByVal endPoint As SyroTec.ClGearPoint, ByVal ccw As Boolean, ByVal line As SyroTec.ClLine)
        MyBase.New()

        Dim line1 As SyroTec.ClLine = Nothing

        line1 = startPoint.bisectorSide(endPoint)
        ' When bisectorSide or intersection yields Nothing, isArc stays False and start and end
        ' remain Nothing.
        If Not (line1 Is Nothing) Then
            Me.centerP = line1.intersection(line)

            If Not (Me.centerPoint Is Nothing) Then
                Me.isArcOfCircle = True
                Me.startP = startPoint
                Me.endP = endPoint
                Me.ccwDir = ccw
            End If
        End If
    End Sub

    Sub New(ByVal startPoint As SyroTec.ClGearPoint, ByVal endPoint As SyroTec.ClGearPoint, ByVal ccw As Boolean, ByVal linePoint1 As SyroTec.ClGearPoint, ByVal linePoint2 As SyroTec.ClGearPoint)
        MyClass.new(startPoint, endPoint, ccw, New SyroTec.ClLine(linePoint1, linePoint2))
    End Sub

    Sub New(ByVal startPoint As SyroTec.ClGearPoint, ByVal midPoint As SyroTec.ClGearPoint, ByVal endPoint As SyroTec.ClGearPoint)
        MyBase.New()

        Dim line1 As SyroTec.ClLine = Nothing
        Dim line2 As SyroTec.ClLine = Nothing
        Dim angleTest1 As Double
        Dim angleTest2 As Double
        Dim angleTest3 As Double

        line1 = startPoint.bisectorSide(midPoint)
        line2 = endPoint.bisectorSide(midPoint)
        If ((Not (line1 Is Nothing)) And (Not (line2 Is Nothing))) Then
            ' The center is where the start-mid and end-mid bisectors meet.
            Me.centerP = line1.intersection(line2)

            If Not (Me.centerPoint Is Nothing) Then
                Me.isArcOfCircle = True
                Me.startP = startPoint
                Me.endP = endPoint

                angleTest1 = startPoint.angle(Me.centerPoint)
                angleTest2 = midPoint.angle(Me.centerPoint)
                angleTest3 = endPoint.angle(Me.centerPoint)

                ' Counterclockwise when the angles rise from start to mid to end, or wrap past the
                ' angle origin with start above end: 300, 350, 20 and 300, 10, 20 count as
                ' counterclockwise, while 20, 350, 300 counts as clockwise.
                If (angleTest1 < angleTest2) And (angleTest2 < angleTest3) Then
                    Me.ccwDir = True
                ElseIf (((angleTest1 < angleTest2) And (angleTest2 > angleTest3)) Or ((angleTest1 > angleTest2) And (angleTest2 < angleTest3))) And (angleTest1 > angleTest3) Then
                    Me.ccwDir = True
                Else
                    Me.ccwDir = False
                End If
            End If
        End If
    End Sub

    Public Property isArc() As Boolean
        Get
            isArc = Me.isArcOfCircle
        End Get
        Set(ByVal Value As Boolean)
            Me.isArcOfCircle = Value
        End Set
    End Property
    Public Property centerPoint() As SyroTec.ClGearPoint
        Get
            centerPoint = Me.centerP
        End Get
        Set(ByVal Value As SyroTec.ClGearPoint)
            Me.centerP = Value
        End Set
    End Property
    Public Property startPoint() As SyroTec.ClGearPoint
        Get
            startPoint = Me.startP
        End Get
        Set(ByVal Value As SyroTec.ClGearPoint)
            Me.startP = Value
        End Set
    End Property
    Public Property endPoint() As SyroTec.ClGearPoint
        Get
            endPoint = Me.endP
        End Get
        Set(ByVal Value As SyroTec.ClGearPoint)
            Me.endP = Value
        End Set
    End Property
    Public Property ccw() As Boolean
        Get
            ccw = Me.ccwDir
        End Get
        Set(ByVal Value As Boolean)
            Me.ccwDir = Value
        End Set
    End Property

    Public Function mirrorY() As SyroTec.ClArc
        Dim tmpArc As New SyroTec.ClArc


        mirrorY = tmpArc

        ' A failed arc yields an empty arc. Negating x reverses orientation, so start and end swap
        ' while ccw is kept.
        If Me.isArcOfCircle = True Then
            tmpArc.isArc = Me.isArcOfCircle
            tmpArc.centerPoint = New SyroTec.ClGearPoint((-1) * Me.centerPoint.xCoord, Me.centerPoint.yCoord)
            tmpArc.startPoint = New SyroTec.ClGearPoint((-1) * Me.endPoint.xCoord, Me.endPoint.yCoord)
            tmpArc.endPoint = New SyroTec.ClGearPoint((-1) * Me.startPoint.xCoord, Me.startPoint.yCoord)
            tmpArc.ccw = Me.ccwDir
            mirrorY = tmpArc
        End If

    End Function

    Public Function getStartAngle() As Double
        ' Returns 0 if a point is missing; clockwise arcs report the end point's angle, so the
        ' span always runs counterclockwise.
        If (Me.centerPoint IsNot Nothing) And (Me.startPoint IsNot Nothing) And (Me.endPoint IsNot Nothing) Then
            If Me.ccw = True Then
                getStartAngle = Me.startPoint.angle(Me.centerPoint)
            Else
                getStartAngle = Me.endPoint.angle(Me.centerPoint)
            End If
        End If
    End Function

    Public Function getEndAngle() As Double

        If (Me.centerPoint IsNot Nothing) And (Me.startPoint IsNot Nothing) And (Me.endPoint IsNot Nothing) Then
            If Me.ccw = True Then
                getEndAngle = Me.endPoint.angle(Me.centerPoint)
            Else
                getEndAngle = Me.startPoint.angle(Me.centerPoint)
            End If
        End If
    End Function

    Public Function getSweepAngle() As Double
        If (Me.centerPoint IsNot Nothing) And (Me.startPoint IsNot Nothing) And (Me.endPoint IsNot Nothing) Then
            Dim startAngle As Double = Me.getStartAngle()
            Dim endAngle As Double = Me.getEndAngle()

            ' Start 350 and end 10 wrap to 360 - 350 + 10 = 20; equal angles give 0, not a full
            ' circle.
            If startAngle <= endAngle Then
                getSweepAngle = endAngle - startAngle
            Else
                getSweepAngle = 360 - startAngle + endAngle
            End If
        End If
    End Function

    Public Function getRadius() As Double
        ' Fails with a null reference when there is no center.
        getRadius = Me.centerPoint.distance(Me.startPoint)
    End Function

End Class

End Namespace
