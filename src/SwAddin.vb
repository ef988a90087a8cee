Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure900
Imports VESTManifold900
Imports VESTReadCavityData900.Extensions.classes

''' <summary>
''' The add-in that SolidWorks loads. It adds the menu items Add Counterbore, Copy Cavity, Cut Cavity and
''' Paste Cavity, which work on what is selected in the active part.
''' </summary>
<ProgId("DalveLia.SwAddin")>
Public Class SwAddin
    Implements SolidWorks.Interop.swpublished.SwAddin

    ''' <summary>
    ''' Document type given to AddMenuItem2, so the four items appear only while a part is active; 1
    ''' is swDocPART in swDocumentTypes_e.
    ''' </summary>
    Private Const swDocPART As Integer = 1
    ''' <summary>
    ''' Set in ConnectToSW and cleared in DisconnectFromSW; every command reads it, so the commands
    ''' work only between those two calls.
    ''' </summary>
    Private swApp As SldWorks
    ' What Copy Cavity or Cut Cavity keeps for Paste Cavity.
    Private copiedFeature As Feature
    ''' <summary>
    ''' The last Copy Cavity or Cut Cavity decides it, and each later Paste Cavity passes it to
    ''' CopyCavity until another copy or cut replaces it.
    ''' </summary>
    Private bCut As Boolean

    ''' <summary>
    ''' Each menu text is "Item@Menu", so all four items go under one DalveLia menu, and position -1
    ''' puts each at its end. The callback strings must match the names of the public Subs below,
    ''' because SolidWorks calls them by name; renaming one of those Subs silently breaks its menu
    ''' item.
    ''' </summary>
    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW
        swApp = ThisSW
        swApp.AddMenuItem2(swDocPART, Cookie, "Add Counterbore@DalveLia", -1, "AddCounterBoreCommand", "", "Adds a counterbore step in front of the selected cavity")
        swApp.AddMenuItem2(swDocPART, Cookie, "Copy Cavity@DalveLia", -1, "CopyCavityCommand", "", "Copies the selected cavity")
        swApp.AddMenuItem2(swDocPART, Cookie, "Cut Cavity@DalveLia", -1, "CutCavityCommand", "", "Cuts the selected cavity")
        swApp.AddMenuItem2(swDocPART, Cookie, "Paste Cavity@DalveLia", -1, "PasteCavityCommand", "", "Pastes the cavity at the point picked on a face")
        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW
        swApp = Nothing
        Return True
    End Function

    ' The cavity library's unit.
    Private Function LengthUnit() As swLengthUnit_e
        ' The comparison ignores case, so "inch" or "Inch" also gives inches; any other text, a
        ' blank included, gives millimetres.
        Return If(New LayoutVariables().GetDatabaseUnit(swApp).ToUpper = "INCH", swLengthUnit_e.swINCHES, swLengthUnit_e.swMM)
    End Function

    Private Function Selected() As Object
        ' Index 1 with mark -1 is the first selected object, whatever its mark. Callers TryCast
        ' the result, so a selection of the wrong kind gives Nothing rather than an error.
        Return CType(swApp.ActiveDoc, ModelDoc2).SelectionManager.GetSelectedObject6(1, -1)
    End Function

    Public Sub AddCounterBoreCommand()
        ' Kept in MOrificePlug's shared field, so it outlives this call. When GetInstance returns
        ' Nothing, no dialog is shown.
        selectedFeature = TryCast(Selected(), Feature)
        Dim dialog As frmAddCounterBore = frmAddCounterBore.GetInstance(swApp, swApp.ActiveDoc, LengthUnit(), selectedFeature)
        If dialog IsNot Nothing Then dialog.ShowForm()
    End Sub

    Public Sub CopyCavityCommand()
        KeepSelectedCavity(False)
    End Sub

    Public Sub CutCavityCommand()
        KeepSelectedCavity(True)
    End Sub

    ' Keeps the selected feature; each Paste Cavity reads it again.
    Private Sub KeepSelectedCavity(ByVal cut As Boolean)
        ' Only the reference is kept, not the cavity's values. A selection that is not a feature
        ' keeps Nothing, and CopyKeptCavity then leaves the structures empty.
        copiedFeature = TryCast(Selected(), Feature)
        bCut = cut
    End Sub

    ' Fills the kept cavity's structure under a new CavityID, and the structures of its footprint's members.
    Private Sub CopyKeptCavity(ByVal doc As ModelDoc2, ByVal unit As swLengthUnit_e, ByVal copiedStruct As CCavityStructure, ByVal copiedFootPrint As CCavityStructs)
        ' With nothing kept, PasteCavityCommand still calls CopyCavity, but with empty structures
        ' and a Nothing feature.
        If copiedFeature Is Nothing Then Return
        Dim cavity As New CavityData(swApp, copiedFeature, doc, unit)
        CopyDataInStructureFromCavity(cavity, copiedStruct)
        ' A footprint's members are the features whose FootPrintID equals this cavity's CavityID.
        ' Every feature in the part is read as a CavityData to test that.
        If cavity.IsFootPrint Then
            For Each feature As Feature In doc.Features
                Dim member As New CavityData(swApp, feature, doc, unit)
                ' Excludes the kept feature itself, so it is never added as a member of its own
                ' footprint.
                If feature IsNot copiedFeature And member.FootPrintID = cavity.CavityID Then
                    Dim memberStruct As New CCavityStructure
                    CopyDataInStructureFromCavity(member, memberStruct, True)
                    copiedFootPrint.Add(memberStruct)
                End If
            Next
        End If
        ' Read by PasteCavityCommand after CopyCavity to decide on the mandatory items.
        IsVirtualCavity = cavity.IsVirtual
    End Sub

    Public Sub PasteCavityCommand()
        Dim doc As ModelDoc2 = swApp.ActiveDoc
        ' The pick point of the first selection, in metres. It is Nothing when the face was picked
        ' without a point, and CopyCavity then gets a Nothing point.
        Dim pick As Object = doc.SelectionManager.GetSelectionPoint2(1, -1)
        Dim point As MathPoint = If(pick Is Nothing, Nothing, swApp.GetMathUtility().CreatePoint(pick))
        Dim unit As swLengthUnit_e = LengthUnit()
        Dim copiedStruct As New CCavityStructure, copiedFootPrint As New CCavityStructs
        ' Must run before CopyCavity: that call and the library lookup below both use the
        ' structures filled here.
        CopyKeptCavity(doc, unit, copiedStruct, copiedFootPrint)
        ' The face is whatever is selected now, at paste time, not the face the cavity was copied
        ' from. A selection that is not a face reaches CopyCavity as Nothing.
        CopyCavity(swApp, doc, copiedFeature, point, TryCast(Selected(), Face2), unit, "", bCut, copiedStruct, copiedFootPrint, True)
        ' A pasted virtual cavity gets what its library entry makes mandatory.
        If IsVirtualCavity AndAlso New LayoutVariables().GetCavityDataWithGUID(swApp, doc, copiedStruct.CavityID) IsNot Nothing Then
            InsertMandatoryORingIfExistForVirtualCavity(swApp, copiedStruct, copiedFootPrint)
            InsertMandatoryUnderCutIfExistForVirtualCavity(swApp, copiedStruct, copiedFootPrint)
        End If
    End Sub
End Class
