Imports System.Xml

Namespace SyroTec
''' <summary>
''' A shaft as read from a shaft calculation: its outer segments and its bore (hollow) segments, in
''' file order.
''' </summary>
Class ClShaft
    Private segments As New List(Of ClShaftSegment)
    Private hollowSegments As New List(Of ClShaftSegment)
    Public XML_Data As XmlDocument
    Public id As String

    ''' <summary>
    ''' Reads the "Segment" and "HollowSegment" elements and the id of "userInfo". True when the
    ''' shaft has at least one segment; only then is the document kept.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As XmlDocument) As Boolean
        segments = ReadSegments(objCalcXML.GetElementsByTagName("Segment"))
        hollowSegments = ReadSegments(objCalcXML.GetElementsByTagName("HollowSegment"))
        Dim nodes As XmlNodeList = objCalcXML.GetElementsByTagName("userInfo")
        If nodes(0) IsNot Nothing Then id = XML.GetAttrValue(nodes(0), "id")
        If segments.Count > 0 Then XML_Data = objCalcXML
        Return segments.Count > 0
    End Function

    Private Function ReadSegments(ByVal nodes As XmlNodeList) As List(Of ClShaftSegment)
        Dim result As New List(Of ClShaftSegment)
        For Each node As XmlNode In nodes
            Dim segment As New ClShaftSegment
            segment.SegmentS = New Double() {XML.GetAttrValuedbl(node, "length"), XML.GetAttrValuedbl(node, "ID"), XML.GetAttrValuedbl(node, "diameter_1"), XML.GetAttrValuedbl(node, "diameter_2")}
            result.Add(segment)
        Next
        Return result
    End Function

    Public Function CountSegments() As Integer
        Return segments.Count
    End Function

    Public Function GetSegment(ByVal index As Integer) As ClShaftSegment
        Return segments(index)
    End Function

    Public Function CountHollowSegments() As Integer
        Return hollowSegments.Count
    End Function

    Public Function GetHollowSegment(ByVal index As Integer) As ClShaftSegment
        Return hollowSegments(index)
    End Function
End Class
End Namespace
