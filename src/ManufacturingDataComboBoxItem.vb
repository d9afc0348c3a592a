Namespace SyroTec
    Public Class ManufacturingDataComboBoxItem

        ' this class is used to combine FullFileName (which is hidden) and Description (which is displayed)

        Private langKey As String
        Private filename As String

        Public Sub New(ByVal fileName As String, ByVal langKey As Object)
            Me.filename = fileName
            Me.langKey = langKey
        End Sub

        ' this method is overridden to display the text in the combo box
        Public Overrides Function ToString() As String
            ' The displayed text is looked up anew on every call, so it follows the current
            ' language.
            Return Allgemeines.lang.getText(langKey)
        End Function

        Public Function GetFileName() As String
            Return filename
        End Function

    End Class
End Namespace
