' Builds a quote line's summary data from the answers on each of its windows and their shared
' wrapping, and writes the results back onto the VSACommon passed in. A first pass over the
' windows sets approval and undecided flags, which pick a line colour. The first window then fixes
' the series, the first three categories and the manufacturing branch. A second pass gathers
' per-window flags, custom options and extra description fields. Those flags become a deduplicated
' list of special-information tags, and the first part of that list forms Category4. Last, the
' categories and branch names are copied out as extra data fields, and overall sizes are formatted
' from the wrapping's dimension questions.
Imports System.IO
Imports WeltaRia
Imports WeltaRia.ProductHelper
Imports ZALDETIA.ZaldetiaCommon
Imports ZALDETIA.Language
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports WeltaRia.PLBLL
Imports WeltaRia.PLBLL.BasicTypes

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary
    ''' <summary>
    ''' Works in place on Common and returns nothing; a null Common, or one with no windows, is left
    ''' as it was. Many results come from Common.Windows(0) alone: series, Category1 and Category2,
    ''' the manufacturing branch, the part number and the wrapping-level options. Other flags
    ''' collect over every window. LineColors and ExtraFields are only added to, and Category4 is
    ''' appended to with ';' separators rather than replaced.
    ''' </summary>
    Public Shared Sub SetCommonProperties(ByVal Common As VSACommon)
        ' These flags are all False when declared. Most of them only change from False to True
        ' inside the window loops, so each one records whether any window met its condition.
        ' bVinyl is the exception: it is reassigned for every window.
        Dim bDrillingRequired As Boolean
        Dim bSteelCasing As Boolean
        Dim bDrawingRequired As Boolean
        'PK 5293 Add Fen-Tech extra option as extra data field command to ODHS file
        Dim bFentech As Boolean
        Dim bNotesPresent As Boolean
        Dim bInstallAssistRequired As Boolean
        Dim bSiteVisitNeeded As Boolean
        Dim bOnSitePerfTestNeeded As Boolean
        Dim bUndecidedSelected As Boolean
        Dim sPotentialSeriesNameToUse As String
        Dim bRush As Boolean
        Dim bNeedsApproval As Boolean
        Dim bMHAwning As Boolean

        ' Each approval flag below is raised only in the second window loop, for complete units
        ' that are not sash kits. Each one adds a single LBL- tag after Category4 has been built,
        ' so none of them ever reaches Category4.
        Dim bHVHZApproved As Boolean
        Dim bFLApproved As Boolean
        Dim bTDIApproved As Boolean
        Dim bHMRKApproved As Boolean
        Dim bMDPApproved As Boolean
        Dim bCIApproved As Boolean
        Dim bMCIApproved As Boolean
        Dim bDisplayUnit As Boolean
        Dim bVinyl As Boolean
        Dim bWood As Boolean


        ' Every later step reads Common.Windows(0), so both guards must stay ahead of the first
        ' use of the collection.
        If ((Common Is Nothing)) Then Return
        If (Common.Windows.Count <= 0) Then Return

        ' This value of bNotesPresent belongs to the first pass only. It feeds the line colour and
        ' the NOT APPRVD tag, and it is cleared again before the second loop reuses the variable
        ' for unit and mull-group notes.
        bNotesPresent = False

        'initialize
        bUndecidedSelected = False

        ' First pass: sets the approval flags and the undecided flag from every window. These
        ' flags are used only for the line colour and the approval tags.
        For Each Window As AWindow In Common.Windows
            Dim sBP As String = GetQuestionCurrentBackEndValue(Window, "Unit", "Milenix Custom Option Approval", False, "")
            Dim sBSize As String = GetQuestionCurrentBackEndValue(Window, "Unit", "Milenix Size Approval", False, "")
            Dim sBOC As String = GetQuestionCurrentBackEndValue(Window, "Unit", "Other Component Approval", True, "")

            ' Only the first matching branch runs for each window. 'Needs Approval' on the
            ' custom-option or size answer beats the not-approved answers, which beat the approved
            ' ones. Across windows the three flags collect independently, so one window needing
            ' approval and another not approved sets both flags.
            If sBP = "Needs Approval" Or sBSize = "Needs Approval" Then
                bNeedsApproval = True
            ElseIf (sBP = "Not Approved" Or sBP = "Quote Approved") Or (sBSize = "Not Approved" Or sBOC = "No") Then
                bNotesPresent = True
            ElseIf sBP = "Approved" Or sBSize = "Approved" Or sBOC = "Yes" Then
                bDrawingRequired = True
            End If

            Dim bUndecidedSelected1 As Boolean
            Dim bUndecidedSelected3 As Boolean
            Dim bUndecidedSelected5 As Boolean
            Dim bUndecidedSelected6 As Boolean
            Dim bUndecidedSelected7 As Boolean
            ' A window counts as undecided if any of the five undecided checks is true. One such
            ' window is enough to set the line-wide flag.
            bUndecidedSelected1 = CC_IsUndecidedSelected(Window)
            bUndecidedSelected3 = CC_IsUndecidedSelected3(Window)
            bUndecidedSelected5 = CC_IsUndecidedSelected5(Window)
            bUndecidedSelected6 = CC_IsUndecidedSelected6(Window)
            bUndecidedSelected7 = CC_IsUndecidedSelected7(Window)
            If bUndecidedSelected1 Or bUndecidedSelected3 Or bUndecidedSelected5 Or bUndecidedSelected6 Or bUndecidedSelected7 Then

                bUndecidedSelected = True

            End If
        Next


        ' Internal status is taken from the first window only, yet it decides the red colour for
        ' the whole line.
        Dim bIsInternal As Boolean = CC_IsInternal(Common.Windows(0))
        Dim bIsDevServer As Boolean = CC_IsUserOnDevServer(Common.Windows(0))

        ' Red wins over yellow, and at most one colour is added. Color.Red.ToArgb is -65536, which
        ' formats as "ffff0000", so the entry is "0xffff0000"; yellow gives "0xffffff00". An
        ' undecided line that is not internal falls through to yellow.
        If bNotesPresent Or (bUndecidedSelected And bIsInternal) Then
            Common.LineColors.Add("0x" & System.Drawing.Color.Red.ToArgb.ToString("x"))
        ElseIf bNeedsApproval Or bUndecidedSelected Then
            Common.LineColors.Add("0x" & System.Drawing.Color.Yellow.ToArgb.ToString("x"))
        End If

        ' The volume is computed from the whole Common, not only the first window.
        Common.ShippingVolume = GetVolume(Common)

        ' The series comes from the first window. It is replaced by a fixed name when that window
        ' is either of the two sliding-door kinds.
        Common.Series = Common.Windows(0).SeriesName

        If CC_IsFSCSlidingDoor(Common.Windows(0)) Or CC_IsFSCSlidingDoorTransom(Common.Windows(0)) Then
            Common.Series = "Forgent Series"
        End If

        'Brickmout - Get part number
        Dim sPartNumber As String = ""

        ' Each link of the wrapping, group and question chain is tested before the next is read,
        ' and the question must also be visible. If any check fails, sPartNumber stays "". That
        ' empty value later sends those series to the Select Case branches.
        If Not (Common.Windows(0).ParentWrapping Is Nothing) AndAlso Not (Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim") Is Nothing) _
            AndAlso Not (Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") Is Nothing) _
            AndAlso Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible _
            AndAlso Not IsNothing(Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue) Then

            sPartNumber = Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString
        End If

        ' Category2 comes from the first window: its replacement-item answer when it is a
        ' field-service unit, otherwise its unit-type answer.
        sPotentialSeriesNameToUse = ""
        If Not CC_IsFieldService(Common.Windows(0)) Then
            sPotentialSeriesNameToUse = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True, "")
        Else
            sPotentialSeriesNameToUse = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Item", True, "")
        End If

        ' If there is no answer, the windowset name is used. The stand-alone part kinds then
        ' override it. Screen, glass and panel insert are tested before the general component-part
        ' check, because a more specific kind would also match that general check.
        If (sPotentialSeriesNameToUse = "") Then
            sPotentialSeriesNameToUse = Common.Windows(0).ParentWindowset.Name.ToString
            If (CC_IsStandAloneComponentPartsScreen(Common.Windows(0))) Then
                sPotentialSeriesNameToUse = "Screen Only"
            ElseIf (CC_IsStandAloneComponentPartsGlass(Common.Windows(0))) Then
                sPotentialSeriesNameToUse = "Glass Only"
            ElseIf (CC_IsStandAloneComponentPartsPanelInsert(Common.Windows(0))) Then
                sPotentialSeriesNameToUse = "Panel Insert Only"
            ElseIf (CC_IsStandAloneComponentParts(Common.Windows(0))) Then
                sPotentialSeriesNameToUse = "Component Part Kit"
            End If
        End If

        Common.Category2 = sPotentialSeriesNameToUse
        Dim ManufacturingLocation As String
        Dim bIsNotPlainParts As Boolean
        Dim bIsParentBranchAvailable As DataTable
        ' This answer is only a candidate. It is used as the branch only if the branch lookup
        ' below returns rows; otherwise the series rules below choose the branch.
        ManufacturingLocation = GetQuestionCurrentBackEndValue(Common.Windows(0), "Internal Use", "Manufacturing Location", False, "")

        ' Wood parts whose profile contains the series word, in either of the two casings tested,
        ' are forced to the loose location at the first site. This ignores the location answer.
        If (CC_IsStandAloneComponentPartsWoodPart(Common.Windows(0))) Then
            Dim woodWindowType As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Component Profile", True, "")
            If (woodWindowType.Contains("Forgent") Or woodWindowType.Contains("FORGENT")) Then
                ManufacturingLocation = "Manawa Loose"
            End If
        End If

        ' Vinyl extrusions take their profile from the pick list when the entry type is 'Select
        ' Profile from List'. Otherwise they take it from the free-text entry question, read only
        ' when its group, question and value are all present. A profile starting with "MW" moves
        ' the item to the first site's loose location.
        If (CC_IsStandAloneComponentPartsVinylExtrusion(Common.Windows(0))) Then
            Dim sExtrusionType As String = ""
            Dim sCustomExtrusionType As String = ""
            sExtrusionType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Vinyl Extrusion Component Parts", "Component Profile Entry Type", True, "")
            If sExtrusionType = "Select Profile from List" Then
                sCustomExtrusionType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Vinyl Extrusion Component Parts", "Component Profile", True, "")
            ElseIf Not IsNothing(Common.Windows(0).QuestionGroups("Vinyl Extrusion Component Parts")) AndAlso
            Not IsNothing(Common.Windows(0).QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile Entry")) AndAlso
            Not IsNothing(Common.Windows(0).QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile Entry").CurrentStringValue) Then

                sCustomExtrusionType = Common.Windows(0).QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile Entry").CurrentStringValue.ToString
            End If

            ' StartsWith is case-sensitive, so a profile typed in lowercase keeps the original
            ' location.
            If (sCustomExtrusionType.StartsWith("MW")) Then
                ManufacturingLocation = "Manawa Loose"
            End If
        ElseIf (Common.Windows(0).SeriesName = "Parts") Then
            ' Plain "Parts" items turn each of the three named sites into its "Loose" variant. Any
            ' other location answer, including "", passes through unchanged.
            Select Case (ManufacturingLocation)
                Case ("Manawa")
                    ManufacturingLocation = "Manawa Loose"
                Case ("Bradedor")
                    ManufacturingLocation = "Bradedor Loose"
                Case ("Fort Collins")
                    ManufacturingLocation = "Fort Collins Loose"
            End Select
        End If

        ' The location is accepted only when the branch lookup returns at least one row. A null
        ' table, a null Rows collection or zero rows all leave bIsNotPlainParts False. An empty
        ' location skips the lookup completely.
        bIsNotPlainParts = False
        If (Not ManufacturingLocation = "") Then
            bIsParentBranchAvailable = BOM_GetParentBranchInfoByName(Common.LibraryObject, ManufacturingLocation)

            If Not bIsParentBranchAvailable Is Nothing Then
                If bIsParentBranchAvailable.Rows IsNot Nothing AndAlso bIsParentBranchAvailable.Rows.Count > 0 Then
                    bIsNotPlainParts = True
                End If
            End If
        End If

        ' When the location is not accepted, the branch is chosen from the first window's series
        ' name. The four substrings tested here use the first site; every other series uses the
        ' second.
        If bIsNotPlainParts Then
            Common.ManufacturingBranchName = ManufacturingLocation

        ElseIf (Common.Windows(0).SeriesName.Contains("Latitude") _
            Or Common.Windows(0).SeriesName.Contains("Windquest") _
            Or Common.Windows(0).SeriesName.Contains("Teutonic") _
            Or Common.Windows(0).SeriesName.Contains("Forgent")) Then

            ' The order matters. Screen-only wins first. Next comes a real stock part number,
            ' meaning neither empty nor 'None - Special Order', which goes to the second site.
            ' Only after that does the Category2 value choose between the first site and its loose
            ' variant.
            If sPotentialSeriesNameToUse = "Screen Only" Then
                Common.ManufacturingBranchName = "Bradedor Loose"
            ElseIf Not sPartNumber = "" And Not sPartNumber = "None - Special Order" Then
                Common.ManufacturingBranchName = "Bradedor"
            Else
                ' For example, Category2 "Sash Only" gives the first site, while "Component Part
                ' Kit" or "Panel Insert Only" falls to Case Else and gives its loose variant. An
                ' empty Category2 also counts as a full unit here.
                Select Case sPotentialSeriesNameToUse
                    Case "Complete Unit", "Frame Only", "Sash Only", "Glass Only", ""
                        Common.ManufacturingBranchName = "Manawa"
                    Case Else
                        Common.ManufacturingBranchName = "Manawa Loose"
                End Select
            End If


            'PK1 5448 Vivante Product Updates
        ElseIf (Common.Windows(0).SeriesName.Contains("Vivante")) Then
            ' This branch and the final Else map Category2 the same way: full units and "" go to
            ' the second site, and everything else goes to its loose variant.
            Select Case sPotentialSeriesNameToUse
                Case "Complete Unit", "Frame Only", "Sash Only", ""
                    Common.ManufacturingBranchName = "Bradedor"
                Case Else
                    Common.ManufacturingBranchName = "Bradedor Loose"
            End Select
        Else
            Select Case sPotentialSeriesNameToUse
                Case "Complete Unit", "Frame Only", "Sash Only", ""
                    Common.ManufacturingBranchName = "Bradedor"
                Case Else
                    Common.ManufacturingBranchName = "Bradedor Loose"
            End Select
        End If

        ' Manufacturing_Branch_Name
        Common.Category1 = Common.ManufacturingBranchName

        ' strCategory3 takes the first windowset name it sees and becomes "Mull" as soon as any
        ' other window has a different windowset name. Every window is expected to have a
        ' ParentWindowset here, because it is read without a null check.
        Dim strCategory3 As String = ""
        bSteelCasing = False
        Dim bDoorMull As Boolean = False
        Dim bFCDoorMull As Boolean = False
        bMHAwning = False
        bVinyl = False

        'Determine if it is a mixed mull

        For Each Window As Window In Common.Windows

            ' Each door and awning check is made per window. The line-level flags below only ever
            ' move from False to True.
            Dim bAwning As Boolean = CC_IsAwning(Window)
            Dim bExteriorDoor As Boolean = CC_IsExteriorDoor(Window)
            Dim bFCExteriorDoor As Boolean = CC_IsFSCExteriorDoor(Window)
            Dim bSlidingDoor As Boolean = CC_IsSlidingDoor(Window)
            Dim bFCDoor As Boolean = CC_IsFSCSlidingDoor(Window)
            Dim bFoldingDoor As Boolean = CC_IsFoldingDoor(Window)
            Dim bLiftAndSlide As Boolean = CC_IsLiftandSlide(Window)
            Dim bImpact As Boolean = CC_IsImpact(Window)
            ' bVinyl is overwritten on every pass. After the loop it holds the last window's
            ' result, and the MACPAC decision later reads that value.
            bVinyl = CC_IsVinyl(Window)
            'determine if impact has been added
            If Not bVinyl And bImpact Then
                ' A non-vinyl impact window on any position sets the steel-casing flag, which
                ' becomes the SMS tag.
                bSteelCasing = True
            End If

            'If the window is a vinyl awning and more than one unit is stacked high then it is a multi-high awning
            If bVinyl And bAwning AndAlso Window.ParentWindowset IsNot Nothing AndAlso Window.ParentWindowset.LayoutQuestions("Number High") IsNot Nothing AndAlso Window.ParentWindowset.LayoutQuestions("Number High").CurrentFloatValue > 1 Then
                ' A vinyl awning counts as multi-high only when its windowset's "Number High"
                ' layout question exists and is above 1. A value of 1, or a missing question,
                ' leaves the flag unchanged.
                bMHAwning = True
            End If

            'If any of the door types show up then it is a door mull
            If bExteriorDoor Or bSlidingDoor Or bFoldingDoor Or bLiftAndSlide Then
                bDoorMull = True
            End If

            If bFCExteriorDoor Or bFCDoor Then
                bFCDoorMull = True
            End If

            ' Example: windows from sets "A", "A", "B" give "A", then "A" again, then "Mull".
            ' Windows all from "A" leave Category3 as "A".
            If strCategory3 = "" Then
                strCategory3 = Window.ParentWindowset.Name
            ElseIf Not strCategory3 = Window.ParentWindowset.Name Then
                strCategory3 = "Mull"
            End If
        Next

        ' For a mull, the two door kinds tested first win with their own fixed name. Any other
        ' door gives the first window's series name plus " Door with Mull", and otherwise " Window
        ' with Mull" is used.
        If strCategory3 = "Mull" Then
            If bFCDoorMull Then
                Common.Category3 = "Forgent Complementary Door with Mull"
            ElseIf bDoorMull Then
                Common.Category3 = Common.Windows(0).SeriesName & " Door with Mull"
            Else
                Common.Category3 = Common.Windows(0).SeriesName & " Window with Mull"
            End If
        Else
            Common.Category3 = strCategory3
        End If

        ' extCat collects the special-information tags in order. customOptions collects names of
        ' custom-valued questions, and each becomes its own extra field.
        Dim extCat As New List(Of String)
        Dim customOptions As New List(Of String)

        'PK-10 Expedite Order

        If bSteelCasing Then
            extCat.Add("SMS")
        End If
        If bMHAwning Then
            extCat.Add("MH AWN")
        End If
        ' Only one approval tag is added, with the same priority as the first loop: pending
        ' approval, then not approved, then special unit.
        If bNeedsApproval Then
            extCat.Add("PENDING APPRVL")
        ElseIf bNotesPresent Then
            extCat.Add("NOT APPRVD")
        ElseIf bDrawingRequired Then
            extCat.Add("SPC UNIT")
        End If
        ' The second pass starts here. Every flag it uses is reset first, including bNotesPresent,
        ' so notes found in the first pass do not produce the NOTES tag.
        Dim bRequiresDrawing As Boolean = False

        'PK 5653 - the following items need extra data for drawing lookup
        bFentech = False
        Dim bisMilenixRunningBOM As Boolean = False
        Dim imixedMullCount As Integer = 0
        Dim bIsMilenixDualEntry As Boolean = False
        bNotesPresent = False
        bInstallAssistRequired = False
        bRush = False
        bSiteVisitNeeded = False
        bOnSitePerfTestNeeded = False
        bHMRKApproved = False
        bCIApproved = False
        bFLApproved = False
        bTDIApproved = False
        Dim bComponentParts As Boolean = False
        bDisplayUnit = False
        bHVHZApproved = False
        bMCIApproved = False
        bMDPApproved = False
        Dim bNoParts As Boolean = False
        bWood = False
        ' The expedite option stays allowed only while every window qualifies. The first window
        ' that fails clears this flag for the whole line.
        Dim bIncludeExpediteOptionInBOM As Boolean = True
        '/////////////////////////////PK 5653
        Dim bIsInspire As Boolean = False
        Dim bIsVendo As Boolean = False
        Dim bIsImyQ As Boolean = False
        Dim bShowInternalApprovals As Boolean = False
        Dim sSashMaterial As String

        ' Second pass: collects tag flags, custom options and extra description fields from every
        ' window, so its order fixes the order of the repeated ExtraFields entries.
        For Each Window As AWindow In Common.Windows
            Dim sSeriesName As String = ""

            ' The per-window series value uses the same field-service rule as Category2, but is
            ' not replaced by the windowset-name fallback. An unanswered window keeps "" and takes
            ' part in none of the series-based checks below.
            If CC_IsFieldService(Window) Then
                sSeriesName = GetQuestionCurrentBackEndValue(Window, "Unit", "Replacement Item", True, "")
            Else
                sSeriesName = GetQuestionCurrentBackEndValue(Window, "Unit", "Unit Type", True, "")
            End If


            If CC_IsDrawingRequired(Window) Then
                bRequiresDrawing = True
            End If

            'PK 5653 Add requirements
            'PK 11267 
            If CC_IsInspire(Window) Then
                bIsInspire = True
            End If

            If CC_IsVendo(Window) Then
                bIsVendo = True
            End If

            If CC_IsCGImyQ(Window) Then
                bIsImyQ = True
            End If
            '///////////////////////////////////
            ' CDD 10281 - Add ability to summarize glass drawing numbers for internal use.
            For Each gla As AWindow In CommonConstants.FindSubUnits(Window, "Glass")
                ' Each glass sub-unit with a non-empty internal drawing number adds one entry.
                ' Several panes in one window therefore add several entries under the same name.
                Dim glassQg As QuestionGroup = gla.QuestionGroups("Internal use")
                If Not IsNothing(glassQg) Then
                    ' Not adding a custom question, using an existing one
                    Dim oQstion As Question = glassQg.Questions("Glass Drawing#")
                    If Not IsNothing(oQstion) AndAlso
                        Not IsNothing(oQstion.CurrentStringValue) AndAlso
                        Not oQstion.CurrentStringValue = "" Then
                        ' The entry has the form "indicator|drawing". With no visual indicator it
                        ' starts with the bar, for example "|D123".
                        Dim lineDesc = ""
                        If Not gla.VisualIndicator Is Nothing Then
                            lineDesc &= gla.VisualIndicator
                        End If
                        lineDesc &= "|" & oQstion.CurrentStringValue
                        'Have to make a new group, or in this case append it to the name to qualify it
                        Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_GlassDrawing", lineDesc))
                    End If
                End If
            Next
            '////////////////////////////////////
            ' PK-5293 Add Fen-Tech extra option
            If CC_IsFenTechUnit(Window) Then
                bFentech = True
            End If

            ' Running-BOM windows are counted so that a line where only some windows run the BOM
            ' can be told apart later.
            If CC_IsMilenixProductRunningBOM(Window) Then
                bisMilenixRunningBOM = True
                imixedMullCount += 1
            End If

            If CC_IsMilenixProductDualEntry(Window) Then
                bIsMilenixDualEntry = True
            End If

            'Pk 11267.We need to generate calculated fields for inspire, Myq and vendo.
            If bIsImyQ AndAlso (bIsVendo Or bIsInspire) Then
                ' This block needs the myQ flag together with either of the other two product
                ' flags. Those flags are collected across windows, so once an earlier window has
                ' set them, every later window also enters the block and adds its own set of
                ' entries.
                Dim bPanelOnly As Boolean
                bPanelOnly = CC_IsCGImyQPanelOnly(Window)
                Dim sCGIInspireVendoStatus As String
                ' The status string comes from a custom routine and is stored without any checks.
                sCGIInspireVendoStatus = CustomString("ReturnCGIInspireVendoStatus", Nothing, Window)
                Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_InspirePetPortalStatus", sCGIInspireVendoStatus))

                Dim bResult As String
                ' The call-out stays "NotDefined" unless the panel construction is one of the two
                ' answers listed. Panel-only and full units map to different code pairs.
                bResult = "NotDefined"
                Dim sSelectPanel As String
                sSelectPanel = GetQuestionCurrentBackEndValue(Window, "myQ Pet Portal", "Please select a door panel construction", True, "")
                If bPanelOnly Then
                    If sSelectPanel = "Fiberglass" Then
                        bResult = "MYQPPFDFGSL"
                    ElseIf sSelectPanel = "Extruded Aluminum/Pine" Then
                        bResult = "MYQPPFDWDSL"
                    End If
                Else
                    If sSelectPanel = "Fiberglass" Then
                        bResult = "MYQPPFDFGPH"
                    ElseIf sSelectPanel = "Extruded Aluminum/Pine" Then
                        bResult = "MYQPPFDWDPH"
                    End If

                End If
                Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_CGICallOut", bResult))

                'PK 11267 /////////////////////////////////////////
                Dim sQuestions As String
                ' Visible pick-list answers are joined as "Name;Answer" pairs separated by '|',
                ' for example "Color;White|Size;Large". Unanswered pick lists and other question
                ' types are skipped.
                sQuestions = ""
                Dim oQGII As QuestionGroup
                oQGII = Window.QuestionGroups("myQ Pet Portal")
                If Not oQGII Is Nothing Then
                    For Each oQOI As Question In oQGII.Questions
                        If Not (oQOI Is Nothing) AndAlso oQOI.Visible Then
                            If oQOI.QuestionType = QuestionTypes.PickList AndAlso Not (oQOI.CurrentAnswer Is Nothing) Then
                                If sQuestions <> "" Then
                                    sQuestions &= "|"
                                End If
                                sQuestions &= oQOI.DisplayName.ToString() & ";" & oQOI.CurrentAnswer.ToString
                            End If

                        End If
                    Next
                End If
                ' The site-verification group is read only for this product. It also accepts text
                ' boxes that have a value and numeric questions, and a numeric value is always
                ' included, even 0.
                If bIsVendo Then
                    oQGII = Window.QuestionGroups("myQ Pet Portal Site Verification")
                    If Not oQGII Is Nothing Then
                        For Each oQOI As Question In oQGII.Questions
                            If Not (oQOI Is Nothing) AndAlso oQOI.Visible Then
                                If oQOI.QuestionType = QuestionTypes.PickList Then
                                    If Not (oQOI.CurrentAnswer Is Nothing) Then
                                        If sQuestions <> "" Then
                                            sQuestions &= "|"
                                        End If
                                        sQuestions &= oQOI.DisplayName.ToString() & ";" & oQOI.CurrentAnswer.ToString
                                    End If
                                ElseIf oQOI.QuestionType = QuestionTypes.TextBox Then
                                    If Not (oQOI.CurrentStringValue Is Nothing) Then
                                        If sQuestions <> "" Then
                                            sQuestions &= "|"
                                        End If
                                        sQuestions &= oQOI.DisplayName.ToString() & ";" & oQOI.CurrentStringValue.ToString
                                    End If
                                ElseIf oQOI.QuestionType = QuestionTypes.Numeric Then
                                    If sQuestions <> "" Then
                                        sQuestions &= "|"
                                    End If
                                    sQuestions &= oQOI.DisplayName.ToString() & ";" & oQOI.CurrentFloatValue.ToString

                                End If
                            End If
                        Next
                    End If
                End If
                ' An empty string is still added when neither group gives any pairs.
                Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_InspirePetPortal", sQuestions))
                'End PK 11267
                If bIsInspire Then
                    Dim sAnswer As String
                    sAnswer = ""
                    Dim fOSMWidith, fOSMHeight, fOSHWidth, fOSHheight As Single
                    ' Frame sizes are the window's own width and height. Panel sizes come from the
                    ' two custom sash calculations.
                    fOSHWidth = Window.Width
                    fOSHheight = Window.Height
                    fOSMWidith = CustomValue("CalculateSashOSMWidth", Window.ParentCommon, Window)
                    fOSMHeight = CustomValue("CalculateSashOSMHeight", Window.ParentCommon, Window)
                    If bPanelOnly Then
                        ' Panel-only units report the panel pair only, for example "Panel
                        ' Width;30|Panel Height;70". Full units add the frame pair in front of it.
                        sAnswer = "Panel Width;" & fOSMWidith & "|Panel Height;" & fOSMHeight
                    Else
                        sAnswer = "Frame Width;" & fOSHWidth & "|Frame Height;" & fOSHheight & "|Panel Width;" & fOSMWidith & "|Panel Height;" & fOSMHeight

                    End If
                    'Pass it to Extra data fields
                    Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_InspirePetPortalDims", sAnswer))
                    '///////////////////////////////////////////////////
                End If
            End If

            'Extra Unit Note
            If (GetQuestionCurrentBackEndValue(Window, "Unit", "Additional Unit Notes", True, "") = "Yes") Then
                ' Any window that answers Yes turns on the NOTES tag. Each such window also adds
                ' its own notes entry.
                bNotesPresent = True

                Dim extraUnitNotes As String = ""
                If (Not Window.VisualIndicator Is Nothing) Then
                    extraUnitNotes &= Window.VisualIndicator
                End If
                ' The bar is always added, so the entry reads "indicator|notes". When there is no
                ' indicator or no visible note, one side is simply empty.
                extraUnitNotes = extraUnitNotes & "|"

                Dim oQG2 As QuestionGroup
                oQG2 = Window.QuestionGroups("Unit")


                If oQG2 IsNot Nothing Then
                    Dim oQ2 As Question

                    oQ2 = oQG2.Questions("Unit Notes")
                    If Not oQ2 Is Nothing AndAlso oQ2.Visible AndAlso Not oQ2.CurrentStringValue Is Nothing Then
                        extraUnitNotes &= oQ2.CurrentStringValue
                    End If
                End If

                Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_UnitNotes", extraUnitNotes))
                '/////////////////////////////////////////////
            End If

            'Extra Mull Group Note
            If (GetQuestionCurrentBackEndValue(Window.ParentWrapping, "Miscellaneous", "Additional Mull Group Notes", True, "") = "Yes") Then
                ' The mull-group question is on the shared wrapping, so each window that sees Yes
                ' sets the flag, but only the first window writes the notes.
                bNotesPresent = True

                ' The check is by reference, so the notes are added once per line and not once per
                ' window.
                If Window Is Common.Windows(0) Then
                    Dim extraMullNotes As String = ""

                    Dim oQG2 As QuestionGroup
                    oQG2 = Window.ParentWrapping.QuestionGroups("Miscellaneous")

                    If oQG2 IsNot Nothing Then
                        Dim oQ2 As Question

                        oQ2 = oQG2.Questions("Mull Group Notes")
                        If Not oQ2 Is Nothing AndAlso oQ2.Visible AndAlso Not oQ2.CurrentStringValue Is Nothing Then
                            extraMullNotes &= oQ2.CurrentStringValue
                        End If
                    End If

                    Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_MullGroupNotes", extraMullNotes))
                End If
            End If

            ' Install assistance and rush are wrapping-level answers. On-site testing and field
            ' service are read per window. Each one sets its flag when any answer is Yes.
            If (GetQuestionCurrentBackEndValue(Window.ParentWrapping, "Casing-Jambs-Trim", "Milenix Installation Consulting", True, "") = "Yes") Then
                bInstallAssistRequired = True
            End If

            If (GetQuestionCurrentBackEndValue(Window.ParentWrapping, "Miscellaneous", "Request Rush for this Item", True, "") = "Yes") Then
                bRush = True
            End If

            If (GetQuestionCurrentBackEndValue(Window, "Performance", "Project Requires On-Site Performance Testing", True, "") = "Yes") Then
                bOnSitePerfTestNeeded = True
            End If

            If (GetQuestionCurrentBackEndValue(Window, "Unit", "Field Service Needed", True, "") = "Yes") Then
                bSiteVisitNeeded = True
            End If
            'Wood sash check for Ultra and VistaLuxe
            If CC_IsUltra(Window) Or CC_IsVistaLuxe(Window) Then
                ' Only these two product kinds are checked for wood sash. A single wood-sash
                ' window adds the mixed-construction tag.
                sSashMaterial = GetQuestionCurrentBackEndValue(Window, "Unit", "Sash Material", True, "")

                If (sSashMaterial = "Wood") Then
                    bWood = True
                End If
            End If


            ' Approval labels apply only to complete units that are not sash kits. CO and MCO are
            ' set for every such unit, whatever its approval numbers.
            If sSeriesName = "Complete Unit" And Not CC_IsSashKit(Window) Then

                ' l - *Label* R&D Test No
                ' N/A, No and numbers as the answer will not be accepted this way
                If GetQuestionCurrentBackEndValue(Window, "Performance", "Performance", True, "").Contains("High Velocity Hurricane Zone") Then
                    ' A test number counts when the question exists under either its plain name or
                    ' its starred name, and its value is not "", "N/A" or "No". This holds only
                    ' when the performance answer names the hurricane zone.
                    If (Not (Window.QuestionGroups("Performance").Questions("R&D Test No.") Is Nothing) AndAlso
                            Not (Window.QuestionGroups("Performance").Questions("R&D Test No.").CurrentStringValue.ToString = "") AndAlso
                            Not (Window.QuestionGroups("Performance").Questions("R&D Test No.").CurrentStringValue.ToString = "N/A") AndAlso
                            Not (Window.QuestionGroups("Performance").Questions("R&D Test No.").CurrentStringValue.ToString = "No")) OrElse
                        (Not (Window.QuestionGroups("Performance").Questions("R&D Test No. *") Is Nothing) AndAlso
                            Not (Window.QuestionGroups("Performance").Questions("R&D Test No. *").CurrentStringValue.ToString = "") AndAlso
                            Not (Window.QuestionGroups("Performance").Questions("R&D Test No. *").CurrentStringValue.ToString = "N/A") AndAlso
                            Not (Window.QuestionGroups("Performance").Questions("R&D Test No. *").CurrentStringValue.ToString = "No")) Then
                        bHVHZApproved = True
                    End If
                End If

                ' hm - *Hallmark No.
                ' N/A, No and numbers as the answer will not be accepted this way
                If (Not (Window.QuestionGroups("Performance").Questions("Hallmark No.") Is Nothing) AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Hallmark No.").CurrentStringValue.ToString = "") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Hallmark No.").CurrentStringValue.ToString = "N/A") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Hallmark No.").CurrentStringValue.ToString = "No")) OrElse
                    (Not (Window.QuestionGroups("Performance").Questions("Hallmark No. *") Is Nothing) AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Hallmark No. *").CurrentStringValue.ToString = "") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Hallmark No. *").CurrentStringValue.ToString = "N/A") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Hallmark No. *").CurrentStringValue.ToString = "No")) Then
                    ' One accepted hallmark number sets two labels.
                    bHMRKApproved = True
                    bMDPApproved = True 'Vinyl Awning Change
                End If

                ' f - *FLDNO*
                ' N/A, No and numbers as the answer will not be accepted this way
                If (Not (Window.QuestionGroups("Performance").Questions("Florida Approval No.") Is Nothing) AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Florida Approval No.").CurrentStringValue.ToString = "") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Florida Approval No.").CurrentStringValue.ToString = "N/A") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Florida Approval No.").CurrentStringValue.ToString = "No")) OrElse
                    (Not (Window.QuestionGroups("Performance").Questions("Florida Approval No. *") Is Nothing) AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Florida Approval No. *").CurrentStringValue.ToString = "") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Florida Approval No. *").CurrentStringValue.ToString = "N/A") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Florida Approval No. *").CurrentStringValue.ToString = "No")) Then
                    bFLApproved = True
                End If

                ' td - *Texas Dept of Insurance No
                ' N/A, No and numbers as the answer will not be accepted this way
                If (Not (Window.QuestionGroups("Performance").Questions("Texas Dept. of Insurance No.") Is Nothing) AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Texas Dept. of Insurance No.").CurrentStringValue.ToString = "") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Texas Dept. of Insurance No.").CurrentStringValue.ToString = "N/A") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Texas Dept. of Insurance No.").CurrentStringValue.ToString = "No")) OrElse
                    (Not (Window.QuestionGroups("Performance").Questions("Texas Dept. of Insurance No. *") Is Nothing) AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Texas Dept. of Insurance No. *").CurrentStringValue.ToString = "") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Texas Dept. of Insurance No. *").CurrentStringValue.ToString = "N/A") AndAlso
                        Not (Window.QuestionGroups("Performance").Questions("Texas Dept. of Insurance No. *").CurrentStringValue.ToString = "No")) Then
                    bTDIApproved = True
                End If

                bCIApproved = True
                bMCIApproved = True
            End If

            ' co - *Series* = Corner Section
            '      *Series* = Display Unit
            If CC_IsCornerSection(Window) Or CC_IsDisplayUnit(Window) Then
                ' Corner sections and display units both set the flag that adds the DISPLAY and
                ' MKT tags.
                bDisplayUnit = True
            End If

            ' Only field-service units can set the no-parts flag. It later hides shipping and
            ' blocks the expedite tag.
            If CC_IsFieldService(Window) Then
                Dim strReplacementItem As String = GetQuestionCurrentBackEndValue(Window, "Unit", "Replacement Item", True, "")

                ' hs - *Replacement Item* = No Parts, Field Service Only
                If strReplacementItem = "No Parts, Field Service Only" Then
                    bNoParts = True
                End If
            End If
            ' Reset for every window. A window qualifies for expedite only if it ends this step
            ' still True.
            bComponentParts = False

            ' Only general stand-alone component parts qualify. Screens, glass, astragals and
            ' panel inserts do not, and they clear the line's expedite flag.
            If CC_IsStandAloneComponentParts(Window) AndAlso Not (CC_IsStandAloneComponentPartsScreen(Window) Or CC_IsStandAloneComponentPartsGlass(Window) _
                Or CC_IsStandAloneComponentPartsAstragal(Window) Or CC_IsStandAloneComponentPartsPanelInsert(Window)) Then
                'check if any part is over 8 feet, disable expedite option for those parts                                     

                bComponentParts = True
                ' The length starts at 0, so a part whose length cannot be found keeps qualifying.
                Dim iLength As Single = 0
                If CC_IsStandAloneComponentPartsWoodPart(Window) Then
                    ' Wood parts cut for a radius or geometric unit never qualify. A straight part
                    ' takes its length from the visible length question.
                    Dim bCuttingForRadiusUnit As String = GetQuestionCurrentBackEndValue(Window, "Component Parts", "For Radius/Geometric Unit", True, "")
                    If bCuttingForRadiusUnit = "" Or bCuttingForRadiusUnit = "No" Then
                        Dim qg As QuestionGroup = Window.QuestionGroups("Component Parts")
                        If Not (qg Is Nothing) Then
                            Dim qst As Question = qg.Questions("Component Part Length")
                            If Not (qst Is Nothing) AndAlso (qst.Visible) Then
                                iLength = qst.CurrentFloatValue
                            End If
                        End If
                    Else
                        bComponentParts = False

                    End If

                ElseIf CC_IsStandAloneComponentPartsAluminumExtrusion(Window) Then

                    Dim bCuttingForRadiusUnit As String = GetQuestionCurrentBackEndValue(Window, "Extrusion Component Parts", "Radius", True, "")
                    If bCuttingForRadiusUnit = "" Or bCuttingForRadiusUnit = "No" Then
                        ' A "Specify" answer reads the visible cut-length question. Any other
                        ' answer that is not a roll and not empty is converted by Frac2Num, and
                        ' rolls keep the length at 0.
                        Dim sLengthType As String = GetQuestionCurrentBackEndValue(Window, "Extrusion Component Parts", "Length", True, "")
                        If sLengthType = "Specify" Then
                            Dim qg As QuestionGroup = Window.QuestionGroups("Extrusion Component Parts")
                            If Not (qg Is Nothing) Then
                                Dim qst As Question = qg.Questions("Cut Length")
                                If Not (qst Is Nothing) AndAlso (qst.Visible) Then
                                    iLength = qst.CurrentFloatValue

                                End If
                            End If
                        Else
                            If Not sLengthType.Contains("Roll") AndAlso Not sLengthType = "" Then
                                iLength = CommonConstants.Frac2Num(sLengthType)
                            End If
                        End If
                    Else
                        bComponentParts = False

                    End If
                ElseIf CC_IsStandAloneComponentPartsVinylExtrusion(Window) Then
                    Dim sLengthType As String = GetQuestionCurrentBackEndValue(Window, "Vinyl Extrusion Component Parts", "Length", True, "")
                    If sLengthType = "Specify" Then
                        Dim qg As QuestionGroup = Window.QuestionGroups("Vinyl Extrusion Component Parts")
                        If Not (qg Is Nothing) Then
                            Dim qst As Question = qg.Questions("Cut Length")
                            If Not (qst Is Nothing) AndAlso (qst.Visible) Then
                                iLength = qst.CurrentFloatValue

                            End If
                        End If
                    Else
                        If Not sLengthType.Contains("Roll") AndAlso Not sLengthType = "" Then
                            iLength = CommonConstants.Frac2Num(sLengthType)
                        End If
                    End If
                ElseIf CC_IsStandAloneComponentPartsWindowWeatherstrip(Window) Or CC_IsStandAloneComponentPartsDoorWeatherstrip(Window) Then
                    ' Weatherstrip length matters only when the item master lists the part's owner
                    ' as 'Vinyl Parts'. Any other owner keeps the length at 0.
                    Dim oVendorName As Question
                    Dim oQuestion As Question
                    Dim qg As QuestionGroup = Window.QuestionGroups("Component Parts")
                    If Not (qg Is Nothing) Then
                        oQuestion = qg.Questions("Part Number")

                        If Not oQuestion Is Nothing AndAlso oQuestion.Visible AndAlso Not oQuestion.CurrentStringValue = "" Then
                            Dim sWeatherstripPartNumber As String = oQuestion.CurrentStringValue
                            Dim vendorName As String = ""
                            ' The part number is escaped before the lookup. The first row with a
                            ' non-empty owner name is used, and the rest are skipped.
                            Dim itemMastersData As DataTable = BOM_GetFieldsFromItemMasters(Common.Windows(0).LibraryObject, EscapeForSQL(sWeatherstripPartNumber), New String() {"OwnerName"})
                            If Not itemMastersData Is Nothing Then

                                For Each oRow As DataRow In itemMastersData.Rows
                                    If Not oRow Is Nothing AndAlso
                                       oRow("OwnerName") IsNot Nothing AndAlso
                                       Not IsDBNull(oRow("OwnerName")) AndAlso
                                       oRow("OwnerName").Length > 0 Then

                                        vendorName = CStr(oRow("OwnerName"))
                                        Exit For

                                    End If
                                Next
                            End If
                            ' A length is taken only when the size answer is not a roll and the
                            ' specified value is above 0. A size in feet is changed to inches, so
                            ' 9 feet becomes 108 and fails the limit below.
                            If vendorName = "Vinyl Parts" Then
                                Dim sLengthType As String = GetQuestionCurrentBackEndValue(Window, "Component Parts", "Size", True, "")
                                If Not sLengthType.Contains("Roll") Then
                                    oVendorName = qg.Questions("Specify Part Length")
                                    If Not oVendorName Is Nothing AndAlso oVendorName.Visible AndAlso oVendorName.CurrentFloatValue > 0 Then
                                        iLength = oVendorName.CurrentFloatValue
                                        If sLengthType.Contains("Feet") Then
                                            iLength = iLength * 12
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Parts longer than 96 lose expedite. A part of exactly 96 still qualifies.
                If iLength > 96 Then
                    bComponentParts = False

                End If
            End If
            ' One window that does not qualify turns off the expedite tag for the whole line.
            If Not bComponentParts Then bIncludeExpediteOptionInBOM = False

            ' Once RD-STEEL is in the list, later windows skip this search. The tag is therefore
            ' added at most once.
            If Not extCat.Contains("RD-STEEL") Then
                Dim bAddSteelStifner As Boolean = False

                'AddSteelStiffner - Determine if there is a stiffener in the wainscotting
                If sSeriesName = "Complete Unit" Or sSeriesName = "Frame Only" Or sSeriesName = "Mull Kit" Then
                    ' All four sides' mulls are checked, in no particular order, because any one
                    ' of them is enough.
                    Dim mulls As MullList
                    mulls = New MullList
                    mulls.AddRange(Window.LeftMulls)
                    mulls.AddRange(Window.RightMulls)
                    mulls.AddRange(Window.BottomMulls)
                    mulls.AddRange(Window.TopMulls)


                    For Each oMull As Mull In mulls
                        If Not (oMull.SelectedMullOption Is Nothing) AndAlso oMull.SelectedMullOption.BackendName = "Steel Stiffener" Then

                            ' Mull kits count a steel stiffener only when the kit is 'Specify' and
                            ' either the stiffener or its hardware is answered Yes. For the other
                            ' two series, the selected option alone is enough.
                            If sSeriesName = "Mull Kit" Then
                                Dim sSteelStiffner As String

                                Dim eqSteelst As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Mull Kit For This Mull")
                                If eqSteelst IsNot Nothing AndAlso eqSteelst.Visible AndAlso
                                      eqSteelst.CurrentAnswer IsNot Nothing AndAlso eqSteelst.CurrentAnswer.Visible AndAlso
                                      eqSteelst.CurrentAnswerBackendName = "Specify" Then

                                    sSteelStiffner = ""
                                    Dim qSteel As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Steel Stiffener")
                                    If Not qSteel Is Nothing AndAlso qSteel.Visible AndAlso Not qSteel.CurrentAnswer Is Nothing AndAlso qSteel.CurrentAnswer.Visible AndAlso qSteel.CurrentAnswerBackendName = "Yes" Then
                                        bAddSteelStifner = True
                                    End If
                                    'also look at Steel stiffner hardware

                                    Dim qHardware As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Steel Stiffener Hardware")
                                    If Not qHardware Is Nothing AndAlso qHardware.Visible AndAlso Not qHardware.CurrentAnswer Is Nothing AndAlso qHardware.CurrentAnswer.Visible AndAlso qHardware.CurrentAnswerBackendName = "Yes" Then
                                        bAddSteelStifner = True

                                    End If


                                End If
                            Else
                                bAddSteelStifner = True

                            End If
                        End If
                    Next

                ElseIf sSeriesName = "Parts" Then
                    ' Parts and by-part-number items count as steel stiffeners only when their
                    ' visible part number equals this fixed value exactly.
                    Dim qgCParts As QuestionGroup = Window.QuestionGroups("Component Parts")
                    If Not (qgCParts Is Nothing) Then


                        Dim oQtempCategory As Question
                        oQtempCategory = qgCParts.Questions("Part Number")
                        If Not (oQtempCategory Is Nothing) AndAlso oQtempCategory.Visible AndAlso
                            Not (oQtempCategory.CurrentStringValue Is Nothing) _
                            AndAlso (oQtempCategory.CurrentStringValue = "5109080") Then

                            bAddSteelStifner = True 'Item
                        End If

                    End If

                ElseIf CC_IsByPartNumber(Window) Then
                    ' Only an empty answer or this one part-number type is checked. Any other type
                    ' is skipped.
                    Dim sExpPart As String = GetQuestionCurrentBackEndValue(Window, "Part", "Type of Part Number", True, "")

                    If sExpPart = "" Or sExpPart = "Milenix Part Number" Then
                        Dim qPart As QuestionGroup = Window.QuestionGroups("Part")
                        If Not (qPart Is Nothing) Then

                            Dim oQtemp As Question
                            oQtemp = qPart.Questions("Part Number")
                            If Not (oQtemp Is Nothing) AndAlso oQtemp.Visible AndAlso
                                Not (oQtemp.CurrentStringValue Is Nothing) _
                            AndAlso (oQtemp.CurrentStringValue = "5109080") Then

                                bAddSteelStifner = True 'Item
                            End If
                        End If
                    End If

                End If

                If bAddSteelStifner Then
                    extCat.Add("RD-STEEL")
                End If

            End If

            ' These two per-window options are checked with Contains, so each name is added once,
            ' however many windows use it.
            If (GetQuestionCurrentBackEndValue(Window, "Glass", "Glazing Bead", True, "").Contains("Custom")) Then
                If Not (customOptions.Contains("Glazing Bead")) Then
                    customOptions.Add("Glazing Bead")
                End If
            End If

            ' Windows without a grille application skip the bar-profile check.
            Dim oGrille As AGrilleApp = Window.Grilleapp
            If oGrille IsNot Nothing Then

                If (GetQuestionCurrentBackEndValue(oGrille.Questions("Bar Profile - Interior"), True, "").Contains("Custom")) Then
                    If Not (customOptions.Contains("Bar Profile - Interior")) Then
                        customOptions.Add("Bar Profile - Interior")
                    End If
                End If


            End If
            ' Once any window has internal options, the remaining windows skip the check.
            If Not bShowInternalApprovals Then
                If IsAnyInternalOptions(Common, Window) Then
                    bShowInternalApprovals = True
                End If
            End If
        Next

        Dim desiredPG As String
        Dim desiredPGRating As Single
        ' -1 marks the rating as not read. A hidden or missing rating question therefore never
        ' counts as above 0.
        desiredPGRating = -1
        If Not Common.Windows(0).ParentWrapping Is Nothing Then
            If Not Common.Windows(0).ParentWrapping.QuestionGroups("Mull Assembly") Is Nothing Then
                If (Not Common.Windows(0).ParentWrapping.QuestionGroups("Mull Assembly").Questions("Desired Overall PG Rating") Is Nothing) Then
                    If Common.Windows(0).ParentWrapping.QuestionGroups("Mull Assembly").Questions("Desired Overall PG Rating").Visible Then
                        desiredPGRating = Common.Windows(0).ParentWrapping.QuestionGroups("Mull Assembly").Questions("Desired Overall PG Rating").CurrentFloatValue
                    End If
                End If
            End If
        End If
        desiredPG = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Mull Assembly", "Desired Overall Performance", True, "")

        ' Either a positive rating or a performance answer other than 'Not Rated' or empty adds
        ' the mull-rating tag.
        If desiredPGRating > 0 Or Not (desiredPG = "Not Rated" Or desiredPG = "") Then
            extCat.Add("RD-MULLRATING")
        End If

        ' These wrapping-level checks run once, after the loop, so they cannot add duplicates. A
        ' custom exterior casing gives a separate entry from the other three custom casing
        ' options.
        Dim casing As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        If casing.Contains("Custom") Then
            customOptions.Add("Exterior Casing/Accessories")
        End If

        Dim sCasingAccessories As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Back Band", True, "")
        If sCasingAccessories.Contains("Custom") Then
            customOptions.Add("Back Band")
        End If
        sCasingAccessories = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        If sCasingAccessories.Contains("Custom") Then
            customOptions.Add("Sill Nosing")
        End If

        sCasingAccessories = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
        If sCasingAccessories.Contains("Custom") Then
            customOptions.Add("Interior Casing/Accessories")
        End If


        ' Each custom option becomes its own extra field, all under the same name, in the order
        ' they were found.
        For Each s As String In customOptions
            Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_CustomOptions", s))
        Next
        'Add special information
        If bRequiresDrawing And bFentech Then
            ' Fen-tech and drawing-required join into one combined tag, so no more than one of
            ' these three tags is ever added.
            extCat.Add("FEN-TECH/DWG RQD")
        ElseIf bFentech = True Then
            extCat.Add("FEN-TECH")
        ElseIf bRequiresDrawing Then
            extCat.Add("DWG RQD")
        End If

        ' A display unit always adds both tags, in this order.
        If bDisplayUnit = True Then
            extCat.Add("DISPLAY")
            extCat.Add("MKT")
        End If

        If bWood Then
            'PK2 Bug 5028-Add new extra category for not exceed the 15 characters
            extCat.Add("MXD CNSTR")
        End If

        ' A mixed mull is reported only when some, but not all, windows run the BOM, for example 2
        ' out of 3. MACPAC is added only when no window runs the BOM and bVinyl, from the last
        ' window, is False.
        If bisMilenixRunningBOM Then
            If imixedMullCount <> Common.Windows.Count Then
                extCat.Add("MIXEDMULL")
            End If

        ElseIf Not bVinyl Then
            extCat.Add("MACPAC")


        End If


        If bNotesPresent Then
            extCat.Add("NOTES")
        End If

        ' No-parts lines are marked as not shipped here. This ShippingBranchName value is then
        ' copied to the extra fields below.
        If bNoParts Then
            extCat.Add("HIDESHIP")
            Common.ShippingBranchName = "Not Shipped"
        End If
        ' Expedite needs both no field-service-only window and every window qualifying in the
        ' component-part check above.
        If Not bNoParts And bIncludeExpediteOptionInBOM Then
            extCat.Add("EXPDFLT")

        End If

        ' This runs after Category1 to 3 are set and before Category4 is built from the tags.
        SetCommonCategoryCode(Common)

        ' Empty tags and repeats are removed, keeping the first-seen order. For example "SMS",
        ' "NOTES", "SMS" becomes "SMS", "NOTES".
        Dim extra1 As New List(Of String)


        For Each s As String In extCat
            If Not s = "" AndAlso Not extra1.Contains(s) Then extra1.Add(s)
        Next

        extCat.Clear()
        extCat.AddRange(extra1)

        ' Category4 gets only the tags gathered so far, joined with ';'. If it already holds a
        ' value, the new tags are added after a ';'.
        For Each s As String In extCat
            Common.Category4 &= If(Common.Category4 <> "", ";", "") & s
        Next

        ' Labels and the later tags go into the same list after Category4 is built, so they appear
        ' only in the special-information fields.
        If bHVHZApproved Then
            extCat.Add("LBL-HVHZ")
        End If

        If bFLApproved Then
            extCat.Add("LBL-FL")
        End If

        If bTDIApproved Then
            extCat.Add("LBL-TDI")
        End If

        If bHMRKApproved Then
            extCat.Add("LBL-HMRK")
        End If

        If bMDPApproved Then
            extCat.Add("LBL-MDP")
        End If

        If bCIApproved Then
            extCat.Add("LBL-CO")
        End If

        If bMCIApproved Then
            extCat.Add("LBL-MCO")
        End If

        If bInstallAssistRequired Then
            extCat.Add("INSTALLASSIST")
        End If

        If bRush Then
            extCat.Add("REQUESTRUSH")
        End If

        If bSiteVisitNeeded Then
            extCat.Add("SITEVISIT")
        End If
        If bOnSitePerfTestNeeded Then
            extCat.Add("ONSITEPERFTEST")
        End If

        ' The helper fills both lists. Each entry becomes a tag prefixed by its paint kind.
        Dim touchupPaint As List(Of String) = New List(Of String)
        Dim sprayPaints As List(Of String) = New List(Of String)
        DetermineAdditionalPaintNeeded(Common, touchupPaint, sprayPaints)

        If touchupPaint.Count > 0 Then
            For Each sItem As String In touchupPaint
                extCat.Add("TOUCHUP-" & sItem)
            Next
        End If

        If sprayPaints.Count > 0 Then
            For Each sItem As String In sprayPaints
                extCat.Add("SPRAYCAN-" & sItem)
            Next
        End If

        If bShowInternalApprovals Then
            extCat.Add("INTERNALOPTION")
        End If

        ' The whole list is deduplicated again, because the later tags may repeat earlier ones,
        ' for example a paint item listed twice.
        extra1.Clear()

        For Each s As String In extCat
            If Not s = "" AndAlso Not extra1.Contains(s) Then extra1.Add(s)
        Next

        extCat.Clear()
        extCat.AddRange(extra1)

        ' Each tag is written twice, under the plain name and under the description-prefixed name,
        ' so both consumers get the same list in the same order.
        For Each s As String In extCat
            Common.ExtraFields.Add(New NameValue.clsNameValue("SpecialInformation", s))
            Common.ExtraFields.Add(New NameValue.clsNameValue("Description_ExtraFields_SpecialInformation", s))
        Next

        'Add extra data fields
        AddCommonExtraDataFields(Common, "Category1", Common.Category1)
        ' Each category and branch value is copied out twice, under the plain and the
        ' description-prefixed name. Category5 is not set here, so whatever value it already had
        ' is passed on.
        AddCommonExtraDataFields(Common, "Category2", Common.Category2)
        AddCommonExtraDataFields(Common, "Category3", Common.Category3)
        AddCommonExtraDataFields(Common, "Category4", Common.Category4)
        AddCommonExtraDataFields(Common, "Category5", Common.Category5)

        AddCommonExtraDataFields(Common, "Description_ExtraFields_Category1", Common.Category1)
        AddCommonExtraDataFields(Common, "Description_ExtraFields_Category2", Common.Category2)
        AddCommonExtraDataFields(Common, "Description_ExtraFields_Category3", Common.Category3)
        AddCommonExtraDataFields(Common, "Description_ExtraFields_Category4", Common.Category4)
        AddCommonExtraDataFields(Common, "Description_ExtraFields_Category5", Common.Category5)

        AddCommonExtraDataFields(Common, "Description_ExtraFields_Series", Common.Series)
        AddCommonExtraDataFields(Common, "Description_ExtraFields_ProductCode", Common.ProductCode)
        AddCommonExtraDataFields(Common, "Description_ExtraFields_CategoryCode", Common.CategoryCode)

        AddCommonExtraDataFields(Common, "Description_ExtraFields_ManufacturingBranchName", Common.ManufacturingBranchName)
        AddCommonExtraDataFields(Common, "Description_ExtraFields_ShippingBranchName", Common.ShippingBranchName)
        AddCommonExtraDataFields(Common, "Description_ExtraFields_ShippingVolume", Common.ShippingVolume)


        'Sizes in different formats for the quote letter
        If Common.WrappingQuestionGroups.Count > 0 Then
            ' Dimension text is set only when the wrapping has question groups and the 'Overall
            ' Dimensions' group exists. Each size pair is written only when both of its questions
            ' exist.
            Dim unitDimensionsQG As QuestionGroup = Common.WrappingQuestionGroups("Overall Dimensions")
            If unitDimensionsQG IsNot Nothing Then
                Dim widthQuestion As Question = unitDimensionsQG.Questions("Overall Frame Width")
                Dim heightQuestion As Question = unitDimensionsQG.Questions("Overall Frame Height")
                If widthQuestion IsNot Nothing AndAlso heightQuestion IsNot Nothing Then
                    ' The result uses inch marks, for example 36 and 48 give 36" X 48". The values
                    ' are used as-is, even when 0 or hidden.
                    Common.OverAllUnitSize = widthQuestion.CurrentFloatValue & """ X " & heightQuestion.CurrentFloatValue & """"
                End If
                widthQuestion = unitDimensionsQG.Questions("Overall Rough Opening Width")
                heightQuestion = unitDimensionsQG.Questions("Overall Rough Opening Height")
                If widthQuestion IsNot Nothing AndAlso heightQuestion IsNot Nothing Then
                    Common.OverallRO = widthQuestion.CurrentFloatValue & """ X " & heightQuestion.CurrentFloatValue & """"
                    ' The rough-opening numbers are also stored as plain values next to the
                    ' formatted text.
                    Common.ROWidth = widthQuestion.CurrentFloatValue
                    Common.ROHeight = heightQuestion.CurrentFloatValue
                End If
                widthQuestion = unitDimensionsQG.Questions("Overall Unit Dimension Width")
                heightQuestion = unitDimensionsQG.Questions("Overall Unit Dimension Height")
                If widthQuestion IsNot Nothing AndAlso heightQuestion IsNot Nothing Then
                    ' The unit-dimension pair is stored only as numbers, with no text form.
                    Common.OABrickmouldWidth = widthQuestion.CurrentFloatValue
                    Common.OABrickmouldHeight = heightQuestion.CurrentFloatValue
                End If
            End If
        End If
    End Sub

End Class
