Imports System.Xml

Namespace SyroTec
''' <summary>
''' A shaft-hub profile (serrated or splined) as read from an HSJoint calculation.
''' </summary>
Class ClProfil
    ''' <summary>1 = serrated, 2 = splined, as the calculation's geometry element says.</summary>
    Public typ As Integer

    ''' <summary>
    ''' Reads the "geometry" element. True only when its typ is the one asked for.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As XmlDocument, ByRef hstype As Short) As Boolean
        Dim geometry As XmlNode = objCalcXML.GetElementsByTagName("geometry").Item(0)
        If geometry Is Nothing Then Return False
        typ = CInt(XML.GetAttrValuedbl(geometry, "typ"))
        Return typ = hstype
    End Function
End Class
End Namespace
