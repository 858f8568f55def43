' Stand-in for the SolidWorks API (SolidWorks.Interop.swconst): SolidWorks is a CAD host and is
' not rebuilt. Only the values that NorteTro uses.
Namespace SolidWorks.Interop.swconst

    Public Enum swDocumentTypes_e
        swDocPART = 1
        swDocASSEMBLY = 2
    End Enum

End Namespace
