Imports VESTCavityStructure900
Imports VESTManifold900
Imports VESTReadCavityData900.Extensions.classes

Namespace VESTCavityGraphics900

    ''' <summary>
    ''' Makes cavity features in the part from their structures, with the slots and undercuts attached to
    ''' them. A cavity stands at a point (in metres) on a face.
    ''' </summary>
    Public Class CavityByRevolution
        Private ReadOnly swApp As SldWorks
        Private ReadOnly doc As ModelDoc2
        Private ReadOnly unit As swLengthUnit_e

        Public Sub New(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal unit As swLengthUnit_e)
            Me.swApp = swApp
            Me.doc = doc
            Me.unit = unit
        End Sub

        Public Function ReCreateCavity(ByVal face As Face2, ByVal point As MathPoint, ByVal cavityStruct As CCavityStructure, ByVal name As String, ByVal footprintStructs As CCavityStructs, ByVal bSuppressMessages As Boolean, ByVal bSelectAfter As Boolean) As Feature
            Return MakeCavity(doc, face, point, cavityStruct, name, footprintStructs)
        End Function

        ' The cavity's feature, named name, and a feature for each member of its footprint.
        Friend Shared Function MakeCavity(ByVal doc As ModelDoc2, ByVal face As Face2, ByVal point As MathPoint, ByVal cavityStruct As CCavityStructure, ByVal name As String, ByVal members As IEnumerable(Of CCavityStructure)) As Feature
            Dim feature As Feature = InsertFeature(doc, name, cavityStruct.Values)
            Dim xyz() As Double = point.ArrayData
            feature.Values("FaceName") = face.Name
            feature.Values("LocationX") = CStr(xyz(0))
            feature.Values("LocationY") = CStr(xyz(1))
            feature.Values("LocationZ") = CStr(xyz(2))
            For Each member As CCavityStructure In If(members, New CCavityStructure() {})
                Dim memberFeature As Feature = InsertFeature(doc, member.ComponentID, member.Values)
                memberFeature.Values("FootPrintID") = cavityStruct.CavityID
            Next
            Return feature
        End Function

        ' A new feature at the end of the part, holding a copy of the values.
        Friend Shared Function InsertFeature(ByVal doc As ModelDoc2, ByVal name As String, ByVal values As Dictionary(Of String, String)) As Feature
            Dim feature As Feature = doc.InsertFeature(name)
            For Each pair As KeyValuePair(Of String, String) In values
                feature.Values(pair.Key) = pair.Value
            Next
            Return feature
        End Function

        ' Makes the slots again, attached to newFeature: under their own IDs (Free9), or under new ones.
        Public Sub CopySlots(ByVal prevCavities As Collection, ByVal newFeature As Feature, ByVal slots As Collection, ByVal bKeepIDs As Boolean)
            For Each slot As CSlot In slots
                Dim copy As Feature = InsertFeature(doc, If(bKeepIDs, slot.Name, UniqueName(slot.Name)), slot.Values)
                copy.Values("ParentCavityID") = newFeature.Values("CavityID")
                copy.Values("CavityID") = If(bKeepIDs, slot.Free9, GetGUID())
            Next
        End Sub

        Public Sub CopyUCAndOrings(ByVal prevCavities As Collection, ByVal newFeature As Feature, ByVal underCuts As Collection, ByVal underCutSketches As Collection, ByVal bKeepIDs As Boolean, ByVal bWithSketches As Boolean)
            CopySlots(prevCavities, newFeature, underCuts, bKeepIDs)
            If bWithSketches Then CopySlots(prevCavities, newFeature, underCutSketches, bKeepIDs)
        End Sub

        ''' <summary>
        ''' Pastes the copied cavity (its structure, with its own CavityID) at the point on the face, with a
        ''' copy of its attached slots if asked; a cut also deletes the source with what is attached to it.
        ''' </summary>
        Public Function CreateCopyofCavity(ByVal face As Face2, ByVal point As MathPoint, ByVal sourceFeature As Feature, ByVal componentId As String, ByVal bCut As Boolean,
                ByRef cavityStruct As CCavityStructure, ByRef footprintStructs As CCavityStructs, ByVal copyAttachedSlots As Boolean) As Boolean
            cavityStruct.ComponentID = componentId
            Dim newFeature As Feature = MakeCavity(doc, face, point, cavityStruct, UniqueName(sourceFeature.Name), footprintStructs)
            Dim source As New CavityData(swApp, sourceFeature, doc, unit)
            If copyAttachedSlots Then
                Dim slots As New Collection
                For Each slotFeature As Feature In If(source.IsVirtual, source.GetAllSlotsAttachedToThisCavityVM, source.GetAllSlotSketchesAttachedToCavity)
                    Dim slot As New CSlot
                    Dim slotData As New CavityData(swApp, slotFeature, doc, unit)
                    slotData.PopulateCavityObject(slot)
                    slots.Add(slot)
                Next
                CopySlots(Nothing, newFeature, slots, False)
            End If
            If bCut Then Call New LayoutVariables(swApp, doc).DeleteCavityOrFootPrint(swApp, doc, sourceFeature, True, True, True)
            Return True
        End Function

        ' baseName_2, baseName_3, ...: the first that no feature has.
        Private Function UniqueName(ByVal baseName As String) As String
            Dim number As Integer = 2
            While doc.Features.Exists(Function(f) f.Name = baseName & "_" & number)
                number += 1
            End While
            Return baseName & "_" & number
        End Function
    End Class

End Namespace
