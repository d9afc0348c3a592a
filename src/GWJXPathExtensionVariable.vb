Imports System.Xml
Namespace SyroTec
''' <summary>
''' Custom XSLT context variable whose value is read from the
''' argument list of the context when it is evaluated.
''' </summary>
''' <remarks></remarks>
Public Class GWJXPathExtensionVariable
    Implements Xsl.IXsltContextVariable

    Private m_Prefix As String
    Private m_VarName As String


    Public Sub New(ByVal Prefix As String, ByVal VarName As String)
        m_Prefix = Prefix
        m_VarName = VarName
    End Sub

    Public Function Evaluate(ByVal Context As System.Xml.Xsl.XsltContext) As Object Implements System.Xml.Xsl.IXsltContextVariable.Evaluate
        ' The value is read at evaluation time. The cast throws if the context is not a
        ' GALBEDORXsltContext. The prefix is passed as the namespace URI, and it is always empty for
        ' variables created by ResolveVariable.
        Return CType(Context, GALBEDORXsltContext).ArgList.GetParam(m_VarName, m_Prefix)
    End Function

    Public ReadOnly Property IsLocal() As Boolean Implements System.Xml.Xsl.IXsltContextVariable.IsLocal
        Get
            ' Reports a global, non-parameter variable of any type.
            Return False
        End Get
    End Property

    Public ReadOnly Property IsParam() As Boolean Implements System.Xml.Xsl.IXsltContextVariable.IsParam
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property VariableType() As System.Xml.XPath.XPathResultType Implements System.Xml.Xsl.IXsltContextVariable.VariableType
        Get
            Return XPath.XPathResultType.Any
        End Get
    End Property

End Class
End Namespace
