Public Class PasteTests
    Private Shared Function Attached(ByVal part As Session, ByVal cavity As Feature) As List(Of Feature)
        Return part.doc.Features.Where(Function(f) f.Values.ContainsKey("ParentCavityID") AndAlso f.Values("ParentCavityID") = cavity.Values("CavityID")).ToList()
    End Function

    Private Shared Function CopyOrCutAndPaste(ByVal part As Session, ByVal cavity As String, ByVal command As String) As List(Of String)
        part.SelectFeature(cavity)
        part.Click(command)
        part.SelectFace("Face3", {0.08, 0.04, 0.0})
        Return part.Click("Paste Cavity")
    End Function

    <Fact>
    Public Sub CopyPasteAddsACopyWithItsSlotOnThePickedPoint()
        Dim part As New Session
        Assert.Empty(CopyOrCutAndPaste(part, "Cavity1", "Copy Cavity"))
        Dim source As Feature = part.Feature("Cavity1")
        Dim copy As Feature = part.Feature("Cavity1_2")
        Assert.NotEqual(source.Values("CavityID"), copy.Values("CavityID"))
        Assert.Equal("V1", copy.Values("ComponentID"))
        For Each key As String In {"Circle0Dia", "Circle0Depth", "Circle1Dia", "Circle1Depth", "Port1Depth", "Port1Diameter", "Machine1Dia", "Machine2Operation"}
            Assert.Equal(source.Values(key), copy.Values(key))
        Next
        Assert.Equal({"Face3", "0.08", "0.04"}, {copy.Values("FaceName"), copy.Values("LocationX"), copy.Values("LocationY")})
        Dim slot As Feature = Attached(part, copy).Single()
        Assert.Equal({"SLOT", "8"}, {slot.Values("CavityType"), slot.Values("Depth")})
        Assert.NotEqual(part.Value("Slot1", "CavityID"), slot.Values("CavityID"))
        Assert.Equal(2, Attached(part, source).Count)
        Assert.Equal("ChangeInFPForCopy", part.Value("ChangeIdentifier", "Change"))
    End Sub

    <Fact>
    Public Sub CutPasteMovesTheCavityAndRemovesWhatWasAttached()
        Dim part As New Session
        Assert.Empty(CopyOrCutAndPaste(part, "Cavity1", "Cut Cavity"))
        Assert.Null(part.Feature("Cavity1"))
        Assert.Null(part.Feature("Slot1"))
        Assert.Null(part.Feature("UnderCut1"))
        Assert.Equal("SLOT", Attached(part, part.Feature("Cavity1_2")).Single().Values("CavityType"))
        Assert.Equal("ChangeInFPForCut", part.Value("ChangeIdentifier", "Change"))
    End Sub

    <Fact>
    Public Sub PasteRefusesAndLeavesThePartAsItWas()
        Dim part As New Session
        part.Feature("Cavity1").Values("CavityVersion") = "1"
        Dim before As String = part.doc.ToXml()
        part.SelectFeature("Cavity1")
        part.Click("Copy Cavity")
        Assert.Equal({"Select a face to paste the cavity on."}, part.Click("Paste Cavity"))
        part.SelectFace("Face3", Nothing)
        Assert.Equal({"Pick the point on the face where the cavity goes."}, part.Click("Paste Cavity"))
        Assert.Equal({"The cavity was made by an old version." & vbCrLf & "Please update the cavities before running this command."}, CopyOrCutAndPaste(part, "Cavity1", "Copy Cavity"))
        Assert.Equal({"The selected cavity is not a valid cavity."}, CopyOrCutAndPaste(part, "Boss-Extrude1", "Copy Cavity"))
        Assert.Equal({"This command cannot copy an undercut slot."}, CopyOrCutAndPaste(part, "UnderCut1", "Cut Cavity"))
        Assert.Equal(before, part.doc.ToXml())
    End Sub
End Class
