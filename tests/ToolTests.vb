''' <summary>
''' Checks the drill-tool button of Add Counterbore on Cavity1. Session.Run hands the modal frmTool
''' to the answer action, which records the listed diameters, picks 14 and presses OK, so the
''' dialog's diameter becomes "14". A second opening that is closed with Cancel leaves that diameter
''' unchanged.
''' </summary>
Public Class ToolTests
    <Fact>
    Public Sub DrillToolButtonListsTheWiderToolsAndFillsTheDiameter()
        Dim part As New Session
        Dim dialog As frmAddCounterBore = part.OpenCounterbore("Cavity1")
        Dim listed As New List(Of Object)
        Session.Run(Sub() dialog.cmdDrillTool.PerformClick(),
            Sub(f)
                Dim tools As frmTool = f
                Assert.Equal("Available Tool Diameters", tools.Text)
                listed.AddRange(tools.lstDiameters.Items.Cast(Of Object))
                tools.lstDiameters.SelectedItem = 14.0
                tools.cmdOK.PerformClick()
            End Sub)
        Assert.Equal(New Object() {12.0, 14.0, 16.0}, listed)
        Assert.Equal("14", dialog.TextDia.Text)

        Session.Run(Sub() dialog.cmdDrillTool.PerformClick(), Sub(f) CType(f, frmTool).cmdCancel.PerformClick())
        Assert.Equal("14", dialog.TextDia.Text)
        dialog.cmdCancel.PerformClick()
    End Sub
End Class
