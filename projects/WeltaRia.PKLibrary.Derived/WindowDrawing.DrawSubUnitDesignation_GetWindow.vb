#Region " Imports "

Imports System
Imports System.Math
Imports System.Collections.Generic

Imports ZALDETIA.Language
Imports ZALDETIA.DataLayer
Imports ZALDETIA.BusinessLayer

Imports WeltaRia
Imports WeltaRia.Configuration

#End Region

#Region " Window Drawing Part 8 "

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

#Region " Draw Sub Unit Designation Sub-Routines "

    ''' <summary>
    ''' Gets the appropriate Window object to use for Sub Unit Designation
    ''' </summary>
    ''' <param name="SourceCommon"></param>
    ''' <returns>Window object to be used for Sub Unit Designation</returns>
    ''' <remarks>Abstracting this fragment out of DrawSubUnitDesignation() to 
    ''' GetSubUnitDesignationWindow() to allow for simpler handling of POWs, Field
    ''' Service, and Component Parts paths</remarks>
    Private Function DrawSubUnitDesignation_GetWindow(ByVal SourceCommon As VSACommon) As Window

        ' Returns Nothing when the first window of the common is missing, or when a field service
        ' or component parts order names a unit that no window in the group matches.
        Dim oWindow As Window = Nothing

        If Not SourceCommon.Windows(0) Is Nothing Then

            ' Field service and component parts orders store the target unit as answers rather
            ' than as the window itself, so the window has to be found again by its short
            ' designation.
            If CC_IsFieldService(SourceCommon.Windows(0)) OrElse _
               CC_IsComponentParts(SourceCommon.Windows(0)) Then

                Dim sCompleteUnitDesignation As String
                Dim sMullGroup As String
                Dim sInvidualUnit As String
                Dim bWithParens As Boolean

                bWithParens = False 'because some data will have it and some won't
                sMullGroup = CStr(GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "For Which Mull Group", True))
                sInvidualUnit = CStr(GetQuestionCurrentBackEndValue(SourceCommon.Windows(0), "Unit", "For Which Unit", True))
                ' The designation is mull group, a dot, then unit; for example group "2" and unit
                ' "3" give "2.3".
                sCompleteUnitDesignation = sMullGroup & "." & sInvidualUnit


                ' added to properly format single windows in a POW with DD requests
                If sCompleteUnitDesignation.EndsWith(".") Then
                    ' An empty unit answer leaves a trailing dot, so group "2" becomes "2.1", the
                    ' first unit of that group.
                    sCompleteUnitDesignation &= "1"
                End If

                ' The first window whose designation matches wins. Exit For only leaves the inner
                ' loop, so the check after it is what stops the outer loop.
                For Each oMullWindowGroup As MullWindowGroups In SourceCommon.Windows(0).ParentWindowset.ParentWindowGroup.mullWindowGroups
                    For Each oTestWindow As Window In oMullWindowGroup.Windows
                        Dim sCurrentWindow As String = _
                           CustomString("ReturnUnitDesignation_Short", Nothing, oTestWindow)

                        ' Both sides must be built the same way, because the comparison is an
                        ' exact string match.
                        If sCurrentWindow = sCompleteUnitDesignation Then
                            oWindow = oTestWindow
                            Exit For
                        End If
                    Next

                    If Not oWindow Is Nothing Then
                        Exit For
                    End If
                Next
            Else
                ' Other order types use the first window directly, with no lookup.
                oWindow = SourceCommon.Windows(0)
            End If
        End If

        Return oWindow
    End Function

    ''' <summary>
    ''' Gets the list of Window objects to use for Sub Unit Designation
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>List of Windows to for Sub Unit Designation</returns>
    ''' <remarks>Abstracting this fragment out of DrawSubUnitDesignation() to 
    ''' DrawSubUnitDesignation_GetList() to allow for simpler handling of POWs,
    ''' Field Service, Component Parts, and non-component parts paths</remarks>
    Private Function DrawSubUnitDesignation_GetList(ByVal oWindow As Window) _
                     As WindowList
        Dim colOutput As New WindowList
        Dim bIsAdvantage As Boolean
        Dim bIsComponentPart As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim nSashPerRowMultiplier As Integer
        Dim bIsFoldingDoor As Boolean
        Dim bIsSliding As Boolean
        Dim bIsQuad As Boolean
        Dim nCountOfPanelsWide As Integer

        ' Callers get an empty list rather than Nothing, so they can always iterate the result.
        If oWindow Is Nothing Then Return colOutput

        'entry method for sub unit designation to determine how to tie back to 
        ' correct backend parent (otherwise design tree display is broken).  
        ' also need to take into account the sub unit type to make sure all subunits
        ' of the same type are numbered uniquely.  Otherwise, some subunits may
        ' share the same designation and the reports and locking scripts will
        ' malfunction.
        Dim sUnitTypes As String = ""
        Dim sSubUnitTypes As String = ""
        Dim sComponentTypes As String = ""
        Dim sComponentPartSubUnit As String = ""
        Dim sSashMntType As String

        'we need to first isolate the window that design subunit
        'designation should be applied to if we are in a POW or Field 
        'Service order
        If CC_IsFieldService(oWindow) Then
            'NOTE: the reason we do not examine the SashPOWMntType for
            'Field Service is because in the Field Service Tree, the
            'SashPOWMntType is "Replacement Item" for Unit level components -
            'meaning replacement window.  Qualifiers for the replacement ITEMS
            'are:
            '   - Sash Only (in BuildItems for "Remove and Replace Sash Only")
            '       meaning don't remove the window, just replace the sash.
            '       This Item will have an item count quantity of 1.
            '   - Complete Sash (in BuildItems for "Remove and Replace Window")
            '       meaning replace all components of the window.  The Item
            '       counts will be appropriate for each component.
            '   - The window will not be flagged for removal (Removal=False)
            'This has been dealt with in the 7.0a1 PS Tree.
            'NOTE: The Field Service Window Removal will still be processed
            'and reports generated on the POW Tree "Item Information"
            'page for restocking/recycling purposes.
            'In the POW tree, the question for the "Window Type"
            'is Item Type, not Sash POW MntType.

            sUnitTypes = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "Replacement Item", True))

            ' Field service reads the replacement questions. The component part sub unit is read
            ' only on the other path, so it stays empty here.
            sSubUnitTypes = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "For Which Sub Unit", True))

            sComponentTypes = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "Replacement Component Part Type", True))


            ' note: the following two functions for sub unit designation (i.e. where sub unit tell back
            'to the window) is needed because the backend component part questions are being used
            'differently based on the interface (pow tree: what type of component is in question vs.
            'cp window tree: what type of cp is in the subunit).  the cp tree is connected to the
            'backend more specific to a sub unit whereas the POW tree is connected up to the unit type.
            'if we decide to query the cp window type in pow tree instead of a subunit, then what we
            'have listed below will need to be changed to become more unit-specific.

        Else 'CC_IsPOW()
            sUnitTypes = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "Unit Type", True))

            sSubUnitTypes = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "Sub Unit Type", True))

            sComponentTypes = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "Component Part Type", True))

            sComponentPartSubUnit = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "Component Part Sub Unit", True))
        End If

        ' With a multiplier of 1, each position band below covers exactly one sash or glass item.
        nSashPerRowMultiplier = 1

        'We want to know what the sash material is.
        sSashMntType = CStr(GetQuestionCurrentBackEndValue _
                        (oWindow, "Unit", "Sash Material", True))

        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsSliding = CC_IsSlidingDoor(oWindow)
        bIsQuad = CC_IsQuadSliding(oWindow)
        bIsFoldingDoor = CC_IsFoldingDoorOrWindow(oWindow)
        bIsAdvantage = (oWindow.SeriesName = "Advantage Series")

        'If the SashPerRow is odd, then the number of sash is equall to
        '(frames * count of panels).  If SashPerRow is even, then the
        'number of sash is equal to ((frames * count of panels)/2).
        If (Not oWindow.ParentWindowset Is Nothing) AndAlso _
           (Not oWindow.ParentWindowset.LayoutQuestions.Item _
               ("Number of Panels Wide") Is Nothing) Then
            ' Stays 0 when there is no parent windowset or no panels-wide question. Zero turns off
            ' the multiplier and the 4-wide sliding screen rules.
            nCountOfPanelsWide = CInt(oWindow.ParentWindowset.LayoutQuestions.Item _
                                   ("Number of Panels Wide").CurrentFloatValue)
        End If

        bIsComponentPart = CC_IsComponentParts(oWindow)

        ' When the first lookup gives an empty string, component parts orders retry it with the
        ' final flag set to False.
        If bIsComponentPart AndAlso _
            sComponentTypes = "" Then

            sComponentTypes = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "Component Part Type", False))
        End If

        If (sSashMntType = "Fiberglass" Or _
            sSashMntType.Contains("Steel")) And _
            bIsExteriorDoor Then


            Dim nGlassSubUnitCount As Integer = _
                FindSubUnits(oWindow, "Glass").Count

            'when the number of frames is odd, (sash quantity = total glass divided by number of panels)
            'when the number of frames is even, (sash quantity = total glass divided by ((number of panels)/2)
            If nGlassSubUnitCount > 0 AndAlso nCountOfPanelsWide > 0 AndAlso _
               nGlassSubUnitCount > nCountOfPanelsWide Then

                ' Scales the bands for steel or fiberglass exterior doors with several glass items
                ' per panel. For example, 6 glass over 3 panels wide gives 2, so band one is items
                ' 1 to 2, band two is items 3 to 4, and so on. CInt rounds, so 7 over 3 also gives
                ' 2.
                nSashPerRowMultiplier = CInt(nGlassSubUnitCount / nCountOfPanelsWide)

            End If

        End If


        ' A PDL Kit component type replaces the unit type. On sliding or folding units it becomes
        ' "PDL Kit Door", which always takes the position-matching path below.
        If (bIsSliding Or bIsFoldingDoor) And sComponentTypes = "PDL Kit" Then

            sUnitTypes = "PDL Kit Door"

        ElseIf (sComponentTypes = "PDL Kit") Then

            sUnitTypes = "PDL Kit"

        End If

        Select Case sUnitTypes
            Case "Sash Only", "Glass Only", "Grille Only", "Screen Only", _
                 "Combination Only", "PDL Kit Door", "PDL Kit"
                'Case that requires isolation of sash.  May be window only sash for sliding/frame.
                If sSubUnitTypes = "" And sUnitTypes <> "PDL Kit Door" Then

                    'exterior windows grouped appropriately based on whether window is advantage or classic
                    If sUnitTypes <> "Screen Only" Then
                        Dim colTempSash As New WindowList


                        ' Glass and grille orders skip sash and collect glass sub-units directly.
                        If sUnitTypes <> "Glass Only" And _
                           sUnitTypes <> "Grille Only" And _
                           sUnitTypes <> "Component Part Kit" Then

                            For Each oTestWindow As Window In _
                            oWindow.SubUnits.GetByType(SubUnitTypes.Sash)

                                colTempSash.Add(oTestWindow)
                            Next
                        End If

                        If colTempSash.Count = 0 Then
                            For Each oGlass As Window In FindSubUnits(oWindow, "Glass")
                                colTempSash.Add(oGlass)
                            Next
                        End If

                        If colTempSash.Count > 0 Then

                            colOutput.AddRange(colTempSash)

                        Else

                            ' With neither sash nor glass, the window itself takes the
                            ' designation.
                            colOutput.Add(oWindow)

                        End If

                    Else
                        colOutput.Add(oWindow)
                    End If
                Else
                    'This case will identify the exact sash which needs part/work/prod. instructions.

                    Dim colSash As New WindowList

                    For Each oTestWindow As Window In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                        colSash.Add(oTestWindow)
                    Next

                    If colSash.Count = 0 Then
                        If sSubUnitTypes = "Combination Frame Only" Then
                            colOutput.Add(oWindow)
                        Else
                            ' A quad sliding unit asked for its center gets no glass fallback, so
                            ' it falls through to the window itself.
                            If Not (bIsQuad And sSubUnitTypes = "Center") Then
                                For Each oGlass As Window In FindSubUnits(oWindow, "Glass")
                                    colSash.Add(oGlass)
                                Next
                            End If
                        End If
                    End If

                    If colSash.Count > 0 Then

                        'if we are adding a PDL Kit to sash, then the subunit type for the PDLKIT will be found
                        'in the component part type.  we'll determine what part of the pdl kit based on the
                        'location corresponding to the sash.	
                        If sComponentTypes = "PDL Kit" Then
                            ' For PDL kits, the position comes from the component part sub unit
                            ' and defaults to "Left" when that is empty.
                            sSubUnitTypes = sComponentPartSubUnit
                            If sSubUnitTypes = "" Then sSubUnitTypes = "Left"
                        End If


                        ' nCount is 1-based, while colSash is indexed from 0, hence nCount - 1.
                        For nCount As Integer = 1 To colSash.Count
                            Dim bIsInfillOnly As Boolean = False

                            ' Case Is tests run in order, so each branch handles one band of
                            ' nCount values. With multiplier m, band k covers the items after
                            ' (k-1)*m up to k*m.
                            Select Case nCount
                                ' And binds tighter than Or here. On a 4-wide sliding screen,
                                ' "Left" and "Left & Right" skip this band and select the second
                                ' band instead.
                                Case Is <= (1 * nSashPerRowMultiplier)
                                    'used for Sliding screen doors but is safe to use 2x4 products
                                    If sSubUnitTypes = "All" Or _
                                       sSubUnitTypes = "Top" Or _
                                       sSubUnitTypes = "Left & Right" And _
                                          Not (sUnitTypes = "Screen Only" And _
                                               bIsSliding And _
                                               nCountOfPanelsWide = 4) Or _
                                       sSubUnitTypes = "Left" And Not _
                                         (sUnitTypes = "Screen Only" And _
                                          bIsSliding And _
                                          nCountOfPanelsWide = 4) Or _
                                       sSubUnitTypes = "1st" Or _
                                       sSubUnitTypes = "All Glass Inserts" Or _
                                       sSubUnitTypes = "Complete Combination" Or _
                                       sSubUnitTypes = "Top Glass Insert" Or _
                                       sSubUnitTypes = "Left & Right Glass Inserts" Or _
                                       sSubUnitTypes = "Left & Right Screen Inserts" Or _
                                       sSubUnitTypes = "Left Glass Insert" Or _
                                       sSubUnitTypes = "Left Screen Insert" Or _
                                       sComponentPartSubUnit = "1st" Then

                                        bIsInfillOnly = True

                                    End If

                                    '2x4 sliding screen door type window
                                Case Is <= (2 * nSashPerRowMultiplier)
                                    'used for Sliding screen doors but is safe to use 2x4 products
                                    If sSubUnitTypes = "All" Or _
                                       sSubUnitTypes = "Bottom" Or _
                                       sSubUnitTypes = "Center" Or _
                                       sSubUnitTypes = "Left Center" Or _
                                       (sSubUnitTypes = "Left & Right" And _
                                        (sUnitTypes = "Screen Only" And _
                                        bIsSliding And _
                                        nCountOfPanelsWide = 4)) Or _
                                       (sSubUnitTypes = "Left" And _
                                        (sUnitTypes = "Screen Only" And _
                                         bIsSliding And _
                                        nCountOfPanelsWide = 4)) Or _
                                       sSubUnitTypes = "All Glass Inserts" Or _
                                       sSubUnitTypes = "Complete Combination" Or _
                                       sSubUnitTypes = "Bottom Glass Insert" Or _
                                       sSubUnitTypes = "Bottom Screen Insert" Or _
                                       sSubUnitTypes = "Center Glass Insert" Or _
                                       ((sSubUnitTypes = "Right" Or _
                                        sSubUnitTypes = "Right Glass Insert" Or _
                                        sSubUnitTypes = "Right Screen Insert" _
                                        ) And colSash.Count = 2 * nSashPerRowMultiplier) Or _
                                       sSubUnitTypes = "2nd" Or _
                                       sComponentPartSubUnit = "2nd" Then

                                        bIsInfillOnly = True

                                    End If

                                Case Is <= (3 * nSashPerRowMultiplier)

                                    ' "Left & Right" takes the third band except on quad units,
                                    ' which take the fourth band. On a 4-wide sliding screen,
                                    ' "Right" means the third band.
                                    If sSubUnitTypes = "All" Or _
                                       (sSubUnitTypes = "Left & Right" And Not bIsQuad) Or _
                                       sSubUnitTypes = "Right" And _
                                         (sUnitTypes = "Screen Only" And _
                                          bIsSliding And _
                                          nCountOfPanelsWide = 4) Or _
                                       sSubUnitTypes = "All Glass Inserts" Or _
                                       sSubUnitTypes = "Complete Combination" Or _
                                       sSubUnitTypes = "Left & Right Glass Inserts" Or _
                                       sSubUnitTypes = "Left & Right Screen Inserts" Or _
                                       (sSubUnitTypes = "Right" Or _
                                         sSubUnitTypes = "Right Glass Insert" Or _
                                         sSubUnitTypes = "Right Screen Insert") And _
                                         colSash.Count = 3 * nSashPerRowMultiplier Or _
                                       sSubUnitTypes = "Right Center" Or _
                                       sSubUnitTypes = "3rd" Or _
                                       sComponentPartSubUnit = "3rd" Then

                                        bIsInfillOnly = True

                                    End If

                                Case Is <= (4 * nSashPerRowMultiplier)

                                    ' "Right" selects the fourth band only when it is the last
                                    ' band and the unit is not a 4-wide sliding screen.
                                    If sSubUnitTypes = "All" Or _
                                       (sSubUnitTypes = "Left & Right" And bIsQuad) Or
                                       sSubUnitTypes = "Right" And colSash.Count = 4 * nSashPerRowMultiplier And
                                           Not (sUnitTypes = "Screen Only" And _
                                                bIsSliding And _
                                                nCountOfPanelsWide = 4) Or
                                       sSubUnitTypes = "4th" Or _
                                       sComponentPartSubUnit = "4th" Then

                                        bIsInfillOnly = True

                                    End If

                                Case Else

                                    'exact sash
                                    If sSubUnitTypes = "All" Or
                                       sSubUnitTypes = (nCount & "th") Or
                                       sComponentPartSubUnit = (nCount & "th") Then

                                        bIsInfillOnly = True

                                    End If

                            End Select

                            If bIsInfillOnly Then

                                ' Glass or grille orders, and PDL kits on folding doors, designate
                                ' the glass inside a selected sash rather than the sash. Items
                                ' that are already glass are added as they are.
                                If (sUnitTypes = "Glass Only" Or _
                                   sUnitTypes = "Grille Only" Or _
                                   (bIsFoldingDoor And _
                                    sUnitTypes = "PDL Kit Door")) AndAlso _
                                    colSash(nCount - 1).SubUnitType = _
                                        SubUnitTypes.Sash Then
                                    'apply infill to the panels
                                    For Each oGlass As Window In _
                                    FindSubUnits(colSash(nCount - 1), "Glass")
                                        colOutput.Add(oGlass)
                                    Next
                                Else
                                    colOutput.Add(colSash(nCount - 1))
                                End If
                            End If
                        Next 'column count loop
                    Else
                        colOutput.Add(oWindow)
                    End If
                End If

                'Partial Item Removal Code
            Case "Parts Only", "Jambliner Only", "Head / Sill Track Only", "Astragal Only"

                ' Partial item removal parts are designated on the window itself.
                colOutput.Add(oWindow)

            Case "Frame Only", "Complete Unit", "Mull Kit"
                'This code will add windows which do not have any attached
                'component parts.  This is the case where we have no subunits
                'which will receive the attributes, and instead the frame members
                'will receive attributes.  In any case, the window which the
                'components are attached to will prepend the sub-unit designation-
                'this window itself will not display the sub-unit designation.

                Dim colSMG As SubMullGroup = GetSMGFromWindow(oWindow)

                If Not colSMG Is Nothing Then
                    colOutput.AddRange(colSMG.WIDs)
                Else
                    For Each oWin As Window In oWindow.ParentCommon.Windows
                        colOutput.Add(oWin)
                    Next
                End If

            Case "Component Parts", "Component Part Kit", "Spring Screen Conversion Kit"
                'This code will add commons which doesn't have a screen but is being
                'indicated as a component part screen.  This case most frequently occurs
                'in the Component Part Item Sub-Tree when clicking on a common in the
                'tree who's counted quantity is 0 (meaning no screen).

                'The SubUnitTypes question was intentionally added for this reason
                'and don't contain the "Blank" string.  Therefor, Design Sub-Unit
                'Designation is required.

                'This code will add windows which do not have any attached
                'component parts.  This is the case where we have no subunits
                'which will receive the attributes, and instead the frame members
                'will receive attributes.  In any case, the window which the
                'components are attached to will prepend the sub-unit designation-
                'this window itself will not display the sub-unit designation.

                'Changed here to operate in both cases =
                '    Exterior Casing/Accessory Drawer
                'and Component parts drawer.
                'This depends on the procedure being run with respect to
                'the "Type" of common.  This procedure should operate properly
                'in most of the cases using this criteria

                If sUnitTypes <> "PDL Kit Door" Then
                    ' The component type is read again here with the flag set to True, so the
                    ' fallback value from the False retry does not steer this choice.
                    If CC_IsFieldService(oWindow) Then
                        sComponentTypes = CStr(GetQuestionCurrentBackEndValue _
                        (oWindow, "Unit", "Replacement Component Part Type", True))
                    Else
                        sComponentTypes = CStr(GetQuestionCurrentBackEndValue _
                            (oWindow, "Unit", "Component Part Type", True))
                    End If

                    Select Case sComponentTypes
                        ' Casing and extension jambs belong to the whole group, so they are
                        ' handled like frame-level orders.
                        Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs"

                            Dim colSMG As SubMullGroup = GetSMGFromWindow(oWindow)


                            If Not colSMG Is Nothing Then
                                colOutput.AddRange(colSMG.WIDs)
                            Else
                                For Each oWin As Window In oWindow.ParentCommon.Windows
                                    colOutput.Add(oWin)
                                Next
                            End If

                        Case Else

                            'add the window itself so caller logic will draw
                            'directly on window
                            colOutput.Add(oWindow)

                    End Select

                End If
            ' Unit types not listed return an empty list, so no window gets a designation for
            ' them.
            Case Else

                'no catchall here so that questions or items are not flagged
                'for the windows on which they will not apply.
                'This means that there will be windows that will not display questions
                'if they have not yet been supported.

        End Select

        Return colOutput
    End Function

#End Region

End Class

#End Region
