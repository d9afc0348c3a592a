' Loads the XML data of one of three objects, chosen by a type code, into the shared
' xPathNavigator and evaluates single XPath expressions against it. The same codes select the same
' object in InitXPathNavigator and ReplaceControlCharacter: 2 selects bevelgear, 7 selects hirth,
' and 0, 1, 3 to 6 and 8 select gear. ReplaceControlCharacter substitutes that object's
' replacement strings for %n% placeholders in an expression. GetValueFromXpath then reduces the
' result to one string.
Imports System
Imports System.Collections.Hashtable
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Xml.Serialization
Imports Microsoft.Win32

Namespace SyroTec
Partial Module SW

#Region "SW functions"
    ''' <summary>
    ''' Any code outside the mapped set leaves xPathNavigator Nothing, so later evaluations return
    ''' "xPathError".
    ''' </summary>
    Sub InitXPathNavigator(ByRef typ As Integer)
        Dim XMLData As String
        Dim tempStream As Stream

        'It's necessary for XPathDocument() to create output stream!
        Select Case typ
            Case 0, 1, 3, 4, 5, 6, 8
                XMLData = gear.XML_Data.OuterXml
            Case 7
                XMLData = hirth.XML_Data.OuterXml
            Case 2
                XMLData = bevelgear.XML_Data.OuterXml
            Case Else
                XMLData = Nothing
        End Select

        If Not XMLData Is Nothing Then
            tempStream = New MemoryStream
            Dim writer As New StreamWriter(tempStream, System.Text.Encoding.UTF8)
            writer.Write(XMLData)
            writer.Flush()
            ' Rewinding is required; without it XPathDocument would start reading at the end of
            ' the written data and find no content.
            tempStream.Position = 0

            ' Create the XPathDocument and its navigator
            Dim doc As New XPathDocument(tempStream)
            ' The streams can be closed here because XPathDocument has already loaded the whole
            ' document in its constructor.
            writer.Close()
            tempStream.Close()

            xPathNavigator = doc.CreateNavigator()
        Else
            xPathNavigator = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Number and Boolean results are converted implicitly to the String return type; a true
    ''' condition returns "True".
    ''' </summary>
    Function GetValueFromXpath(ByRef xPathNavigator As XPathNavigator, ByRef xPath As String) As String
        Dim xslArg As XsltArgumentList = New XsltArgumentList()

        ' Compile raises an exception on invalid syntax instead of returning Nothing, so a
        ' malformed expression never reaches the "xPathError" branch.
        Dim expression As XPathExpression = XPathExpression.Compile(xPath)

        ' Both parameters are registered with empty values and are passed only to the custom
        ' context.
        xslArg.AddParam("format", "", "")
        xslArg.AddParam("lang", "", "")
        Dim ctx As GALBEDORXsltContext = New GALBEDORXsltContext(New System.Xml.NameTable, xslArg)
        ' Expressions with the galbedorXpath prefix resolve through this context, which is set
        ' before evaluation.
        ctx.AddNamespace("galbedorXpath", "http://galbedorXpathExtensions")
        expression.SetContext(ctx)

        'Single xpath value
        If Not expression Is Nothing And Not xPathNavigator Is Nothing Then
            Select Case expression.ReturnType
                Case XPathResultType.Number
                    Return xPathNavigator.Evaluate(expression)
                Case XPathResultType.NodeSet
                    ' Only the first node of the set is returned; an empty set gives an empty value.
                    Dim nodeIterator As XPathNodeIterator = xPathNavigator.Select(expression)
                    If Not nodeIterator.MoveNext() Then Return ""
                    ' ToString on the current navigator gives the node's string value, for example
                    ' an element's text.
                    Return nodeIterator.Current.ToString
                Case XPathResultType.Boolean
                    If xPathNavigator.Evaluate(expression) Then Return True Else Return False
                Case XPathResultType.String
                    Return xPathNavigator.Evaluate(expression)
                Case Else
                    Return "xPathError"
            End Select
        Else
            Return "xPathError"
        End If
    End Function

    ''' <summary>
    ''' Because xPath is ByRef, the caller's variable is overwritten with the result too.
    ''' </summary>
    Public Function ReplaceControlCharacter(ByRef xPath As String, ByRef typ As Integer) As String
        Select Case typ
            Case 0, 1, 3, 4, 5, 6, 8
                ' Without a null check, a Nothing replacement removes the placeholder; "a%0%b"
                ' becomes "ab".
                If xPath.Contains("%0%") Then xPath = xPath.Replace("%0%", gear.steuerungszeichen0Replacement)
                If xPath.Contains("%1%") Then
                    If Not gear.steuerungszeichen1Replacement Is Nothing Then
                        xPath = xPath.Replace("%1%", gear.steuerungszeichen1Replacement)
                    Else
                        ' The whole expression becomes the XPath empty-string literal, so it later
                        ' evaluates to an empty string whatever else it contained.
                        xPath = "''"
                    End If
                End If
                If xPath.Contains("%2%") Then
                    If Not gear.steuerungszeichen2Replacement Is Nothing Then
                        xPath = xPath.Replace("%2%", gear.steuerungszeichen2Replacement)
                    Else
                        xPath = "''"
                    End If
                End If
                If xPath.Contains("%3%") Then xPath = xPath.Replace("%3%", gear.steuerungszeichen3Replacement)
                If xPath.Contains("%4%") Then
                    If Not gear.steuerungszeichen4Replacement Is Nothing Then
                        xPath = xPath.Replace("%4%", gear.steuerungszeichen4Replacement)
                    Else
                        xPath = "''"
                    End If
                End If
            ' Hirth and bevel gear expressions support only %0% and %1%, with no Nothing check.
            Case 7
                If xPath.Contains("%0%") Then xPath = xPath.Replace("%0%", hirth.steuerungszeichen0Replacement)
                If xPath.Contains("%1%") Then xPath = xPath.Replace("%1%", hirth.steuerungszeichen1Replacement)
            Case 2
                If xPath.Contains("%0%") Then xPath = xPath.Replace("%0%", bevelgear.steuerungszeichen0Replacement)
                If xPath.Contains("%1%") Then xPath = xPath.Replace("%1%", bevelgear.steuerungszeichen1Replacement)
        End Select
        ' Codes matching no case return the expression unchanged.
        Return xPath
    End Function

#End Region

End Module
End Namespace
