Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTDatabaseutility900
Imports VESTManifold900

''' <summary>Available Tool Diameters: the cavity library's tools that a counterbore over the cavity can take.</summary>
Friend Class frmTool
    ''' <summary>
    ''' Shared by every frmTool. The first constructor creates it only if SetResourceManager has not
    ''' supplied one earlier.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly swApp As SldWorks

    Public Sub New(ByVal swApp As SldWorks, ByVal lengthUnit As swLengthUnit_e, ByVal toolLimit As Short)
        InitializeComponent()
        If resManager Is Nothing Then
            resManager = New VestLocalization.ResManager
        End If
        ' Runs after InitializeComponent, because it rewrites the texts of the controls that call
        ' creates.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
        Me.swApp = swApp
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ' Lists the tools wider than greaterThan; diameterText gives back the diameter chosen, or a blank.
    Public Sub showToolDialog(ByVal greaterThan As Double, ByVal toolLength As Double, ByRef diameterText As String)
        Dim layout As New LayoutVariables
        ' A new connection is opened on each call; Finally closes it even if GetToolDiameters
        ' throws.
        Dim library As New CavityLibrary(layout.LibraryPath, layout.GetDatabaseUnit(swApp))
        Try
            For Each diameter As Double In library.GetToolDiameters(greaterThan)
                lstDiameters.Items.Add(diameter)
            Next
        Finally
            library.CloseConn()
        End Try
        ' Stays blank on Cancel or on OK with no item chosen; evaluateCircleDia reads a blank as
        ' 0.
        diameterText = ""
        If ShowDialog() = Windows.Forms.DialogResult.OK And lstDiameters.SelectedItem IsNot Nothing Then
            ' The item is a Double, so CStr formats it in the current culture.
            diameterText = CStr(lstDiameters.SelectedItem)
        End If
    End Sub

    Private Sub lstDiameters_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstDiameters.DoubleClick
        ' A double-click on a diameter chooses it and closes the dialog as OK would.
        cmdOK.PerformClick()
    End Sub
End Class
