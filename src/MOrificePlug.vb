Imports SolidWorks.Interop.sldworks
Imports VESTReadCavityData900.Extensions.classes

''' <summary>The cavity that Add Counterbore works on, and the reading of a length's text.</summary>
Module MOrificePlug
    Public selectedFeature As Feature
    Public cavityData As CavityData

    ' A length's text as a number; a blank or a text that is no number reads as 0.
    Public Function evaluateCircleDia(ByVal text As String) As Double
        If IsNumeric(text) Then Return CDbl(text)
        Return 0
    End Function
End Module
