Imports System.Xml

Namespace SyroTec
''' <summary>
''' A shaft-hub profile (serrated or splined) as read from an HSJoint calculation. Lengths in mm.
''' </summary>
Class ClProfil
    ''' <summary>1 = serrated, 2 = splined, as the calculation's geometry element says.</summary>
    Public typ As Integer
    Public z As Integer        ' number of teeth (splines)
    Public d_a As Double       ' tip diameter of the shaft
    Public d_f As Double       ' root diameter of the shaft, the bore of the hub
    Public B As Double         ' width of a straight-sided spline (splined only)
    Public D2 As Double        ' outer diameter of the hub
    Public ltr As Double       ' load-bearing length of the joint
    Public XML_Data As XmlDocument

    ''' <summary>
    ''' Reads the "geometry" element. True only when its typ is the one asked for.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As XmlDocument, ByRef hstype As Short) As Boolean
        Dim geometry As XmlNode = objCalcXML.GetElementsByTagName("geometry").Item(0)
        If geometry Is Nothing Then Return False
        typ = CInt(XML.GetAttrValuedbl(geometry, "typ"))
        If typ <> hstype Then Return False
        ' The value is read as a Double and rounded to the nearest whole number on assignment.
        z = XML.GetAttrValuedbl(geometry, "z")
        d_a = XML.GetAttrValuedbl(geometry, "d_a")
        d_f = XML.GetAttrValuedbl(geometry, "d_f")
        B = XML.GetAttrValuedbl(geometry, "B")
        D2 = XML.GetAttrValuedbl(geometry, "D2")
        ltr = XML.GetAttrValuedbl(geometry, "ltr")
        XML_Data = objCalcXML
        Return True
    End Function
End Class
End Namespace
