' Supplies an XsltContext that resolves the extension functions format and lang, and the variables
' of the same names, during XPath evaluation. ResolveFunction returns a GWJXPathExtensionFunctions
' instance that remembers the name and dispatches on it in Invoke. ResolveVariable returns a
' GWJXPathExtensionVariable that reads its value from ArgList when evaluated. The argument list
' comes from the two-argument constructor, so the parameterless one leaves variables without a
' source.
Imports System
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl

Namespace SyroTec
''' <summary>
''' Custom Xslt Context used to find custom function #lang(string) and #format(string,string).
''' The function name and args are passed to <see cref="GWJXPathExtensionFunctions"/>
''' </summary>
''' <remarks></remarks>
Friend Class GALBEDORXsltContext
    Inherits XsltContext

    Private Const ExtensionsNamespaceUri As String = "http://galbedorXpathExtensions"
    Private m_ArgList As XsltArgumentList

    Sub New()
    End Sub

    Sub New(ByVal NT As NameTable, ByVal Args As XsltArgumentList)
        MyBase.New(NT)
        m_ArgList = Args
    End Sub

    ''' <summary>
    ''' Reports every pair of documents as equal in order.
    ''' </summary>
    Public Overrides Function CompareDocument(ByVal BaseUri As String, ByVal NextBaseUri As String) As Integer
        Return 0

    End Function

    Public Overrides Function PreserveWhitespace(ByVal Node As System.Xml.XPath.XPathNavigator) As Boolean
        Return (False)

    End Function

    Public Overrides Function ResolveFunction(ByVal Prefix As String, ByVal Name As String, ByVal ArgTypes() As System.Xml.XPath.XPathResultType) As System.Xml.Xsl.IXsltContextFunction
        ' Functions resolve only when the prefix maps to the extension namespace constant; format
        ' takes exactly two arguments, lang exactly one, and other names return Nothing.
        If Me.LookupNamespace(Prefix) = ExtensionsNamespaceUri Then
            Select Case Name
                Case "format"
                    Return (New GWJXPathExtensionFunctions(2, 2, XPathResultType.Number, ArgTypes, "format"))
                Case "lang"
                    Return (New GWJXPathExtensionFunctions(1, 1, XPathResultType.String, ArgTypes, "lang"))
                Case Else
                    Return Nothing
            End Select
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function ResolveVariable(ByVal Prefix As String, ByVal Name As String) As System.Xml.Xsl.IXsltContextVariable
        ' Any non-empty prefix throws, so only unprefixed format and lang variables resolve; other
        ' names return Nothing.
        If ((Me.LookupNamespace(Prefix) = ExtensionsNamespaceUri) OrElse (Len(Prefix) > 0)) Then
            Throw New XPathException(String.Format("Variable '{0}:{1}' is not defined.", Prefix, Name))
        Else
            Dim param As IXsltContextVariable

            Select Case Name
                Case "format"
                    param = New GWJXPathExtensionVariable(Prefix, Name)
                Case "lang"
                    param = New GWJXPathExtensionVariable(Prefix, Name)
                Case Else
                    param = Nothing
            End Select

            Return param
        End If
    End Function

    Public Overrides ReadOnly Property Whitespace() As Boolean
        Get
            Return (True)
        End Get
    End Property

    Public ReadOnly Property ArgList() As System.Xml.Xsl.XsltArgumentList
        Get
            Return Me.m_ArgList
        End Get
    End Property
End Class
End Namespace
