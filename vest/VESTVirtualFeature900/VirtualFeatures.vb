Imports VESTCavityGraphics900
Imports VESTCavityStructure900
Imports VESTReadCavityData900.Extensions.classes

Namespace VESTVirtualFeature900

    ''' <summary>A virtual cavity (with the members of its footprint) to be placed in the part.</summary>
    Public Class VirtualFootprint
        ''' <summary>
        ''' Only the document and the structures are kept; the application and unit passed to the
        ''' constructor are not stored.
        ''' </summary>
        Private ReadOnly doc As ModelDoc2
        Private ReadOnly cavityStruct As CCavityStructure
        Private ReadOnly footprintStructs() As CCavityStructure
        ''' <summary>
        ''' ComponetID must be set before InsertCavity is called, because it is passed on as the
        ''' feature's name.
        ''' </summary>
        Public ComponetID As String

        Public Sub New(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal unit As swLengthUnit_e, ByVal cavityStruct As CCavityStructure, ByVal footprintStructs() As CCavityStructure)
            Me.doc = doc
            Me.cavityStruct = cavityStruct
            Me.footprintStructs = footprintStructs
        End Sub

        ' Makes the feature, named ComponetID, at the point on the face, turned by rotation degrees.
        Public Function InsertCavity(ByVal face As Face2, ByVal point As MathPoint, ByVal rotation As Double, ByVal bSuppressMessages As Boolean, ByVal bSelectAfter As Boolean) As Boolean
            ' This writes into the caller's structure, so the rotation and the virtual flag remain
            ' in it after the call.
            cavityStruct.Values("AngleAlpha") = CStr(rotation)
            cavityStruct.Values("IsVirtual") = True.ToString()
            CavityByRevolution.MakeCavity(doc, face, point, cavityStruct, ComponetID, footprintStructs)
            ' True is returned once MakeCavity returns, whatever the face or point.
            Return True
        End Function
    End Class

    ''' <summary>A virtual undercut to be attached to a cavity.</summary>
    Public Class VirtualUC
        Private ReadOnly doc As ModelDoc2
        Private ReadOnly values As New Dictionary(Of String, String)
        Private ReadOnly name As String

        Public Sub New(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal unit As swLengthUnit_e, ByVal cavity As CavityData, ByVal diameter As Double, ByVal height As Double,
                ByVal offset As Double, ByVal depth As Double, ByVal rotation As Double, ByVal name As String, ByVal guid As String, ByVal originPort As String, ByVal bVirtual As Boolean)
            Me.doc = doc
            Me.name = name
            values("CavityID") = guid
            values("CavityType") = "UNDERCUT"
            ' The parent's version is copied, so the undercut carries the same CavityVersion as
            ' its cavity.
            values("CavityVersion") = cavity.CavityVersion
            values("IsVirtual") = bVirtual.ToString()
            ' Linking to the parent's CavityID, together with the type UNDERCUT, is what lets the
            ' cavity's GetAllUnderCutsAttachedToCavity find this feature.
            values("ParentCavityID") = cavity.CavityID
            ' CStr formats numbers in the current culture, so 2.5 can be stored as "2,5" on some
            ' systems.
            values("UnderCutDiameter") = CStr(diameter)
            values("UnderCutHeight") = CStr(height)
            values("UnderCutCenterOffset") = CStr(offset)
            values("Depth") = CStr(depth)
            values("AngleAlpha") = CStr(rotation)
            values("OriginPort") = originPort
        End Sub

        Public Function CreateUC(ByVal bSelectAfter As Boolean) As Feature
            Return CavityByRevolution.InsertFeature(doc, name, values)
        End Function
    End Class

End Namespace
