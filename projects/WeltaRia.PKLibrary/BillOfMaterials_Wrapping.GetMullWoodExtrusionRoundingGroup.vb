' Mull bill-of-materials helpers for the wrapping class: they inspect the units on either side of
' a mull to pick a cover group or to decide whether inswing or outswing door rules apply, and they
' build assembly parts with their instructions. The side checks branch on the mull orientation
' first, so vertical mulls look at left and right units and horizontal mulls at top and bottom
' ones. The part builders attach instructions through AddInstruction, which drops empty values,
' and pass each part through ValidateNewPart before it is added or handed on for length work.
' TriggerError closes the shared SQL connections held in CommonConstants before it raises an
' error.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface
Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns an empty string unless some unit next to the mull is radius-head or geometric. In
    ''' that case it returns the radius cover group, switched to the spread variant when the mull
    ''' dimension is above zero. For example, a vertical mull of width 0 beside a radius-head unit
    ''' gives "Mull Cover for Radius Unit", while width 2 gives "Spread Mull Cover for Radius Unit".
    ''' A mull that is neither vertical nor horizontal always gets "".
    ''' </summary>
    Private Function GetMullWoodExtrusionRoundingGroup(ByVal oMull As Mull) As String
        Dim strMullExtCoverEndGroup As String = ""
        Dim bPut151 As Boolean = False
        ' Holds the mull's spread dimension: width for vertical mulls and height for horizontal
        ' ones. Only its sign matters below.
        Dim dMullWidth As Single = 0.0
        If oMull.MullOrientation = MullOrientations.Vertical Then
            dMullWidth = oMull.Width
            For Each oWindowInFamily As AWindow In oMull.LeftWindows
                ' The operator here is Or rather than OrElse, so both shape tests run for every
                ' unit. The loop never exits early, and one match is enough to set the flag.
                If CC_IsRadiusHead(oWindowInFamily) Or CC_IsGeometric(oWindowInFamily) Then
                    bPut151 = True
                End If
            Next
            For Each oWindowInFamily As AWindow In oMull.RightWindows
                If CC_IsRadiusHead(oWindowInFamily) Or CC_IsGeometric(oWindowInFamily) Then
                    bPut151 = True
                End If
            Next
        ElseIf oMull.MullOrientation = MullOrientations.Horizontal Then
            dMullWidth = oMull.Height
            ' For a horizontal mull, the unit above uses a shape filter that the unit below does
            ' not.
            For Each oWindowInFamily As AWindow In oMull.TopWindows
                If CC_IsRadiusHead(oWindowInFamily) Or CC_IsGeometric(oWindowInFamily) Then
                    Select Case oWindowInFamily.Shape
                        ' These top-unit shapes are skipped even though they passed the radius or
                        ' geometric test, so they never switch on the radius cover by themselves.
                        Case WindowTypes.ChamferB, WindowTypes.ChamferD, WindowTypes.ChamferE, WindowTypes.ChamferG, WindowTypes.ChamferH, WindowTypes.ChamferI, WindowTypes.ChamferJ, WindowTypes.ChamferK, WindowTypes.GraduatedRaisedTriangle, WindowTypes.RadiusRight, WindowTypes.RaisedTriangle : Continue For
                    End Select
                    bPut151 = True
                End If
            Next
            For Each oWindowInFamily As AWindow In oMull.BottomWindows
                If CC_IsRadiusHead(oWindowInFamily) Or CC_IsGeometric(oWindowInFamily) Then
                    bPut151 = True
                End If
            Next
        End If
        If bPut151 Then
            strMullExtCoverEndGroup = "Mull Cover for Radius Unit"
            ' A zero dimension keeps the plain cover group. Any positive width or height turns it
            ' into the spread group.
            If dMullWidth > 0.0 Then
                strMullExtCoverEndGroup = "Spread Mull Cover for Radius Unit"
            End If
        End If
        Return strMullExtCoverEndGroup
    End Function
    ''' <summary>
    ''' True when any unit beside the mull is either an exterior door whose Operation back-end value
    ''' is "Inswing", or has a visible "Profile" question in its "Unit" group whose current string
    ''' is "UID134". Every unit on both relevant sides is checked, and one match is enough.
    ''' </summary>
    Private Function CheckIfInswingDoorMull_InteriorCovers(ByVal oMull As Mull) As Boolean
        Dim bHasInswing As Boolean = False
        'If there is one sizeable inswing door in the mull then exclude interior mullcovers (exception: if inswing profile is HP (no mullcover in SLC))
        If oMull.MullOrientation = MullOrientations.Vertical Then
            'if verticaly spreaded, check left and right units
            For Each oWindow As AWindow In oMull.LeftWindows
                ' Both tests are joined with And, so the Operation value is read even when the
                ' unit is not an exterior door.
                If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Inswing" Then
                    bHasInswing = True
                ElseIf Not oWindow.QuestionGroups("Unit") Is Nothing AndAlso Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").Visible AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "UID134" Then
                    bHasInswing = True
                End If
            Next
            For Each oWindow As AWindow In oMull.RightWindows
                If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Inswing" Then
                    bHasInswing = True
                ElseIf Not oWindow.QuestionGroups("Unit") Is Nothing AndAlso Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").Visible AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "UID134" Then
                    bHasInswing = True
                End If
            Next
        ElseIf oMull.MullOrientation = MullOrientations.Horizontal Then
            'if horizontaly spreaded, check top and bottom units
            For Each oWindow As AWindow In oMull.TopWindows
                If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Inswing" Then
                    bHasInswing = True
                ElseIf Not oWindow.QuestionGroups("Unit") Is Nothing AndAlso Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").Visible AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "UID134" Then
                    bHasInswing = True
                End If
            Next
            ' Bottom units get an extra guard: a unit with no "Unit" question group is skipped
            ' entirely, before either test runs.
            For Each oWindow As AWindow In oMull.BottomWindows
                If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                    If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Inswing" Then
                        bHasInswing = True
                    ElseIf Not oWindow.QuestionGroups("Unit") Is Nothing AndAlso Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").Visible AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "UID134" Then
                        bHasInswing = True
                    End If
                End If
            Next
        End If
        Return bHasInswing
    End Function
    ''' <summary>
    ''' Decides the exterior-cover case from the sub-mull group of the first window in
    ''' Common.Windows, not from the sides of oMull. Common.Windows must therefore hold at least one
    ''' window.
    ''' </summary>
    Private Function CheckIfInswingDoorMull_ExteriorCovers(ByVal Common As VSACommon, ByVal oMull As Mull) As Boolean
        Dim bHasInswing As Boolean = False
        'If there is one sizeable inswing door in the mull (but each sguare profile is assigned to 1) only check window units based on vertical split group, horizontal group is always checked
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' The same two tests as the interior check, an inswing exterior door or a visible "UID134"
        ' profile, are applied to every unit in the group's WIDs.
        For Each oWindow As AWindow In oSMG.WIDs
            If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Inswing" Then
                bHasInswing = True
            ElseIf Not oWindow.QuestionGroups("Unit") Is Nothing AndAlso Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").Visible AndAlso oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "UID134" Then
                bHasInswing = True
            End If
        Next
        Return bHasInswing
    End Function
    ''' <summary>
    ''' True when any exterior door beside the mull has an Operation back-end value of "Outswing".
    ''' Unlike the inswing checks, this has no profile-based match.
    ''' </summary>
    Private Function CheckIfOutswingDoorMull(ByVal oMull As Mull) As Boolean
        Dim bHasOutswing As Boolean = False
        If oMull.MullOrientation = MullOrientations.Vertical Then 'if verticaly spreaded, check left and right units
            For Each oWindow As AWindow In oMull.LeftWindows
                If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Outswing" Then
                    bHasOutswing = True
                End If
            Next
            For Each oWindow As AWindow In oMull.RightWindows
                If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Outswing" Then
                    bHasOutswing = True
                End If
            Next
        ElseIf oMull.MullOrientation = MullOrientations.Horizontal Then 'if horizontaly spreaded, check top and bottom units
            For Each oWindow As AWindow In oMull.TopWindows
                If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Outswing" Then
                    bHasOutswing = True
                End If
            Next
            ' As in the inswing check, bottom units without a "Unit" question group are skipped.
            For Each oWindow As AWindow In oMull.BottomWindows
                If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                    If CC_IsExteriorDoor(oWindow) And CStr(GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)) = "Outswing" Then
                        bHasOutswing = True
                    End If
                End If
            Next
        End If
        Return bHasOutswing
    End Function
    ''' <summary>
    ''' Writes seven species, finish, color and fingerjoint instructions onto a mull assembly,
    ''' taking species data from the window's frame interior and exterior descriptions.
    ''' </summary>
    Private Sub AddSpeciesFinishAssemblyInstructions_MullComponents(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim Fingerjoints As String = ""
        ' Resolves the frame fingerjoint value from the general "Fingerjoints" answer. "Specify
        ' Fingerjoint Options" defers to the frame-specific question, the whole-unit "no
        ' fingerjoints" answer becomes "No", and any other answer is used as it stands.
        Select Case GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints", True)
            Case "Specify Fingerjoint Options"
                Fingerjoints = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Frame", True)
            Case "Entire Unit No Fingerjoints (visible parts)"
                Fingerjoints = "No"
            Case Else
                Fingerjoints = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints", True)
        End Select

        Dim ExtCasingFingerjoints As String = ""
        Dim FingerJointsTemp As String = ""
        ' Only Heritage Series windows get an exterior casing value. Every other series passes ""
        ' for that instruction.
        If oWindow.SeriesName = "Heritage Series" Then
            ExtCasingFingerjoints = Fingerjoints
            FingerJointsTemp = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Exterior Casing/Accessories", True)
            ' The casing answer overrides the frame value only when it is non-empty. Otherwise the
            ' casing value falls back to the frame fingerjoints.
            If FingerJointsTemp <> "" Then
                ExtCasingFingerjoints = FingerJointsTemp
            End If
        End If

        Dim InteriorSpeciesDetails As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        Dim ExteriorSpeciesDetails As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        AddNewAssembyInstruction(oAssembly, "Interior Species", InteriorSpeciesDetails.Species)
        AddNewAssembyInstruction(oAssembly, "Exterior Species", ExteriorSpeciesDetails.Species)
        AddNewAssembyInstruction(oAssembly, "Exterior Color", ExteriorSpeciesDetails.Color)
        AddNewAssembyInstruction(oAssembly, "Finish Type", ExteriorSpeciesDetails.Finish)
        ' The interior instruction uses ColorFinish, while the exterior uses separate Color and
        ' Finish fields.
        AddNewAssembyInstruction(oAssembly, "Interior Color", InteriorSpeciesDetails.ColorFinish)
        AddNewAssembyInstruction(oAssembly, "Frame Fingerjoints", Fingerjoints)
        AddNewAssembyInstruction(oAssembly, "Exterior Casing/Accessories Fingerjoints", ExtCasingFingerjoints)
    End Sub
    ''' <summary>
    ''' Forwards every argument to the CreatePartByLookup routine of the
    ''' BillOfMaterials_Hardware_Misc library class through RunPKLibraryClassFunction. The array
    ''' order must match that routine's parameter order.
    ''' </summary>
    Private Sub CreatePartByLookup(ByVal oAssembly As TormeVex.MultilevelBom, ByVal strPartClass As String, ByVal strFamilyID As String, ByVal strPartID As String, ByVal strPartDescription As String, ByVal sPartValue As Single, Optional ByVal strColor As String = "", Optional ByVal strPartType As String = "", Optional ByVal strProductSequence As String = "", Optional ByRef oInstructionList As TormeVex.MultilevelBomInstructionList = Nothing, Optional ByVal oCustomQuestionList As QuestionList = Nothing)
        LibraryObject.RunPKLibraryClassFunction(1025, "BillOfMaterials_Hardware_Misc", "CreatePartByLookup", New Object() {oAssembly, strPartClass, strFamilyID, strPartID, strPartDescription, sPartValue, strColor, strPartType, strProductSequence, oInstructionList, oCustomQuestionList})
    End Sub
    ''' <summary>
    ''' Builds a single part keyed by the profile, with its geometry instructions. It adds the part
    ''' to the assembly only if ValidateNewPart accepts it.
    ''' </summary>
    Private Sub CreatePartsWithDimensions(ByVal strPartDescription As String, ByVal strProfile As String, ByVal strOrientation As String, ByVal sPartThickness As Single, ByVal sSillOffset As Single, ByVal sLeftOffset As Single, ByVal sHeadOffset As Single, ByVal sRightOffset As Single, ByVal TenonType1 As String, ByVal TenonType2 As String, ByVal strPartType As String, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim oPart As New MultilevelBomPart(strProfile, 1)
        oPart.Description = strPartDescription
        AddInstruction(oPart, "Profile", strProfile)
        AddInstruction(oPart, "Part Orientation", strOrientation)
        ' CStr of a Single never gives "", so the thickness and offset instructions are always
        ' kept, even at zero. For example, a zero sill offset becomes "0".
        AddInstruction(oPart, "Part Thickness", CStr(sPartThickness))
        AddInstruction(oPart, "Tenon Type 1", TenonType1)
        AddInstruction(oPart, "Tenon Type 2", TenonType2)
        AddInstruction(oPart, "Offset Sill", CStr(sSillOffset))
        AddInstruction(oPart, "Offset LeftSide", CStr(sLeftOffset))
        AddInstruction(oPart, "Offset Head", CStr(sHeadOffset))
        AddInstruction(oPart, "Offset RightSide", CStr(sRightOffset))
        AddInstruction(oPart, "Part Type", strPartType)

        ' Quantity is always written as "1" here. The wood variant below does not add it.
        AddInstruction(oPart, "Quantity", "1")
        If ValidateNewPart(oWindow, oAssembly, oPart) Then oAssembly.Parts.Add(oPart)
    End Sub
    ''' <summary>
    ''' Parameters are typed Object, so the comparison and the Instructions.Add call are resolved at
    ''' run time. Any value equal to "" is dropped, which keeps blank answers out of the instruction
    ''' list.
    ''' </summary>
    Private Sub AddInstruction(ByVal oPart As Object, ByVal strInstructionName As Object, ByVal strValue As Object)
        If strValue = "" Then Exit Sub
        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
    End Sub
    ''' <summary>
    ''' Decides whether a new part should be created by looking only at its description. Every
    ''' description not listed in the cases below is accepted.
    ''' </summary>
    Private Function ValidateNewPart(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        'this function is here not only to validate the part creation so it is not creating empty parts,
        'it also allow to conditioally create a part witouth changing Part Rules (right now we use part description)
        Dim bValid As Boolean = True
        ' Matching is by the exact description text set on the part, so changing that text changes
        ' which case applies.
        Select Case oPart.Description
            Case "Ejection seat in a helicopter"  'this part will never be made, so this is just a demo
                bValid = False
            Case ""
        End Select
        Return bValid
    End Function

    ''' <summary>
    ''' Closes each shared connection in CommonConstants that exists and is not already closed, then
    ''' raises an error by converting the message to a number.
    ''' </summary>
    Private Sub TriggerError(ByVal strMessage As String)
        ' Each Close sits in its own Try with an empty Catch, so a failure on one connection does
        ' not stop the others from being closed.
        Try
            If Not CommonConstants.MilenixSqlConnection_SharePoint Is Nothing AndAlso CommonConstants.MilenixSqlConnection_SharePoint.State <> ConnectionState.Closed Then CommonConstants.MilenixSqlConnection_SharePoint.Close()
        Catch : End Try
        Try
            If Not CommonConstants.MilenixSqlConnection_ProQuote Is Nothing AndAlso CommonConstants.MilenixSqlConnection_ProQuote.State <> ConnectionState.Closed Then CommonConstants.MilenixSqlConnection_ProQuote.Close()
        Catch : End Try
        Try
            If Not CommonConstants.MilenixSqlConnection_ProQuote_FENMERO Is Nothing AndAlso CommonConstants.MilenixSqlConnection_ProQuote_FENMERO.State <> ConnectionState.Closed Then CommonConstants.MilenixSqlConnection_ProQuote_FENMERO.Close()
        Catch : End Try
        Try
            If Not CommonConstants.MilenixSqlConnection_Test_ProQuote Is Nothing AndAlso CommonConstants.MilenixSqlConnection_Test_ProQuote.State <> ConnectionState.Closed Then CommonConstants.MilenixSqlConnection_Test_ProQuote.Close()
        Catch : End Try
        Try
            If Not CommonConstants.MilenixSqlConnection_Test_ProQuote_FENMERO Is Nothing AndAlso CommonConstants.MilenixSqlConnection_Test_ProQuote_FENMERO.State <> ConnectionState.Closed Then CommonConstants.MilenixSqlConnection_Test_ProQuote_FENMERO.Close()
        Catch : End Try
        Try
            If Not CommonConstants.MilenixSqlConnection_Live_ProQuote Is Nothing AndAlso CommonConstants.MilenixSqlConnection_Live_ProQuote.State <> ConnectionState.Closed Then CommonConstants.MilenixSqlConnection_Live_ProQuote.Close()
        Catch : End Try
        Try
            If Not CommonConstants.MilenixSqlConnection_Live_ProQuote_FENMERO Is Nothing AndAlso CommonConstants.MilenixSqlConnection_Live_ProQuote_FENMERO.State <> ConnectionState.Closed Then CommonConstants.MilenixSqlConnection_Live_ProQuote_FENMERO.Close()
        Catch : End Try
        ' Only a message that cannot be read as a number makes this conversion throw, and that
        ' exception is what the caller sees.
        Dim strToTriggerError As Single = CSng(strMessage)
    End Sub
    ''' <summary>
    ''' Works like CreatePartsWithDimensions, but the part orientation comes from the given segment.
    ''' A part that passes validation goes to WoodGetPartLength with the segment list instead of
    ''' being added to the assembly here.
    ''' </summary>
    Private Sub WoodCreatePartsWithDimensions(ByVal strPartDescription As String, ByVal strProfile As String, ByVal sPartThickness As Single, ByVal sSillOffset As Single, ByVal sLeftOffset As Single, ByVal sHeadOffset As Single, ByVal sRightOffset As Single, ByVal TenonType1 As String, ByVal TenonType2 As String, ByVal strPartType As String, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment, ByVal oSeg As CompSegment)

        Dim oPart As New MultilevelBomPart(strProfile, 1)
        oPart.Description = strPartDescription
        AddInstruction(oPart, "Profile", strProfile)
        ' The orientation is the segment's Orientation value as text, so it is never empty and is
        ' always recorded.
        AddInstruction(oPart, "Part Orientation", oSeg.Orientation.ToString)
        AddInstruction(oPart, "Part Thickness", CStr(sPartThickness))
        AddInstruction(oPart, "Tenon Type 1", TenonType1)
        AddInstruction(oPart, "Tenon Type 2", TenonType2)
        AddInstruction(oPart, "Offset Sill", CStr(sSillOffset))
        AddInstruction(oPart, "Offset LeftSide", CStr(sLeftOffset))
        AddInstruction(oPart, "Offset Head", CStr(sHeadOffset))
        AddInstruction(oPart, "Offset RightSide", CStr(sRightOffset))
        AddInstruction(oPart, "Part Type", strPartType)

        ' ValidateNewPart must run before WoodGetPartLength, so a rejected part is never passed on
        ' for length work.
        If ValidateNewPart(oWindow, oAssembly, oPart) Then
            WoodGetPartLength(oPart, oAssembly, oSegs, oSeg)
        End If
    End Sub
End Class
