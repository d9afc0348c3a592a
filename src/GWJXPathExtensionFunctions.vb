' Implements the format and lang XPath extension functions behind one class. GALBEDORXsltContext
' creates an instance for each resolved call with the argument counts, return type and name. The
' engine reads these through the IXsltContextFunction properties, and Invoke dispatches on the
' stored name. Both helpers accept a node-set or a plain value and work on its text.
Imports System
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Namespace SyroTec
''' <summary>
''' Custom XPath extension function that implements
''' the format and lang functions.
''' </summary>
''' <remarks></remarks>
Public Class GWJXPathExtensionFunctions
    Implements IXsltContextFunction
    ''' <summary>
    ''' The argument types the engine passed to ResolveFunction, handed back unchanged.
    ''' </summary>
    Private ReadOnly m_ArgTypes() As XPath.XPathResultType
    Private ReadOnly m_MinArgs As Integer
    Private ReadOnly m_MaxArgs As Integer
    Private ReadOnly m_ReturnType As XPath.XPathResultType
    Private ReadOnly m_FunctionName As String

    Public Sub New(ByVal MinArgs As Integer, ByVal MaxArgs As Integer, ByVal ReturnType As XPath.XPathResultType, ByVal ArgTypes() As XPath.XPathResultType, ByVal FunctionName As String)
        m_MinArgs = MinArgs
        m_MaxArgs = MaxArgs
        m_ReturnType = ReturnType
        m_ArgTypes = ArgTypes
        m_FunctionName = FunctionName
    End Sub

    Public ReadOnly Property ArgTypes() As XPath.XPathResultType() Implements Xsl.IXsltContextFunction.ArgTypes
        Get
            Return m_ArgTypes
        End Get
    End Property

    Public ReadOnly Property Maxargs() As Integer Implements Xsl.IXsltContextFunction.Maxargs
        Get
            Return m_MaxArgs
        End Get
    End Property

    Public ReadOnly Property Minargs() As Integer Implements Xsl.IXsltContextFunction.Minargs
        Get
            Return m_MinArgs
        End Get
    End Property

    Public ReadOnly Property ReturnType() As XPath.XPathResultType Implements Xsl.IXsltContextFunction.ReturnType
        Get
            Return m_ReturnType
        End Get
    End Property

    Public Function Invoke(ByVal Context As System.Xml.Xsl.XsltContext, ByVal Args() As Object, ByVal DocContext As System.Xml.XPath.XPathNavigator) As Object Implements Xsl.IXsltContextFunction.Invoke
        ' m_FunctionName is set by GALBEDORXsltContext.ResolveFunction. Unknown names return
        ' Nothing.
        Select Case m_FunctionName
            Case "format"
                ' Args(1) is the format string; Args(0) may be a node-set.
                Return Format(Args(0), Args(1).ToString)
            Case "lang"
                Return Language(Args(0))
            Case Else
                Return Nothing
        End Select
    End Function

    Private Function Format(ByVal valueObject As Object, ByVal formatString As String) As String
        Dim valueString As String
        ' For a node-set only the first node's text is used, through late-bound MoveNext and
        ' Current calls.
        If TypeOf valueObject Is XPathNodeIterator Then
            valueObject.MoveNext()
            valueString = valueObject.Current.ToString
        Else
            valueString = valueObject.ToString
        End If
        ' Non-numeric text and an empty format string pass through unchanged; otherwise the text
        ' goes through Testdezimal and Val, and the resulting Double is formatted with
        ' formatString, so a format of 0.00 yields two decimals.
        If IsNumeric(valueString) And (Not formatString.Equals("")) Then
            valueString = Val(Testdezimal(valueString)).ToString(formatString)
        End If
        Format = valueString
    End Function

    Private Function Language(ByVal valueObject As Object) As String
        Dim valueString As String
        If TypeOf valueObject Is XPathNodeIterator Then
            valueObject.MoveNext()
            valueString = valueObject.Current.ToString
        Else
            valueString = valueObject.ToString
        End If
        ' The text, taken the same way as in Format, is the key looked up in lang.
        Language = lang.getText(valueString)

    End Function
End Class
End Namespace
