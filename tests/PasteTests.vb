''' <summary>
''' Drives Copy Cavity, Cut Cavity and Paste Cavity through menu clicks on a sample part, then
''' checks which features the part holds afterwards. The helpers return the messages the commands
''' show, so an empty result means no refusal. The copy test checks that the pasted cavity gets a
''' new ID, keeps the source's sizes, sits where the paste pick was, and gets its own slot. The cut
''' test checks that the source goes away with what was attached to it. The refusal test checks each
''' message and that the part's XML is unchanged.
''' </summary>
Public Class PasteTests
    <Fact>
    Public Sub CopyPasteAddsACopyWithItsSlotOnThePickedPoint()
        Dim part As New Session
        Assert.Empty(part.CopyOrCutAndPaste("Cavity1", "Copy Cavity"))
        Dim source As Feature = part.Feature("Cavity1")
        Dim copy As Feature = part.Feature("Cavity1_2")
        Assert.NotEqual(source.Values("CavityID"), copy.Values("CavityID"))
        Assert.Equal("V1", copy.Values("ComponentID"))
        For Each key As String In {"Circle0Dia", "Circle0Depth", "Circle1Dia", "Circle1Depth", "Port1Depth", "Port1Diameter", "Machine1Dia", "Machine2Operation"}
            Assert.Equal(source.Values(key), copy.Values(key))
        Next
        ' Face and location come from the paste pick, not from the source cavity.
        Assert.Equal({"Face3", "0.08", "0.04"}, {copy.Values("FaceName"), copy.Values("LocationX"), copy.Values("LocationY")})
        Dim slot As Feature = part.Attached(copy.Values("CavityID")).Single()
        Assert.Equal({"SLOT", "8"}, {slot.Values("CavityType"), slot.Values("Depth")})
        Assert.NotEqual(part.Value("Slot1", "CavityID"), slot.Values("CavityID"))
        ' The source keeps both its attached features, while the copy has a slot only.
        Assert.Equal(2, part.Attached(source.Values("CavityID")).Count)
        Assert.Equal("ChangeInFPForCopy", part.Value("ChangeIdentifier", "Change"))
    End Sub

    <Fact>
    Public Sub CutPasteMovesTheCavityAndRemovesWhatWasAttached()
        Dim part As New Session
        Assert.Empty(part.CopyOrCutAndPaste("Cavity1", "Cut Cavity"))
        Assert.Null(part.Feature("Cavity1"))
        Assert.Null(part.Feature("Slot1"))
        Assert.Null(part.Feature("UnderCut1"))
        Assert.Equal("SLOT", part.Attached(part.Value("Cavity1_2", "CavityID")).Single().Values("CavityType"))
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
        ' A face selected without a pick point is refused as well.
        Assert.Equal({"Pick the point on the face where the cavity goes."}, part.Click("Paste Cavity"))
        Assert.Equal({"The cavity was made by an old version." & vbCrLf & "Please update the cavities before running this command."}, part.CopyOrCutAndPaste("Cavity1", "Copy Cavity"))
        Assert.Equal({"The selected cavity is not a valid cavity."}, part.CopyOrCutAndPaste("Boss-Extrude1", "Copy Cavity"))
        Assert.Equal({"This command cannot copy an undercut slot."}, part.CopyOrCutAndPaste("UnderCut1", "Cut Cavity"))
        ' None of the refusals changed the part.
        Assert.Equal(before, part.doc.ToXml())
    End Sub
End Class
