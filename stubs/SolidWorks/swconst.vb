' Stand-in for the SolidWorks constants (SolidWorks.Interop.swconst): the enumerations and the
' members that the add-in names. Not the product's library; written from the add-in's calls.
Namespace SolidWorks.Interop.swconst

    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swSelectType_e
        swSelNOTHING = 0
        swSelEDGES = 1
        swSelFACES = 2
        swSelDATUMPLANES = 4
        swSelDATUMAXES = 5
        swSelATTRIBUTES = 8
        swSelSKETCHES = 9
        swSelSKETCHSEGS = 10
        swSelSKETCHPOINTS = 11
        swSelDRAWINGVIEWS = 12
        swSelDIMENSIONS = 14
        swSelNOTES = 15
        swSelSHEETS = 19
        swSelFEATURES = 22
        swSelEXTSKETCHPOINTS = 25
        swSelANNOTATIONTABLES = 98
    End Enum

    Public Enum swSketchSegments_e
        swSketchLINE = 0
        swSketchARC = 1
        swSketchSPLINE = 3
    End Enum

    Public Enum swParamType_e
        swParamTypeDouble = 1
        swParamTypeInteger = 2
        swParamTypeString = 3
    End Enum

    Public Enum swInConfigurationOpts_e
        swThisConfiguration = 1
        swAllConfiguration = 2
        swSpecifyConfiguration = 3
    End Enum

    Public Enum swBodyType_e
        swAllBodies = -1
        swSolidBody = 0
        swSheetBody = 1
    End Enum

    Public Enum swSelectOption_e
        swSelectOptionDefault = 0
    End Enum

    Public Enum swUserPreferenceToggle_e
        swInputDimValOnCreate = 10
        swDisplayTemporaryAxes = 20
    End Enum

    Public Enum swUserPreferenceStringValue_e
        swDefaultTemplatePart = 8
        swDefaultTemplateDrawing = 10
    End Enum

    Public Enum swUpAxisFlyout_e
        swUpAxisFlyout_Y = 0
        swUpAxisFlyout_Z = 1
    End Enum

    Public Enum swEndConditions_e
        swEndCondBlind = 0
        swEndCondThroughAll = 1
    End Enum

    Public Enum swStartConditions_e
        swStartSketchPlane = 0
    End Enum

    Public Enum swRefPlaneReferenceConstraints_e
        swRefPlaneReferenceConstraint_Distance = 8
    End Enum

    Public Enum swTextJustification_e
        swTextJustificationNone = 0
        swTextJustificationLeft = 1
        swTextJustificationCenter = 2
        swTextJustificationRight = 3
    End Enum

    Public Enum swTableRowColChange_e
        swTableRowColChange_TableSizeCanChange = 0
    End Enum

    Public Enum swBOMConfigurationAnchorType_e
        swBOMConfigurationAnchor_TopLeft = 1
    End Enum

End Namespace
