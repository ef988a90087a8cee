Namespace VESTReadCavityData900

    Public Class DrawingAnnotations
        ''' <summary>
        ''' Each kind of change is stored under its name, for example "ChangeInFPForCut", in the
        ''' Change entry.
        ''' </summary>
        Public Enum eChangeInPart
            ChangedCounterBore
            ChangeInFPForCopy
            ChangeInFPForCut
        End Enum

        ''' <summary>
        ''' Records the last change to the part and its flags in the part's feature "ChangeIdentifier",
        ''' where the drawings of the part read what they must update.
        ''' </summary>
        Public Shared Sub StoreChangeIdentifier(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal change As eChangeInPart,
                Optional ByVal bIsFootPrint As Boolean = False, Optional ByVal bHasPullOutSlot As Boolean = False,
                Optional ByVal bHasUnderCut As Boolean = False, Optional ByVal bHasPulledUnderCut As Boolean = False,
                Optional ByVal bHasUnPulledEmboss As Boolean = False, Optional ByVal bHasPulloutGroove As Boolean = False,
                Optional ByVal bHasPulledEmboss As Boolean = False, Optional ByVal bHasPulledGroove As Boolean = False)
            Dim record As Feature = doc.Features.Find(Function(f) f.Name = "ChangeIdentifier")
            ' An existing record is reused, so repeated calls overwrite one feature rather than
            ' adding new ones.
            If record Is Nothing Then record = doc.InsertFeature("ChangeIdentifier")
            record.Values("Change") = change.ToString()
            ' The names and flags are paired by position, so a new flag must be added at the same
            ' place in both arrays.
            Dim names() As String = {"IsFootPrint", "HasPullOutSlot", "HasUnderCut", "HasPulledUnderCut", "HasUnPulledEmboss", "HasPulloutGroove", "HasPulledEmboss", "HasPulledGroove"}
            Dim flags() As Boolean = {bIsFootPrint, bHasPullOutSlot, bHasUnderCut, bHasPulledUnderCut, bHasUnPulledEmboss, bHasPulloutGroove, bHasPulledEmboss, bHasPulledGroove}
            For i As Integer = 0 To names.Length - 1
                ' Every flag is written on each call, so any optional flag the caller leaves out
                ' is reset to "False".
                record.Values(names(i)) = flags(i).ToString()
            Next
        End Sub
    End Class

End Namespace
