Namespace SyroTec
''' <summary>
''' One shaft or bore segment. SegmentS holds 0 = length in mm, 1 = ID, 2 = diameter at the left
''' end in mm, 3 = diameter at the right end in mm.
''' </summary>
Class ClShaftSegment
    Public SegmentS(3) As Double

    Public ReadOnly Property SegLength() As Double
        Get
            SegLength = SegmentS(0)
        End Get
    End Property

    Public ReadOnly Property SegID() As Integer
        Get
            SegID = CInt(SegmentS(1))
        End Get
    End Property

    Public ReadOnly Property SegD1() As Double
        Get
            SegD1 = SegmentS(2)
        End Get
    End Property

    Public ReadOnly Property SegD2() As Double
        Get
            SegD2 = SegmentS(3)
        End Get
    End Property
End Class
End Namespace
