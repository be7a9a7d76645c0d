' Filters two questions in a window's "Unit" question group: the list of component part types
' offered and the list of component parts offered for the chosen type. FilterComponentPartType
' first sets a baseline of visible types from the unit type and product-line checks. When a mull
' group is chosen, it then finds that group's sub-mull windows and hides every type that none of
' them has an attribute row for. After that it applies product-specific overrides, validates, and
' calls the service locking function. FilterComponentPartType_TableCheck answers the per-type
' attribute question against group 292. FilterComponentPart shows only parts whose group-292
' attribute is "True" or contains "::", remaps some current answers to paired ones, then validates
' and locks. Both filters use FilterComponentPart_GetGroupName for the group key, so the type list
' and the part list stay in step.
Imports System.Text.RegularExpressions
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.CommonWindowInit
Imports WeltaRia.InventoryFilterGeneration
Imports WeltaRia.PKLibrary.MullHelpers
Imports WeltaRia.DataStore
Imports WeltaRia.CalcService
Imports System.Data.OleDb

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region " Front End Filters "

    ''' <summary>
    ''' Works only on answer visibility and on the question's own Visible flag. The ByRef parameter
    ''' is never reassigned, so the caller's reference is unchanged.
    ''' </summary>
    Private Sub FilterComponentPartType(ByVal SourceWindow As AWindow, ByRef ComponentPartType As Question)
        ' A window whose Unit group lacks this question has nothing to filter, so nothing is
        ' validated or locked either.
        If ComponentPartType Is Nothing Then Exit Sub

        ' get the unit type to filter the buttons to create 
        Dim unittype As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim sModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim bIsFieldService As Boolean = CC_IsFieldService(SourceWindow)


        ' Stays empty unless the FSC sliding door rule near the end adds door types; it is then
        ' handed to ValidateInternalAnswers.
        Dim lstValidateInternal As New List(Of String)
        ' Both kit unit types share this branch and make the question visible. Each product branch
        ' below starts from HideAllAnswers and re-shows only its listed types. If no branch
        ' matches, the answers keep whatever visibility they already had.
        If unittype = "Component Part Kit" Or unittype = "Spring Screen Conversion Kit" Then

            ComponentPartType.Visible = True

            ' show deadbolt, handle sets, hinge sets, door weatherstrip for Entry Door
            If CC_IsEntryDoor(SourceWindow) Then
                ' HideAllAnswers comes first so that only the four door types listed here remain;
                ' each lookup is guarded because a question may not define that answer.
                ComponentPartType.HideAllAnswers()
                If (ComponentPartType.Answers("Deadbolt") IsNot Nothing) Then
                    ComponentPartType.Answers("Deadbolt").Visible = True
                End If
                If (ComponentPartType.Answers("Door Handle Sets") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Handle Sets").Visible = True
                End If
                If (ComponentPartType.Answers("Door Hinges") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Hinges").Visible = True
                End If
                If (ComponentPartType.Answers("Door Weatherstrip") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Weatherstrip").Visible = True
                End If

            ElseIf CC_IsVivante(SourceWindow) Then
                ComponentPartType.HideAllAnswers()
                If (ComponentPartType.Answers("PDL Kit") IsNot Nothing) Then
                    ComponentPartType.Answers("PDL Kit").Visible = True
                End If


                ' A VistaLuxe unit that is not multi-slide also gets exterior casing on top of the
                ' PDL kit.
                If CC_IsVistaLuxe(SourceWindow) And Not CC_IsMultiSlide(SourceWindow) Then
                    If (ComponentPartType.Answers("Exterior Casing/Accessories") IsNot Nothing) Then
                        ComponentPartType.Answers("Exterior Casing/Accessories").Visible = True
                    End If
                End If

            ElseIf CC_IsHardwareSubdock(SourceWindow) Then
                ' Hardware subdock units are split in two: the wood/metal kind gets only Hardware,
                ' and every other kind gets seven casing, jamb and door hardware types.
                ComponentPartType.HideAllAnswers()
                If CC_IsHardwareSubdockWoodMetal(SourceWindow) Then
                    If (ComponentPartType.Answers("Hardware") IsNot Nothing) Then
                        ComponentPartType.Answers("Hardware").Visible = True
                    End If
                Else
                    If (ComponentPartType.Answers("Exterior Casing/Accessories") IsNot Nothing) Then
                        ComponentPartType.Answers("Exterior Casing/Accessories").Visible = True
                    End If
                    If (ComponentPartType.Answers("Interior Casing/Accessories") IsNot Nothing) Then
                        ComponentPartType.Answers("Interior Casing/Accessories").Visible = True
                    End If
                    If (ComponentPartType.Answers("Extension Jambs") IsNot Nothing) Then
                        ComponentPartType.Answers("Extension Jambs").Visible = True
                    End If
                    If (ComponentPartType.Answers("Door Handle Sets") IsNot Nothing) Then
                        ComponentPartType.Answers("Door Handle Sets").Visible = True
                    End If
                    If (ComponentPartType.Answers("Door Hinges") IsNot Nothing) Then
                        ComponentPartType.Answers("Door Hinges").Visible = True
                    End If
                    If (ComponentPartType.Answers("Door Locking Hardware") IsNot Nothing) Then
                        ComponentPartType.Answers("Door Locking Hardware").Visible = True
                    End If
                    If (ComponentPartType.Answers("Door Strikes") IsNot Nothing) Then
                        ComponentPartType.Answers("Door Strikes").Visible = True
                    End If
                End If
            ElseIf CC_IsSlidingDoor(SourceWindow) Then
                ' Unlike the other branches, a sliding door is reset only when it is VistaLuxe and
                ' not multi-slide, and then only Door Handle Sets stays. Any other sliding door
                ' keeps its current answer visibility.
                If CC_IsVistaLuxe(SourceWindow) And Not CC_IsMultiSlide(SourceWindow) Then
                    ComponentPartType.HideAllAnswers()

                    If (ComponentPartType.Answers("Door Handle Sets") IsNot Nothing) Then
                        ComponentPartType.Answers("Door Handle Sets").Visible = True
                    End If
                End If
                ' Pivot doors that are not VistaLuxe AL lose Door Hinges whether or not the reset
                ' above happened.
                If CC_IsPivotDoor(SourceWindow) And Not CC_IsVistaLuxeAL(SourceWindow) Then
                    If (ComponentPartType.Answers("Door Hinges") IsNot Nothing) Then
                        ComponentPartType.Answers("Door Hinges").Visible = False
                    End If
                End If
            ElseIf CC_IsWindquest(SourceWindow) Then
                ComponentPartType.HideAllAnswers()
                If (ComponentPartType.Answers("PDL Kit") IsNot Nothing) Then
                    ComponentPartType.Answers("PDL Kit").Visible = True
                End If

            ElseIf CC_IsForgentDirectSet(SourceWindow) Then
                ' Direct-set is tested before the broader Forgent check, so a unit for which both
                ' hold gets the door hardware set rather than glazing bead and paint. Because this
                ' is an ElseIf chain, a unit matching several checks gets only the first matching
                ' branch.
                ComponentPartType.HideAllAnswers()
                If (ComponentPartType.Answers("Door Handle Sets") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Handle Sets").Visible = True
                End If
                If (ComponentPartType.Answers("Door Hinges") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Hinges").Visible = True
                End If
                If (ComponentPartType.Answers("Door Locking Hardware") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Locking Hardware").Visible = True
                End If
                If (ComponentPartType.Answers("Door Strikes") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Strikes").Visible = True
                End If

            ElseIf CC_IsForgent(SourceWindow) Then
                ComponentPartType.HideAllAnswers()
                If (ComponentPartType.Answers("Glazing Bead") IsNot Nothing) Then
                    ComponentPartType.Answers("Glazing Bead").Visible = True
                End If
                If (ComponentPartType.Answers("Paint/Stain") IsNot Nothing) Then
                    ComponentPartType.Answers("Paint/Stain").Visible = True
                End If
            End If
        ElseIf unittype = "Parts" Then
            ' The Parts unit type starts from a fixed list of seven door and window hardware and
            ' weatherstrip types, no matter which product line it is.
            ComponentPartType.HideAllAnswers()

            If (ComponentPartType.Answers("Door Handle Sets") IsNot Nothing) Then
                ComponentPartType.Answers("Door Handle Sets").Visible = True
            End If
            If (ComponentPartType.Answers("Door Hinges") IsNot Nothing) Then
                ComponentPartType.Answers("Door Hinges").Visible = True
            End If
            If (ComponentPartType.Answers("Door Strikes") IsNot Nothing) Then
                ComponentPartType.Answers("Door Strikes").Visible = True
            End If
            If (ComponentPartType.Answers("Door Locking Hardware") IsNot Nothing) Then
                ComponentPartType.Answers("Door Locking Hardware").Visible = True
            End If
            If (ComponentPartType.Answers("Window Operating Hardware") IsNot Nothing) Then
                ComponentPartType.Answers("Window Operating Hardware").Visible = True
            End If
            If (ComponentPartType.Answers("Door Weatherstrip") IsNot Nothing) Then
                ComponentPartType.Answers("Door Weatherstrip").Visible = True
            End If
            If (ComponentPartType.Answers("Window Weatherstrip") IsNot Nothing) Then
                ComponentPartType.Answers("Window Weatherstrip").Visible = True
            End If

            ' A sliding door that is not a pivot door keeps Door Hinges, which the list above has
            ' already shown.
            If CC_IsSlidingDoor(SourceWindow) And Not CC_IsPivotDoor(SourceWindow) Then
                If (ComponentPartType.Answers("Door Hinges") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Hinges").Visible = True
                End If
            End If

            ' This runs after the list above, so for pivot doors other than VistaLuxe AL it
            ' overrides the Door Hinges shown there.
            If CC_IsPivotDoor(SourceWindow) And Not CC_IsVistaLuxeAL(SourceWindow) Then
                If (ComponentPartType.Answers("Door Hinges") IsNot Nothing) Then
                    ComponentPartType.Answers("Door Hinges").Visible = False
                End If
            End If

            ' Unit types other than the two kit types and Parts leave the question's Visible flag
            ' untouched in this method.
            ComponentPartType.Visible = True
        End If

#Region "filter available part types based on generic UI grouping and existence of parts"

        ' CURRENT UNIT QUESTION GROUP -- we need to filter component part types based
        ' on the mull groups that are created for the window.  This is due to the fact that
        ' A windowset can have multiple groups and they may be made up of different types of units
        ' with different types of component parts.  Such as the following mull groups.  So in that 
        ' all possible groups could be found via the use of part trees with the unit groups selev=cted
        ' for the grouping type parameter.
        '
        ' 1.  Casement (unit group: casement)(comp part groups: hardware, weatherstrip, frame macro, 
        'meeting rail macro, ramp kit, paint)
        ' 2.  Door (unit group: casement)(comp part groups: handle sets, strikes, hinges, sweep weatherstrip, 
        'ramp kit, paint stain)
        ' 3.  Clerestory (unit group: fixed)(comp part group: frame macro, paint)
        Dim unitMullGroup As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Mull Group", True)

        ' Each flag matches one answer backend name and starts False. A type stays visible below
        ' only if some window of the chosen group sets its flag. The pass below only hides, so the
        ' visible result is the overlap of the baseline above and these flags.
        Dim bHasExteriorCasingAccessories As Boolean = False
        Dim bHasInteriorCasingAccessories As Boolean = False
        Dim bHasExtensionJambs As Boolean = False
        Dim bHasHardware As Boolean = False
        Dim bHasWeatherstrip As Boolean = False
        Dim bHasGlazingBead As Boolean = False
        Dim bHasSaddleOnly As Boolean = False
        Dim bHasFrameComponents As Boolean = False
        Dim bHasSashComponents As Boolean = False
        Dim bHasStops As Boolean = False
        Dim bHasOperatorCover As Boolean = False
        Dim bHasStopsAndOperatorCover As Boolean = False
        Dim bHasPDLKit As Boolean = False
        Dim bHasOtherComponent As Boolean = False
        Dim bHasADARampKit As Boolean = False
        Dim bHasDoorHandleSets As Boolean = False
        Dim bHasDoorHinges As Boolean = False
        Dim bHasDoorLockingHardware As Boolean = False
        Dim bHasDoorStrikes As Boolean = False
        Dim bHasWindowOperatingHardware As Boolean = False
        Dim bHasDoorWeatherstrip As Boolean = False
        Dim bHasWindowWeatherstrip As Boolean = False
        Dim bHasPaintStain As Boolean = False
        ' Set once the chosen group has been scanned, so the outer loop stops there.
        Dim completeCuttingGroups As Boolean = False

        ' With no mull group chosen, the whole attribute pass is skipped. The baseline visibility
        ' stands, and neither ValidateInternalAnswers nor the service lock runs.
        If unitMullGroup <> "" Then

            ' check units for parts; the WIDs are added as the cuttings are being looped
            ' this will account for any user input order (so that all the cuttings are added
            ' up to the last WID in the cutting e.g. MG-1 (DH + FS) if DH is 1 it WID 1
            ' but 2 WIDs will have been added so FS's first WID is WID 3

            Dim lstCuttings As New WeltaRia.WindowList
            ' Counts distinct sub-mull groups in list order and is compared numerically with
            ' unitMullGroup, which holds a 1-based group number as text. CDbl raises an exception
            ' if that text is not numeric. For example, take groups A (sub-mull WIDs 1 and 2) and
            ' B (WID 3) with unitMullGroup "2". A raises the count to 1 and records WIDs 1 and 2;
            ' B raises it to 2 and is scanned.
            Dim unitWIDsComplete As Object = 0
            ' Walks every mull group of the window's windowset group, not just the one holding
            ' SourceWindow.
            For Each mullGroup As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                ' get SMGs
                Dim smGroup As SubMullGroup = GetSMGFromWindow(mullGroup.Windows(0))
                ' determine if blds in this cutting have been checked
                Dim bWidInSMGHasBeenChecked As Boolean = False
                ' Compares by reference. A mull group whose first window was already recorded
                ' through an earlier sub-mull group is not counted again.
                For Each cutAWin As AWindow In lstCuttings
                    If cutAWin Is mullGroup.Windows(0) Then
                        bWidInSMGHasBeenChecked = True
                    End If
                Next
                ' Only an unseen sub-mull group advances the count. Its whole WID list is recorded
                ' so that later mull groups sharing it are skipped.
                If Not bWidInSMGHasBeenChecked Then
                    unitWIDsComplete += 1
                    lstCuttings.AddRange((smGroup.WIDs))
                End If
                ' if you have all the WIDs in the cutting you need
                ' then start seeing if they have parts
                If CDbl(unitWIDsComplete) = CDbl(unitMullGroup) Then


                    ' Only the windows of the matched sub-mull group are scanned. If no group
                    ' reaches the chosen number, every flag stays False and the pass below hides
                    ' every answer.
                    For Each wid As Window In smGroup.WIDs
                        ' AndAlso short-circuits, so a window without a Unit group or without a
                        ' Component Part Type question is skipped before the question lookup.
                        If wid.QuestionGroups("Unit") IsNot Nothing AndAlso Not wid.QuestionGroups("Unit").Questions("Component Part Type") Is Nothing Then

                            ' Iterates every answer the window's question defines, whatever its
                            ' visibility on that window.
                            For Each _componentpartType As Answer In wid.QuestionGroups("Unit").Questions("Component Part Type").Answers

                                ' look to see if it should even be checked
                                ' only check the attribute if there is an answer in component part group
                                Dim compPartGroup As String = FilterComponentPart_GetGroupName(wid, smGroup, _componentpartType.BackendName, "")
                                ' An empty name or "-" means the window has no part group for this
                                ' type, so no flag can be set from it.
                                If Not compPartGroup = "" And Not compPartGroup = "-" Then
                                    If FilterComponentPartType_TableCheck(compPartGroup, _componentpartType.BackendName) Then

                                        ' A window built from component parts takes window part types and no door ones.
                                        Dim bIsWindowFromParts As Boolean = CC_IsWindow(wid) And CC_IsComponentPartsFromUnit(wid)
                                        ' An unknown backend name sets no flag, and the Case Else
                                        ' below hides it. For a window built from parts, door
                                        ' handle sets, hinges, strikes and plain weatherstrip are
                                        ' not counted, while window operating hardware and window
                                        ' weatherstrip count only for such windows.
                                        Select Case _componentpartType.BackendName
                                            Case "Exterior Casing/Accessories"
                                                bHasExteriorCasingAccessories = True
                                            Case "Interior Casing/Accessories"
                                                bHasInteriorCasingAccessories = True
                                            Case "Extension Jambs"
                                                bHasExtensionJambs = True
                                            Case "Hardware"
                                                bHasHardware = True
                                            Case "Weatherstrip"
                                                If Not bIsWindowFromParts Then bHasWeatherstrip = True
                                            Case "Glazing Bead"
                                                bHasGlazingBead = True
                                            Case "Saddle Only"
                                                bHasSaddleOnly = True
                                            Case "Frame Components"
                                                bHasFrameComponents = True
                                            Case "Sash Components"
                                                bHasSashComponents = True
                                            Case "Stops"
                                                bHasStops = True
                                            Case "Operator Cover"
                                                bHasOperatorCover = True
                                            Case "Stops/Operator Cover"
                                                bHasStopsAndOperatorCover = True
                                            Case "PDL Kit"
                                                bHasPDLKit = True
                                            Case "Other Component"
                                                bHasOtherComponent = True
                                            Case "ADA Ramp Kit"
                                                bHasADARampKit = True
                                            Case "Door Handle Sets"
                                                If Not bIsWindowFromParts Then bHasDoorHandleSets = True
                                            Case "Door Hinges"
                                                If Not bIsWindowFromParts Then bHasDoorHinges = True
                                            Case "Door Locking Hardware"
                                                bHasDoorLockingHardware = True
                                            Case "Door Strikes"
                                                If Not bIsWindowFromParts Then bHasDoorStrikes = True
                                            Case "Window Operating Hardware"
                                                If bIsWindowFromParts Then bHasWindowOperatingHardware = True
                                            Case "Door Weatherstrip"
                                                bHasDoorWeatherstrip = True
                                            Case "Window Weatherstrip"
                                                If bIsWindowFromParts Then bHasWindowWeatherstrip = True
                                            Case "Paint/Stain"
                                                bHasPaintStain = True
                                        End Select

                                        ' Runs after every matched answer, so a Glazing Bead flag
                                        ' set earlier for this Forgent direct-set "Glastra/Wood"
                                        ' unit is cleared again. The non-short-circuit And
                                        ' evaluates all three calls each time.
                                        If (CC_IsForgent(SourceWindow) And CC_IsForgentDirectSet(SourceWindow)) _
                                            And GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Exterior/Interior Material", True) = "Glastra/Wood" Then
                                            bHasGlazingBead = False
                                        End If


                                        ' Runs after every matched answer, not only the
                                        ' matching type. A window built from component parts
                                        ' adds the window part types; flags found on other
                                        ' WIDs are kept.
                                        If bIsWindowFromParts Then
                                            bHasWindowWeatherstrip = True
                                            bHasWindowOperatingHardware = True
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                    'Full cutting has been checked now.
                    completeCuttingGroups = True
                End If
                'Check all full cuttings
                If completeCuttingGroups Then
                    ' Mull groups after the chosen one are never visited.
                    Exit For
                End If
            Next
            ' This pass only hides answers. A type hidden by the baseline stays hidden even when
            ' its flag is True.
            For Each _componentPartType As Answer In ComponentPartType.Answers
                Select Case _componentPartType.BackendName
                    Case "Exterior Casing/Accessories"
                        If Not bHasExteriorCasingAccessories Then _componentPartType.Visible = False
                    Case "Interior Casing/Accessories"
                        If Not bHasInteriorCasingAccessories Then _componentPartType.Visible = False
                    Case "Extension Jambs"
                        If Not bHasExtensionJambs Then _componentPartType.Visible = False
                    Case "Hardware"
                        If Not bHasHardware Then _componentPartType.Visible = False
                    Case "Weatherstrip"
                        If Not bHasWeatherstrip Then _componentPartType.Visible = False
                    Case "Glazing Bead"
                        If Not bHasGlazingBead Then _componentPartType.Visible = False
                    Case "Saddle Only"
                        If Not bHasSaddleOnly Then _componentPartType.Visible = False
                    Case "Frame Components"
                        If Not bHasFrameComponents Then _componentPartType.Visible = False
                    Case "Sash Components"
                        If Not bHasSashComponents Then _componentPartType.Visible = False
                    Case "Stops"
                        If Not bHasStops Then _componentPartType.Visible = False
                    Case "Operator Cover"
                        If Not bHasOperatorCover Then _componentPartType.Visible = False
                    Case "Stops/Operator Cover"
                        If Not bHasStopsAndOperatorCover Then _componentPartType.Visible = False
                    Case "PDL Kit"
                        If Not bHasPDLKit Then _componentPartType.Visible = False
                    Case "Other Component"
                        If Not bHasOtherComponent Then _componentPartType.Visible = False
                    Case "ADA Ramp Kit"
                        If Not bHasADARampKit Then _componentPartType.Visible = False
                    Case "Door Handle Sets"
                        If Not bHasDoorHandleSets Then _componentPartType.Visible = False
                    Case "Door Hinges"
                        If Not bHasDoorHinges Then _componentPartType.Visible = False
                    Case "Door Locking Hardware"
                        If Not bHasDoorLockingHardware Then _componentPartType.Visible = False
                    Case "Door Strikes"
                        If Not bHasDoorStrikes Then _componentPartType.Visible = False
                    Case "Window Operating Hardware"
                        If Not bHasWindowOperatingHardware Then _componentPartType.Visible = False
                    Case "Door Weatherstrip"
                        If Not bHasDoorWeatherstrip Then _componentPartType.Visible = False
                    Case "Window Weatherstrip"
                        If Not bHasWindowWeatherstrip Then _componentPartType.Visible = False
                    Case "Paint/Stain"
                        If Not bHasPaintStain Then _componentPartType.Visible = False
                    Case Else
                        _componentPartType.Visible = False
                End Select
            Next
            If Not CC_IsWindquest(SourceWindow) And Not CC_IsLatitude(SourceWindow) Then
                ' Hardware and Other Component are kept only for Windquest and Latitude, whatever
                ' the attribute rows say.
                ComponentPartType.Answers.SetVisible(False, "Hardware")
                ComponentPartType.Answers.SetVisible(False, "Other Component")
            End If
            If (CC_IsUltra(SourceWindow) Or CC_IsLatitude(SourceWindow) Or CC_IsClassic(SourceWindow)) And (CC_IsCasement(SourceWindow) Or CC_IsAwning(SourceWindow)) Then
                ' Ultra, Latitude and Classic casements and awnings drop plain Weatherstrip.
                ComponentPartType.Answers.SetVisible(False, "Weatherstrip")
            End If
            If CC_Is4500(SourceWindow) And CC_IsSlidingDoor(SourceWindow) Then
                ' A 4500 sliding door never offers Extension Jambs.
                ComponentPartType.Answers.SetVisible(False, "Extension Jambs")
            End If
            If CC_IsFSCSlidingDoor(SourceWindow) Or CC_IsFSCSlidingDoorTransom(SourceWindow) Then
                ' FSC sliding doors and their transoms force Extension Jambs visible even with no
                ' attribute row. They also mark the five door types for ValidateInternalAnswers.
                ComponentPartType.Answers.SetVisible(True, "Extension Jambs")
                lstValidateInternal.Add("Door Handle Sets")
                lstValidateInternal.Add("Door Hinges")
                lstValidateInternal.Add("Door Locking Hardware")
                lstValidateInternal.Add("Door Strikes")
                lstValidateInternal.Add("Door Weatherstrip")
            End If
            ' Plain Weatherstrip is hidden for every unit that reaches this point, after all the
            ' product rules above.
            ComponentPartType.Answers.SetVisible(False, "Weatherstrip")

            ' Runs after all visibility changes so it sees the final answer list. The list is
            ' empty except for FSC sliding doors.
            ValidateInternalAnswers(SourceWindow, ComponentPartType, lstValidateInternal)

            ' The service questions spec for units says that for a unit, you need to lock the component part questions if component parts exist, option should be Show but lock - based on the setting in WindowQuestionFiltering_Service.
            LibraryObject.RunPKLibraryClassFunction(1011, "WindowQuestionFiltering_Service", "LockServiceQuestions", _
            New Object() {SourceWindow, "Unit", ComponentPartType.BackendName})

#End Region

        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one group-292 attribute row for this group and type pair has
    ''' AttrValue "True" or a value containing "::". No rows, or only other values, gives False.
    ''' </summary>
    Public Function FilterComponentPartType_TableCheck(ByVal strGroupID As String, ByVal strComponentPartType As String) As Boolean
        Dim strSQL As String
        strSQL = "SELECT AttrValue FROM Attributes WHERE "
        ' Nothing becomes an empty string and single quotes are doubled, so a value such as Jamb's
        ' is sent as 'Jamb''s' inside the literal.
        strSQL &= "Attr1 = " & "'" & If(strGroupID, "").Replace("'", "''") & "'"
        strSQL &= " AND Attr2 = " & "'" & If(strComponentPartType, "").Replace("'", "''") & "'"
        strSQL &= " AND GroupID = 292"
        Dim ds As DataTable = Nothing
        Dim dr As DataRow = Nothing
        ' ds starts as Nothing and is read right after this call, so FillAttributeDataset must
        ' supply the table.
        FillAttributeDataset(strSQL, ds)

        For Each dr In ds.Rows
            Dim strValue As String = dr("AttrValue").ToString
            ' Same acceptance test FilterComponentPart applies to individual parts through
            ' PK_LookupAttribute.
            If strValue = "True" Or strValue.Contains("::") Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Filters the part answers for the part type already chosen on the Unit group, then rewrites
    ''' some current answers. It always ends by validating and locking, even when filtering was
    ''' skipped.
    ''' </summary>
    Private Sub FilterComponentPart(ByVal SourceWindow As AWindow, ByRef ComponentPart As Question)
        If ComponentPart Is Nothing Then Exit Sub

        ' get the component part type to filter the component parts
        Dim cpt As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type", True)

        Dim sHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim sVintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True)
        Dim bIsInternal As Boolean = False
        Dim bIsFieldService As Boolean = CC_IsFieldService(SourceWindow)
        Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim bIsSSCK As Boolean = CC_IsSpringScreenConversionKit(SourceWindow)

        bIsInternal = CC_IsInternal(SourceWindow)
        Dim bIsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        ' newCPT is used only as the attribute lookup key. The group name and the later checks
        ' still use cpt.
        Dim newCPT As String = cpt
        ' With no type chosen, with "Stops/Operator Cover", or for field service, visibility is
        ' left as it was and only validation and locking run.
        If Not cpt = "" And Not cpt = "Stops/Operator Cover" And Not bIsFieldService Then
            ComponentPart.Visible = True

            ' for PMAT need to create a complex answer key to get the answers specific to hinge to bottom rail
            ' for HL and UL hinging
            If bIsSlidingDoor And Not bIsVinyl Then
                ' Only non-vinyl sliding doors of these two vintages get the suffixed key. For
                ' example, cpt "Frame Components" with vintage "#306" gives the key "Frame
                ' Components#306".
                If (cpt = "Sash Components" Or cpt = "Frame Components") And (sVintage = "#306" Or sVintage = "Pre-#306") Then
                    newCPT = cpt & sVintage
                End If
            End If

            ' Without a parent common or a sub-mull group, answers are not hidden, so the earlier
            ' visibility remains.
            If SourceWindow.ParentCommon IsNot Nothing Then
                Dim smGroup As SubMullGroup = GetSMGFromWindow(SourceWindow)
                If smGroup IsNot Nothing Then
                    ' Hiding everything first means only answers whose attribute passes the test
                    ' below end up visible.
                    ComponentPart.HideAllAnswers()
                    ' we need a special group here to filter the component parts. Contains the parts that are
                    ' not hinging component parts.  frame component parts, sash component parts, and stops
                    Dim componentPartGroup As String = FilterComponentPart_GetGroupName(SourceWindow, smGroup, cpt, "")
                    For Each answer As Answer In ComponentPart.Answers
                        ' all sub mull relevant controls get filtered here.  
                        ' new method people. look it over.  New generated answer based on component part groups
                        ' from Profile attributes and currently filtered by component part type and double hung or not in Attributes.
                        ' This the type of method that we can to eventually moveto to eliminate a lot of the code here.
                        Dim attrValue As String = PK_LookupAttribute(SourceWindow, "292", componentPartGroup, newCPT, answer.BackendName)
                        If attrValue = "True" Or attrValue.Contains("::") Then
                            answer.Visible = True
                        End If
                    Next
                End If
            End If

            ' A spring screen conversion kit hides the whole question. The filtering above and the
            ' answer remaps below still run.
            If CC_IsSpringScreenConversionKit(SourceWindow) Then
                ComponentPart.Visible = False
            End If
            If bIsSlidingDoor And Not bIsVinyl Then
                ' Reads Hinging again instead of using sHinging. With AFA hinging, Mull U Splice
                ' is hidden, but only when the question already has a current answer.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True) = "AFA" Then
                    If ComponentPart IsNot Nothing AndAlso ComponentPart.CurrentAnswer IsNot Nothing Then
                        If ComponentPart.Answers("Mull U Splice") IsNot Nothing Then
                            ComponentPart.Answers("Mull U Splice").Visible = False
                        End If
                    End If
                End If
            End If

            If bIsSlidingDoor And Not bIsVinyl Then
                ' For these vintages and Hardware, Multi Point Center Gear is shown even if its
                ' attribute lookup failed, again only when a current answer exists.
                If (sVintage = "Pre-#306" Or sVintage = "#306") And cpt = "Hardware" Then
                    If ComponentPart IsNot Nothing AndAlso ComponentPart.CurrentAnswer IsNot Nothing Then
                        If ComponentPart.Answers("Multi Point Center Gear") IsNot Nothing Then
                            ComponentPart.Answers("Multi Point Center Gear").Visible = True
                        End If
                    End If
                End If
            End If

            ' In some cases with reheated answer from child's parent common in PMAT, there could be a case where the service question was for the parent hence the question
            ' has the reheated answer and the unit has been added later on hence the question's currentanswer is NOTHING which leads to a null point exception - so do
            ' some defensive programming and check if currentanswer is not nothing
            If ComponentPart IsNot Nothing AndAlso ComponentPart.CurrentAnswer IsNot Nothing AndAlso (ComponentPart.CurrentAnswerBackendName = "10"" Egress Hinge Arm" Or ComponentPart.CurrentAnswerBackendName = "10"" Hinge Arm" Or ComponentPart.CurrentAnswerBackendName = "13"" Hinge Arm") Then
                ' Any of the three sized hinge arm answers is folded into the single "Hinge Arm"
                ' answer if the question defines it; otherwise the current answer is kept.
                If ComponentPart.Answers("Hinge Arm") IsNot Nothing Then
                    ComponentPart.CurrentAnswer = ComponentPart.Answers("Hinge Arm")
                End If
            End If

            If ComponentPart IsNot Nothing AndAlso ComponentPart.CurrentAnswer IsNot Nothing AndAlso (ComponentPart.CurrentAnswerBackendName = "Hinge Arm LL" Or ComponentPart.CurrentAnswerBackendName = "Hinge Arm UL") Then
                ' Lower-left and upper-left hinge arms are replaced by the pair answer when it
                ' exists.
                If ComponentPart.Answers("Hinge Arm Pair") IsNot Nothing Then
                    ComponentPart.CurrentAnswer = ComponentPart.Answers("Hinge Arm Pair")
                End If
            End If

            If ComponentPart IsNot Nothing AndAlso ComponentPart.CurrentAnswer IsNot Nothing AndAlso (ComponentPart.CurrentAnswerBackendName = "Hinge Track LL" Or ComponentPart.CurrentAnswerBackendName = "Hinge Track UL") Then
                ' Same left/right folding for hinge tracks into "Hinge Track Pair".
                If ComponentPart.Answers("Hinge Track Pair") IsNot Nothing Then
                    ComponentPart.CurrentAnswer = ComponentPart.Answers("Hinge Track Pair")
                End If
            End If

            ' AndAlso binds more loosely than And, so the answer and vinyl tests are grouped
            ' together. The Stud Bracket lookup is reached only after both pass, and a vinyl
            ' Operator Bracket then becomes Stud Bracket.
            If Not ComponentPart Is Nothing AndAlso Not ComponentPart.CurrentAnswer Is Nothing AndAlso (ComponentPart.CurrentAnswerBackendName = "Operator Bracket") And (bIsVinyl = True) AndAlso Not ComponentPart.Answers("Stud Bracket") Is Nothing Then
                ComponentPart.CurrentAnswer = ComponentPart.Answers("Stud Bracket")
            End If
        End If

        ' Runs on every call that gets past the Nothing check, after all visibility and
        ' current-answer changes, so it checks the final state.
        ValidateCurrentQuestion(ComponentPart)

#Region "lock answers that need to be locked"

        ' Locking comes last so it acts on the answers and current answer as finally set above.
        LockUnitComponentPartAnswers(SourceWindow, ComponentPart)

#End Region
    End Sub

#End Region

End Class
