' Loads part parameters from an XML document into the module object that matches the calculation
' type, and reports whether that load worked. The document comes either from XML.LoadXML with
' calcfile and the type, or is parsed from the caller's own text. Each known type name is routed
' to one SetData call: most gear kinds share gear.SetData, while shaft, profil, bevelgear and
' hirth have their own. Any runtime error jumps to a handler that shows a message box and returns
' False.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Imports System.Math
Imports System.IO.StringReader
Imports System.Xml

Imports System.Runtime.InteropServices

Imports System.Security.Principal

Namespace SyroTec

Module data

    ''' <summary>
    ''' The default "---" means no XML text was given. idxnumber is passed to every SetData call
    ''' except shaft's.
    ''' </summary>
    Function PartDataFile(ByRef StrCalctype As String, Optional ByRef idxnumber As Short = 0, Optional ByRef xmlStr As String = "---") As Boolean
        Dim xmldoc As XmlDocument = Nothing
        ' The result is set True only after a matching SetData call returns True, so every early
        ' exit reports failure.
        PartDataFile = False

        On Error GoTo PartDatenerror
        If xmlStr = "---" Then
            xmldoc = XML.LoadXML(calcfile, StrCalctype)
        ElseIf xmlStr <> "---" Then
            xmldoc = New XmlDocument
            xmldoc.LoadXml(xmlStr)
        End If

        ' A document that failed to load ends with False and shows no message box.
        If IsNothing(xmldoc) Then
            Exit Function
        End If

        '=======================================================================
        '===                   GEARDATA        Werte laden                   ===
        '=======================================================================
        Select Case StrCalctype
            Case "GearPair"
                If Not gear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "PlanetaryGearTrain"
                If Not gear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "Shaft"
                If Not shaft.SetData(xmldoc) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "HSJoint"
                If Not profil.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "Zahnwelle"
                If Not gear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "BevelGearPair"
                If Not bevelgear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "GearRack"
                If Not gear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "ExternalGear"
                If Not gear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "InternalGear"
                If Not gear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "GearTrain3"
                If Not gear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "GearTrain4"
                If Not gear.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            Case "Hirth"
                If Not hirth.SetData(xmldoc, idxnumber) Then
                    Exit Function
                End If
                PartDataFile = True
            ' An unknown type name returns False without touching any data object.
            Case Else
                Exit Function
        End Select
        Exit Function

PartDatenerror:
        ' Errors such as malformed xmlStr text land here, and the result stays False after the
        ' message.
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, msgboxHeadline)
        Exit Function
    End Function

End Module
End Namespace
