Namespace SyroTec
''' <summary>
''' A point or vector in space, with the vector operations the intersection check uses.
''' </summary>
Public Class Point3D
    Public x As Double
    Public y As Double
    Public z As Double

    Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub

    ''' <summary>
    ''' Each operation builds a new point and leaves both operands unchanged.
    ''' </summary>
    Public Function Add(ByVal p As Point3D) As Point3D
        Return New Point3D(x + p.x, y + p.y, z + p.z)
    End Function

    Public Function Subtract(ByVal p As Point3D) As Point3D
        Return New Point3D(x - p.x, y - p.y, z - p.z)
    End Function

    Public Function ScalarMultiply(ByVal s As Double) As Point3D
        Return New Point3D(x * s, y * s, z * s)
    End Function

    Public Function DotProduct(ByVal p As Point3D) As Double
        Return x * p.x + y * p.y + z * p.z
    End Function

    ''' <summary>
    ''' The distance is the square root of the difference vector dotted with itself. For example,
    ''' (0,0,0) to (3,4,0) gives d = (-3,-4,0), a dot product of 25 and a result of 5.
    ''' </summary>
    Public Function Distance(ByVal p As Point3D) As Double
        Dim d As Point3D = Subtract(p)
        Return Math.Sqrt(d.DotProduct(d))
    End Function
End Class
End Namespace
