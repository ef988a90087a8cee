' Copies or cuts a cavity and pastes it onto a chosen face, copies cavity data into structures
' under new GUIDs, and, for pasted virtual cavities, adds the built-in O-ring groove and mandatory
' undercuts that the cavity library defines. CopyCavity checks the face, point and cavity, hands
' the geometry work to CavityByRevolution and records a copy or cut change in the part. The O-ring
' and undercut routines follow one path: the Insert entry points pick which structures to process,
' FindInformationNeededForThisCavity looks up the library code and indices, and the CheckAndInsert
' routines read groove or undercut data and build the features on the cavity found by GUID in the
' active document. Module fields such as bCutCav and resManager are shared by all calls.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports System.Math
Imports VESTCavityStructure900
Imports VESTReadCavityData900
Imports VESTCavityStructure900.EnumAndConst
Imports VESTDRC900.EnumAndConst
Imports VESTDatabaseutility900
Imports VESTReadCavityData900.DrawingAnnotations
Imports VestLocalization
Imports VESTReadCavityData900.Extensions.classes
Imports VESTCavityGraphics900
Imports VESTManifold900
Imports VESTCavityBrowser900.classes
Imports VESTAssyEnvelope900
Imports VESTCavityBrowser900
Imports VESTORingGroove900


