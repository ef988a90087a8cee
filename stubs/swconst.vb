' Stand-in for the SolidWorks constants (SolidWorks.Interop.swconst): only the values the add-in uses.
Namespace SolidWorks.Interop.swconst
    Public Enum swLengthUnit_e
        swMM = 0
        swMETER = 2
        swINCHES = 3
    End Enum
End Namespace
