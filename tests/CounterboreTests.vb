''' <summary>
''' Drives Add Counterbore on a sample part: each test opens the dialog for a named feature, types a
''' diameter and a depth, and clicks OK or Cancel. The results are read back from the part's
''' features through part.Value and part.doc. One test rebuilds a real cartridge cavity and checks
''' the features attached to it. One rebuilds a virtual cavity and checks what its rebuild keeps.
''' The last shows that refused input and Escape leave the part's XML unchanged.
''' </summary>
Public Class CounterboreTests
    <Fact>
    Public Sub OkRebuildsARealCavityWithTheNewStepZero()
        Dim part As New Session
        ' Taken before OK, to show that the rebuild keeps the cavity's ID.
        Dim id As String = part.Value("Cavity1", "CavityID")
        Dim dialog As frmAddCounterBore = part.OpenCounterbore("Cavity1")
        dialog.TextDia.Text = "14"
        dialog.TextDepth.Text = "3"
        dialog.cmdOK.PerformClick()

        Assert.Null(part.Dialog())
        ' Single means exactly one real cartridge remains, so the rebuild replaces the cavity
        ' instead of adding another.
        Dim cavity As Feature = part.doc.Features.Single(Function(f) f.Values.ContainsKey("CavityType") AndAlso f.Values("CavityType") = "CARTRIDGE" AndAlso f.Values("IsVirtual") = "False")
        Assert.Equal("Cavity1", cavity.Name)
        Assert.Equal(id, cavity.Values("CavityID"))
        Dim steps = From i In {0, 1, 2} Select cavity.Values("Circle" & i & "Dia") & "x" & cavity.Values("Circle" & i & "Depth")
        ' The new 14 by 3 step becomes step 0, and the steps already there move down one. The old
        ' step 0, 10 wide, is now step 1.
        Assert.Equal({"14x3", "10x5", "6x25"}, steps)
        Assert.Equal("90", cavity.Values("Circle0Angle"))
        Assert.Equal("17", cavity.Values("Port1Depth"))
        Assert.Equal("20", cavity.Values("InsertionDepth"))
        Assert.Equal("2", cavity.Values("ThreadCircle"))
        ' Machining rows point at steps through $STEPn. Machine3, the added counterbore row,
        ' points at the new $STEP0.
        Assert.Equal({"$STEP2", "$STEP1", "$STEP0"}, From i In {1, 2, 3} Select cavity.Values("Machine" & i & "Dia"))
        Assert.Equal("C'BORE", cavity.Values("Machine3Operation"))
        ' The slot is deepened by the counterbore depth, the undercut by the depth of the new step 1.
        Assert.Equal(id, part.Value("Slot1", "ParentCavityID"))
        Assert.Equal("11", part.Value("Slot1", "Depth"))
        Assert.Equal("19", part.Value("UnderCut1", "Depth"))
        ' A single undo record, so the whole rebuild undoes in one step.
        Assert.Equal({"Add Counterbore"}, part.doc.UndoRecords)
        Assert.Equal("ChangedCounterBore", part.Value("ChangeIdentifier", "Change"))
        Assert.Equal("True", part.Value("ChangeIdentifier", "HasPulloutGroove"))
        Assert.Equal("False", part.Value("ChangeIdentifier", "HasUnderCut"))

        ' The rebuilt cavity keeps its name, so the dialog opens for it again.
        part.OpenCounterbore("Cavity1").cmdCancel.PerformClick()
    End Sub

    <Fact>
    Public Sub OkRebuildsAVirtualCavityThroughItsFootprint()
        Dim part As New Session
        Dim dialog As frmAddCounterBore = part.OpenCounterbore("P1")
        dialog.TextDia.Text = "16"
        dialog.TextDepth.Text = "2"
        dialog.cmdOK.PerformClick()

        Dim cavity As Feature = part.Feature("P1")
        ' 16 goes in as step 0, ahead of the earlier 12.
        Assert.Equal({"16", "12", "10"}, From i In {0, 1, 2} Select cavity.Values("Circle" & i & "Dia"))
        Assert.Equal("30", cavity.Values("AngleAlpha"))
        Assert.Equal("Face2", cavity.Values("FaceName"))
        Assert.Contains("<Port Flow=""+1"" Type=""IN"" Rank=""1"" />", cavity.Values("Free4"))
        ' Unlike the real cavity, the virtual rebuild leaves no undo record.
        Assert.Empty(part.doc.UndoRecords)
        Assert.Equal("ChangedCounterBore", part.Value("ChangeIdentifier", "Change"))
    End Sub

    <Fact>
    Public Sub RefusalsLeaveThePartAsItWas()
        Dim part As New Session
        Dim before As String = part.doc.ToXml()
        Dim dialog As frmAddCounterBore = part.OpenCounterbore("Cavity1")
        dialog.TextDia.Text = "1a2.5.0"
        ' ValidateDiaNumericData keeps the digits and only the first point: "1a2.5.0" loses its
        ' "a" and its second ".", which gives "12.50".
        Assert.Equal("12.50", dialog.TextDia.Text)
        Dim ok As Action = Sub() dialog.cmdOK.PerformClick()
        dialog.TextDia.Text = ""
        Assert.Equal({"C'bore diameter should be greater than 0."}, Session.Run(ok))
        dialog.TextDia.Text = "10"
        ' 10 equals step 0's diameter, and a counterbore must be strictly wider.
        Assert.Equal({"C'bore diameter should be greater than 10 (the step 0 diameter)."}, Session.Run(ok))
        dialog.TextDia.Text = "14"
        dialog.TextDepth.Text = "0"
        Assert.Equal({"C'bore depth should be greater than 0."}, Session.Run(ok))
        ' After each refusal the same dialog is still open.
        Assert.Same(dialog, part.Dialog())
        ' Escape, as the form sees it first (KeyPreview): KeyDown, then KeyPress.
        Dim raise As Action(Of String, EventArgs) = Sub(name, args) dialog.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dialog, {args})
        raise("OnKeyDown", New KeyEventArgs(Keys.Escape))
        raise("OnKeyPress", New KeyPressEventArgs(ChrW(27)))
        Assert.Null(part.Dialog())
        Assert.Equal(before, part.doc.ToXml())
    End Sub
End Class
