#Region "Imports"

Imports System.Runtime.InteropServices


Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst

Imports Microsoft.Win32

#End Region

Namespace SyroTec.SWSKAddin

<Guid("B99B48C7-F8FF-400e-B874-AC0C5C83DF8A")> _
Partial Public Class SWSKAddin
  Implements SwAddin

#Region "Local Variables"

    Private WithEvents iSwApp As SldWorks

    Private addinID As Integer

#End Region

    Public Sub New()
    End Sub

#Region "SolidWorks Registration"

  <ComRegisterFunction()> _
  Public Shared Sub RegisterFunction(ByVal t As System.Type)

    Dim hklm As Microsoft.Win32.RegistryKey
    Dim hkcu As Microsoft.Win32.RegistryKey
    Dim guid As String

    ' The GUID comes from the class's Guid attribute and ToString gives it lowercase without
    ' braces, so braces are added, e.g. {b99b48c7-f8ff-400e-b874-ac0c5c83df8a}.
    guid = t.GUID.ToString
    hklm = Microsoft.Win32.Registry.LocalMachine
    hkcu = Microsoft.Win32.Registry.CurrentUser

    Dim keyname As String
    keyname = "SOFTWARE\SolidWorks\Addins\{" + guid + "}"
    ' Writing under LocalMachine needs administrator rights; an existing key is reopened and its
    ' values overwritten.
    Dim addinkey As Microsoft.Win32.RegistryKey = hklm.CreateSubKey(keyname)
    ' Nothing sets the key's unnamed default value.
    addinkey.SetValue(Nothing, 0)
    addinkey.SetValue("Description", "eAssistant / TBK CAD-PlugIn - SolidWorks")
    addinkey.SetValue("Title", "eAssistant / TBK")

    keyname = "Software\SolidWorks\AddInsStartup\{" + guid + "}"
    Dim addinkey2 As Microsoft.Win32.RegistryKey = hkcu.CreateSubKey(keyname)
    addinkey2.SetValue(Nothing, 0)

  End Sub

  <ComUnregisterFunction()> _
  Public Shared Sub UnregisterFunction(ByVal t As System.Type)

    Dim hklm As Microsoft.Win32.RegistryKey
    Dim hkcu As Microsoft.Win32.RegistryKey
    Dim guid As String

    guid = t.GUID.ToString()
    hklm = Microsoft.Win32.Registry.LocalMachine
    hkcu = Microsoft.Win32.Registry.CurrentUser

    ' Both deletes share one Try, so if the machine key is missing or access is denied, the user
    ' key stays and no error surfaces.
    Try
      Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" & guid & "}"
      hklm.DeleteSubKeyTree(keyname)

      keyname = "Software\SolidWorks\AddInsStartup\{" & guid & "}"
      hkcu.DeleteSubKeyTree(keyname)

    Catch e As Exception

    End Try

  End Sub

#End Region

End Class

End Namespace
