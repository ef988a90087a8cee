Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData900.Extensions.classes

Public Class MandatoryTests
    <Fact>
    Public Sub EachPastedVirtualCavityGetsItsOwnLibraryGrooveAndUndercuts()
        Dim part As New Session
        ' An empty result means the copy and paste raised no message.
        Assert.Empty(part.CopyOrCutAndPaste("P1", "Copy Cavity"))
        ' A second paste, at a new point on Face1, gives P1_3.
        part.SelectFace("Face1", {0.01, 0.04, 0.0})
        Assert.Empty(part.Click("Paste Cavity"))
        Dim ids As String() = {part.Value("P1_2", "CavityID"), part.Value("P1_3", "CavityID")}
        Assert.NotEqual(ids(0), ids(1))
        For Each id As String In ids
            Dim attached As List(Of Feature) = part.Attached(id)
            ' Each pasted cavity gets its own o-ring and two undercuts from its library entry,
            ' named after P1.
            Assert.Equal({"P1_ORG", "P1_UC_1", "P1_UC_2"}, attached.Select(Function(f) f.Name))
            Dim grooveValues = From key In {"GrooveOuterDia", "GrooveWidth", "GrooveDepth", "GrooveRadius", "DashNumber",
                    "Machine1Operation", "Machine1Tool", "Machine1Dia", "Machine1Depth", "Machine2Operation", "Machine2Tool", "Machine2Dia", "Machine2Depth"} Select attached(0).Values(key)
            Assert.Equal({"24", "3.2", "2.4", "0.4", "-018", "GROOVE", "GT-24", "24", "2.4", "CHAMFER", "CH-90", "22", "0.5"}, grooveValues)
            Dim undercuts = From feature In attached.Skip(1) Select feature.Values
            Assert.Equal({"0.5|4|18|22|0|A", "0|3|40|16|90|"}, undercuts.Select(Function(v) String.Join("|", v("UnderCutCenterOffset"), v("UnderCutHeight"), v("Depth"), v("UnderCutDiameter"), v("AngleAlpha"), v("OriginPort"))))
        Next
        ' Counts the distinct CavityIDs over every feature whose name starts with P1, attached
        ' features included.
        Assert.Equal(9, part.doc.Features.Where(Function(f) f.Name.StartsWith("P1")).Select(Function(f) f.Values("CavityID")).Distinct().Count())
    End Sub

    <Fact>
    Public Sub UndercutTakesTheFirstPortWhoseBandHoldsItsDepth()
        Dim part As New Session
        Dim cavity As New CavityData(part.swApp, part.Feature("P1"), part.doc, swLengthUnit_e.swMM)
        ' Port 1: depth 20, diameter 8 (16 to 24); port 2: depth 32, diameter 6 (29 to 35).
        Dim ports = From depth In {16, 24.00004, 24.1, 29, 35, 36} Select mdlCutOrCopyAndPasteCavity.SelectUCPortNumber(cavity, depth)
        Assert.Equal(New Short() {1, 1, -1, 2, 2, -1}, ports)
    End Sub

    <Fact>
    Public Sub CavityWithNoLibraryEntryGetsNeitherAndNoMessage()
        Dim part As New Session
        ' A name with no library entry, so the paste adds no mandatory item.
        part.Feature("P1").Values("CavityName") = "X-1"
        Assert.Empty(part.CopyOrCutAndPaste("P1", "Copy Cavity"))
        Dim id As String = part.Value("P1_2", "CavityID")
        Assert.Empty(part.Attached(id))
    End Sub
End Class
