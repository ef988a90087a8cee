Imports VESTCavityStructure900

Namespace VESTReadCavityData900.Extensions.classes

    ''' <summary>
    ''' The data of a cavity, or of a slot, undercut or groove attached to one, read from the values of its
    ''' feature. Lengths come back as the text they were made with, whatever unit is given; the location is
    ''' kept in metres, as the host's points are.
    ''' </summary>
    Public Class CavityData
        Inherits CCavityStructure

        ''' <summary>
        ''' The application is kept so that a center point can be built from its math utility and
        ''' attached features can be wrapped for reading.
        ''' </summary>
        Private ReadOnly swApp As SldWorks
        Private ReadOnly doc As ModelDoc2
        Public ReadOnly swFeature As Feature

        Public Sub New(ByVal swApp As SldWorks, ByVal feature As Feature, ByVal doc As ModelDoc2, ByVal unit As swLengthUnit_e)
            Me.swApp = swApp
            ' When no document is given, the application's active document is used, so swApp must
            ' not be Nothing in that case.
            Me.doc = If(doc, CType(swApp.ActiveDoc, ModelDoc2))
            swFeature = feature
            ' Values is taken from the feature only when one is given; a CavityData made without a
            ' feature keeps whatever Values the base structure starts with.
            If feature IsNot Nothing Then Values = feature.Values
        End Sub

        ' A feature made by the cavity libraries holds its CavityID.
        Public Function PrepareCavityForRead() As Boolean
            ' This reads the feature's own values rather than the Values taken in the constructor,
            ' so it returns False for a missing feature or for one that lacks the CavityID entry.
            Return swFeature IsNot Nothing AndAlso swFeature.Values.ContainsKey("CavityID")
        End Function

        Public Sub CopyDataInStructure(ByRef cavityStruct As CCavityStructure, ByVal bFpData As Boolean)
            ' The structure gets its own dictionary holding the same entries, so later edits to
            ' either side do not reach the other.
            cavityStruct.Values = New Dictionary(Of String, String)(Values)
        End Sub

        Public Sub PopulateCavityObject(ByVal slot As CSlot)
            ' The slot gets a separate copy of the values plus the feature's name, so this needs a
            ' feature.
            slot.Values = New Dictionary(Of String, String)(Values)
            slot.Name = swFeature.Name
        End Sub

        Public Sub AddOperation(ByVal operation As AddedOperation, ByVal bNewOperation As Boolean)
            ' The new entry is numbered one past the current count. With two operations recorded,
            ' step 5 of type value 2 is stored as AddedOperation3 = "5;2".
            V("AddedOperation" & (NoOfAddedOperation + 1)) = operation.StepIndex & ";" & CInt(operation.OperationType)
        End Sub

        Public ReadOnly Property IsVirtual As Boolean
            Get
                Return Flag()
            End Get
        End Property

        Public ReadOnly Property IsActiveCavity As Boolean
            Get
                Return Flag()
            End Get
        End Property

        Public ReadOnly Property CavityVersion As String
            Get
                Return V()
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                ' The display name comes from the feature, not from the stored values.
                Return swFeature.Name
            End Get
        End Property

        Public ReadOnly Property AngleAlpha As String
            Get
                Return V()
            End Get
        End Property

        Public ReadOnly Property AngleBeta As String
            Get
                Return V()
            End Get
        End Property

        ' "1" when the cavity has a pull-out slot.
        Public ReadOnly Property Free6 As String
            Get
                Return V()
            End Get
        End Property

        Public Function getCavityCenterPointOnFace(ByVal mathUtility As MathUtility) As MathPoint
            ' The coordinates are read as LocationX, LocationY and LocationZ, in that order, from
            ' the stored values and are not converted by the unit.
            Return mathUtility.CreatePoint(New Double() {Number("LocationX"), Number("LocationY"), Number("LocationZ")})
        End Function

        Public Sub CavityCenterModelCord(ByRef point As MathPoint)
            ' The caller's point is replaced by a new point made from the application's math
            ' utility.
            point = getCavityCenterPointOnFace(swApp.GetMathUtility())
        End Sub

        Public Sub GetCavityFace(ByRef face As Face2)
            face = doc.Faces.Find(Function(f) f.Name = V("FaceName"))
        End Sub

        Public Function GetAllSlotsAttachedToThisCavityVM() As Collection
            ' This returns the same SLOT features as GetAllSlotSketchesAttachedToCavity.
            Return AttachedFeatures("SLOT")
        End Function

        Public Function GetAllSlotSketchesAttachedToCavity() As Collection
            Return AttachedFeatures("SLOT")
        End Function

        Public Function GetAllUnderCutsAttachedToCavity() As Collection
            Return AttachedFeatures("UNDERCUT")
        End Function

        ' The features of the given CavityType whose ParentCavityID is this cavity's.
        Friend Function AttachedFeatures(ByVal cavityType As String) As Collection
            Dim features As New Collection
            For Each feature As Feature In doc.Features
                ' Only values are compared, so the unit given here has no effect on the result.
                Dim attached As New CavityData(swApp, feature, doc, swLengthUnit_e.swMETER)
                ' Only the stored type is upper-cased, so the argument must already be in
                ' capitals. Passing "Slot" matches nothing, while a groove made by
                ' CreateOringVirtualGroove matches "ORINGGROOVE" through its ParentCavityID.
                If attached.V("ParentCavityID") = CavityID And UCase(attached.CavityType) = cavityType Then features.Add(feature)
            Next
            Return features
        End Function
    End Class

End Namespace
