Imports System.IO
Imports System.Reflection
Imports SolidWorks.Interop.sldworks
Imports SyroTec

''' <summary>
''' What the tests share: the add-in's settings, language and host as the add-in's start sets them,
''' in a user folder of the test run's own, and the answering of message boxes.
''' </summary>
Module TestEnvironment
    Public ReadOnly DataDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    Public ReadOnly UserDir As String = Path.Combine(Path.GetTempPath(), "eAssistantTests" & Process.GetCurrentProcess().Id)

    ''' <summary>Fresh shipped settings, the language they name and a new stand-in SolidWorks.</summary>
    Public Function Start() As SldWorks
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", UserDir)
        If Directory.Exists(UserDir) Then Directory.Delete(UserDir, True)
        XML.IniXML()
        InitLang(langtype)
        SW.SWApp = New SldWorks
        SW.sldwversion = 35
        Return SW.SWApp
    End Function

    Public Function DataFile(name As String) As String
        Return Path.Combine(DataDir, name)
    End Function

    ''' <summary>The document's features of one type, sub-features included, in tree order.</summary>
    Public Function FeaturesOfType(doc As ModelDoc2, typeName As String) As List(Of Feature)
        Return doc.AllFeatures().FindAll(Function(f) f.GetTypeName() = typeName)
    End Function

    ''' <summary>The calculation that SavedatatoCAD stored in the document, or Nothing.</summary>
    Public Function StoredCalculation(doc As ModelDoc2) As String
        For Each attribute In doc.Attributes
            Dim data As Parameter = attribute.GetParameter("GALBEDOR_eACalculation_Data")
            If data IsNot Nothing Then Return data.GetStringValue()
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs action and answers each message box it shows with answer; returns the texts shown.
    ''' </summary>
    Public Function Answering(answer As DialogResult, action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In Application.OpenForms
                                       Dim text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If text IsNot Nothing AndAlso form.Visible Then
                                           texts.Add(CStr(text.GetValue(form)))
                                           form.DialogResult = answer
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return texts
    End Function
End Module
