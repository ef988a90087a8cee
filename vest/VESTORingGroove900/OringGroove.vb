Imports VESTReadCavityData900.Extensions.classes

Namespace VESTORingGroove900

    ''' <summary>O-ring grooves attached to a cavity.</summary>
    Public Class OringGroove
        Private ReadOnly swApp As SldWorks
        Private ReadOnly doc As ModelDoc2
        Private ReadOnly unit As swLengthUnit_e
        ' A built-in groove is one that the cavity's library entry makes mandatory.
        Public bIsBuiltInOR As Boolean

        Public Sub New(ByVal swApp As SldWorks, ByVal doc As ModelDoc2, ByVal unit As swLengthUnit_e)
            Me.swApp = swApp
            Me.doc = doc
            Me.unit = unit
        End Sub

        ''' <summary>
        ''' Makes the groove feature attached to the cavity, with its machining rows taken four entries a row
        ''' (operation, tool, diameter, depth); feature and info give back the feature and its name.
        ''' </summary>
        Public Sub CreateOringVirtualGroove(ByVal cavity As CavityData, ByVal radius As Double, ByVal outerDia As Double, ByVal width As Double, ByVal depth As Double,
                ByVal dashNumber As String, ByVal isCounterBore As Boolean, ByVal circle0Dia As Double, ByRef info As String, ByRef feature As Feature,
                ByVal machiningInfo() As String, ByVal bEdit As Boolean, ByVal grooveName As String, ByVal oldGroove As Object, ByVal bVirtual As Boolean)
            feature = doc.InsertFeature(cavity.ComponentID & "_ORG")
            feature.Values("CavityID") = GetGUID()
            feature.Values("CavityType") = "ORINGGROOVE"
            feature.Values("ParentCavityID") = cavity.CavityID
            feature.Values("IsVirtual") = bVirtual.ToString()
            feature.Values("BuiltIn") = bIsBuiltInOR.ToString()
            feature.Values("GrooveRadius") = CStr(radius)
            feature.Values("GrooveOuterDia") = CStr(outerDia)
            feature.Values("GrooveWidth") = CStr(width)
            feature.Values("GrooveDepth") = CStr(depth)
            feature.Values("DashNumber") = dashNumber
            feature.Values("IsCounterBore") = isCounterBore.ToString()
            Dim groove As New CavityData(swApp, feature, doc, unit)
            For row As Integer = 0 To machiningInfo.Length \ 4 - 1
                groove.SetMachineOperation(row + 1, If(machiningInfo(4 * row), ""))
                groove.SetMachineTool(row + 1, If(machiningInfo(4 * row + 1), ""))
                groove.SetMachineDia(row + 1, If(machiningInfo(4 * row + 2), ""))
                groove.SetMachineDepth(row + 1, If(machiningInfo(4 * row + 3), ""))
            Next
            info = feature.Name
        End Sub
    End Class

End Namespace
