' Adds a counterbore to the selected cavity of a SolidWorks part. On load it reads the cavity to
' count the machining-step rows already filled and to find the first-circle diameter that the
' counterbore must exceed. On OK it validates the input and records the counterbore as an added
' operation. UpdateData then shifts the cavity's circles, port depths, step references and thread
' indices one place deeper. The old cavity is deleted and rebuilt, virtually or by revolution, on
' the same face and point, and the slots and undercuts saved beforehand are reattached with
' adjusted depths. GetInstance allows only one open instance, and closing the form clears it.
Option Strict Off
Option Explicit On
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.xml
Imports System.Runtime.InteropServices
Imports VestLocalization.ResManager
Imports System.Windows.Forms
Imports VESTReadCavityData900
Imports VESTReadCavityData900.Extensions.classes
Imports VESTCavityStructure900
Imports VESTManifold900
Partial Friend Class frmAddCounterBore
    Inherits System.Windows.Forms.Form
	
	Private unhookRequired As Boolean = True
	Private isKeyPressed As Boolean = False
	Private isKeyDown As Boolean = True
	
	Private lengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e
	''' <summary>
	''' Number of machining-step rows 1 to 7 that hold any data, counted on load; the counterbore's
	''' own step is written to row NumOP + 1.
	''' </summary>
	Private NumOP As Short
	''' <summary>
	''' First-circle diameter read on load; the tool dialog gets it as its limit, and OK rejects any
	''' counterbore diameter that is not above it. It stays 0 if the cavity could not be read.
	''' </summary>
	Private maxDrillDia As Double
    ''' <summary>
    ''' Cavity centre point and face, captured on OK before the old cavity is deleted; the new
    ''' cavity is inserted on them.
    ''' </summary>
    Private point As MathPoint
    Private face As Face2
	
	Private swApp As SolidWorks.Interop.sldworks.SldWorks
	Private partDoc As SolidWorks.Interop.sldworks.ModelDoc2
	Private modelView As SolidWorks.Interop.sldworks.ModelView

	' this is a variable which hold the current instance of this form.
	Private Shared myInstance As frmAddCounterBore
 ''' <summary>
 ''' Shared across instances: the constructor creates one only when SetResourceManager has not
 ''' supplied it, and FormClosed sets it back to Nothing.
 ''' </summary>
 Private Shared resManager As VestLocalization.ResManager
         '********************************************************************************
    ' Purpose: Constructor function
    ' Inputs: SolidWorks Application, document, lengthunit, cavity feature
    '********************************************************************************
	Public Sub New(ByRef Value As SolidWorks.Interop.sldworks.SldWorks, ByVal oDocument As SolidWorks.Interop.sldworks.ModelDoc2, ByVal nLengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e, Optional ByVal oCavityFeature As Feature = Nothing)
		' the call is required for the windows form designer.
		InitializeComponent()
        ' Controls and tooltips are localized right after InitializeComponent, so the designer
        ' controls already exist when the resource texts are applied.
        If resManager Is Nothing Then
            resManager = New VestLocalization.ResManager
        End If
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
		
		swApp = Value
		partDoc = oDocument
		' The active view is kept so OK can suspend and restore graphics updates around the
		' deletion of the old cavity.
		modelView = partDoc.ActiveView
		lengthUnit = nLengthUnit
	End Sub
	Public Shared Function GetInstance(ByRef Value As SolidWorks.Interop.sldworks.SldWorks, ByVal oDocument As SolidWorks.Interop.sldworks.ModelDoc2, ByVal nLengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e, Optional ByVal oCavFeat As SolidWorks.Interop.sldworks.Feature = Nothing) As frmAddCounterBore
		' test to see if MyInstance is currently set.
		' if it is not, create an instance and return a reference to it.
		' if it is, return Nothing.
		If (myInstance Is Nothing) Then
			' The new form is stored before it is returned, so a second call while it is open gets
			' Nothing until FormClosed clears myInstance.
			myInstance = New DalveLia.frmAddCounterBore(Value, oDocument, nLengthUnit, oCavFeat)
			GetInstance = myInstance
		Else
			GetInstance = Nothing
		End If
	End Function
	
   '********************************************************************************
    ' Purpose: Show the form
    '********************************************************************************
	Public Sub ShowForm()
		' The SolidWorks main frame handle is wrapped as the owner window, so the modeless dialog
		' is owned by SolidWorks.
		Me.Show(New SolidWorksWindow(swApp.Frame().GetHWnd()))
	End Sub
	
	Private Sub frmAddCounterBore_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		Try
			' A failure to position the dialog is ignored, so loading continues.
			SetDialogPosition(Me, swApp,True, False)
		Catch ex As Exception
		End Try

		' This read uses lengthUnit, the unit that the counterbore is typed in and the cavity is rebuilt
		' in, as oCavityDataOld does.
		cavityData = New CavityData(swApp, MOrificePlug.selectedFeature, Nothing, lengthUnit)
        ' When the cavity cannot be prepared for reading, NumOP and maxDrillDia keep 0 and the
        ' max-diameter label is not filled.
        If cavityData.PrepareCavityForRead Then
            NumOP = 0
            ' A row counts once if any of depth, diameter, operation or tool is non-blank, because
            ' the ElseIf chain stops at the first filled field. Example: rows 1 and 2 have a
            ' depth, row 3 only a tool name and rows 4 to 7 are blank, giving NumOP = 3.
            For i As Short = 1 To 7
                If Trim(cavityData.GetMachineDepth(i)) <> "" Then
                    NumOP = NumOP + 1
                ElseIf Trim(cavityData.GetMachineDia(i)) <> "" Then
                    NumOP = NumOP + 1
                ElseIf Trim(cavityData.GetMachineOperation(i)) <> "" Then
                    NumOP = NumOP + 1
                ElseIf Trim(cavityData.GetMachineTool(i)) <> "" Then
                    NumOP = NumOP + 1
                End If
            Next
            ' The counterbore must be wider than the current first circle, so that diameter is
            ' shown as the lower bound.
            maxDrillDia = evaluateCircleDia(cavityData.Circle0Dia)
            lblMaxDia.Text = "> " & maxDrillDia
        End If
       
	End Sub
	
	
	Private Sub cmdDrillTool_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDrillTool.Click
		Dim DialogText As String
		Dim toolMaxLength As Double
		Dim toolLimit As Short

		isKeyPressed = False
		' The tool form receives toolLimit 1 and the unit; its max-length argument is the
		' first-circle diameter, or 0 when none was read.
		toolLimit = 1
		frmTool.SetResourceManager(resManager)
		Dim frmToolObject As New frmTool(swApp, lengthUnit, toolLimit)
		
		toolMaxLength = 0#
		If maxDrillDia <> 0 Then
			toolMaxLength = maxDrillDia
		End If
		
		' The typed diameter goes to the tool dialog through DialogText; a non-blank value
		' afterwards replaces the field, while a blank one leaves the typed value.
		DialogText = TextDia.Text
		frmToolObject.showToolDialog(toolMaxLength, 0#, DialogText)
		If Trim(DialogText) <> "" Then
			TextDia.Text = DialogText
		End If
		frmToolObject = Nothing
	End Sub
    ''' <summary>
    ''' Makes room for a new first circle by moving each circle, port depth, insertion depth, $STEP
    ''' reference and thread circle index one place deeper. It reads the old Circle0Depth while
    ''' shifting and overwrites it only near the end, so the order of the steps matters.
    ''' </summary>
    Private Sub UpdateData(ByRef oCavityStruct As CCavityStructure)

		
        ' Each filled port depth gets the current Circle0Depth added, and blank ones stay blank.
        ' Example: port depth 12 with Circle0Depth 4 becomes 16.
        For IntCtr As Integer = 1 To 6
            If oCavityStruct.GetPortDepth(IntCtr) <> "" Then
                oCavityStruct.SetPortDepth(IntCtr, CDbl(oCavityStruct.GetPortDepth(IntCtr)) + CDbl(oCavityStruct.Circle0Depth))
            End If
        Next
		If oCavityStruct.InsertionDepth <> "" Then
            oCavityStruct.InsertionDepth = CDbl(oCavityStruct.InsertionDepth) + CDbl(oCavityStruct.Circle0Depth)
		End If
		
		Dim CtrCircle As Integer
		Dim midHolePlugDepth As Double
		Dim midHolePlugAngle As Double
		Dim midHolePlugDia As Double
		
        For I As Integer = 10 To 0 Step -1
            CtrCircle = 0
            If evaluateCircleDia(oCavityStruct.GetCircleDia(I)) > 0 Then
                CtrCircle = 1
                While CtrCircle <= 6
                    ' When circle 1 and circle 12 are both empty, the old circle 0 moves to circle
                    ' 12 instead of circle 1, and $STEP0 references follow it to $STEP12.
                    If I = 0 And evaluateCircleDia(oCavityStruct.GetCircleDia(I + 1)) = 0 And evaluateCircleDia(oCavityStruct.GetCircleDia(12)) = 0 Then
                        If UCaseN(oCavityStruct.GetMachineDia((CtrCircle))) = "$STEP" & I Then
                            oCavityStruct.SetMachineDia((CtrCircle), "$STEP12")
                        End If
                        If UCaseN(oCavityStruct.GetMachineDepth((CtrCircle))) = "$STEP" & I Then
                            oCavityStruct.SetMachineDepth((CtrCircle), "$STEP12")
                        End If
                    Else
                        If UCaseN(oCavityStruct.GetMachineDia((CtrCircle))) = "$STEP" & I Then
                            oCavityStruct.SetMachineDia(CtrCircle, "$STEP" & I + 1)
                        End If
                        If UCaseN(oCavityStruct.GetMachineDepth((CtrCircle))) = "$STEP" & I Then
                            oCavityStruct.SetMachineDepth((CtrCircle), "$STEP" & I + 1)
                        End If
                    End If
                    CtrCircle = CtrCircle + 1
                End While
            End If

            ' Circle 0 is copied with its depth unchanged, unlike circles 1 to 10 below.
            If I = 0 Then
                If evaluateCircleDia(oCavityStruct.GetCircleDia(I + 1)) = 0 And evaluateCircleDia(oCavityStruct.GetCircleDia(12)) = 0 Then
                    oCavityStruct.SetCircleDepth(12, oCavityStruct.GetCircleDepth(I))
                    oCavityStruct.SetCircleDia(12, oCavityStruct.GetCircleDia(I))
                    oCavityStruct.SetCircleAngle(12, oCavityStruct.GetCircleAngle(I))
                Else
                    oCavityStruct.SetCircleDepth(I + 1, oCavityStruct.GetCircleDepth(I))
                    oCavityStruct.SetCircleDia(I + 1, oCavityStruct.GetCircleDia(I))
                    oCavityStruct.SetCircleAngle(I + 1, oCavityStruct.GetCircleAngle(I))
                End If
            Else
                ' Circles 1 to 10 move only when they have a diameter, and their depth grows by
                ' the old Circle0Depth. Example: circle 3 at depth 10 with Circle0Depth 4 becomes
                ' circle 4 at depth 14. Empty circles are not copied, so circle I + 1 keeps what
                ' it held.
                If evaluateCircleDia(oCavityStruct.GetCircleDia(I)) > 0 Then
                    oCavityStruct.SetCircleDepth(I + 1, CDbl(oCavityStruct.GetCircleDepth(I)) + CDbl(oCavityStruct.Circle0Depth))
                    oCavityStruct.SetCircleDia(I + 1, oCavityStruct.GetCircleDia(I))
                    oCavityStruct.SetCircleAngle(I + 1, oCavityStruct.GetCircleAngle(I))
                End If
            End If
            ' Keeps the largest depth found in circle I + 1 after each step, with that circle's
            ' angle and diameter; the start value is 0, so only positive depths count.
            If evaluateCircleDia(oCavityStruct.GetCircleDepth(I + 1)) > midHolePlugDepth Then
                midHolePlugDepth = oCavityStruct.GetCircleDepth(I + 1)
                midHolePlugAngle = oCavityStruct.GetCircleAngle(I + 1)
                midHolePlugDia = evaluateCircleDia(oCavityStruct.GetCircleDia(I + 1))
            End If
            
        Next
        ' The form's values become the new circle 0 only after the shift above has read the old
        ' ones; its angle is fixed at 90.
        oCavityStruct.Circle0Dia = TextDia.Text
        oCavityStruct.Circle0Depth = evaluateCircleDia(TextDepth.Text)
        oCavityStruct.Circle0Angle = "90"
        Dim radDiff As Double
        ' When circle 12 is in use, it is pushed past the deepest circle. radDiff is half the
        ' diameter difference times the cotangent of that circle's angle, and 0.0174532925199433
        ' turns degrees into radians. Example: diameter 10 at 45 degrees with circle 12 diameter 6
        ' gives radDiff 2; with depth 20 and counterbore depth 5, circle 12 becomes 27.001 if it
        ' was shallower.
        If evaluateCircleDia(oCavityStruct.Circle12Dia) > 0 Then
            If midHolePlugDia > 0 Then
                radDiff = (midHolePlugDia - evaluateCircleDia(oCavityStruct.Circle12Dia)) / 2 * (Math.Cos(midHolePlugAngle * 0.0174532925199433) / Math.Sin(midHolePlugAngle * 0.0174532925199433))
            End If
            midHolePlugDepth = midHolePlugDepth + CDbl(oCavityStruct.Circle0Depth) + radDiff + 0.001
            If midHolePlugDepth > CDbl(oCavityStruct.Circle12Depth) Then
                oCavityStruct.Circle12Depth = midHolePlugDepth
            End If
        End If
        ' The counterbore's machining data goes into the row after the last one found filled on
        ' load. Example: NumOP = 3 writes row 4.
        oCavityStruct.SetMachineDepth(NumOP + 1, TextMSDepth.Text)
        oCavityStruct.SetMachineDia(NumOP + 1, TextMSDia.Text)
        oCavityStruct.SetMachineTool(NumOP + 1, TextMSToolName.Text)
        oCavityStruct.SetMachineOperation(NumOP + 1, TextMSOperation.Text)

        ' Thread circle numbers are raised by one so they keep pointing at the same circle after
        ' the shift.
        If oCavityStruct.ThreadCircle <> "" Then
            oCavityStruct.ThreadCircle = CShort(oCavityStruct.ThreadCircle) + 1
        End If

        If oCavityStruct.ThreadCircle1 <> "" Then
            oCavityStruct.ThreadCircle1 = CShort(oCavityStruct.ThreadCircle1) + 1
        End If


	End Sub
	
	
	Private Sub TextDepth_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TextDepth.TextChanged
		ValidateDiaNumericData(TextDepth)
	End Sub
	
	Private Sub TextDia_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TextDia.TextChanged
		ValidateDiaNumericData(TextDia)
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
   
    '********************************************************************************
    ' Purpose: OnClick event of OK button
    '********************************************************************************
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim newEntity As Entity
        Dim cavityStruct As CCavityStructure
        Dim pCavities As CCavityStructs
        Dim opData As CCavityStructure.AddedOperation
        Dim oCavityDataNew As CavityData
        Dim CreateCavity As CavityByRevolution
        Dim CavityName As String
        Dim opType As String
        Dim oSlotCollection As Collection
        Dim oUndercutCollection As Collection
        Dim oUnderCutSketchCollection As Collection
        Dim oAddedOperation As CCavityStructure.AddedOperation
        Dim dOldSlotDepth As Double
        Dim dNewCounterDepth As Double
        Dim arrFootPrintCavityStruct() As CCavityStructure
        Dim nFootPrintCounter As Integer
        Dim tempCavStruct As CCavityStructure
        Dim sCavityId As String
        Dim bHasPulloutGroove, bHasUnderCut, bHasPulledEmboss, bHasUnPulledEmboss As Boolean
        Dim colUnderCut As Collection
        Dim lstLayoutEmbossText As Collection

        ' The checks run in order: diameter above zero, diameter above maxDrillDia, then depth
        ' above zero. The first failure shows a message, focuses the field and leaves the cavity
        ' unchanged.
        If evaluateCircleDia(TextDia.Text) <= 0 Then
            MsgBox(resManager.GetString("CboreDiameterShouldBeGreaterThan") & " " & resManager.GetString("A0") & ".", MsgBoxStyle.Information, "MDTools")
            TextDia.Focus()
            Return
        End If

        If evaluateCircleDia(TextDia.Text) <= maxDrillDia Then
            MsgBox(resManager.GetString("CboreDiameterShouldBeGreaterThan") & " " & Math.Round(maxDrillDia, 3) & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
            TextDia.Focus()
            Return
        End If

        If evaluateCircleDia(TextDepth.Text) <= 0 Then
            MsgBox(resManager.GetString("CboreDepthShouldBeGreaterThan") & " " & resManager.GetString("A0") & ".", MsgBoxStyle.Information, "MDTools")
            TextDepth.Focus()
            Return
        End If
        ' The centre point and face are read before the old cavity is deleted. A virtual cavity
        ' computes the point through the math utility, and the other kind fills it through the
        ' argument.
        If cavityData.IsVirtual Then
            point = cavityData.getCavityCenterPointOnFace(swApp.GetMathUtility())
        Else
            cavityData.CavityCenterModelCord(point)
        End If

        System.Threading.Thread.Sleep(1000)
        cavityData.GetCavityFace(face)

        ' The face is turned into a safe entity so that it can be cast back to a Face2 after the
        ' old cavity features are deleted.
        newEntity = CType(face, SolidWorks.Interop.sldworks.Entity)
        newEntity = newEntity.GetSafeEntity

        cavityStruct = New CCavityStructure
        pCavities = New CCavityStructs
        ' The counterbore is registered as an added operation at step 0 before the data is copied,
        ' so the copied structure includes it; UpdateData then shifts only that copy.
        opData.StepIndex = 0
        opData.OperationType = CCavityStructure.OpType.swCounterBore

        cavityData.AddOperation(opData, True)
        CopyDataInStructureFromCavity(cavityData, cavityStruct, False, False)
        UpdateData(cavityStruct)
        CreateCavity = New CavityByRevolution(swApp, partDoc, lengthUnit)


        CavityName = cavityData.DisplayName

        ' Undo recording starts before the deletion, so the deletion and the new cavity are
        ' recorded under the AddCounterBore text.
        partDoc.Extension.StartRecordingUndoObject()


        oSlotCollection = New Collection
        oUndercutCollection = New Collection
        oUnderCutSketchCollection = New Collection
        Dim oPrevCavityCollection As New Collection
        ' A second read of the same feature, this time given partDoc, collects the attached slots
        ' and undercuts before the deletion removes them. Each saved object keeps the old cavity
        ' ID in Free9 and its rotation. The old ID is stored under the key k- plus the cavity type
        ' for the copy calls at the end.
        Dim oCavityDataOld As New CavityData(swApp, MOrificePlug.selectedFeature, partDoc, lengthUnit)
		If oCavityDataOld.PrepareCavityForRead Then
            oPrevCavityCollection.Add(oCavityDataOld.CavityID, "k-" & oCavityDataOld.CavityType)
            Dim accUndercut As Collection = oCavityDataOld.GetAllUnderCutsAttachedToCavity

            Dim accSlots As Collection
            ' A virtual cavity lists its slots through the virtual-model query; any other cavity
            ' lists them through its slot sketches.
            If oCavityDataOld.IsVirtual Then
                accSlots = oCavityDataOld.GetAllSlotsAttachedToThisCavityVM
            Else
                accSlots = oCavityDataOld.GetAllSlotSketchesAttachedToCavity
            End If
            For Each oSlot As Feature In accSlots
                Dim opCavityData As New CavityData(swApp, oSlot, partDoc, lengthUnit)
                Dim OldSlotDetails As New CSlot
                opCavityData.PopulateCavityObject(OldSlotDetails)
                OldSlotDetails.Free9 = opCavityData.CavityID
                OldSlotDetails.Rotation = CDbl(opCavityData.AngleAlpha)
                oSlotCollection.Add(OldSlotDetails)
            Next

            For Each oUndercut As Feature In accUndercut
                Dim opCavityData As New CavityData(swApp, oUndercut, partDoc, lengthUnit)
                Dim OldUCDetails As New CUnderCut
                opCavityData.PopulateCavityObject(OldUCDetails)
                OldUCDetails.Free9 = opCavityData.CavityID
                OldUCDetails.Rotation = CDbl(opCavityData.AngleAlpha)
                oUndercutCollection.Add(OldUCDetails)
            Next

        End If

        oCavityDataOld = Nothing
		
		' Feature tree and graphics updates are switched off only around DeleteCavityOrFootPrint
		' and switched back on right after it.
		modelView.SuppressWaitCursorDuringRedraw = False
		partDoc.SetAddToDB(True)
		partDoc.SetDisplayWhenAdded(False)
		partDoc.FeatureManager.EnableFeatureTree = False
        partDoc.FeatureManager.EnableFeatureTreeWindow = False
		
		modelView.EnableGraphicsUpdate = False
        Dim pLayoutvariables As New LayoutVariables(swApp, partDoc)
        pLayoutvariables.DeleteCavityOrFootPrint(swApp, partDoc, selectedFeature, True, True, True)
		
		partDoc.FeatureManager.EnableFeatureTree = True
        partDoc.FeatureManager.EnableFeatureTreeWindow = True
		modelView.EnableGraphicsUpdate = True
		partDoc.SetDisplayWhenAdded(True)
		partDoc.SetAddToDB(False)
		modelView.SuppressWaitCursorDuringRedraw = True

		' The safe entity taken earlier becomes the face that the new cavity is inserted on.
		face = CType(newEntity, SolidWorks.Interop.sldworks.Face2)

        Try
            For Each oData As CSlot In oSlotCollection
                ' Each counterbore among the added operations adds the typed counterbore depth to
                ' the slot. Example: slot depth 8 with one counterbore of depth 3 becomes 11.
                dOldSlotDepth = oData.Depth

                ' For a sun cavity only the first added operation is checked. Otherwise each added
                ' counterbore operation adds the counterbore depth once. An exception stops the
                ' remaining slots from being adjusted.
                If cavityStruct.IsSunCavity Then

                    Dim Cnt, n As Short
                    Dim opCtr As Integer
                    Dim opStr As String
                    Dim sunOpData As CCavityStructure.AddedOperation
                    n = cavityStruct.NoOfAddedOperation
                    For Cnt = 1 To n
                        sunOpData = cavityStruct.GetAddedOperation(Cnt)
                        opCtr = sunOpData.StepIndex
                        opStr = sunOpData.OperationType
                        If opStr = CCavityStructure.OpType.swCounterBore Then
                            dOldSlotDepth += evaluateCircleDia(TextDepth.Text)
                        End If
                        Exit For
                    Next Cnt
                Else
                        Dim Cnt, n As Short
                        Dim opCtr As Integer
                        Dim opStr As String
                        n = cavityStruct.NoOfAddedOperation
                        For Cnt = 1 To n
                            oAddedOperation = cavityStruct.GetAddedOperation(Cnt)
                            opCtr = oAddedOperation.StepIndex
                            opStr = oAddedOperation.OperationType
                            If opStr = CCavityStructure.OpType.swCounterBore Then
                            dOldSlotDepth += evaluateCircleDia(TextDepth.Text)
                        End If
                    Next Cnt
                End If
                oData.Depth = dOldSlotDepth
            Next
        Catch ex As Exception
        End Try

            ' The Exit For means only the first added operation is examined. If it is a
            ' counterbore, a sun cavity adds the depth of its LS circle, and any other cavity adds
            ' the depth of circle StepIndex + 1 of the shifted structure; otherwise the undercut
            ' depth is unchanged.
            For Each oData As CUnderCut In oUndercutCollection
                dOldSlotDepth = oData.Depth
                Dim Cnt, n As Short
                Dim opCtr As Integer
                n = cavityStruct.NoOfAddedOperation
                For Cnt = 1 To n
                    oAddedOperation = cavityStruct.GetAddedOperation(Cnt)
                    opCtr = oAddedOperation.StepIndex
                    opType = oAddedOperation.OperationType
                dNewCounterDepth = 0
                If cavityStruct.IsSunCavity Then
                    dNewCounterDepth = evaluateCircleDia(cavityStruct.GetCircleDepth(cavityStruct.LSCircleNumber))
                End If
                If opType = CCavityStructure.OpType.swCounterBore Then
                    If cavityStruct.IsSunCavity Then
                        dOldSlotDepth += dNewCounterDepth 'set it to new depth
                    Else
                        dOldSlotDepth += evaluateCircleDia(cavityStruct.GetCircleDepth(opCtr + 1))
                    End If
                End If
                Exit For
            Next Cnt
            oData.Depth = dOldSlotDepth
        Next

        ' A virtual cavity is rebuilt as a virtual footprint, and any other cavity is rebuilt by
        ' revolution through ReCreateCavity.
        If cavityData.IsVirtual Then


            ' pCavities is the collection created above. Each member it holds gets the main cavity
            ' ID as FootPrintID and updated port data before the array is passed on.
            If Not pCavities Is Nothing And cavityStruct.IsFootPrint Then

                For nFootPrintCounter = 1 To pCavities.Count

                    tempCavStruct = pCavities.Item(nFootPrintCounter)
                    ReDim Preserve arrFootPrintCavityStruct(nFootPrintCounter - 1)
                    tempCavStruct.FootPrintID = cavityStruct.CavityID
                    changePortInformation(tempCavStruct)

                    arrFootPrintCavityStruct(nFootPrintCounter - 1) = tempCavStruct
                Next

            End If
            changePortInformation(cavityStruct)
            If cavityStruct.IsFootPrint Then
                cavityStruct.FootPrintID = cavityStruct.CavityID
            End If
            ' The display name read before the deletion is reused, so the new cavity keeps the
            ' same name.
            cavityStruct.ComponentID = CavityName
            Dim createvirtualFootprint As VESTVirtualFeature900.VirtualFootprint
            createvirtualFootprint = New VESTVirtualFeature900.VirtualFootprint(swApp, partDoc, lengthUnit, cavityStruct, arrFootPrintCavityStruct)
            If Not createvirtualFootprint Is Nothing Then
                createvirtualFootprint.ComponetID = CavityName
                createvirtualFootprint.InsertCavity(face, point, FootPrintRotation, True, True)
            End If
            createvirtualFootprint = Nothing




            ' In the virtual branch, the undo entry is closed and then the whole undo list is
            ' cleared.
            partDoc.Extension.FinishRecordingUndoObject2(resManager.GetString("AddCounterBore"), True)
            partDoc.ClearUndoList()
        Else


            CreateCavity.ReCreateCavity(face, point, cavityStruct, CavityName, pCavities, False, False)
            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("AddCounterBore"))
        End If


        Try
            ' The new cavity is found by the ID carried in cavityStruct, and the saved slots and
            ' undercuts are copied onto its feature. Any exception skips the rest of this block
            ' without a message.
            sCavityId = cavityStruct.CavityID
            oCavityDataNew = pLayoutvariables.GetCavityDataWithGUID(swApp, partDoc, sCavityId)
            CreateCavity.CopySlots(oPrevCavityCollection, oCavityDataNew.swFeature, oSlotCollection, True)
            CreateCavity.CopyUCAndOrings(oPrevCavityCollection, oCavityDataNew.swFeature, oUndercutCollection, oUnderCutSketchCollection, True, True)
            Dim bIsFootPrint As Boolean = oCavityDataNew.IsFootPrint
            Dim bHasPullOutSlot As Boolean = IIf(oCavityDataNew.Free6 = "1", True, False)
            'To add "changed radial angle"

            If evaluateCircleDia(oCavityDataNew.AngleBeta) > 0 Then
                ' An AngleBeta above zero sets bHasUnderCut.
                bHasUnderCut = True
            End If


            ' Any undercut attached to the new cavity sets bHasPulloutGroove.
            colUnderCut = oCavityDataNew.GetAllUnderCutsAttachedToCavity
            If Not colUnderCut Is Nothing Then
                If colUnderCut.Count > 0 Then
                    bHasPulloutGroove = True
                End If
            End If

            Dim pLayoutObj As New LayoutVariables(swApp,partDoc)
            ' Emboss text with a cut depth of zero or less counts as unpulled and deeper text as
            ' pulled; both flags can end up set.
            lstLayoutEmbossText = pLayoutObj.GetEmbossTextCollection(swApp, partDoc, lengthUnit)

            If Not lstLayoutEmbossText Is Nothing Then
                If lstLayoutEmbossText.Count > 0 Then
                   Dim pData As EmbossTextData

                    For Each pData In lstLayoutEmbossText
                        If pData.TxtDepthofCut <= 0 Then
                            bHasUnPulledEmboss = True
                        Else
                            bHasPulledEmboss = True
                        End If
                    Next
                End If

            End If

            ' The flags gathered above are stored with the ChangedCounterBore change type.
            DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, DrawingAnnotations.eChangeInPart.ChangedCounterBore, bIsFootPrint, bHasPullOutSlot, bHasUnderCut, False, bHasUnPulledEmboss, bHasPulloutGroove, bHasPulledEmboss, False)

            If oCavityDataNew.IsVirtual Then
                'Changes for EditCavity Slot
                partDoc.EditRebuild3()
            End If
            newEntity = Nothing
            pCavities = Nothing
            cavityStruct = Nothing
            CreateCavity = Nothing
            oCavityDataNew = Nothing
            pLayoutvariables = Nothing
        Catch ex As Exception
        End Try
        Try
            ' The add-in object is reached by late binding. If it is missing or the call fails,
            ' the error is ignored and the form still closes.
            Dim objAddinObject As Object = swApp.GetAddInObject("VESTMDTools970.SwAddin")
            objAddinObject.ActivateBrowser()
        Catch ex As Exception
        End Try
        Me.Close()
    End Sub
	
	Private Sub frmAddCounterBore_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		' Errors during cleanup are swallowed so that closing completes.
		Try
			'setFocusTo SolidWorks
			SetForegroundWindow(swApp.Frame().GetHwnd())
			
			
			swApp = Nothing
			partDoc = Nothing
			modelView = Nothing
			
			selectedFeature = Nothing
			cavityData = Nothing
			point = Nothing
            face = Nothing
            ' Clearing myInstance lets GetInstance create a new form next time. resManager is
            ' cleared as well, so the next constructor builds a new one unless SetResourceManager
            ' is called first.
            resManager = Nothing
			myInstance.Dispose()
			myInstance = Nothing
			
			Dispose()
			GC.Collect()
		Catch excep As Exception
			
		End Try
		
	End Sub
	
	Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Acts on the key stored by Form_KeyDown, which is raised before KeyPress. Enter runs OK,
        ' Tab moves focus forward, or backward when Shift is held, and Escape runs Cancel.
        If KeyPressKeyCode = Keys.Enter Then
            e.Handled = True
            Me.cmdOK.PerformClick()
        ElseIf KeyPressKeyCode = Keys.Tab Then
            Me.ProcessTabKey(notShift)
            e.Handled = True
        ElseIf KeyPressKeyCode = Keys.Escape Then 'Cancel Form and unhook       
            e.Handled = True
            Me.cmdCancel.PerformClick()
        End If
	End Sub

	Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown        
        ' The key code and Shift state are kept in shared variables for Form_KeyPress to read.
        KeyPressKeyCode = e.KeyCode
		notShift = Not e.Shift        
    End Sub
	
	
	Private Sub frmAddCounterBore_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
		' Hovering over the form gives it focus, so its key handlers receive keys.
		Me.Focus()
	End Sub
	
 ' accessor method for setting local resource manager object to global resource manager  

	Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
		' Lets a caller share one resource manager; calling it before the constructor stops the
		' constructor from creating its own.
		resManager = oResourceManager
	End Sub
	
	
End Class
