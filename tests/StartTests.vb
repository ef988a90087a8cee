' Checks two start-up paths. With Cavity1 selected, the Add Counterbore menu item opens the dialog
' with its title, maximum-diameter label and drill-tool image, and Cancel closes it. The
' manipulator handler, created through COM by its ProgID, answers False to its callbacks and
' leaves the ByRef values as they were.
Imports SolidWorks.Interop.swpublished

Public Class StartTests
    <Fact>
    Public Sub AddCounterboreMenuOpensTheDialogOnTheSelectedCavity()
        Dim part As New Session
        Dim dialog As frmAddCounterBore = part.OpenCounterbore("Cavity1")
        Assert.Equal("Add Counterbore", dialog.Text)
        Assert.Equal("> 10", dialog.lblMaxDia.Text)
        Assert.NotNull(dialog.cmdDrillTool.BackgroundImage)
        dialog.cmdCancel.PerformClick()
        ' Dialog gives Nothing once no frmAddCounterBore is open, so this proves that Cancel
        ' closed the form.
        Assert.Null(part.Dialog())
    End Sub

    <Fact>
    Public Sub ManipulatorHandlerAnswersFalseAndChangesNothing()
        Dim handler As ISwManipulatorHandler2 = CreateObject("ManipHdlr_NET.ManipHdlr")
        Dim number As Double = 2.5
        Dim text As String = "a"
        Assert.False(handler.OnDelete(Nothing))
        Assert.False(handler.OnDoubleValueChanged(Nothing, 1, number))
        Assert.False(handler.OnStringValueChanged(Nothing, 1, text))
        Assert.False(handler.OnHandleLmbSelected(Nothing))
        handler.OnEndDrag(Nothing, 1)
        handler.OnUpdateDrag(Nothing, 1, Nothing)
        Assert.Equal(2.5, number)
        Assert.Equal("a", text)
    End Sub
End Class