Module mdlCutOrCopyAndPasteCavity

    Dim strAngBetaParamName As String
    Dim strAngAlphaParamName As String
    Dim strCavID As String
    Dim FPEnvelopeID As String
    Dim strCircle0ParamName As String
    Dim StrComponentID As String
    Dim bIsFootP As Boolean
    Dim strFPID As String
    Dim strFPConLn As String
    Public IsVirtualCavity As Boolean = False
    ''' <summary>
    ''' Set from the bCut argument on each CopyCavity call. It decides both whether the copy removes
    ''' the source and which change identifier is stored.
    ''' </summary>
    Dim bCutCav As Boolean
    Dim strCavName As String 'PR 7074, Swap cavity
    Public SwapCavityArrCount As Short

    ''' <summary>
    ''' One localization lookup shared by every message box in the module.
    ''' </summary>
    Dim resManager As ResManager = New VestLocalization.ResManager()

    ''' <summary>
    '''  Copies or cuts the cavity and pastes it at the target point on the selected face
    ''' </summary>
    ''' <remarks> PR 1098 </remarks>
    ''' <remarks> Changes: PR 2358 </remarks>
    Sub CopyCavity(ByRef swApp As SldWorks, ByRef partDoc As ModelDoc2, ByVal oCav As Object, ByRef oTargetPoint As MathPoint, _
    ByRef oface As Face2, ByVal LengthUnit As swLengthUnit_e, Optional ByVal strCompId As String = "", Optional ByRef bCut As Boolean = False, _
    Optional ByRef oCavityStruct As CCavityStructure = Nothing, Optional ByRef oFPStruct As CCavityStructs = Nothing, _
    Optional ByVal IsCopyAttachedSlot As Boolean = True)
        ' A face and a target point are both required. Without either, the user is told and
        ' nothing is copied.
        If oface Is Nothing Then
            MsgBox(resManager.GetString("InvalidFaceSelection"), MsgBoxStyle.Critical, "MDTools")
            Exit Sub
        End If
        If oTargetPoint Is Nothing Then
            MsgBox(resManager.GetString("NoPointSelected"), MsgBoxStyle.Critical, "MDTools")
            Exit Sub
        End If
        Dim oCopyData As CavityData
        Dim StrCavType As String
        Dim oCopyCavityData As CavityByRevolution

        bCutCav = bCut

        ' Both the cavity and its structure must be supplied. If either is Nothing the routine
        ' returns quietly, without a message and without storing a change identifier.
        If (Not oCav Is Nothing And Not oCavityStruct Is Nothing) Then
            oCopyData = New CavityData(swApp, oCav, partDoc, LengthUnit)
            With oCopyData
                ' The cavity must be prepared before CavityVersion, IsVirtual, CavityType or
                ' ComponentID are read below.
                If .PrepareCavityForRead = False Then
                    MsgBox(resManager.GetString("TheSelectedCavityIsNotAValidCavity"), MsgBoxStyle.Critical, "MDTools")
                    Exit Sub
                End If

                ' The version text is converted with CDbl, and only real cavities below version 2
                ' are refused. For example, a real cavity at version 1.5 stops here, while a
                ' virtual one at 1.5 carries on.
                If CDbl(.CavityVersion) < 2 And (Not .IsVirtual) Then
                    MsgBox(resManager.GetString("OldVersionCavity") & vbCrLf & _
                    resManager.GetString("PleaseUpdateTheCavitiesBeforeRunningThisCommand"), MsgBoxStyle.Critical, "MDTools")
                    Exit Sub
                End If

                StrCavType = .CavityType

                'Changes:PR 4113. undercut should not be copied.
                If CommonFunctions.UCaseN(StrCavType) = "UNDERCUT" Then
                    MsgBox(resManager.GetString("ThisCommandCannotCopyUnderCutSlot"), MsgBoxStyle.Critical, "MDTools")
                    Exit Sub
                End If

                ' A caller-supplied component ID takes priority. Because of Trim, an argument of
                ' only spaces counts as blank and the cavity's own ComponentID is used.
                If Trim(strCompId) <> "" Then
                    StrComponentID = strCompId
                Else
                    StrComponentID = .ComponentID
                End If

                oCopyCavityData = New CavityByRevolution(swApp, partDoc, LengthUnit)

                ' Whatever CreateCopyofCavity returns, the change identifier below is still
                ' recorded.
                If oCopyCavityData.CreateCopyofCavity(oface, oTargetPoint, oCav, StrComponentID, bCutCav, oCavityStruct, oFPStruct, IsCopyAttachedSlot) Then
                End If

                ' Records in the part whether this operation was a copy or a cut, using the same
                ' flag that was passed to CreateCopyofCavity.
                If Not bCutCav Then
                    StoreChangeIdentifier(swApp, partDoc, eChangeInPart.ChangeInFPForCopy)
                Else
                    StoreChangeIdentifier(swApp, partDoc, eChangeInPart.ChangeInFPForCut)
                End If
            End With
        End If
    End Sub


    ''' <summary>
    '''   Copy data from cavity to structure
    ''' </summary>
    ''' <param name="selCavityData">Cavity to be copied from</param>    
    ''' <param name="oCavityStruct">Cavity structure where data to be copied</param>
    ''' <param name="bFpData">boolean if new structure is created for footprint or for cavity</param>
    ''' <remarks> PR 1108 </remarks>
    ''' <remarks> PR 2161 - Make a new GUID for pasted cavity. </remarks>
    ''' <history>
    '''      PR 2885
    ''' </history>
    Sub CopyDataInStructureFromCavity(ByVal selCavityData As CavityData, ByRef oCavityStruct As CCavityStructure, Optional ByRef bFpData As Boolean = False, Optional bCreateNewGUID As Boolean = True)
        ' The cavity object fills the structure itself. bFpData is passed through to say whether
        ' the structure is for a footprint or a cavity.
        selCavityData.CopyDataInStructure(oCavityStruct, bFpData)

        ' By default the structure gets a new GUID, so the pasted cavity does not share its ID
        ' with the source. Pass False to keep the source's CavityID.
        If bCreateNewGUID Then
            oCavityStruct.CavityID = GetGUID()
        End If

        ' Free7 stores the active flag as text, "True" or "False".
        oCavityStruct.Free7 = selCavityData.IsActiveCavity.ToString()
    End Sub


    ''' <summary>
    '''  Change the Port Information from Front Panel Info to binary information.
    ''' </summary>
    ''' <param name="oCavityStructure"> Cavity structure to be changed </param>
    ''' <remarks> PR 1773: Save port information as EECavityProperties </remarks>
    Sub changePortInformation(ByRef oCavityStructure As CCavityStructure)
        ' Exactly six ports are always written, whatever NumberofPorts says. Port numbers 1 to 6
        ' map to array slots 0 to 5.
        Dim oEECavityProp As New EECavityProperites
        Const iNoOfPorts As Short = 6
        Dim eePortPropArr(iNoOfPorts - 1) As EEPortProperites
        Dim siPort As Short

        For siPort = 1 To iNoOfPorts
            eePortPropArr(siPort - 1) = New EEPortProperites
            eePortPropArr(siPort - 1).Flow = oCavityStructure.GetPortFlow(siPort)
            eePortPropArr(siPort - 1).PortType = oCavityStructure.GetPortType(siPort)
            eePortPropArr(siPort - 1).Rank = oCavityStructure.GetPortRank(siPort)
        Next

        oEECavityProp.Ports = eePortPropArr

        ' Free4 is overwritten only when the serialized XML is non-blank, so an empty result keeps
        ' the previous Free4 value.
        If oEECavityProp.GetXMLString.Trim <> "" Then
            oCavityStructure.Free4 = oEECavityProp.GetXMLString
        End If

        'Change the port diameter calculation so if port dia length is zero then it should be removed.
        If oCavityStructure.NumberofPorts > 0 Then
            If MOrificePlug.evaluateCircleDia(oCavityStructure.GetPortDiameter(1)) = 0 Then
                oCavityStructure.SetPortDiameter(1, "")
            End If
        End If

        'Dispose objects
        oEECavityProp = Nothing
    End Sub

    ''' <summary>
    ''' Changes:Changes in order to insert  Oringgroove  in  virtual cavities those are copy & paste. 
    ''' </summary>
    ''' <param name="swApp"> Solidwork application </param>
    ''' <param name="oCavityStruct"> cavity object</param>
    ''' <remarks>PR 5262,7225   </remarks>
    Sub InsertMandatoryORingIfExistForVirtualCavity(ByRef swApp As SldWorks, ByVal oCavityStruct As CCavityStructure, Optional ByVal oCavityStructColl As CCavityStructs = Nothing)
        Dim bIsFPExists As Boolean = False
        ' For a footprint, oCavityStructColl must be supplied, because its Count is read. Every
        ' member of the collection gets its own O-ring check.
        If oCavityStruct.IsFootPrint Then
            Dim icnt As Short
            For icnt = 1 To oCavityStructColl.Count
                ' Insert OringGrooveInfo
                If oCavityStructColl(icnt).CavityID = oCavityStructColl(icnt).FootPrintID Then
                    bIsFPExists = True
                End If
                CheckAndInsertORingForCavityStructureVirtual(swApp, oCavityStructColl(icnt))
            Next
        End If

        ' Skipped when the footprint's own record was already handled in the loop, so it is not
        ' processed twice. For example, with three members where member 1 is the footprint record,
        ' only the loop runs. A non-footprint structure always reaches this call.
        If Not bIsFPExists Then
            ' insert OringGroove
            CheckAndInsertORingForCavityStructureVirtual(swApp, oCavityStruct)
        End If
    End Sub

    ' Paste Functionalities
    'The OringGroove info should be inserted when pasted by check box check otherwise not

    Private Sub CheckAndInsertORingForCavityStructureVirtual(ByRef swApp As SldWorks, ByVal oCavityStruct As CCavityStructure)

        Dim oORingInfoCopyDataVar As VESTDatabaseutility900.CavityOringGrooveProperty
        Dim oLibPart As CavityAddOns
        Dim lvLayVar As LayoutVariables
        Dim bIsCavityInLibrary As Boolean
        Dim sPortAppName As String
        lvLayVar = New LayoutVariables
        oORingInfoCopyDataVar = New CavityOringGrooveProperty

        ' from this cavity structure we have to find collection which has information regarding UleftOffset,UCrotation angle
        ' for the O-ring groove that has to be inserted . 
        ' [LibraryCode, CavityIndex, FootprintIndex]

        'Changes:PR 6371. Modified footprint handling.
        sPortAppName = oCavityStruct.PortApplicationName
        ' For a BH footprint whose port application name differs from its type, the library is
        ' searched by the upper-cased type "BH" instead of the port application name.
        If oCavityStruct.IsFootPrint Then
            If oCavityStruct.CavityType.ToUpper = "BH".ToUpper Then
                If Not oCavityStruct.PortApplicationName.ToUpper = oCavityStruct.CavityType.ToUpper Then
                    sPortAppName = oCavityStruct.CavityType.ToUpper
                End If
            End If
        End If

        ' On success, the lookup writes LibraryCode, CavityIndex and FootprintIndex into
        ' oORingInfoCopyDataVar. The steps below depend on those three values.
        bIsCavityInLibrary = FindInformationNeededForThisCavity(swApp, oCavityStruct.CavityName, oCavityStruct.LibraryName, sPortAppName, oORingInfoCopyDataVar)

        If bIsCavityInLibrary Then

            Dim oLengthUnitUse As swLengthUnit_e
            ' A database unit of "INCH" in any letter case selects inches. Every other unit falls
            ' back to millimetres.
            If lvLayVar.GetDatabaseUnit(swApp).ToUpper = "INCH".ToUpper Then
                oLengthUnitUse = swLengthUnit_e.swINCHES
            Else
                oLengthUnitUse = swLengthUnit_e.swMM
            End If
            ' This opens a library connection, which the Finally block closes whether or not a
            ' groove is created.
            oLibPart = New CavityAddOns(lvLayVar.LibraryPath, lvLayVar.GetDatabaseUnit(swApp))
            'Changes:PR 5262,7225 
            ' Changes to create Ubuilt In Oring Groove
            Dim dOuterDia As Double
            Dim dGrooveWdth As Double
            Dim dGrooveDepth As Double
            Dim dGrooveRadius As Double
            Dim dGrooveCboreFlag As Boolean
            Dim oCavData As CavityData
            Dim oORingGrooveObject As OringGroove
            'Changes: PR:7307.
            Try
                ' A groove is created only when the library links one to this library code, cavity
                ' index and footprint index. Otherwise nothing is inserted.
                If (oLibPart.IsOringGrooveExistForCavity(oORingInfoCopyDataVar.LibraryCode, oORingInfoCopyDataVar.CavityIndex, oORingInfoCopyDataVar.FootprintIndex)) Then
                    oORingInfoCopyDataVar.OringIndex = oLibPart.GetOringIndexForCavity(oORingInfoCopyDataVar.LibraryCode, oORingInfoCopyDataVar.CavityIndex, oORingInfoCopyDataVar.FootprintIndex)

                    Dim oORingInfo As OringGrooveProperty
                    Dim dtbl As New DataTable

                    oORingInfo = oLibPart.GetOringGrooveInfo(oORingInfoCopyDataVar.OringIndex)
                    oLibPart.GetOringMachiningInfo(dtbl, oORingInfoCopyDataVar.OringIndex)

                    ' The groove sizes come from the library as text and are turned into numbers
                    ' by evaluateCircleDia before being passed to the groove builder.
                    dOuterDia = MOrificePlug.evaluateCircleDia(oORingInfo.GrooveOuterDia)
                    dGrooveWdth = MOrificePlug.evaluateCircleDia(oORingInfo.GrooveWidth)
                    dGrooveDepth = MOrificePlug.evaluateCircleDia(oORingInfo.GrooveLength)
                    dGrooveRadius = MOrificePlug.evaluateCircleDia(oORingInfo.GrooveRadius)
                    dGrooveCboreFlag = oORingInfo.IsCounterBore

                    'calling create o-ring groove

                    oCavData = lvLayVar.GetCavityDataWithGUID(swApp, swApp.ActiveDoc, oCavityStruct.CavityID)

                    oORingGrooveObject = New OringGroove(swApp, CType(swApp.ActiveDoc, ModelDoc2), oLengthUnitUse)
                    oORingGrooveObject.bIsBuiltInOR = True

                    '----------Changes Start: PR 6371--------------------------
                    Dim strInfo As String = String.Empty
                    Dim oFeat As Feature = Nothing
                    '----------Changes End: PR 6371----------------------------
                    Dim arrOringMachiningInfo() As String
                    Try
                        ' Each machining row is flattened into four strings: operation, tool,
                        ' diameter and depth. Row i fills slots 4i to 4i+3, so two rows give eight
                        ' entries with row 1 in slots 4 to 7. With no rows, the array still has
                        ' eight slots, all left empty.
                        If dtbl.Rows.Count > 0 Then
                            For i As Integer = 0 To dtbl.Rows.Count - 1
                                ReDim Preserve arrOringMachiningInfo(4 * i + 3)
                                arrOringMachiningInfo(4 * i + 0) = dtbl.Rows(i).Item("MachiningOperation")
                                arrOringMachiningInfo(4 * i + 1) = dtbl.Rows(i).Item("MachiningToolName")
                                arrOringMachiningInfo(4 * i + 2) = dtbl.Rows(i).Item("MachiningDiameter")
                                arrOringMachiningInfo(4 * i + 3) = dtbl.Rows(i).Item("MachiningDepth")
                            Next
                        Else
                            ReDim arrOringMachiningInfo(7)
                        End If
                        ' Any failure while reading rows is swallowed, so the array may be only
                        ' partly filled, or never allocated if the first row fails.
                        dtbl = Nothing
                    Catch ex As Exception

                    End Try

                    ' The groove is sized against the cavity's evaluated Circle0Dia as well as the
                    ' library groove data.
                    oORingGrooveObject.CreateOringVirtualGroove(oCavData, dGrooveRadius, dOuterDia, _
                    dGrooveWdth, dGrooveDepth, _
                    oORingInfo.DashNumber, dGrooveCboreFlag, _
                    MOrificePlug.evaluateCircleDia(oCavityStruct.Circle0Dia), strInfo, _
                     oFeat, arrOringMachiningInfo, False, "?", Nothing, True)

                    oORingGrooveObject = Nothing
                End If
            Catch ex As System.Exception
                MsgBox(resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityOringGroove") & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "MDTools")

            Finally
                ' Runs on success and on error alike, so the library connection never stays open
                ' after this routine.
                oLibPart.CloseConn()
                oLibPart = Nothing
                oLengthUnitUse = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' CavityInfo is late-bound, so any object with LibraryCode, CavityIndex and FootprintIndex
    ''' properties can be filled. Both the O-ring and undercut property objects are passed here.
    ''' </summary>
    Private Function FindInformationNeededForThisCavity(ByRef swApp As SldWorks, ByVal CavityName As String, ByVal LibraryName As String, ByVal PortApplicationName As String, ByRef CavityInfo As Object) As Boolean

        Dim bcavityExists As Boolean = False
        Dim lvLayVar As LayoutVariables

        lvLayVar = New LayoutVariables
        Dim oLibPart As CavityLibrary
        Dim strSearch As String

        oLibPart = New CavityLibrary(lvLayVar.LibraryPath, lvLayVar.GetDatabaseUnit(swApp))

        Try
            ' A hit comes back as three values separated by semicolons. For example, "12;4;-1"
            ' gives LibraryCode 12, CavityIndex 4 and FootprintIndex -1.
            strSearch = oLibPart.GetLibraryCodeCavityIndexAndFootPrintIndex(LibraryName, CavityName, PortApplicationName)
            ' A non-empty result means the cavity exists in the library for this port application
            ' name.
            If strSearch <> "" Or strSearch <> String.Empty Then

                Dim arrSearchResult() As String

                ' A result with fewer than three fields makes the indexing below throw. That error
                ' is caught, reported, and the function returns False.
                arrSearchResult = Split(strSearch, ";")

                CavityInfo.LibraryCode = arrSearchResult(0)

                CavityInfo.CavityIndex = arrSearchResult(1)

                CavityInfo.FootprintIndex = arrSearchResult(2)

                bcavityExists = True
            End If
        Catch ex As Exception
            MsgBox(resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityOringGroove") & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "MDTools")
        Finally
            oLibPart.CloseConn()
            oLibPart = Nothing
        End Try

        ' False when the cavity is not found or the lookup failed, and True only after all three
        ' fields have been set.
        Return bcavityExists

    End Function
    ''' <summary>
    ''' PR6371
    ''' </summary>
    ''' <param name="swApp"></param>
    ''' <param name="oCavityStruct"></param>
    Sub InsertMandatoryUnderCutIfExistForVirtualCavity(ByRef swApp As SldWorks, ByVal oCavityStruct As CCavityStructure, Optional ByVal oCavityStructColl As CCavityStructs = Nothing)
        ' Same selection as for O-rings: every member of a footprint collection is processed, and
        ' the passed structure is handled on its own only if no member is the footprint's own
        ' record.
        Dim bIsFPExists As Boolean = False
        Try
            If oCavityStruct.IsFootPrint Then
                Dim icnt As Short
                For icnt = 1 To oCavityStructColl.Count
                    ' Insert Mandatory Undercut 

                    If oCavityStructColl(icnt).CavityID = oCavityStructColl(icnt).FootPrintID Then
                        bIsFPExists = True
                    End If
                    CheckAndInsertUnderCutForVirtualCavity(swApp, oCavityStructColl(icnt))
                Next
            End If

            If Not bIsFPExists Then
                ' insert Mandatory Undercut
                CheckAndInsertUnderCutForVirtualCavity(swApp, oCavityStruct)
            End If
        Catch ex As Exception
            ' Any error, including a missing collection for a footprint, is shown as its raw
            ' message and stops further undercut insertion.
            MsgBox(ex.Message)
        End Try

    End Sub

    ' Paste Functionalities
    ' Paste Mandatory Undercut
    Private Sub CheckAndInsertUnderCutForVirtualCavity(ByRef swApp As SldWorks, ByVal oCavityStruct As CCavityStructure)

        Dim oUCInfoCopyDataVar As VESTDatabaseutility900.CavityUnderCutProperty
        Dim lvLayVar As LayoutVariables
        Dim bIsCavityInLibrary As Boolean
        Dim sPortAppName As String
        Dim index As Short

        lvLayVar = New LayoutVariables
        oUCInfoCopyDataVar = New CavityUnderCutProperty()

        ' from this cavity structure we have to find collection which has information regarding UleftOffset,UCrotation angle
        ' for the undercut that has to be inserted . 
        ' [LibraryCode, CavityIndex, FootprintIndex]
        'Changes:PR 6371. Modified footprint handling.
        sPortAppName = oCavityStruct.PortApplicationName
        ' Same BH footprint rule as for O-rings: the upper-cased cavity type replaces the port
        ' application name in the library search.
        If oCavityStruct.IsFootPrint Then
            If oCavityStruct.CavityType.ToUpper = "BH".ToUpper Then
                If Not oCavityStruct.PortApplicationName.ToUpper = oCavityStruct.CavityType.ToUpper Then
                    sPortAppName = oCavityStruct.CavityType.ToUpper
                End If
            End If
        End If
        bIsCavityInLibrary = FindInformationNeededForThisCavity(swApp, oCavityStruct.CavityName, oCavityStruct.LibraryName, sPortAppName, oUCInfoCopyDataVar)

        If bIsCavityInLibrary Then
            'if undercut slot no undercut should come. 
            If oUCInfoCopyDataVar.FootprintIndex = -1 Then

                Dim oLengthUnitUse As swLengthUnit_e
                If lvLayVar.GetDatabaseUnit(swApp).ToUpper = "INCH".ToUpper Then
                    oLengthUnitUse = swLengthUnit_e.swINCHES
                Else
                    oLengthUnitUse = swLengthUnit_e.swMM
                End If
                'BugFix:6371
                Dim oCavaddon As New CavityAddOns(lvLayVar.LibraryPath, lvLayVar.GetDatabaseUnit(swApp))

                Try
                    If (oCavaddon.IsUnderCutExistForCavity(oUCInfoCopyDataVar.LibraryCode, oUCInfoCopyDataVar.CavityIndex, True)) Then

                        Dim sUCIndex() As String
                        ' sUCIndex is filled by reference. If it stays Nothing, no undercuts are
                        ' created even though one was reported to exist.
                        oCavaddon.GetCavityUnderCutIndices(sUCIndex, oUCInfoCopyDataVar.LibraryCode, oUCInfoCopyDataVar.CavityIndex, True)
                        If (Not sUCIndex Is Nothing) Then

                            ' One virtual undercut is built for each library index returned, in
                            ' the order given.
                            For index = 0 To sUCIndex.Length - 1
                                oUCInfoCopyDataVar.UnderCutIndex = sUCIndex(index)
                                Dim oUCInfo As UnderCutProperty

                                oUCInfo = oCavaddon.GetUnderCutInfo(oUCInfoCopyDataVar.UnderCutIndex)

                                Dim dUCOffset As Double = oUCInfo.UnderCutCenterOffset
                                Dim dUCheight As Double = oUCInfo.UnderCutHeight
                                Dim dUCDepth As Double = oUCInfo.UnderCutDepth
                                Dim dUCDia As Double = oUCInfo.UnderCutDiameter
                                Dim dUCRotation As Double = oUCInfo.UnderCutRotationAngle

                                ' Names are the component ID plus a 1-based counter. For example,
                                ' component "C3" gets "C3_UC_1", "C3_UC_2" and so on.
                                Dim strUCName As String = oCavityStruct.ComponentID & "_UC_" & (index + 1).ToString()
                                ' Each undercut gets its own new GUID.
                                Dim strUCGuid As String = GetGuid()

                                Dim oCavData As CavityData
                                ' The pasted cavity is looked up again by GUID on each pass, so
                                ' each undercut is built against the document's current cavity
                                ' data.
                                oCavData = lvLayVar.GetCavityDataWithGUID(swApp, swApp.ActiveDoc, oCavityStruct.CavityID)

                                '--------Changes Start : PR 6371 ----------------------------------
                                Dim strOriginPort As String = ""
                                ' The origin port is the first port whose depth band contains the
                                ' undercut depth. When none matches, strOriginPort stays empty.
                                Dim portNo As Short = SelectUCPortNumber(oCavData, dUCDepth)
                                If Not portNo = -1 Then
                                    strOriginPort = oCavData.GetPortNetName(portNo)
                                End If
                                Dim oNewUC As New VESTVirtualFeature900.VirtualUC(swApp, CType(swApp.ActiveDoc, ModelDoc2), oLengthUnitUse, _
                                    oCavData, dUCDia, dUCheight, dUCOffset, dUCDepth, dUCRotation, strUCName, strUCGuid, strOriginPort, True)
                                oNewUC.CreateUC(True)
                                '--------Changes End : PR 6371 ----------------------------------
                                oNewUC = Nothing
                            Next

                        End If

                    Else

                    End If
                Catch ex As System.Exception
                    MsgBox(resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityUndercut") & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "MDTools")

                Finally
                    ' Closes the add-ons connection whether the undercuts were created or an error
                    ' was reported.
                    oCavaddon.CloseConn()
                    oCavaddon = Nothing
                    oLengthUnitUse = Nothing
                End Try
            End If
            '-------------------------Changes end:PR 6371
        End If
    End Sub

    ''' <summary>
    ''' Copies grid rows 0 to 6 into machine slots 1 to 7, using columns 0 to 3 for operation, tool,
    ''' diameter and depth. Errors are swallowed, so a grid with fewer rows stops at the first
    ''' missing row and keeps the slots already set.
    ''' </summary>
    Private Sub SetMachineInfoInPart(ByVal oUnderCutData As CavityData, ByVal oDataGridView As System.Windows.Forms.DataGridView)
        Dim ireccnt As Short
        Try

            ireccnt = 0
            Do While ireccnt <= 6
                oUnderCutData.SetMachineOperation(ireccnt + 1, oDataGridView.Item(0, ireccnt).Value)
                oUnderCutData.SetMachineTool(ireccnt + 1, oDataGridView.Item(1, ireccnt).Value)
                oUnderCutData.SetMachineDia(ireccnt + 1, oDataGridView.Item(2, ireccnt).Value)
                oUnderCutData.SetMachineDepth(ireccnt + 1, oDataGridView.Item(3, ireccnt).Value)
                ireccnt = ireccnt + 1
            Loop

        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Changes:PR 6371
    ''' </summary>
    ''' <param name="oCavityData"></param>
    ''' <param name="UCDepth"></param>
    ''' <returns> </returns>
    ''' <remarks></remarks>
    Public Function SelectUCPortNumber(ByVal oCavityData As VESTReadCavityData900.Extensions.classes.CavityData, ByVal UCDepth As Double) As Short
        '' Select the Port which is 1. having Port Flow=+1
        Dim iPort As Short
        Dim dMinDepth As Double
        Dim dMaxDepth As Double
        ' Ports are checked in order 1 to N, and the first match is returned. Ports with a blank
        ' or zero diameter are skipped.
        For iPort = 1 To oCavityData.NumberOfPorts
            If Not oCavityData.GetPortDiameter(iPort) = "" Then
                If Not CDbl(oCavityData.GetPortDiameter(iPort)) = 0.0# Then
                    ' A port's band is its depth plus or minus half its diameter. For depth 10 and
                    ' diameter 4, the band runs from 8 to 12.
                    dMinDepth = MOrificePlug.evaluateCircleDia(oCavityData.GetPortDepth(iPort)) - MOrificePlug.evaluateCircleDia(oCavityData.GetPortDiameter(iPort)) / 2
                    dMaxDepth = MOrificePlug.evaluateCircleDia(oCavityData.GetPortDepth(iPort)) + MOrificePlug.evaluateCircleDia(oCavityData.GetPortDiameter(iPort)) / 2
                    ' Rounding to four decimals absorbs tiny differences. For example, with the
                    ' band above, an undercut depth of 12.00004 rounds to 12.0000 and matches.
                    If (Math.Round(dMinDepth, 4) <= Math.Round(UCDepth, 4) And Math.Round(UCDepth, 4) <= Math.Round(dMaxDepth, 4)) Then
                        Return iPort
                    End If
                End If
            End If
        Next
        ' -1 means no port band contains the depth.
        Return -1
    End Function

    ''' <summary>
    ''' Same band test on a CCavityStructure, for callers that hold only the structure and not a
    ''' CavityData object.
    ''' </summary>
    Public Function SelectUCPortNumber(ByVal oCavityData As CCavityStructure, ByVal UCDepth As Double) As Short
        '' Select the Port which is 1. having Port Flow=+1
        Dim iPort As Short
        Dim dMinDepth As Double
        Dim dMaxDepth As Double
        For iPort = 1 To oCavityData.NumberofPorts
            If Not oCavityData.GetPortDiameter(iPort) = "" Then
                If Not CDbl(oCavityData.GetPortDiameter(iPort)) = 0.0# Then
                    dMinDepth = MOrificePlug.evaluateCircleDia(oCavityData.GetPortDepth(iPort)) - MOrificePlug.evaluateCircleDia(oCavityData.GetPortDiameter(iPort)) / 2
                    dMaxDepth = MOrificePlug.evaluateCircleDia(oCavityData.GetPortDepth(iPort)) + MOrificePlug.evaluateCircleDia(oCavityData.GetPortDiameter(iPort)) / 2
                    If (Math.Round(dMinDepth, 4) <= Math.Round(UCDepth, 4) And Math.Round(UCDepth, 4) <= Math.Round(dMaxDepth, 4)) Then
                        Return iPort
                    End If
                End If
            End If
        Next
        ' -1 means no port band contains the depth, as in the CavityData overload.
        Return -1
    End Function

End Module
