' Builds the mull part of a unit's multilevel bill of materials: one root "Mull Components" node
' with a child node for each mull this unit is responsible for. It first picks which of the
' sub-mull group's mulls belong to this unit. It then chains horizontal mulls that share a frame
' group and splits the group's windows into extension-jamb lists before walking the chosen mulls
' in order. Each mull gets assembly instructions. It then either gets interior and exterior
' covers, connectors and locators built here, with cut lengths chosen by series, product check,
' profile and door sill, or is handed to the bow/bay or boxed-corner builders. Locals shared
' across the loop decide whether the root is marked as a loose field mull kit, and the root is
' attached to Common.MultiLevelBOM only at the end.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "WeltaRia.BillOfMaterials_Wrapping"

    ''' <summary>
    ''' Works entirely from Common.Windows(0), its sub-mull group and Common.Mulls, and returns
    ''' nothing. Its result is the root node it may add to Common.MultiLevelBOM, together with
    ''' whatever the called part builders attach to each mull node. All answers are read before the
    ''' mull count test, so a group with no mulls still runs these lookups but adds nothing to the
    ''' BOM.
    ''' </summary>
    Public Sub WoodMullComponentGeoBom(ByVal Common As AVSACommon)

        'Populate Unit with relevant mull component parts

        'Exit if there are no mulls
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' Series handling everywhere below uses exact string comparisons against literal series
        ' names. A series that matches none of them falls into the generic wood branches.
        Dim seriesName As String = Common.Windows(0).SeriesName.ToString

        'FOR MILENIX - Base Jamb
        Dim jambBase As Single
        Dim jambFrac As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
        ' The jamb base answer is stored as fraction text, and Frac2Num turns it into a number.
        jambBase = CommonConstants.Frac2Num(jambFrac)

        Dim extHead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        ' doorSill is matched as exact text such as "No Sill" or "Aluminum" in both the interior
        ' and exterior door-mull length tables. An answer not listed there leaves the length at
        ' its earlier value.
        Dim doorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)

        Dim performance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Performance", "Performance", True)
        ' model is only tested for the substrings "XL " and "EP ", each with a trailing space,
        ' when picking casement awning interior cover lengths for profiles 4256 to 4258.
        Dim model As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model", True)
        ' These three product checks decide which mulls are treated as bow/bay mulls later. A
        ' casement bow makes every mull a bow/bay mull. A casement bay or double-hung bay makes
        ' only the first and last kept mulls bow/bay mulls.
        Dim isCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(Common.Windows(0))
        Dim isCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(Common.Windows(0))
        Dim isDHBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(Common.Windows(0))
        ' intClr colors every interior cover, filler and connector. extClr colors the wood
        ' exterior covers and the locator. Metal and vinyl exterior covers use mullExtClr instead.
        Dim intClr As String = CSSharedFunctions.GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Interior", True).ColorFinish
        Dim extClr As String = CSSharedFunctions.GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Exterior", True).ColorFinish
        ' changeSpecies only matters for the "Vivante Windows and Doors" series, where it chooses
        ' the interior and exterior species written on the parts.
        Dim changeSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Change Species", True)
        Dim currSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Species", True)
        ' This answer is only ever tested with Contains("Interior") or Contains("Exterior"). A
        ' match flags the interior or exterior covers as field-mull parts on the root, even for
        ' factory mulls.
        Dim shipMulled As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Ship Factory Mulled, Mull Covers Loose", True)

        '103028-QSP02 - to check the condition for rendering the Mull Components for SMG
        If SMG.Mulls.Count > 0 Then
            'Start a root level mull component that all other mull component parts will be added to
            Dim mullComps As New CommonLibrary.MultilevelBom("Mull Components", 0)
            ' The root is level 0 and each mull node is level 1. Its description mirrors its name,
            ' just as each mull node's does.
            mullComps.Description = mullComps.Name
            ' Species and finish instructions go on the root, so they apply to the mull components
            ' as a whole rather than to any one mull node.
            AddSpeciesFinishAssemblyInstructions_MullComponents(Common.Windows(0), mullComps) 'Species-finish-color
            ' These re-read the same frame color data used for intClr and extClr, kept as
            ' structures so that species, finish, color code, abbreviation and QA color can each
            ' be copied onto the exterior cover instructions.
            Dim intSFC As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Interior", True)
            Dim extSFC As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Exterior", True)
            Dim mullExtClr As String = extSFC.Color
            ' The "Ultra Series", "Classic Series" and "VistaLuxe Collection" series keep the bare
            ' Color. Every other series switches to ColorFinish, and for "Vivante Windows and
            ' Doors" that value is replaced again just below by the raw Exterior Color answer.
            If Not seriesName.ToString = "Ultra Series" And Not seriesName.ToString = "Classic Series" And Not seriesName.ToString = "VistaLuxe Collection" Then
                mullExtClr = extSFC.ColorFinish
            End If
            Dim mullExtFinish As String = extSFC.Finish
            Dim mullExtColorCode As String = extSFC.ColorCode
            Dim mullExtColorAbbr As String = extSFC.ColorAbbreviation
            Dim mint_ColorQA As String = extSFC.Color_QA
            Dim mullIntSpecies As String = intSFC.Species
            Dim mullExtSpecies As String = extSFC.Species
            ' For this series the species follow the Change Species answer. Leave All Mahogany
            ' (African) forces both sides to that species. Visible Interior uses the Species
            ' answer inside and Mahogany (African) outside. Visible and Non Visible uses the
            ' Species answer on both sides. Any other answer keeps the species from the frame
            ' color data.
            If seriesName.ToString = "Vivante Windows and Doors" Then
                mullExtClr = Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Exterior Color").CurrentStringValue
                If changeSpecies = "Leave All Mahogany (African)" Then
                    mullIntSpecies = "Mahogany (African)"
                    mullExtSpecies = "Mahogany (African)"
                ElseIf changeSpecies = "Visible Interior" Then
                    mullIntSpecies = Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Species").CurrentStringValue
                    mullExtSpecies = "Mahogany (African)"
                ElseIf changeSpecies = "Visible and Non Visible" Then
                    mullIntSpecies = Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Species").CurrentStringValue
                    mullExtSpecies = Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Species").CurrentStringValue
                End If
            End If

            ' Counts only mulls that pass the type and option gate in the main loop. It feeds the
            ' name passed to each mull node's constructor.
            Dim mullCounter As Single = 0
            ' Both values are overwritten for each mull: first with the width option, then with
            ' the interior profile, the exterior cover profile or the locator ID. After the loop
            ' they hold whatever was set last.
            Dim mullExtPartID As String = ""
            Dim mullExtPartDesc As String = ""
            Dim allAreCasementProducts As Boolean = False
            ' True only for "Vivante Windows and Doors" groups in which every window passes one of
            ' the three casement checks. One window failing all three turns it False, and other
            ' series leave it False.
            If seriesName.ToString = "Vivante Windows and Doors" Then
                allAreCasementProducts = True
                For Each win3 As AWindow In SMG.WIDS
                    If Not CSSharedFunctions.CC_IsCasement(win3) And Not CSSharedFunctions.CC_IsCasementAwningPicture(win3) _
                    And Not CSSharedFunctions.CC_IsCasementAwningTransom(win3) Then
                        allAreCasementProducts = False
                    End If
                Next
            End If

            ' Set when any window in the group is a "VistaLuxe Collection" complementary product.
            ' It shortens horizontal inswing door interior covers of profile 2725 by 0.5 instead
            ' of 1.
            Dim hasCasementTransomComplementary As Boolean = False
            For Each window As AWindow In SMG.WIDS
                If window.SeriesName = "VistaLuxe Collection" And CSSharedFunctions.CC_IsComplementaryProducts(window) Then
                    hasCasementTransomComplementary = True
                End If
            Next

            ' Starts True and is cleared by any processed factory mull. If it survives the loop,
            ' the root gets a Loose Field Mull Kit instruction. Each field mull's own node gets
            ' that instruction either way.
            Dim deLooseMullsOnMullComp As Boolean = True
            Dim hasAddedDeLoosingMullsOnMullComp As Boolean = False
            ' mullCounters runs parallel to mullsNotForMullComponents, one entry per kept mull.
            ' deLooseMullCount counts every group mull from 1, kept or not, so each entry is the
            ' kept mull's position in SMG.Mulls.
            Dim mullCounters As New List(Of Integer)
            Dim deLooseMullCount As Integer = 1
            ' This list holds the mulls this call does build nodes for. Every later loop walks it
            ' rather than SMG.Mulls, and its order fixes which mulls count as first and last for
            ' bay units.
            Dim mullsNotForMullComponents As New List(Of Mull)
            ' True when this unit's first window is also the group's first window. That unit takes
            ' every factory mull in the group plus the field mulls it owns. Any other unit takes
            ' only mulls found in Common.Mulls, so the group's factory mulls are gathered only by
            ' the first window's unit.
            Dim deLooserMullGroup As Boolean = SMG.WIDS(0) Is Common.Windows(0)
            For Each mull As Mull In SMG.Mulls
                If deLooserMullGroup Then
                    If mull.MullType = MullTypes.FactoryMull Then
                        mullsNotForMullComponents.Add(mull)
                        mullCounters.Add(deLooseMullCount)
                    ElseIf mull.MullType = MullTypes.FieldMull Then 'Mull Kit
                        ' Ownership is tested by reference with Is, so a different Mull object
                        ' with the same geometry does not match.
                        For Each commonMull As Mull In Common.Mulls
                            If mull Is commonMull Then
                                mullsNotForMullComponents.Add(mull)
                                mullCounters.Add(deLooseMullCount)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    For Each commonMull As Mull In Common.Mulls
                        If mull Is commonMull Then
                            mullsNotForMullComponents.Add(mull)
                            mullCounters.Add(deLooseMullCount)
                            Exit For
                        End If
                    Next
                End If
                ' Incremented after every group mull, whether kept or not. Example: for group
                ' mulls A, B and C where only B and C are kept, mullCounters becomes 2 and 3.
                deLooseMullCount += 1
            Next

            'collect all groups that contain these wids
            Dim commonFrameGroups As FrameGroupCollection = CSSharedFunctions.GetCommonFrameGroups(SMG.WIDS(0))
            ' Each kept mull ends up in exactly one list. A horizontal mull joins the first
            ' existing list holding a horizontal mull whose bottom windows, or failing that top
            ' windows, share a frame group with its own. Otherwise it starts a new list.
            Dim mullLists As New Collections.Generic.List(Of MullList)

            ' Example: horizontal mulls H1 and H2 whose bottom windows sit in one frame group form
            ' the list H1, H2. A later vertical mull V forms a list of its own. Order within a
            ' list follows mullsNotForMullComponents, and only a list's first mull keeps an
            ' exterior cover length.
            For Each mull As Mull In mullsNotForMullComponents
                Dim addMull As Boolean = False
                For Each newMullList As MullList In mullLists
                    For Each currMull As Mull In newMullList
                        If mull.MullOrientation = currMull.MullOrientation Then
                            Select Case mull.MullOrientation
                                Case MullOrientations.Horizontal
                                    'check whether tops and bottoms are both in the same frame group


                                    'first check if bottom windows are in the same frame group
                                    Dim addMullTemp As Boolean = False
                                    For Each bWin As AWindow In mull.BottomWindows
                                        For Each currMullBottomWin As AWindow In currMull.BottomWindows
                                            ' addMullTemp is never reset inside these loops, so
                                            ' one window pair found together in any one frame
                                            ' group is enough to chain the mulls.
                                            If Not commonFrameGroups Is Nothing Then
                                                If commonFrameGroups.Count > 0 Then
                                                    For Each frameGroup As FrameGroup In commonFrameGroups
                                                        If frameGroup.WIDS.Contains(bWin) And _
                                                        frameGroup.WIDS.Contains(currMullBottomWin) Then
                                                            addMullTemp = True
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    Next
                                    ' Top windows are compared only when no bottom window pair
                                    ' matched.
                                    If Not addMullTemp Then
                                        'if add mull is still false, check to see if tops are in the same frame group'
                                        For Each bWin As AWindow In mull.TopWindows
                                            For Each currMullTopWin As AWindow In currMull.TopWindows
                                                If Not commonFrameGroups Is Nothing Then
                                                    If commonFrameGroups.Count > 0 Then
                                                        For Each frameGroup As FrameGroup In commonFrameGroups
                                                            If frameGroup.WIDS.Contains(bWin) And _
                                                            frameGroup.WIDS.Contains(currMullTopWin) Then
                                                                addMullTemp = True
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        Next
                                    End If
                                    ' Exit For leaves the loop over this list's mulls. The list is
                                    ' then extended and the loop over lists also exits, so a mull
                                    ' joins only the first matching list.
                                    If addMullTemp Then
                                        addMull = True
                                        Exit For
                                    End If
                                ' Vertical mulls leave addMull False, so each one always gets a
                                ' new list of its own.
                                Case MullOrientations.Vertical
                            End Select
                        End If
                    Next
                    If addMull Then
                        newMullList.Add(mull)
                        Exit For
                    End If
                Next
                If Not addMull Then
                    Dim newMullList As New MullList
                    newMullList.Add(mull)
                    mullLists.Add(newMullList)
                End If
            Next

            'Collects common interior mull casing information for laying covers
            Dim mullCasingInfo As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(SMG)
            ' Windows are seeded in SMG.WIDS order. A window already found in any earlier list is
            ' skipped; otherwise the builder returns a new list starting from it. These lists are
            ' used later to tell whether a vertical mull sits at a boxed corner.
            Dim xjbWindowLists As New List(Of WindowList)
            For Each win As AWindow In SMG.WIDS
                Dim addWin As Boolean = True
                For Each wList As WindowList In xjbWindowLists
                    For Each win2 As AWindow In wList
                        If win2 Is win Then
                            addWin = False
                        End If
                    Next
                Next
                If addWin Then
                    xjbWindowLists.Add(WoodAddExtensionJambParts_CreateXJBWindowList(win, SMG, SMG.WIDS, mullCasingInfo))
                End If
            Next

            For Each mull As Mull In mullsNotForMullComponents 'SMG.Mulls
                ' Mulls with an undefined type, or with no option or answer selected, get no
                ' BOM entry.
                If Not mull.MullType = MullTypes.Undefined AndAlso Not mull.SelectedMullOption Is Nothing _
                AndAlso Not mull.CurrentAnswer Is Nothing Then
                    'if not in above groups, continue adding mull parts
                    Dim origWid As Single = mull.Height
                    ' origWid starts as the mull's run: Height for vertical mulls and Width for
                    ' horizontal ones. It drives only the exterior cover; once the adjustments
                    ' below are done, zero or less means no exterior cover is made.
                    If mull.MullOrientation = MullOrientations.Horizontal Then
                        origWid = mull.Width
                    End If

                    '105571
                    Dim subtractForNoZeroWidthMull As Integer
                    ' The flag is 1 only for a vertical field mull whose option backend name is
                    ' Standard Mull and whose Width is exactly 0. Example: a factory mull, or a
                    ' field mull with any nonzero width, leaves it at 0.
                    If mull.MullOrientation = MullOrientations.Vertical _
                    AndAlso mull.MullType = MullTypes.FieldMull AndAlso Not mull.SelectedMullOption Is Nothing _
                    AndAlso mull.SelectedMullOptionBackendName = "Standard Mull" AndAlso mull.Width = 0 Then
                        subtractForNoZeroWidthMull = 1
                    Else
                        subtractForNoZeroWidthMull = 0
                    End If

                    ' Integer And Boolean is a bitwise And on the numeric values, with True taken
                    ' as -1. The test is therefore true only when the flag is 1 and the series is
                    ' "Ultra Series" or "Classic Series". When it is false, horizontal mulls fall
                    ' through to the list-based length below.
                    If subtractForNoZeroWidthMull And (seriesName.ToString = "Ultra Series" Or seriesName.ToString = "Classic Series") Then
                        'Go obtain the boxed corner mull widths and subtract it from the total mull length
                        'Subtract the extension jamb from the mull length if the window on the left is the corner
                        'This is for the non visible mull covers on exterior/interior
                        If Not commonFrameGroups Is Nothing AndAlso commonFrameGroups.Count > 0 Then
                            ' Starts from the mull's left windows. Each one that lies in a frame
                            ' group also containing this mull is removed, and origWid shrinks by
                            ' the length of that window's first comp segment whose orientation
                            ' reads Fixed.
                            Dim windowList As New WindowList
                            windowList.AddRange(mull.LeftWindows)

                            For Each fg As FrameGroup In commonFrameGroups
                                For Each mullTemp As Mull In fg.Mulls
                                    If mullTemp Is mull Then
                                        For Each mullTempWin As AWindow In fg.WIDS
                                            If windowList.Contains(mullTempWin) Then
                                                windowList.Remove(mullTempWin)
                                                Dim comps() As CompSegment = _
                                                 CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New AWindow() {mullTempWin}), False, False, True)
                                                ' A Nothing result from the segment lookup, or no
                                                ' Fixed segment, leaves origWid unchanged for that
                                                ' window.
                                                If Not comps Is Nothing Then
                                                    For Each comp As CompSegment In comps
                                                        If comp.Orientation.ToString() = "Fixed" Then
                                                            origWid -= comp.CompLength
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            Next
                            ' If every left window was removed, the exterior cover is dropped.
                            ' Example: origWid 60 with left windows W1 and W2, where only W1 is in
                            ' such a group and has a Fixed segment of 2.5, gives 57.5. If both had
                            ' been removed, the result would be 0.
                            If windowList.Count = 0 Then
                                origWid = 0 'remove mull cover for mulls on right and left boxed corners
                            End If
                        End If

                        ' A result equal to 0 by SinglesAreEqual, or below 0, is pinned to exactly
                        ' 0, so the origWid > 0 test later skips the exterior cover.
                        If CommonConstants.SinglesAreEqual(origWid, 0) Or origWid < 0 Then
                            origWid = 0
                        End If
                        '105572
                    ElseIf mull.MullOrientation = MullOrientations.Horizontal Then
                        Dim addMulls As Boolean = True
                        For Each mullList As MullList In mullLists
                            '107027
                            If mullList.Contains(mull) AndAlso Not mullList(0) Is mull Then
                                origWid = 0
                            ElseIf mullList.Contains(mull) AndAlso mullList.Count > 1 AndAlso Not mullList(mullList.Count - 1) Is Nothing Then
                                Dim firstMull As Mull = mullList(mullList.Count - 1)
                                origWid = (firstMull.EndX - mull.StartX)
                            End If
                        Next
                    End If
                    ' This number names the root-level Field Mull Wood/Metal instructions that
                    ' flag individual parts as field-mull parts. It comes from the shared helper,
                    ' not from mullCounter or mullCounters.
                    Dim mullCounterTemp As Integer = CSSharedFunctions.BOM_GetLooseMullCounter(SMG, mull)

                    ' Advances only for mulls that passed the gate, so skipped mulls leave no gap
                    ' in this count.
                    mullCounter = mullCounter + 1

                    Dim bomMullComp As CommonLibrary.MultilevelBom = New CommonLibrary.MultilevelBom("Mull " & mullCounter, 1)
                    ' The constructor name from mullCounter is replaced here. mullCounters
                    ' holds each kept mull's 1-based position in SMG.Mulls, so the BOM keeps
                    ' the group's numbering even when some mulls belong to another unit.
                    ' The entry is taken at the mull's own position in
                    ' mullsNotForMullComponents.
                    bomMullComp.Name = "Mull " & mullCounters(mullsNotForMullComponents.IndexOf(mull))
                    bomMullComp.Description = bomMullComp.Name
                    mullComps.Add(bomMullComp)

                    ' The connection type's backend name is matched later against Spread Mull,
                    ' Standard Mull and any text containing Boxed. mullType is the enum member's
                    ' name as text, such as FactoryMull or FieldMull.
                    Dim mullConnectionType As String = mull.SelectedMullOption.BackendName
                    Dim mullType As String = mull.MullType.ToString
                    Dim mullWidthOption As String = mull.CurrentAnswer.BackendName
                    ' A placeholder for this mull; the profile lookups below overwrite it whenever
                    ' an exterior cover or locator is made.
                    mullExtPartID = mullWidthOption 'Added 1/27/08

                    Dim len As Single = 0
                    Dim width As Single = 0
                    Dim wid As Single = mull.Width
                    Dim hgt As Single = mull.Height
                    ' len is the run along the mull and width its cross size. An orientation that
                    ' is neither leaves both at 0. Unlike origWid, len is never trimmed, so
                    ' interior covers, locators and some exterior lengths start from the full run.
                    If mull.MullOrientation.ToString = "Horizontal" Then
                        len = wid
                        width = hgt
                    ElseIf mull.MullOrientation.ToString = "Vertical" Then
                        len = hgt
                        width = wid
                    End If

                    ' When present, the rounding group is copied onto every cover, filler and
                    ' connector part made for this mull.
                    Dim mullRoundingGroup As String = GetMullWoodExtrusionRoundingGroup(mull)

                    ' These instructions go on the mull node itself. Mull Length records the
                    ' untrimmed len, not origWid.
                    AddNewAssembyInstruction(bomMullComp, "Mull Length", len)
                    AddNewAssembyInstruction(bomMullComp, "Mull Type", mull.MullType.ToString)
                    AddNewAssembyInstruction(bomMullComp, "Mull Connection Type", mullConnectionType)
                    AddNewAssembyInstruction(bomMullComp, "Mull Width", mull.Value)
                    AddNewAssembyInstruction(bomMullComp, "Mull Orientation", mull.MullOrientation.ToString)
                    AddNewAssembyInstruction(bomMullComp, "Mull Width Option", mull.CurrentAnswer.DisplayName)
                    AddNewAssembyInstruction(bomMullComp, "Mull Visual Indicator", mull.VisualIndicator)
                    Dim mullwidthFracIn As String = ""
                    ' When a Mull Width (Fractional Inches) instruction exists on the node and its
                    ' value is only an inch mark with no number, both the instruction and the
                    ' local copy are rewritten as 0 followed by the mark. The local copy later
                    ' prefixes the exterior cover description of spread mulls.
                    If Not bomMullComp.Instructions("Mull Width (Fractional Inches)") Is Nothing Then
                        mullwidthFracIn = bomMullComp.Instructions("Mull Width (Fractional Inches)").Value
                        If mullwidthFracIn = """" Then
                            mullwidthFracIn = "0"""
                            bomMullComp.Instructions("Mull Width (Fractional Inches)").Value = "0"""
                        End If
                    End If

                    'Add instructions to delink mull only if factory mulled for loose parts
                    If mullType = "FieldMull" Then
                        AddNewAssembyInstruction(bomMullComp, "Loose Field Mull Kit", "Yes")
                        hasAddedDeLoosingMullsOnMullComp = True
                    ElseIf mullType = "FactoryMull" Then
                        deLooseMullsOnMullComp = False
                    End If

                    ' Used only by the double-hung interior length rule to choose between the
                    ' jamb-based trim and the fixed boxed-corner trim.
                    Dim hasMultiBoxedCornerMulls As Boolean = False 'Added for 103389
                    'Check to see more than one window mulled together
                    'Determine if mull is boxed corner or bowbay (for 68101)
                    For Each xjrWinList As WindowList In xjbWindowLists
                        Dim leftWin As Boolean = False
                        Dim rightWin As Boolean = False
                        Dim topWin As Boolean = False
                        Dim bottomWin As Boolean = False
                        For Each win2 As AWindow In xjrWinList
                            For Each win As AWindow In mull.LeftWindows
                                If win Is win2 Then
                                    leftWin = True
                                    Exit For
                                End If
                            Next
                            For Each win As AWindow In mull.RightWindows
                                If win Is win2 Then
                                    rightWin = True
                                    Exit For
                                End If
                            Next
                            For Each win As AWindow In mull.TopWindows
                                If win Is win2 Then
                                    topWin = True
                                    Exit For
                                End If
                            Next
                            For Each win As AWindow In mull.BottomWindows
                                If win Is win2 Then
                                    bottomWin = True
                                    Exit For
                                End If
                            Next
                        Next
                        Select Case mull.MullOrientation
                            Case MullOrientations.Vertical
                                If (leftWin And Not rightWin) Or (Not leftWin And rightWin) Then
                                    hasMultiBoxedCornerMulls = True
                                End If
                        End Select
                    Next

                    Dim isBowBayMull As Boolean = False

                    'If CASEMENT BOW Then make all mulls bowbaymulls
                    If isCasementBow Then isBowBayMull = True
                    ' Example: with three kept mulls in a casement bay, the first and third become
                    ' bow/bay mulls and the middle one keeps the standard covers. isFirstMull and
                    ' isLastMull are 1 or 0, and any nonzero result of Or counts as True.
                    If isCasementBay Or isDHBay Then
                        Dim isFirstMull As Integer = If(mull Is mullsNotForMullComponents(0), 1, 0)
                        Dim isLastMull As Integer = If(mullsNotForMullComponents(mullsNotForMullComponents.Count - 1) Is Nothing OrElse mull IsNot mullsNotForMullComponents(mullsNotForMullComponents.Count - 1), 0, 1)
                        ' for bowbay make the first and last mulls bowbaymulls (61788)
                        If isFirstMull Or isLastMull Then isBowBayMull = True
                    End If

                    '105630 Modified to for Bowbay to spread the mull
                    If (mullType = "FactoryMull" Or mullType = "FieldMull") And Not isBowBayMull AndAlso Not mullConnectionType.Contains("Boxed") Then
                        'field mull and factory mull cover information
                        Dim intProfile As String

                        ' Counts the two pieces made for profile 4255 so they can be labelled A
                        ' and then B.
                        Dim extBarCount As Integer = 0

                        Dim newWd As Single = 0
                        Dim intLen As Single = 0

                        ' The helper returns the interior profile ID and is given newWd, which is
                        ' used afterwards as the part width. intLen starts at the full run, and
                        ' the series and product branches below may replace it.
                        intProfile = GetMullPart_Profile_PartWidth_Wood(Common, bomMullComp, "Interior Mull Cover " & mull.MullOrientation.ToString, mull, newWd)
                        mullExtPartDesc = intProfile 'Added 1/27/08
                        intLen = len

                        '104582

                        If seriesName.ToString = "Vivante Windows and Doors" Then
                            'Get how much is overlapping at the top and subtract it from interior mull cover
                            'Get how much is overlapping at the bottom and subtract it from interior mull cover
                            'For Vertical mulls only
                            If mull.MullOrientation = MullOrientations.Vertical Then
                                ' Only vertical mulls of the "Vivante Windows and Doors" series
                                ' are trimmed here. The box size comes from the group-level custom
                                ' values rather than from the mull itself.
                                Dim mullOverlapTopBottom As Single = 0
                                Dim mullAddTop As Single = 0
                                Dim mullAddBottom As Single = 0

                                Dim boxWidth As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", Common, Common.Windows(0))
                                Dim boxHeight As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", Common, Common.Windows(0))

                                'Square to Square and Hip to Square
                                If mull.StartY = 0 And mull.EndY <> boxHeight Then
                                    ' Each end that meets the box edge, while the other end does
                                    ' not, costs 0.53125. Example: with box height 80, a mull from
                                    ' 0 to 40 or one from 40 to 80 loses 0.53125, and a full 0 to
                                    ' 80 mull loses nothing. The comparisons use exact Single
                                    ' equality.
                                    mullAddTop = 0.53125
                                    mullOverlapTopBottom = mullOverlapTopBottom + mullAddTop
                                End If
                                'Hip to Square and Square to Hip
                                If mull.EndY = boxHeight And mull.StartY <> 0 Then
                                    mullAddBottom = 0.53125
                                    mullOverlapTopBottom = mullOverlapTopBottom + mullAddBottom
                                End If

                                intLen = intLen - mullOverlapTopBottom 'minus
                            End If
                        Else
                            ' For other series the product checks run in a fixed order: casement
                            ' awning or casement transom sash set, outswing door, inswing door
                            ' with interior covers, then double-hung. A mull matching more than
                            ' one check takes only the first branch, and one matching none keeps
                            ' the full run.
                            If CheckIfCasementAwningMull(mull) Or CheckIfCasementTransomSashSetProfileInMull(mull) Then
                                Select Case mull.MullOrientation
                                    Case MullOrientations.Horizontal
                                        If seriesName.ToString = "Ultra Series" Then
                                            ' The series default is set first, and a profile
                                            ' listed below replaces it; unlisted profiles keep the
                                            ' default. Example: an "Ultra Series" horizontal mull
                                            ' 48 long gets 45.25 by default but 46.625 with
                                            ' profile 8842.
                                            intLen = len - 2.75
                                        Else
                                            intLen = len - 2.125
                                        End If
                                        Select Case intProfile
                                            Case "4106", _
                                             "4104", _
                                             "4133", _
                                            "4127", "3011", _
                                            "3012", "3013", _
                                            "3006", "3007", _
                                            "3008", "3009", _
                                            "3010"
                                                intLen = len - 2.25
                                            Case "4131"
                                                intLen = len - 2.25
                                            Case "8842"
                                                intLen = len - 1.375
                                            Case "4256", "4257", "4258"
                                                ' For these three profiles the model text is tested
                                                ' before the series: XL takes 3.25 off and EP takes
                                                ' 2.875. Otherwise "Ultra Series" takes 2.25 and
                                                ' every other series 2.125.
                                                If model.Contains("XL ") Then
                                                    intLen = len - 3.25
                                                ElseIf model.Contains("EP ") Then
                                                    intLen = len - 2.875
                                                ElseIf seriesName.ToString = "Ultra Series" Then
                                                    intLen = len - 2.25
                                                Else
                                                    intLen = len - 2.125
                                                End If
                                            Case "4160", "4161"
                                                intLen = len - 2.25
                                            Case "4162"
                                                intLen = len - 2.875
                                            Case "4163"
                                                intLen = len - 3.25
                                            Case "4280"
                                                intLen = len - 2.25
                                            Case "4282"
                                                intLen = len - 2.125
                                            Case "4184"
                                                intLen = len - 1.25
                                            Case Else
                                                'Do nothing; implement this case statement if there is a specific casement awning mull profile to disallow
                                        End Select
                                    Case MullOrientations.Vertical
                                        ' Vertical trims grow by 0.0625 when the visual indicator
                                        ' holds a comma, meaning more than one entry. Example: a
                                        ' vertical mull 60 long outside "Ultra Series", with such
                                        ' an indicator and an unlisted profile, gets 60 - 2.5625 =
                                        ' 57.4375.
                                        Dim multipleVisualIndi As Single = 0
                                        '103640
                                        If mull.VisualIndicator.Contains(",") Then
                                            multipleVisualIndi = 0.0625
                                        End If
                                        If seriesName.ToString = "Ultra Series" Then
                                            intLen = len - (2.875 + multipleVisualIndi)
                                        Else
                                            intLen = len - (2.5 + multipleVisualIndi)
                                        End If
                                        Select Case intProfile
                                            Case "4106", "4027", "4127", "4255", "3011", "3012", "3013", "3006", "3007", "3008", "3009", "3010"
                                                intLen = len - (2.875 + multipleVisualIndi)
                                            ' Profiles 8842 and 4184 use fixed trims that ignore
                                            ' the visual indicator adjustment.
                                            Case "8842"
                                                intLen = len - 1.375
                                            Case "4256", "4257", "4258"
                                                If model.Contains("XL ") Then
                                                    intLen = len - (3.25 + multipleVisualIndi)
                                                ElseIf model.Contains("EP ") Then
                                                    intLen = len - (2.875 + multipleVisualIndi)
                                                ElseIf seriesName.ToString = "Ultra Series" Then
                                                    intLen = len - (2.875 + multipleVisualIndi)
                                                Else
                                                    intLen = len - (2.5 + multipleVisualIndi)
                                                End If
                                            Case "4172"
                                                intLen = len - (3.25 + multipleVisualIndi)
                                            Case "4160", "4161", "4162"
                                                intLen = len - (2.875 + multipleVisualIndi)
                                            Case "4163"
                                                intLen = len - (3.25 + multipleVisualIndi)
                                            Case "4025"
                                                intLen = len - (2.125 + multipleVisualIndi)
                                            Case "4280"
                                                intLen = len - (2.25 + multipleVisualIndi)
                                            Case "4282"
                                                intLen = len - (2.125 + multipleVisualIndi)
                                            Case "4184"
                                                intLen = len - 1.25
                                        End Select
                                End Select
                            ElseIf CheckIfOutswingDoorMull(mull) Then
                                ' Horizontal outswing door mulls always lose 1.375. Vertical ones
                                ' depend on both the sill and the series: "Ultra Series" and
                                ' "Heritage Series" share their trims, and "Classic Series" has
                                ' its own. Any other series or sill leaves the full run.
                                Select Case mull.MullOrientation
                                    Case MullOrientations.Horizontal
                                        intLen = len - 1.375
                                    Case MullOrientations.Vertical
                                        Select Case doorSill
                                            Case "Aluminum", "Aluminum Low Profile", "Oak", "Mahogany", "Custom Species Wood Sill"
                                                If seriesName.ToString = "Ultra Series" Then
                                                    intLen = len - 1.875
                                                End If
                                                If seriesName.ToString = "Heritage Series" Then
                                                    intLen = len - 1.875
                                                End If
                                                If seriesName.ToString = "Classic Series" Then
                                                    intLen = len - 2.125
                                                End If
                                            Case "ADA-compliant w/ Thermal Break"
                                                If seriesName.ToString = "Ultra Series" Then
                                                    intLen = len - 1.3125
                                                End If
                                                If seriesName.ToString = "Heritage Series" Then
                                                    intLen = len - 1.3125
                                                End If
                                                If seriesName.ToString = "Classic Series" Then
                                                    intLen = len - 1.5625
                                                End If
                                            Case "ADA-compliant w/o Thermal Break"
                                                If seriesName.ToString = "Ultra Series" Then
                                                    intLen = len - 1.0625
                                                End If
                                                If seriesName.ToString = "Heritage Series" Then
                                                    intLen = len - 1.0625
                                                End If
                                                If seriesName.ToString = "Classic Series" Then
                                                    intLen = len - 1.3125
                                                End If
                                            Case "No Sill"
                                                If seriesName.ToString = "Ultra Series" Then
                                                    intLen = len - 0.8125
                                                End If
                                                If seriesName.ToString = "Heritage Series" Then
                                                    intLen = len - 0.8125
                                                End If
                                                If seriesName.ToString = "Classic Series" Then
                                                    intLen = len - 1.15625
                                                End If
                                        End Select
                                End Select
                            ElseIf CheckIfInswingDoorMull_InteriorCovers(mull) Then
                                ' Inswing door interior covers are trimmed only for profile 2725;
                                ' other profiles keep the full run. Horizontal ones lose 0.5 when
                                ' the group has a complementary product and 1 otherwise.
                                If intProfile = "2725" Then
                                    Select Case mull.MullOrientation
                                        Case MullOrientations.Horizontal
                                            If hasCasementTransomComplementary Then
                                                intLen = len - 0.5
                                            Else
                                                intLen = len - 1
                                            End If
                                        Case MullOrientations.Vertical
                                            Select Case doorSill
                                                Case "Oak - Edge Glue", "Mahogany - Edge Glue", "Mahogany - No Edge Glue", "Custom Species Wood Sill"
                                                    intLen = len - 2.25
                                                Case "Aluminum"
                                                    ' Example: an 80-long vertical mull over an Aluminum
                                                    ' sill loses 1.125, giving 78.875.
                                                    intLen = len - (1 + 0.125)
                                                Case "No Sill"
                                                    intLen = len - 0.5
                                                Case "ADA-compliant w/ Thermal Break"
                                                    intLen = len - 1
                                                Case "Adjustable Wood Cap"
                                                    intLen = len - 0.5
                                            End Select
                                    End Select
                                End If
                            ElseIf CheckIfDoubleHungMull(mull) Then
                                'Reconfigured 12/15/2008 to account for projected depth
                                If Not (hasMultiBoxedCornerMulls And mull.MullOrientation = MullOrientations.Vertical) Then
                                    ' Double-hung covers lose twice the typical extension-jamb
                                    ' thickness unless the mull is vertical and flagged as a
                                    ' boxed-corner mull. That case takes a fixed 2.1875 and gets
                                    ' 0.125 back when the thickness is exactly 0.625. Example:
                                    ' thickness 0.625 and a run of 50 give 48.75 normally and
                                    ' 47.9375 at a boxed corner.
                                    intLen = intLen - (WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss() * 2)
                                Else
                                    intLen = len - 2.1875
                                    If WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss() = 0.625 Then
                                        intLen = intLen + 0.125
                                    End If
                                End If


                            End If
                        End If

                        ' A positive length from the jamb-thickness calculation replaces
                        ' everything chosen above, for every series and product type. Zero or less
                        ' keeps the branch result.
                        Dim DrivenIntMullCoverLength As Single = CalculateInteriorMullCoverLengthFromJambThicknesses(Common, mull)
                        If DrivenIntMullCoverLength > 0 Then
                            intLen = DrivenIntMullCoverLength
                        End If
                        ' The width is rounded on a 1/64 step before it is written, so the Part
                        ' Width instruction and the displayed fraction agree.
                        newWd = TormeVex.GeneralMath.Round(newWd, 1 / 64)
                        Dim displayWid As String = CommonConstants.Num2Frac(newWd) & """"
                        Dim itemcount As Integer = 1
                        Dim filler As String = ""
                        Dim mullfiller As String = "Interior Mull Casing"

                        ' Profile 4255 is made as two pieces. Every other profile makes one.
                        If intProfile = "4255" Then
                            itemcount = 2
                        End If
                        For barIndex As Integer = 0 To itemcount - 1

                            ' Each piece is its own part with quantity 1. It is held as Object, so
                            ' Description and ID are set through late binding.
                            Dim bomExtBar As Object = New CommonLibrary.MultilevelBomPart(intProfile, 1)

                            ' For 4255 the two pieces become Mull Filler A and Mull Filler B with
                            ' part type Mull Filler. Every other profile makes an Interior Mull
                            ' Cover, whose description leads with its width when the mull is
                            ' spread.
                            If intProfile = "4255" Then
                                extBarCount += 1
                                If extBarCount = 1 Then
                                    filler = "A"
                                Else
                                    filler = "B"
                                End If

                                mullfiller = "Mull Filler"
                                bomExtBar.Description = mullfiller & " " & filler & " " & mull.MullOrientation.ToString
                            Else
                                bomExtBar.Description = "Interior Mull Cover " & mull.MullOrientation.ToString
                                If mullConnectionType = "Spread Mull" Then
                                    bomExtBar.Description = displayWid & " " & mullfiller & " " & mull.MullOrientation.ToString
                                End If
                            End If
                            bomExtBar.ID = intProfile

                            If mullRoundingGroup <> "" Then
                                AddNewPartInstruction(bomExtBar, bomMullComp, "Wood/Extrusion Length Rounding Group", mullRoundingGroup)
                            End If
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Profile", intProfile)
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Part Type", mullfiller)
                            ' Cut Length is the final intLen and Part Width the rounded newWd.
                            ' Interior parts carry only the interior species, with the exterior
                            ' species written as a dash.
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Cut Length", intLen)
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Part Width", newWd)
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Part Class", "Wood Part")
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Color", intClr)
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Interior Species", mullIntSpecies)
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Exterior Species", "-")
                            AddNewPartInstruction(bomExtBar, bomMullComp, "Quantity", "1")
                            ' Only profile 4184 gets an explicit part thickness.
                            If intProfile = "4184" Then
                                AddNewPartInstruction(bomExtBar, bomMullComp, "Part Thickness", 0.3125)
                            End If
                            bomMullComp.Parts.Add(bomExtBar)
                            ' Field mulls, or any mull when the shipping answer mentions Interior,
                            ' get a Field Mull Wood/Metal instruction numbered by mullCounterTemp.
                            ' It is added through the root node rather than the mull node.
                            If mullType = "FieldMull" Or shipMulled.Contains("Interior") Then AddNewPartInstruction(bomExtBar, mullComps, "Field Mull Wood/Metal " & mullCounterTemp, "True")
                        Next

                        'This interior connector section can be cut from the intProfile interior connector section w/ some modifications

                        Dim intConnectorProfile As String = intProfile
                        ' The table maps certain interior profiles to a second interior cover cut
                        ' from a related profile. Any profile not listed gets no connector.
                        Dim addIntConnector As Boolean = True

                        Select Case intConnectorProfile
                            Case "4127"
                                intConnectorProfile = "4104"
                            Case "4128"
                                intConnectorProfile = "4105"
                            Case "4258"
                                intConnectorProfile = "4256"
                            Case "4120"
                                intConnectorProfile = "4025"
                            Case "4121"
                                intConnectorProfile = "4027"
                            Case "4255"
                                intConnectorProfile = "4256"
                                ' For 4255 the connector width is recomputed from the mull's cross
                                ' size, so a width of 0.75 gives 3.34375. This happens after the
                                ' filler pieces were written, so only the connector uses the new
                                ' width, and it is not rounded again.
                                newWd = width + 2.59375
                                displayWid = CommonConstants.Num2Frac(newWd) & """"
                            Case "3006"
                                intConnectorProfile = "4280"
                            Case "3007"
                                intConnectorProfile = "4104"
                            Case "3008"
                                intConnectorProfile = "4105"
                            Case "3009"
                                intConnectorProfile = "4031"
                            Case "3010"
                                intConnectorProfile = "4172"
                            Case "3011"
                                intConnectorProfile = "4280"
                            Case "3012"
                                intConnectorProfile = "4104"
                            Case "3013"
                                intConnectorProfile = "4105"
                            Case Else
                                addIntConnector = False
                        End Select

                        If addIntConnector Then
                            ' The connector shares the cover's cut length, rounding group, color
                            ' and species, but it always uses part type Interior Mull Casing.
                            Dim bomIntConactor As Object = New CommonLibrary.MultilevelBomPart(intConnectorProfile, 1)
                            bomIntConactor.Description = "Interior Mull Cover " & mull.MullOrientation.ToString
                            If mullConnectionType = "Spread Mull" Then
                                bomIntConactor.Description = displayWid & " Mull Cover Interior " & mull.MullOrientation.ToString 'added 1/30/08
                            End If
                            bomIntConactor.ID = intConnectorProfile
                            If mullRoundingGroup <> "" Then
                                AddNewPartInstruction(bomIntConactor, bomMullComp, "Wood/Extrusion Length Rounding Group", mullRoundingGroup)
                            End If
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Profile", intConnectorProfile)
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Part Type", "Interior Mull Casing")
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Cut Length", intLen)
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Part Width", newWd)
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Part Class", "Wood Part")
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Color", intClr)
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Interior Species", mullIntSpecies)
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Exterior Species", "-")
                            AddNewPartInstruction(bomIntConactor, bomMullComp, "Quantity", "1")
                            bomMullComp.Parts.Add(bomIntConactor)
                            If mullType = "FieldMull" Or shipMulled.Contains("Interior") Then AddNewPartInstruction(bomIntConactor, mullComps, "Field Mull Wood/Metal " & mullCounterTemp, "True")
                        End If

                        '20061107
                        If origWid > 0 Then
                            '*** Exterior Mull Cover Name/Length/Width
                            Dim mullInsertPt As Single = 0
                            ' Exterior parts are made only when origWid came through the trims
                            ' above as a positive number. The cut length itself may then come from
                            ' origWid or from len, depending on series and product.
                            Dim mullth As Single = 0

                            ' The helper picks the exterior profile for this mull. That ID then
                            ' drives the description and several of the cut length and width
                            ' overrides below.
                            mullExtPartID = GetMullPart_Profile_PartWidth_Wood(Common, bomMullComp, "Exterior Mull Cover " & mull.MullOrientation.ToString, mull, mullth)
                            mullExtPartDesc = mullExtPartID
                            Dim extMullcover As Object = New CommonLibrary.MultilevelBomPart(mullExtPartID, 1)
                            Dim mullExtDesc As String = "Mull Cover Exterior " & mull.MullOrientation.ToString
                            ' These two profiles are described as a mullion splice instead of an
                            ' exterior mull cover.
                            If mullExtPartID = "BU805" Or mullExtPartID = "BU943" Then
                                mullExtDesc = "Mullion Splice " & mull.MullOrientation.ToString
                            End If
                            extMullcover.Description = mullExtDesc
                            ' The cut length is decided in layers, each overwriting the last: a
                            ' default of origWid - 1.84, then product rules, profile rules, series
                            ' rules and finally horizontal boxed-corner additions. Example:
                            ' origWid 36 gives 34.16 by default and 35.78125 for a double-hung
                            ' mull.
                            mullInsertPt = origWid - 1.84
                            If CheckIfDoubleHungMull(mull) Then
                                mullInsertPt = origWid - 0.21875
                            Else
                                'Code for setting Bay Length
                                'Changing from one length to two - 1/28/08
                                If (CheckIfCasementAwningMull(mull) Or CheckIfCasementTransomSashSetProfileInMull(mull)) _
                                And seriesName.ToString = "Heritage Series" Then
                                    Select Case mull.MullOrientation
                                        Case MullOrientations.Horizontal
                                            mullInsertPt = origWid - 1.375
                                        Case MullOrientations.Vertical
                                            mullInsertPt = origWid - 1.21875
                                    End Select
                                ElseIf CheckIfOutswingDoorMull(mull) AndAlso seriesName.ToString = "Heritage Series" AndAlso mull.MullOrientation = MullOrientations.Horizontal Then
                                    mullInsertPt = origWid - 1.375
                                End If

                            End If

                            ' These profile values apply to every series but are replaced again
                            ' below for "Ultra Series" and "VistaLuxe Collection", and for
                            ' "Heritage Series" door profiles 2720 and 2723.
                            Select Case mullExtPartID
                                Case "2955"
                                    mullInsertPt = origWid - 1.375
                                Case "2476"
                                    mullInsertPt = origWid - 1.078125
                                Case "2079"
                                    mullInsertPt = origWid - 1.5
                                Case "2031"
                                    mullInsertPt = origWid - 1.21875
                            End Select

                            ' Horizontal covers are origWid plus two -0.139 overlaps, so 36
                            ' becomes 35.722. Vertical covers start from len instead and add
                            ' -0.139 plus a bottom overlap. That overlap stays -0.139 unless the
                            ' mull's StartY equals the smallest StartY among the group's windows.
                            If seriesName.ToString = "Ultra Series" Or seriesName.ToString = "VistaLuxe Collection" Then
                                Dim OverlapLenLeft As Single = -0.139
                                Dim OverlapLenRight As Single = -0.139

                                Dim OverlapLenBottom As Single = -0.139
                                If mull.MullOrientation = MullOrientations.Horizontal Then
                                    mullInsertPt = origWid + (OverlapLenLeft + OverlapLenLeft)     '199870 - QSP09
                                ElseIf mull.MullOrientation = MullOrientations.Vertical Then
                                    'Get Lowest Starting Y on Top Row - all mulls

                                    Dim lowestMinY As Single = 0
                                    ' The smallest StartY in the group is found by seeding from
                                    ' the first window and keeping any lower value.
                                    For Each win As AWindow In SMG.WIDS
                                        If win Is SMG.WIDS(0) Then
                                            lowestMinY = win.StartY
                                        ElseIf win.StartY < lowestMinY Then
                                            lowestMinY = win.StartY
                                        End If
                                    Next

                                    Dim windowList As New WindowList

                                    For Each win2 As AWindow In SMG.WIDS
                                        If CommonConstants.SinglesAreEqual(win2.StartY, lowestMinY) Then
                                            windowList.Add(win2)
                                        End If
                                    Next

                                    ' In that case the bottom overlap becomes the largest exterior
                                    ' casing or sill offset among the windows at that StartY. The
                                    ' first window seeds the maximum, so a negative largest offset
                                    ' is kept as it is.
                                    If CommonConstants.SinglesAreEqual(lowestMinY, mull.StartY) Then
                                        For Each win2 As AWindow In windowList
                                            Dim OverlapLenBottomCurr As Single = _
                                            WoodExteriorMullComponentGeoBOM_GetCasingSillTrueOffset(win2, "Exterior")

                                            If win2 Is windowList(0) Then
                                                OverlapLenBottom = OverlapLenBottomCurr
                                            Else
                                                If OverlapLenBottomCurr > OverlapLenBottom Then
                                                    OverlapLenBottom = OverlapLenBottomCurr
                                                End If
                                            End If
                                        Next
                                    End If
                                    mullInsertPt = len + (OverlapLenRight + OverlapLenBottom)
                                End If
                            ElseIf seriesName.ToString = "Heritage Series" Then
                                ' For "Heritage Series" door mulls only profiles 2720 and 2723 are
                                ' recalculated, from len and the sill. Example: a vertical
                                ' outswing 2720 cover over an Aluminum sill with len 80 gets
                                ' 77.375.
                                If CheckIfOutswingDoorMull(mull) Then
                                    If mullExtPartID = "2720" Then

                                        Select Case mull.MullOrientation
                                            Case MullOrientations.Horizontal
                                                mullInsertPt = len - 1.375
                                            Case MullOrientations.Vertical
                                                Select Case doorSill
                                                    Case "Aluminum", "Aluminum Low Profile", "Oak", "Mahogany", "Custom Species Wood Sill"
                                                        mullInsertPt = len - 2.625
                                                    Case "ADA-compliant w/ Thermal Break"
                                                        mullInsertPt = len - 1.1875
                                                    Case "ADA-compliant w/o Thermal Break"
                                                        mullInsertPt = len - 0.9375
                                                    Case "No Sill"
                                                        mullInsertPt = len - 0.6875
                                                End Select
                                        End Select
                                    End If
                                ElseIf CheckIfInswingDoorMull_InteriorCovers(mull) Then
                                    If mullExtPartID = "2723" Then
                                        Select Case mull.MullOrientation
                                            Case MullOrientations.Horizontal
                                                mullInsertPt = len - (1 + 0.625)
                                            Case MullOrientations.Vertical
                                                Select Case doorSill
                                                    Case "Oak - Edge Glue", "Mahogany - Edge Glue", "Mahogany - No Edge Glue", "Custom Species Wood Sill"
                                                        mullInsertPt = len - 2.03125
                                                    Case "Aluminum"
                                                        mullInsertPt = len - 2.09375
                                                    Case "No Sill"
                                                        mullInsertPt = len - 0.8125
                                                    Case "ADA-compliant w/ Thermal Break"
                                                        mullInsertPt = len - 1.3125
                                                    Case "Adjustable Wood Cap"
                                                        mullInsertPt = len - (1.375 + 0.03125)
                                                End Select
                                        End Select
                                    End If
                                End If
                            End If


                            'Modify the exterior mull height 54580
                            If mull.MullOrientation = MullOrientations.Horizontal Then
                                'Get all windows from top and bottom
                                Dim toBeTraversed As New WindowList                                'declaring our list
                                ' Horizontal covers grow where windows above or below sit at a
                                ' boxed corner. topleftWindows collects the windows flagged as a
                                ' left-side corner and bottomleftWindows those flagged as a
                                ' right-side corner, each side keeping the widest boxed-corner
                                ' mull width of its windowsets.
                                Dim mullThick As Single = 0
                                toBeTraversed.AddRange(mull.TopWindows)
                                toBeTraversed.AddRange(mull.BottomWindows)

                                'Top Left Mulls
                                Dim topleftWindows As New WindowList
                                Dim bottomleftWindows As New WindowList
                                Dim topleftheight As Single = 0
                                Dim bottomleftheight As Single = 0

                                For Each win As AWindow In toBeTraversed
                                    If CSSharedFunctions.CC_IsCornerOnLeftSide(win) Then
                                        topleftWindows.Add(win)
                                        mullThick = CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(win.ParentWindowset)
                                        If mullThick > topleftheight Then
                                            topleftheight = mullThick
                                        End If
                                    End If
                                    If CSSharedFunctions.CC_IsCornerOnRightSide(win) Then
                                        bottomleftWindows.Add(win)
                                        mullThick = CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(win.ParentWindowset)
                                        If mullThick > bottomleftheight Then
                                            bottomleftheight = mullThick
                                        End If
                                    End If
                                Next

                                Dim topleftFound As Boolean = False
                                For Each win1 As AWindow In topleftWindows
                                    For Each win2 As AWindow In topleftWindows
                                        If win1 IsNot win2 Then
                                            For Each mull1 As Mull In win1.LeftMulls
                                                For Each mull2 As Mull In win2.LeftMulls
                                                    If mull1 Is mull2 Then
                                                        topleftFound = True
                                                        Exit For
                                                    End If
                                                Next
                                            Next
                                        End If
                                    Next
                                Next
                                ' The width is added only when two different left-corner windows
                                ' share a left mull. Example: two such windows sharing a left
                                ' mull, with a corner width of 3.5, add 3.5; a single corner
                                ' window adds nothing.
                                If topleftFound Then
                                    mullInsertPt += topleftheight
                                End If

                                'Check bottom right
                                Dim bottomTrightFound As Boolean = False
                                For Each win1 As AWindow In bottomleftWindows
                                    For Each win2 As AWindow In bottomleftWindows
                                        If win1 IsNot win2 Then
                                            For Each mull1 As Mull In win1.RightMulls
                                                For Each mull2 As Mull In win2.RightMulls
                                                    If mull1 Is mull2 Then
                                                        bottomTrightFound = True
                                                        Exit For
                                                    End If
                                                Next
                                            Next
                                        End If
                                    Next
                                Next
                                ' The same test on right mulls adds the widest right-side corner
                                ' width, so a cover at two boxed corners can grow on both ends.
                                If bottomTrightFound Then
                                    mullInsertPt += bottomleftheight
                                End If

                            End If

                            ' Spread mulls describe the exterior cover with the fractional width
                            ' read earlier. In the generic wood branch below, this description is
                            ' replaced by the computed thickness.
                            If mullConnectionType = "Spread Mull" Then
                                extMullcover.Description = mullwidthFracIn & " Mull Cover Exterior " & mull.MullOrientation.ToString
                            End If
                            If mullRoundingGroup <> "" Then
                                AddNewPartInstruction(extMullcover, bomMullComp, "Wood/Extrusion Length Rounding Group", mullRoundingGroup)
                            End If
                            AddNewPartInstruction(extMullcover, bomMullComp, "Profile", mullExtPartID)
                            AddNewPartInstruction(extMullcover, bomMullComp, "Quantity", "1")
                            AddNewPartInstruction(extMullcover, bomMullComp, "Part Type", mullExtDesc)
                            AddNewPartInstruction(extMullcover, bomMullComp, "Cut Length", mullInsertPt)

                            ' These three series make metal or vinyl covers that carry the full
                            ' color, finish, code, abbreviation and QA values, and no Part Width.
                            ' "Classic Series" differs only in part class and in how its
                            ' field-mull flag is set.
                            If seriesName.ToString = "Ultra Series" Or seriesName.ToString = "Classic Series" Or _
                            seriesName.ToString = "VistaLuxe Collection" Then
                                'Shared across all mull parts
                                Dim extMaterial As String = "Aluminum Extrusion"
                                'Classic Frame List Settings
                                If seriesName.ToString = "Classic Series" Then extMaterial = "Vinyl Component" '106032 Added vinyl componet
                                AddNewPartInstruction(extMullcover, bomMullComp, "Part Class", extMaterial)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Color", mullExtClr)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Finish Type", mullExtFinish)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Milenix Color Code", mullExtColorCode)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Color Abbreviation", mullExtColorAbbr)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Color_QA", mint_ColorQA)

                                'aluminum extensions
                                If seriesName.ToString = "Classic Series" Then '106032 Added
                                    ' "Classic Series" flags only field mulls. The other two also
                                    ' flag factory mulls whose shipping answer mentions Exterior.
                                    If mullType = "FieldMull" Then AddNewPartInstruction(extMullcover, mullComps, "Field Mull Wood/Metal " & mullCounterTemp, "True")
                                ElseIf mullType = "FieldMull" Or shipMulled.Contains("Exterior") Then
                                    AddNewPartInstruction(extMullcover, mullComps, "Field Mull Wood/Metal " & mullCounterTemp, "True")
                                End If
                            ElseIf seriesName.ToString = "Vivante Windows and Doors" Then
                                ' "Vivante Windows and Doors" covers are wood parts carrying both
                                ' species chosen from the Change Species answer, and only field
                                ' mulls are flagged on the root.
                                AddNewPartInstruction(extMullcover, bomMullComp, "Part Class", "Wood Part")
                                AddNewPartInstruction(extMullcover, bomMullComp, "Color", extClr)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Interior Species", mullIntSpecies)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Exterior Species", mullExtSpecies)

                                If mullType = "FieldMull" Then AddNewPartInstruction(extMullcover, mullComps, "Field Mull Wood/Metal " & mullCounterTemp, "True")
                            Else
                                ' The width defaults to mull.Value + 1.625, so a Value of 0.5
                                ' gives 2.125. Double-hung mulls with profile 2723 or 2476 add 1.5
                                ' instead. Profiles 2963, 2026, 2720 and 2031 use their own fixed
                                ' additions, which override all of these.
                                Dim mullThick As Single = mull.Value + (5 / 8 + 1)
                                If mullExtPartID = "2723" Then
                                    If CheckIfDoubleHungMull(mull) Then
                                        mullThick = mull.Value + (4 / 8 + 1)
                                    End If
                                ElseIf mullExtPartID = "2476" Then
                                    If CheckIfDoubleHungMull(mull) Then
                                        mullThick = mull.Value + 1.5
                                    End If
                                End If

                                Select Case mullExtPartID
                                    Case "2963"
                                        mullThick = mull.Value + 1 + (11 / 32)
                                    Case "2026"
                                        mullThick = mull.Value + 1 + (3 / 8)
                                    Case "2720"
                                        mullThick = mull.Value + 1.375
                                    Case "2031"
                                        mullThick = mull.Value + 1.375
                                End Select

                                ' Rounded on a 1/64 step, then shown as a fraction in spread mull
                                ' descriptions, so the description matches the Part Width
                                ' instruction.
                                mullThick = TormeVex.GeneralMath.Round(mullThick, 1 / 64)
                                Dim displaymullThick As String = CommonConstants.Num2Frac(mullThick) & """"
                                If mullConnectionType = "Spread Mull" Then
                                    extMullcover.Description = displaymullThick & " Mull Cover Exterior " & mull.MullOrientation.ToString  'added 1/30/08
                                End If
                                AddNewPartInstruction(extMullcover, bomMullComp, "Part Width", mullThick)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Part Class", "Wood Part")
                                AddNewPartInstruction(extMullcover, bomMullComp, "Color", extClr)
                                AddNewPartInstruction(extMullcover, bomMullComp, "Interior Species", "-")
                                AddNewPartInstruction(extMullcover, bomMullComp, "Exterior Species", mullExtSpecies)
                                If mullType = "FieldMull" Or shipMulled.Contains("Exterior") Then AddNewPartInstruction(extMullcover, mullComps, "Field Mull Wood/Metal " & mullCounterTemp, "True")
                            End If
                            bomMullComp.Parts.Add(extMullcover)
                        End If

                        ' Every mull in this branch also gets steel and miscellaneous parts from
                        ' the helper builders, whether or not an exterior cover was made. Spread
                        ' mulls get spread mull parts as well.
                        WoodMullComponentGeoBom_CreateSteelMullParts(Common, mull, mullComps, bomMullComp)
                        WoodMullComponentGeoBom_CreateMiscParts(Common, mull, mullComps, bomMullComp)
                        If mullConnectionType = "Spread Mull" Then
                            WoodMullComponentGeoBom_CreateSpreadMullParts(Common, mull, mullComps, bomMullComp)
                        End If

                        If seriesName.ToString = "Vivante Windows and Doors" Then
                            ' Standard mulls of this series also get a locator part 7001 cut to
                            ' the full run len. It overwrites mullExtPartID, and only field mulls
                            ' flag it on the root.
                            If mullConnectionType = "Standard Mull" Then
                                ' Add the Mull Locator
                                mullExtPartID = "7001"
                                Dim mullLocatorPartInstance As Object = New MultilevelBomPart(mullExtPartID, 1)
                                Dim mullLocatorDescription As String = "Mull Locator " & mull.MullOrientation.ToString
                                mullLocatorPartInstance.Description = mullLocatorDescription

                                AddNewPartInstruction(mullLocatorPartInstance, bomMullComp, "Profile", mullExtPartID)
                                AddNewPartInstruction(mullLocatorPartInstance, bomMullComp, "Part Type", mullLocatorDescription)
                                AddNewPartInstruction(mullLocatorPartInstance, bomMullComp, "Cut Length", len)
                                AddNewPartInstruction(mullLocatorPartInstance, bomMullComp, "Part Class", "Wood Part")
                                AddNewPartInstruction(mullLocatorPartInstance, bomMullComp, "Color", extClr)
                                AddNewPartInstruction(mullLocatorPartInstance, bomMullComp, "Interior Species", mullIntSpecies)
                                AddNewPartInstruction(mullLocatorPartInstance, bomMullComp, "Exterior Species", "-")
                                AddNewPartInstruction(mullLocatorPartInstance, bomMullComp, "Species", mullExtSpecies)

                                bomMullComp.Parts.Add(mullLocatorPartInstance)
                                If mullType = "FieldMull" Then AddNewPartInstruction(mullLocatorPartInstance, mullComps, "Field Mull Wood/Metal " & mullCounterTemp, "True")
                            End If
                        End If

                    ElseIf isBowBayMull Then

                        'For bowbay
                        WoodMullComponentGeoBom_CreateBowBayMullParts(Common, mull, mullComps, bomMullComp)
                    Else
                        ' Boxed connections that are not bow/bay mulls get all of their parts from
                        ' the boxed-corner builder instead of the cover logic above.
                        If mullConnectionType.Contains("Boxed") Then
                            WoodMullComponentGeoBom_CreateBoxedCornerMullParts(Common, mull, mullComps, bomMullComp)

                        End If
                    End If
                End If
            Next

            ' Example: a group in which every processed mull is a field mull marks both each mull
            ' node and the root. One processed factory mull anywhere keeps the root unmarked.
            If deLooseMullsOnMullComp Then
                Dim looseFieldMullKitInst As New CommonLibrary.MultilevelBomInstruction("Loose Field Mull Kit", "Yes")
                mullComps.Instructions.Add(looseFieldMullKitInst)
                hasAddedDeLoosingMullsOnMullComp = True
            End If

            ' The root joins Common.MultiLevelBOM only when its Count is above zero, and each
            ' processed mull adds one node to it. The mull assembly instructions are added only
            ' after the root is attached.
            If mullComps.Count > 0 Then
                Common.MultiLevelBOM.Add(mullComps)
                AddMullAssemblyInstructions(Common, mullComps)
            End If

        End If

    End Sub

#End Region

End Class
