' Records per-slab default answers and dimension values in the shared lists lPanelDefaults and
' lDimensionDefaults, then pushes the recorded dimension values back onto a window's face and
' overall dimensions. The zSetStandardSubUnit_ routines copy one value to every slab subunit and
' rely on zAddToPanelDefaults_Copy to keep a single entry per slab, parent, subunit, group and
' question key. zUpdateFaceDimensions reads lDimensionDefaults, so those setters must run first
' for their values to reach the window. It pairs each stored dimension with a face dimension
' through zGetFaceDimension, keeps face and overall values apart by the glazing bead detail
' offset, and then recomputes intermediate rail locations. UnlockIntermediateRailLocations sets
' the lock state of those locations from the window's "Modify Intermediate Rail Locations" answer.
Imports WeltaRia.PKLibrary.CommonConstants

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary

#Region "Shared Functions"

    ''' <summary>
    ''' Maps a face dimension to the overall dimension of the same subunit. SashFace and
    ''' SashRailFace use the same subunit-type-to-"Overall ... Width" mapping. The result is Nothing
    ''' for any other measurement kind, for a subunit type outside the four listed, or when the
    ''' window has no dimension by that name.
    ''' </summary>
    Private Function zGetOverallDimensionFromFace_Copy(ByVal oWindow As Window, ByVal oFaceD As Dimension) As Dimension
        Dim oD As Dimension = Nothing
        Select Case oFaceD.MeasurementKind
            Case MeasurementTypes.SashFace
                Select Case oWindow.SubUnitType
                    Case SubUnitTypes.IntermediateRail
                        oD = oWindow.Dimensions("Overall Intermediate Rail Width")
                    Case SubUnitTypes.IntermediateStile
                        oD = oWindow.Dimensions("Overall Intermediate Stile Width")
                    Case SubUnitTypes.Rail
                        oD = oWindow.Dimensions("Overall Rail Width")
                    Case SubUnitTypes.Stile
                        oD = oWindow.Dimensions("Overall Stile Width")
                End Select
            Case MeasurementTypes.SashRailFace
                Select Case oWindow.SubUnitType
                    Case SubUnitTypes.Rail
                        oD = oWindow.Dimensions("Overall Rail Width")
                    Case SubUnitTypes.Stile
                        oD = oWindow.Dimensions("Overall Stile Width")
                    Case SubUnitTypes.IntermediateRail
                        oD = oWindow.Dimensions("Overall Intermediate Rail Width")
                    Case SubUnitTypes.IntermediateStile
                        oD = oWindow.Dimensions("Overall Intermediate Stile Width")
                End Select
            Case MeasurementTypes.SashStileFace
            ' Only an intermediate rail yields a result here, and it is the location from the
            ' bottom of the slab rather than a width.
            Case MeasurementTypes.RailWidth
                If (oWindow.SubUnitType = SubUnitTypes.IntermediateRail) Then
                    oD = oWindow.Dimensions("Intermediate Rail Location from Bottom of Slab")
                End If
            Case MeasurementTypes.StileWidth
            Case Else
        End Select
        Return oD
    End Function

    ''' <summary>
    ''' Stores one question answer as a default for every slab. The same subunit, group and question
    ''' are recorded once per slab name, so a window with three slabs gets three entries. A window
    ''' with no slabs records nothing.
    ''' </summary>
    Private Sub zSetStandardSubUnit_QuestionAnswer_Copy(ByRef SourceWindow As Window, _
                                                   ByVal strSubUnitName As String, _
                                                   ByVal strQuestionGroup As String, _
                                                   ByVal strQuestion As String, _
                                                   ByVal strAnswer As String, _
                                                   Optional ByVal strParentSubUnitName As String = "")
        '-Add defaults for all subunits
        Dim oSlab As AWindow
        ' Entries are keyed by slab name, so each slab keeps its own copy of the default.
        Dim olSU As ArrayList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Slab)
        For Each oSlab In olSU

            Call zAddToPanelDefaults_Copy(lPanelDefaults, _
                                     oSlab.SubUnitName, _
                                     strParentSubUnitName, _
                                     strSubUnitName, _
                                     strQuestionGroup, _
                                     strQuestion, _
                                     strAnswer)
        Next
    End Sub

    ''' <summary>
    ''' Same as the string answer version, but passes a Single answer on to lPanelDefaults for every
    ''' slab.
    ''' </summary>
    Private Sub zSetStandardSubUnit_QuestionFloatValue_Copy(ByRef SourceWindow As Window, _
                                                   ByVal strSubUnitName As String, _
                                                   ByVal strQuestionGroup As String, _
                                                   ByVal strQuestion As String, _
                                                   ByVal sAnswer As Single, _
                                                   Optional ByVal strParentSubUnitName As String = "")
        '-Add defaults for all subunits
        Dim oSlab As AWindow
        Dim olSU As ArrayList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Slab)
        For Each oSlab In olSU

            Call zAddToPanelDefaults_Copy(lPanelDefaults, _
                                     oSlab.SubUnitName, _
                                     strParentSubUnitName, _
                                     strSubUnitName, _
                                     strQuestionGroup, _
                                     strQuestion, _
                                     sAnswer)
        Next
    End Sub

    ''' <summary>
    ''' Dimension defaults go into lDimensionDefaults with the fixed group "Dimension" and the
    ''' dimension name in the Question field. zUpdateFaceDimensions later reads them back from these
    ''' two fields.
    ''' </summary>
    Private Sub zSetStandardSubUnit_DimensionCurrentAnswer_Copy(ByRef SourceWindow As Window, _
                                                        ByVal strSubUnitName As String, _
                                                        ByVal strDimension As String, _
                                                        ByVal strAnswer As String, _
                                                        Optional ByVal strParentSubUnitName As String = "")
        '-Add defaults for all subunits
        Dim oSlab As AWindow
        Dim olSU As ArrayList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Slab)
        For Each oSlab In olSU

            Call zAddToPanelDefaults_Copy(lDimensionDefaults, _
                                     oSlab.SubUnitName, _
                                     strParentSubUnitName, _
                                     strSubUnitName, _
                                     "Dimension", _
                                     strDimension, _
                                     strAnswer)
        Next
    End Sub

    ''' <summary>
    ''' Single-valued counterpart of the dimension setter, writing one entry per slab into
    ''' lDimensionDefaults.
    ''' </summary>
    Private Sub zSetStandardSubUnit_DimensionFloatValue_Copy(ByRef SourceWindow As Window, _
                                                        ByVal strSubUnitName As String, _
                                                        ByVal strDimension As String, _
                                                        ByVal sAnswer As Single, _
                                                        Optional ByVal strParentSubUnitName As String = "")
        '-Add defaults for all subunits
        Dim oSlab As AWindow
        Dim olSU As ArrayList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Slab)
        For Each oSlab In olSU

            Call zAddToPanelDefaults_Copy(lDimensionDefaults, _
                                     oSlab.SubUnitName, _
                                     strParentSubUnitName, _
                                     strSubUnitName, _
                                     "Dimension", _
                                     strDimension, _
                                     sAnswer)
        Next
    End Sub

    ''' <summary>
    ''' Sets defaults on the list
    ''' </summary>
    ''' <param name="lPanelDefaults"></param>
    ''' <param name="strSlabSubUnitName"></param>
    ''' <param name="strSubUnitName"></param>
    ''' <param name="strQuestionGroupName"></param>
    ''' <param name="strQuestionName"></param>
    ''' <param name="strAnswerName"></param>
    Private Sub zAddToPanelDefaults_Copy(ByVal lPanelDefaults As List(Of PanelDefaults), _
                                       ByVal strSlabSubUnitName As String, _
                                       ByVal strParentSubUnitName As String, _
                                       ByVal strSubUnitName As String, _
                                       ByVal strQuestionGroupName As String, _
                                       ByVal strQuestionName As String, _
                                       ByVal strAnswerName As String)
        ' The parameter lPanelDefaults hides the field of the same name, so the list the caller
        ' passes is the one updated. That can be either lPanelDefaults or lDimensionDefaults.
        Dim oPD As PanelDefaults
        ' Linear search for an entry matching all five key fields. Because only this routine adds
        ' entries, each key appears at most once.
        For iCount As Integer = 0 To lPanelDefaults.Count - 1
            oPD = lPanelDefaults(iCount)
            If oPD.SlabSubUnitName = strSlabSubUnitName AndAlso _
                oPD.ParentSubUnitName = strParentSubUnitName AndAlso _
                oPD.SubUnitName = strSubUnitName AndAlso _
                oPD.QuestionGroup = strQuestionGroupName AndAlso _
                oPD.Question = strQuestionName Then
                ' A repeated call with the same answer leaves the list unchanged. With a different
                ' answer it overwrites the old one, so "A" then "B" leaves one entry holding "B".
                If oPD.Answer <> strAnswerName Then
                    oPD.Answer = strAnswerName
                    ' The element is assigned back to the list so the change is kept even if
                    ' PanelDefaults is a value type, where oPD would only be a copy.
                    lPanelDefaults(iCount) = oPD
                End If
                ' Stops at the first match so the append below never creates a duplicate key.
                Exit Sub
            End If
        Next

        ' No entry matched, so a new one is appended at the end of the list.
        oPD = New PanelDefaults
        oPD.SlabSubUnitName = strSlabSubUnitName
        oPD.ParentSubUnitName = strParentSubUnitName
        oPD.SubUnitName = strSubUnitName
        oPD.QuestionGroup = strQuestionGroupName
        oPD.Question = strQuestionName
        oPD.Answer = strAnswerName
        lPanelDefaults.Add(oPD)
    End Sub

    ''' <summary>
    ''' Applies each stored dimension default to its slab and subunit, then re-derives the
    ''' intermediate rail locations of every slab.
    ''' </summary>
    Private Sub zUpdateFaceDimensions(ByVal SourceWindow As AWindow)
        Dim oNewD, oSlabS, oFaceD, oOverallD, oRailD, oIntermediateRailD As Dimension
        Dim iCount As Integer
        Dim strDimensionName, _
            strAnswerName, _
            strParentSubUnitName, _
            strSlabSubUnitName, _
            strSSName As String
        Dim oSlab, oSS As AWindow
        Dim oSU As Dimension
        Dim bIsRectOutArchIn As Boolean
        Dim oCurrentA As Answer, strOpeningHeadRailShape As String
        Dim oOverallHRD As Dimension, _
            oOverallIMRD As Dimension

        '-Head Rail Location
        Dim oRL As AWindow, _
            oHR As AWindow, _
            oOverallHRLD As Dimension, _
            oOverallIMRLD As Dimension, _
            oIMRRLD As Dimension, _
            oIMRLD As Dimension, _
            oIMRL As AWindow, _
            oIMR As AWindow, _
            nActualIntermediateRLD As Single, _
            nCheckNewIntermediateRailMeasurement As Single

        For iCount = 0 To lDimensionDefaults.Count - 1
            strSSName = lDimensionDefaults(iCount).SubUnitName
            strDimensionName = lDimensionDefaults(iCount).Question
            strAnswerName = lDimensionDefaults(iCount).Answer
            strParentSubUnitName = lDimensionDefaults(iCount).ParentSubUnitName
            strSlabSubUnitName = lDimensionDefaults(iCount).SlabSubUnitName

            '-Get Slab
            For Each oSlab In SourceWindow.SubUnits
                ' Only the slab named in the entry is processed. Each entry was written once per
                ' slab by the setters.
                If strSlabSubUnitName <> oSlab.SubUnitName Then Continue For

                '-Get Subunit
                oSS = GetSubUnitByName(oSlab, strSSName)
                If oSS Is Nothing Then Continue For
                ' Skips subunits whose name does not match exactly, even when the lookup returned
                ' one.
                If oSS.SubUnitName <> strSSName Then Continue For

                '-Get Subunit's dimensions
                For Each oSU In oSS.Dimensions
                    ' Only the dimension whose backend name equals the stored Question is
                    ' processed.
                    If oSU.BackendName <> strDimensionName Then Continue For

                    ' zGetFaceDimension returns a face dimension only for SashFace kinds. Any
                    ' other stored dimension goes to the locking branch below, and only if it is
                    ' visible.
                    oFaceD = zGetFaceDimension(oSS, oSU)
                    '-Step 1. Make sure there is a Face Dimension in Window for the object
                    If oFaceD IsNot Nothing Then
                        '-Step 2. Make sure Face Dimension is visible and applies to selected object 
                        oCurrentA = oSU.CurrentAnswer
                        ' A face dimension whose current answer is missing or hidden is left
                        ' untouched, and the search goes on to the next dimension.
                        If oCurrentA IsNot Nothing AndAlso oCurrentA.Visible Then
                            ' With the "RectOutArchIn" head rail shape the face value is not
                            ' overwritten. The overall value is then taken from the answer
                            ' directly.
                            bIsRectOutArchIn = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSS, "General Sash Or Slab Options", "Head Rail Shape", False, "") = "RectOutArchIn"
                            '-Step 3. Make sure Face Dimension NOT Custom "Rectangular Arch Out"/"Arch In" :the value needs to be a valid value for the object
                            If Not (oSU.CurrentAnswer.BackendName.Contains("Custom")) Then
                                '-Step 4. Change Face Dimension value to a value from object
                                If bIsRectOutArchIn = False Then
                                    ' The face gets the answer's value before the overall value is
                                    ' built from it below, so this step must come first.
                                    oFaceD.Value = oCurrentA.FloatValue
                                End If

                                '-Rail or intermediaterail Height
                                If oSS.SubUnitType = SubUnitTypes.Rail Then
                                    If oSS.Dimensions("Rail Height") IsNot Nothing Then
                                        ' Keeps the rail's height equal to the chosen face answer.
                                        oSS.Dimensions("Rail Height").Value = oCurrentA.FloatValue
                                    End If
                                ElseIf oSS.SubUnitType = SubUnitTypes.IntermediateRail Then
                                    If oSS.Dimensions("Intermediate Rail Width") IsNot Nothing Then
                                        ' An intermediate rail stores the same value as its width
                                        ' instead.
                                        oSS.Dimensions("Intermediate Rail Width").Value = oCurrentA.FloatValue
                                    End If
                                End If

                                If strSSName = "Head Rail" Then
                                    strOpeningHeadRailShape = ""
                                End If

                                '-Step 6 Assign  value to oSS overallRail/stile so everything else make offset
                                oOverallD = oSS.Dimensions("Overall " & strDimensionName)
                                ' Subunits without an "Overall <name>" dimension get no overall
                                ' update.
                                If oOverallD Is Nothing Then GoTo SkipThis
                                If bIsRectOutArchIn = False Then
                                    ' Overall is face plus offset. With an offset of 0.25 and a
                                    ' face of 2.0, a rail gets 2.25.
                                    oOverallD.Value = oFaceD.Value + GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)
                                ElseIf bIsRectOutArchIn = True Then
                                    ' In the RectOutArchIn case the unchanged face is ignored and
                                    ' the answer's float value is used instead.
                                    oOverallD.Value = oCurrentA.FloatValue + GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)
                                End If
                                '-TFS #393: Must add in slab offset for intermediate rail overalls (2:5 Slab 1, Intermediates extend past the slabs.  They need to be offset by the slab offset also.)
                                If strSSName.Contains("Intermediate") Then
                                    ' Intermediates get the offset twice, so the same 2.0 face
                                    ' gives 2.5.
                                    oOverallD.Value += GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)
                                End If
                                ' Left unlocked so the overall can still be changed in common.
                                oOverallD.CommonLocked = CommonLock.Unlocked
                            Else
                                '-Step 7  change Face dimension value to a value minus  GetStile_And_RailGlazingBeadDetailOffset that is specified by the sash (or slab if no sash).
                                oOverallD = oSS.Dimensions("Overall " & strDimensionName)
                                If oOverallD IsNot Nothing Then
                                    ' A custom answer works the other way: the face is derived
                                    ' from the overall. An overall of 2.25 with offset 0.25 gives
                                    ' a face of 2.0.
                                    oFaceD.Value = oOverallD.Value - GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)
                                    If strSSName.Contains("Intermediate") Then
                                        ' Removes the second offset for intermediates, so 2.5
                                        ' gives 2.0, the reverse of the non-custom path.
                                        oFaceD.Value -= GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)
                                    End If
                                    ' The derived face is locked so it follows the overall.
                                    oFaceD.Locked = True
                                    oFaceD.CommonLocked = CommonLock.Unlocked
                                End If

SkipThis:
                            End If

                            ' After the first visible matching dimension is handled, the remaining
                            ' dimensions of this subunit are skipped and processing moves to the
                            ' next slab.
                            GoTo SkipOver

                        End If

                    ElseIf oFaceD Is Nothing AndAlso oSU.Visible Then
                        '-Step 7 Lock all overall dimensions so can't be changed
                        oSU.Locked = True
                        ' Visible dimensions with no face counterpart are locked individually but
                        ' left unlocked for common changes.
                        oSU.CommonLocked = CommonLock.Unlocked
                        If oSU.BackendName = "Intermediate Rail Location from Bottom of Slab" Then oSU.Locked = True
                    End If
                Next
SkipOver:
            Next
        Next

        'TFS Issue 3566 UPDATE THE Intermediate Rail Location from Bottom of Slab VALUE here BEFORE UPDATING "Modify Intermediate Rail Locations" 
        Dim oIRL As AWindow
        ' Runs only after every default is applied, so the location math works with the updated
        ' face and overall values.
        For Each oSlab In SourceWindow.SubUnits.GetByType(SubUnitTypes.Slab)
            For Each oIRL In CommonConstants.FindSubUnits(oSlab, "Intermediate Rail")
                oIMRLD = oIRL.Dimensions("Intermediate Rail Location from Bottom of Slab")
                ' The value is rewritten only when CommonConstants.SinglesAreEqual reports it
                ' differs from the computed one.
                nActualIntermediateRLD = zOffsetsIntermediateRailLocationsFromBottomOfSlab(oIRL, SourceWindow, oSlab, oIRL.SubUnitName)
                If Not CommonConstants.SinglesAreEqual(oIMRLD.Value, nActualIntermediateRLD) Then
                    '-Change new location for irs with equal units
                    oIMRLD.Value = nActualIntermediateRLD
                End If
                oIMRRLD = oIRL.Dimensions("Intermediate Rail Location")
                ' The second location is recomputed after the from-bottom value has been written.
                nCheckNewIntermediateRailMeasurement = zOffsetsIntermediateRailLocations(oIRL, SourceWindow, oSlab, oIRL.SubUnitName)
                ' Unlike the from-bottom value, this change goes through TrackDimensionChange
                ' rather than a direct assignment.
                If Not CommonConstants.SinglesAreEqual(oIMRRLD.Value, nCheckNewIntermediateRailMeasurement) Then
                    '-Change new location for irs with equal units
                    oIRL.TrackDimensionChange(oIMRRLD, nCheckNewIntermediateRailMeasurement)
                End If

            Next
        Next


    End Sub

    ''' <summary>
    ''' Returns the face dimension that pairs with a SashFace dimension, chosen by subunit type.
    ''' Every other measurement kind, or an unlisted subunit type, gives Nothing, which
    ''' zUpdateFaceDimensions treats as having no face.
    ''' </summary>
    Private Function zGetFaceDimension(ByVal oWindow As Window, ByVal oDimension As Dimension) As Dimension

        Dim oD As Dimension = Nothing
        Select Case oDimension.MeasurementKind
            Case MeasurementTypes.SashFace
                Select Case oWindow.SubUnitType
                    Case SubUnitTypes.Rail
                        oD = oWindow.Dimensions("Rail Face")
                    Case SubUnitTypes.Stile
                        oD = oWindow.Dimensions("Stile Face")
                    Case SubUnitTypes.IntermediateRail
                        oD = oWindow.Dimensions("Intermediate Rail Face")
                    Case SubUnitTypes.IntermediateStile
                        oD = oWindow.Dimensions("Intermediate Stile Face")
                End Select
            '-Other options (not a standard screen only)
            Case MeasurementTypes.SashRailFace
            Case MeasurementTypes.SashStileFace
            Case MeasurementTypes.RailWidth
            Case MeasurementTypes.StileWidth
            Case Else
        End Select
        Return oD

    End Function


    ''' <summary>
    ''' Sets the lock state of every intermediate rail's "from bottom of slab" location across the
    ''' whole parent window, not only the subunit passed in.
    ''' </summary>
    Private Sub UnlockIntermediateRailLocations(ByRef SourceWindow As Object)
        Dim nNumberIntermediateRail As Integer
        Dim oWin As Window
        ' Works from the enclosing window so all slabs' intermediate rails are counted together.
        oWin = CSSharedFunctions.GetParentWindow(SourceWindow, SubUnitTypes.Window)

        ' The count decides the common-lock state below.
        nNumberIntermediateRail = CommonConstants.FindSubUnits(oWin, "Intermediate Rail").Count

        Dim oD As Dimension
        Dim oAW As AWindow
        Dim oExtraD As Dimension
        For Each oAW In CommonConstants.FindSubUnits(oWin, "Intermediate Rail")

            oD = oAW.Dimensions("Intermediate Rail Location from Bottom of Slab")
            If Not oD Is Nothing Then
                ' The same window-level answer controls every rail in the loop.
                oExtraD = oWin.Dimensions("Modify Intermediate Rail Locations")
                ' Locations are editable only when the option is visible and answered "Yes".
                ' Otherwise they are locked.
                If Not oExtraD Is Nothing AndAlso oExtraD.Visible AndAlso Not oExtraD.CurrentAnswer Is Nothing AndAlso oExtraD.CurrentAnswerBackendName = "Yes" Then
                    oD.Locked = False
                    ' With one intermediate rail in "Yes" mode the location is editable but
                    ' common-locked. With two or more, each is editable and common-unlocked.
                    If nNumberIntermediateRail = 1 Then
                        oD.CommonLocked = CommonLock.Locked
                    Else
                        oD.CommonLocked = CommonLock.Unlocked
                    End If
                Else
                    ' Locked individually, but common-unlocked, the same state
                    ' zUpdateFaceDimensions gives visible dimensions without a face.
                    oD.Locked = True
                    oD.CommonLocked = CommonLock.Unlocked
                End If
            End If
        Next
    End Sub


#End Region

End Class
