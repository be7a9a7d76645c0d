' Builds the "Interior Casing/Accessories" multilevel BOM for a window's sub mull group, and does
' the work only once per group, when called for the group's first window. It reads casing, clip,
' installation and finish answers from the parent wrapping and from the first window, then
' computes and rotates the group's comp segments, which every later step iterates over. It adds
' one accessory part per qualifying segment with profile, length, colour and cut-length
' instructions. It then sizes an installation clip part by one of several series- and
' performance-dependent formulas, may add shipping protector parts per segment and make-to-order
' parts for radiused heads, and finally registers the BOM on common.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary
#Region "Add Interior Casing"
    ''' <summary>
    ''' All answers are read from common.Windows(0) or its parent wrapping, so the first window of
    ''' common must belong to the sub mull group being processed.
    ''' </summary>
    Private Sub VinylAddInteriorAccessoryParts(ByVal common As AVSACommon)

        Dim lb_DoorOnly As Boolean
        Dim lmb_InteriorCasing As MultilevelBom
        Dim lmbp_InteriorCasing As MultilevelBomPart
        Dim lmbp_ClipsPart As MultilevelBomPart
        Dim lcs_CompSegments() As CompSegment

        Dim lsmg_CurSMG As MullHelpers.SubMullGroup

        ' The sub mull group supplies the list of windows (WIDs) that share one configuration;
        ' clip counts and sliding-door checks below look at every window in it.
        lsmg_CurSMG = MullHelpers.GetSMGFromWindow(common.Windows(0))

        '-----If there is a mull, then only do geo wrapping on the first window
        If lsmg_CurSMG.WIDs(0) IsNot common.Windows(0) Then
            Exit Sub
        End If

        lmb_InteriorCasing = Nothing
        ' An existing BOM with this name is reused, so parts from this call are appended to it. A
        ' new BOM is only registered on common at the end, and only if it received parts.
        If common.MultiLevelBOM("Interior Casing/Accessories") Is Nothing Then
            lmb_InteriorCasing = New MultilevelBom("Interior Casing/Accessories", 1)
        Else
            lmb_InteriorCasing = common.MultiLevelBOM("Interior Casing/Accessories")
        End If

        Dim lvsw_Common As VSAWrapping = CType(common.Windows(0).ParentWrapping, VSAWrapping)
        Dim lsGroupName As String = "Casing-Jambs-Trim"
        Dim lsQuestion As String = "Interior Casing/Accessories"
        Dim lb_BOMQuestion As Boolean = True
        ' The back-end value is an empty string or "None" when no casing is chosen; both values
        ' stop the per-segment accessory loop below.
        Dim ls_Interior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(lvsw_Common, lsGroupName, lsQuestion, lb_BOMQuestion)

        Dim lvsw_ApplyCommon As VSAWrapping = CType(common.Windows(0).ParentWrapping, VSAWrapping)
        Dim lsApplyGroupName As String = "Casing-Jambs-Trim"
        Dim lsApplyQuestion As String = "Apply Interior Casing/Accessories"
        Dim lb_ApplyBOMQuestion As Boolean = True
        Dim ls_ApplyInterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(lvsw_ApplyCommon, lsApplyGroupName, lsApplyQuestion, lb_ApplyBOMQuestion)

        Dim lvsw_RadiusOnlyCommon As VSAWrapping = CType(common.Windows(0).ParentWrapping, VSAWrapping)
        Dim lsRadiusOnlyGroupName As String = "Casing-Jambs-Trim"
        Dim lsRadiusOnlyQuestion As String = "Interior Casing/Accessories Radius Piece Only"
        Dim lb_RadiusOnlyBOMQuestion As Boolean = True
        ' A "Yes" here skips radiused segments in the accessory loop and, for the two named
        ' profiles, sends the radiused head to the make-to-order block near the end instead.
        Dim ls_RadiusOnlyInterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(lvsw_RadiusOnlyCommon, lsRadiusOnlyGroupName, lsRadiusOnlyQuestion, lb_RadiusOnlyBOMQuestion)

        Dim lvsw_InstCommon As VSAWrapping = CType(common.Windows(0).ParentWrapping, VSAWrapping)
        Dim lsInstGroupName As String = "Casing-Jambs-Trim"
        Dim lsInstQuestion As String = "Installation Clips"
        Dim lb_InstBOMQuestion As Boolean = True
        ' This answer is only read for the clip decisions: it must be neither "None" nor empty
        ' before lb_hasClips or the loose-clip branch can add clips.
        Dim ls_InstClips As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(lvsw_InstCommon, lsInstGroupName, lsInstQuestion, lb_InstBOMQuestion)

        Dim lvsw_IsitCommon As VSAWrapping = CType(common.Windows(0).ParentWrapping, VSAWrapping)
        Dim lsIsitGroupName As String = "Casing-Jambs-Trim"
        Dim lsIsitQuestion As String = "Installation Method"
        Dim lb_IsitBOMQuestion As Boolean = True
        Dim ls_InstMethod As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(lvsw_IsitCommon, lsIsitGroupName, lsIsitQuestion, lb_IsitBOMQuestion)

        ' Sliding-door units skip the main clip branch and go to the ElseIf branch, which counts
        ' loose clips per segment.
        lb_DoorOnly = CSSharedFunctions.CC_IsFSCSlidingDoor(common.Windows(0))
        Dim ls_Performance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Performance", "Performance")
        Dim ls_FrameSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Casing/Accessories Species")
        Dim ls_FrameFinishType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Casing/Accessories Finish")
        Dim ls_FrameColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Casing/Accessories Color")
        Dim ls_InteriorFinishType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Finish")
        Dim ls_InteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Color")
        Dim ls_ExteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Color")
        Dim ls_InteriorLaminateColor As String
        'Check if a replacement item is being ordered for Checkups vs Callbacks
        Dim ls_UnitType As String = ""
        ' Field-service orders read "Replacement Item" in place of "Unit Type". The loose-clip
        ' branch compares the result to "Complete Unit" or "Frame Only", and the protector branch
        ' compares it to "Component Part Kit".
        If CSSharedFunctions.CC_IsFieldService(common.Windows(0)) Then
            ls_UnitType = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Item")
        Else
            ls_UnitType = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type")
        End If
        ' The laminate colour defaults to the exterior colour and is only used in the accessory
        ' part description.
        ls_InteriorLaminateColor = ls_ExteriorColor
        Dim ls_SeriesName As String = common.Windows(0).SeriesName.ToString
        Dim ls_InteriorCasingAccLookupVal As String = ""
        Dim ls_LenLookupVal As String = "0"
        Dim ls_SQL As String = ""
        Dim ls_CasingID As String = ""
        Dim ls_Part As String
        Dim ld_clipcount As Single = 0

        'When it's an interior laminate, pass the interior color to the po
        If ls_InteriorFinishType = "Interior Laminate" Then
            ls_InteriorLaminateColor = ls_InteriorColor
        End If

        Dim lb_SDFHasTransom As Boolean
        Dim lb_SlidingDoorHasTransom As Boolean
        lb_SDFHasTransom = False
        lb_SlidingDoorHasTransom = False
        ' Both flags cover every window in the group, not just the first. The first flag is set by
        ' any window that is a sliding door, and the second only by a sliding-door transom that is
        ' not itself a sliding door. Together they drive the sill skip and the choice between the
        ' clip branches.
        For Each lawnd_Window As AWindow In lsmg_CurSMG.WIDs
            If CSSharedFunctions.CC_IsSlidingDoor(lawnd_Window) Then
                lb_SDFHasTransom = True
            ElseIf CSSharedFunctions.CC_IsSlidingDoorTransom(lawnd_Window) Then
                lb_SlidingDoorHasTransom = True
            End If
        Next

        'Use a given sub mull group (SMG) to get configurations, then get each individual compsegs with lengths already calculated (and set to the jamb/head/sill part type list where appropriate)
        'If there's no config, get out
        lcs_CompSegments = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(lsmg_CurSMG.WIDs, False, False, True)
        If lcs_CompSegments Is Nothing Then
            Exit Sub
        End If

        'Use a radiused start angle instead of a straight/180 degree one when doing the call to calculate the comp segment lengths
        'We will later calculate the part length cut list that's needed for the Interior casing geo BOM population 
        lcs_CompSegments = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(lcs_CompSegments, VinylGetWrappingCompSettings(common, lmb_InteriorCasing, ls_Interior))

        'Rotate the segments of the window so we can get the overall height of the sill and the flip the combinations for a consistent use of segments
        'across casement and awning (avoids use of mirror segments for T-shaped windows)
        lcs_CompSegments = CSSharedFunctions.RotateCompSegments(lcs_CompSegments)

        'Check the series for a Forgent series and an additional Interior Casing/Accessory if there is an applied option chosen
        'Then we check the Installation Method and make sure it's a sill and 3 sided drywall for a sill accessory
        'Lastly, we skip adding an accessory if it's not a sill and the series is sliding and the item is the sill
        If ls_SeriesName <> "Forgent Series" Then
            ' The two named profiles with radius-only set to "Yes" are left out entirely here.
            ' Their radiused head is added later as a make-to-order part, and their straight
            ' pieces are not added at all.
            If ls_Interior <> "" And ls_Interior <> "None" And Not ((ls_Interior = "Colonial - Profile 8802" Or ls_Interior = "Ranch - Profile 8800") And ls_RadiusOnlyInterior = "Yes") Then
                For Each lcs_CurSeg As CompSegment In lcs_CompSegments
                    ' The sill is dropped for a 3-sided drywall receptor, and also whenever any
                    ' window in the group is a sliding door.
                    If Not (lcs_CurSeg.Orientation.ToString = "Sill" And ls_Interior = "Drywall Receptor - 3 sides") And Not (lcs_CurSeg.Orientation.ToString = "Sill" And lb_SDFHasTransom) Then
                        ' With radius-only on, a segment with any outside radius above 0 is
                        ' skipped. Only straight segments get a stocked accessory part.
                        If Not (ls_RadiusOnlyInterior = "Yes" And lcs_CurSeg.OSRadius > 0) Then
                            'Each iteration of orientation will be a new part--parts will not be aggregated
                            lmbp_InteriorCasing = New MultilevelBomPart("InteriorAccessory", 1)
                            Dim ls_Orientation As String = lcs_CurSeg.Orientation.ToString

                            ' The description comes from the casing answer, so a casing value
                            ' starting with "Custom" is caught by the StartsWith check below.
                            lmbp_InteriorCasing.Description = ls_Interior & " " & ls_Orientation & " " & ls_InteriorLaminateColor
                            'Tack on the new part to the BOM
                            lmb_InteriorCasing.Parts.Add(lmbp_InteriorCasing)

                            'Lookups for the interiorcasing part
                            ls_InteriorCasingAccLookupVal = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", ls_SeriesName, "Interior Accessory", ls_Interior)
                            ' Group 214 maps series and accessory to a profile code, and group 215
                            ' keyed by that code gives the stock part length in Attr2. Single
                            ' quotes are doubled so the code can be embedded in the SQL literal.
                            ls_SQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(ls_InteriorCasingAccLookupVal, "'", "''") & "'"
                            ls_LenLookupVal = Me.DataLookupAttr(ls_SQL, "Attr2")
                            ls_Part = ls_ExteriorColor

                            ' Only for this one profile code with an interior laminate does the
                            ' colour key become "exterior/interior". For example, exterior "White"
                            ' with interior "Oak" gives "White/Oak" for the group 215 ID lookup.
                            If ls_InteriorCasingAccLookupVal = "6429" And ls_InteriorFinishType = "Interior Laminate" Then
                                ls_Part = ls_Part & "/" & ls_InteriorColor
                            End If

                            'Make sure that it allow for a custom colors to be viewed on the check up with ID starting with Custom
                            ls_CasingID = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", ls_InteriorCasingAccLookupVal, ls_LenLookupVal, ls_Part)
                            'Add in the part type
                            Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Profile", ls_InteriorCasingAccLookupVal)
                            ' The looked-up length is stored as text. The quantity step below only
                            ' uses it when IsNumeric accepts both it and Cut Length.
                            Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Part Length", ls_LenLookupVal)
                            Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Quantity", CStr(1))
                            Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Accessory Applied", ls_ApplyInterior)
                            Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Color", ls_ExteriorColor)
                            If ls_InteriorFinishType = "Interior Laminate" Then
                                Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Interior Laminate Color", ls_InteriorColor)
                                Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Interior Color", ls_InteriorColor)
                            End If

                            'Add the ability to set the cut length or more accurately, the "Cut Length" instruction value
                            Me.VinylPopulateGeoBomInstructionValues(common.Windows(0), lmbp_InteriorCasing, lmb_InteriorCasing, lcs_CurSeg)

                            'See above comments... marked the ID as temp so the custom message comes up on the check up
                            lmbp_InteriorCasing.ID = ls_CasingID
                            ' An empty ID from the 215 lookup means no stocked part matched the
                            ' profile, length and colour key. The part then gets a placeholder ID,
                            ' is flagged special order, and carries a purchased-part instruction.
                            If lmbp_InteriorCasing.ID = "" Then
                                lmbp_InteriorCasing.ID = "InteriorCasing"
                                lmbp_InteriorCasing.SpecialOrder = True
                                Me.AddNewPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Purchased from Bradedor", "Interior Casing")
                            End If

                            ' Overwriting Profile and Part Length with "Custom" makes the
                            ' IsNumeric test below fail, so custom pieces keep the default value
                            ' of 1 instead of a computed fraction.
                            If lmbp_InteriorCasing.Description.StartsWith("Custom") Then
                                lmbp_InteriorCasing.ID = "InteriorAccessory"
                                lmbp_InteriorCasing.Instructions("Profile").Value = "Custom"
                                lmbp_InteriorCasing.Instructions("Part Length").Value = "Custom"
                            End If


                            'This sets up a partial part length value (non compensated).. It is fully compensated in the non-geo wrapping portion
                            If IsNumeric(lmbp_InteriorCasing.Instructions("Part Length").Value) And IsNumeric(lmbp_InteriorCasing.Instructions("Cut Length").Value) Then

                                Dim ld_TempCutLen As Single = CType(lmbp_InteriorCasing.Instructions("Cut Length").Value, Single)
                                Dim ld_TempPartLen As Single = CType(lmbp_InteriorCasing.Instructions("Part Length").Value, Single)

                                Dim ld_Qty As Single = ld_TempCutLen / ld_TempPartLen

                                'Need to check for and exclude the "Infinity" text that shows up when the PL is 0.. especially when testing with pieces like
                                'casing jambs/trim, rough opening screws, screw caps
                                If CStr(ld_Qty) <> "Infinity" Then
                                    lmbp_InteriorCasing.Value = CType(CStr(ld_Qty), Single)
                                End If
                            End If

                            ' Part Type is added straight to the instruction list, not through
                            ' AddBomPartInstruction, after the geometry instructions are already
                            ' on the part.
                            Dim lmbInsProfile As MultilevelBomInstruction = New MultilevelBomInstruction("Part Type", "Interior Accessory")
                            lmbp_InteriorCasing.Instructions.Add(lmbInsProfile)

                            Me.AddComponentPartsInstructions_WrappingParts(lmbp_InteriorCasing, lmb_InteriorCasing)

                            ' The outer test already requires a non-empty casing answer, so a
                            ' blank "Apply" answer is treated the same as "No" and marks the
                            ' casing as loose.
                            If ls_ApplyInterior = "No" Or (ls_ApplyInterior = "" And ls_Interior <> "") Then
                                Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Loose Interior Casing/Accessories", "Yes")
                            End If

                            ' Species, finish and colour instructions are only added when the
                            ' matching question has an answer, so unanswered ones are absent
                            ' rather than empty.
                            If ls_FrameSpecies <> "" Then
                                Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Interior Casing/Accessories Species", ls_FrameSpecies)
                            End If

                            If ls_FrameFinishType <> "" Then
                                Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Interior Casing/Accessories Finish", ls_FrameFinishType)
                            End If

                            If ls_FrameColor <> "" Then
                                Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Interior Casing/Accessories Color", ls_FrameColor)
                            End If
                        End If
                    End If
                Next
            End If
        End If

        Dim lb_hasClips As Boolean
        'There is an ordered option, and it makes sense that the option was ordered... Thus, the nested if statements on that notion (probably not the best way to present the code in the future)
        lb_hasClips = ls_SeriesName = "Windquest Series" And ls_InstClips <> "None" And ls_InstClips <> ""

        ' The series named here qualifies only when no window in the group is a sliding door or a
        ' sliding-door transom. It also needs "Installation Clip" as its method in the test below.
        Dim lb_SingleSlideSlidHung As Boolean = ls_SeriesName = "Teutonic Series" AndAlso Not (lb_SDFHasTransom) AndAlso Not (lb_SlidingDoorHasTransom)

        If lb_hasClips Or (lb_SingleSlideSlidHung And ls_InstMethod = "Installation Clip") Then
            ' Energy-performance units size clips from total comp length divided by 8 and rounded
            ' up. For example, segments of 36, 48, 36 and 48 total 168, which gives 21 clips.
            If ls_Performance.Contains("Energy Performance") Then

                For Each lcs_Seg As CompSegment In lcs_CompSegments
                    ld_clipcount = CSng(ld_clipcount + lcs_Seg.CompLength)
                Next
                ld_clipcount = GeneralMath.Round(CType(ld_clipcount / 8, Single), 1, GeneralMath.RoundDirection.Up)

            ElseIf ls_SeriesName = "Teutonic Series" And (lb_SDFHasTransom = False) And ls_InstMethod = "Installation Clip" Then
                Dim clipspacing As Single = 12
                Dim flangewidth As Single = 0
                Dim flangemargin As Single = 6
                Dim clipcount As Single = 0

                If ls_Performance.Contains("Commercial") Then
                    clipspacing = 16
                End If

                Dim templist As New List(Of Single)

                ' The frame box size is taken for the whole common, not per window, so one width
                ' and one height drive the count.
                Dim current_width As Single = CSSharedFunctions.CalculateCommonFrameBoxSize(common, common.Windows(0), "Width")
                Dim current_height As Single = CSSharedFunctions.CalculateCommonFrameBoxSize(common, common.Windows(0), "Height")

                templist.Add(4) 'top two corners

                flangewidth = current_width - flangemargin 'where the corner clips are located

                ' For each side pair the count is Ceiling(((size - 6) / spacing) - 1) * 2. With
                ' width 48, height 60 and spacing 12, the total is 4 + 6 + 4 + 8 = 22 clips.
                clipcount = Math.Ceiling((flangewidth / clipspacing) - 1) * 2

                templist.Add(clipcount)

                templist.Add(4)

                flangewidth = current_height - flangemargin

                clipcount = Math.Ceiling((flangewidth / clipspacing) - 1) * 2

                templist.Add(clipcount)
                Dim groupcount As Integer = 0
                Dim casecount As Integer = 0
                Dim currentnumber As Single = 0

                For Each currentnumber In templist
                    ' Each entry is already a whole number from Ceiling or a literal 4, so the
                    ' conversion to Integer does not round anything.
                    casecount = CType(currentnumber, Integer)
                    groupcount += casecount
                Next
                ld_clipcount = groupcount


            Else
                ' This is the fallback when neither branch above applies. Each window in the group
                ' adds its width / 8 and its height / 8, each rounded up and doubled. For example,
                ' a 32 by 48 window adds 8 + 12 = 20.
                For Each lawnd_Win As Window In lsmg_CurSMG.WIDs
                    ld_clipcount = ld_clipcount + (GeneralMath.Round(CType(lawnd_Win.Width / 8, Single), 1, GeneralMath.RoundDirection.Up) * 2)
                    ld_clipcount = ld_clipcount + (GeneralMath.Round(CType(lawnd_Win.Height / 8, Single), 1, GeneralMath.RoundDirection.Up) * 2)
                    ' Single-hung or single-slider windows of this series get 4 more clips each,
                    ' on top of their width and height count.
                    If lawnd_Win.SeriesName = "Windquest Series" AndAlso (CSSharedFunctions.CC_IsSingleHung(lawnd_Win) Or CSSharedFunctions.CC_IsSingleSlider(lawnd_Win)) Then
                        ld_clipcount = ld_clipcount + 4
                    End If
                Next
            End If

            lmbp_ClipsPart = New MultilevelBomPart("", ld_clipcount)
            If ls_SeriesName <> "Teutonic Series" Then
                lmbp_ClipsPart.Description = "Installation Clips"
                ' The clip ID comes from group 218 keyed by series and description. An unmatched
                ' combination leaves whatever ID the lookup returns.
                lmbp_ClipsPart.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "218", ls_SeriesName, lmbp_ClipsPart.Description, "-")
            Else
                Dim lsunittype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Model")
                ' Model answers beginning with either prefix are cut to just the prefix, so all
                ' models in a family share one description and one 218 lookup key.
                If lsunittype.StartsWith("North American") Then
                    lsunittype = "North American"
                End If
                If lsunittype.StartsWith("European") Then
                    lsunittype = "European"
                End If
                lmbp_ClipsPart.Description = "Installation Clips" & "-" & lsunittype
                lmbp_ClipsPart.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "218", ls_SeriesName, lmbp_ClipsPart.Description, "-")
            End If
            Me.AddBomPartInstruction(lmbp_ClipsPart, lmb_InteriorCasing, "Quantity", CStr(ld_clipcount))
            lmb_InteriorCasing.Parts.Add(lmbp_ClipsPart)

            Dim lmbInsProfile As MultilevelBomInstruction = New MultilevelBomInstruction("Part Type", "Installation Clips")
            lmbp_ClipsPart.Instructions.Add(lmbInsProfile)
            Dim lsinsulatedplatform As String
            lsinsulatedplatform = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Insulated Platform")

            ' Clips for the series tested here are always marked loose. The other series are
            ' marked loose only when the answer is "Yes, Sent Loose".
            If ls_InstClips = "Yes, Sent Loose" Or ls_SeriesName = "Teutonic Series" Then
                Dim lmbins_InstClipLoose As MultilevelBomInstruction
                lmbins_InstClipLoose = New MultilevelBomInstruction("Loose Installation Clips", "Yes")
                lmbp_ClipsPart.Instructions.Add(lmbins_InstClipLoose)
            End If

        ElseIf ls_SeriesName = "Forgent Series" Or lb_DoorOnly = True Or (ls_SeriesName = "Teutonic Series" And (lb_SDFHasTransom = True Or lb_SlidingDoorHasTransom = True)) Then
            ' Loose clips are only counted for complete units and frame-only orders. The shipping
            ' protector block below runs regardless of unit type.
            If ls_UnitType = "Complete Unit" Or ls_UnitType = "Frame Only" Then
                If ls_InstClips <> "None" And ls_InstClips <> "" Then
                    Dim sumheadsill As Single = 0
                    Dim sumjambs As Single = 0
                    Dim datalen As Single = 0
                    ' The spacing datalen depends on performance. For commercial units the loop
                    ' keeps the value set by the last Head or side segment in the list. When no
                    ' case matches, datalen stays 0.
                    If ls_Performance = "Standard Performance" Then
                        datalen = 18
                    ElseIf ls_Performance.Contains("Impact") Then
                        datalen = 12
                    ElseIf ls_Performance.Contains("Commercial") Then
                        For Each lcs_CurSeg As CompSegment In lcs_CompSegments
                            If lcs_CurSeg.Orientation.ToString = "LeftSide" Then
                                datalen = 18
                            ElseIf lcs_CurSeg.Orientation.ToString = "Head" Then
                                datalen = 10
                            ElseIf lcs_CurSeg.Orientation.ToString = "RightSide" Then
                                datalen = 18
                            End If
                        Next
                    End If

                    Dim templist As New List(Of Single)

                    ' Every segment adds 2. Sill, sides and head also add Ceiling(((CompLength -
                    ' 12) / datalen) - 1). For example, with datalen 18 a 60 segment adds 2 + 2,
                    ' and a 48 segment adds 2 + 1.
                    For Each lcs_Tempseg As CompSegment In lcs_CompSegments

                        templist.Add(2)
                        If lcs_Tempseg.Orientation.ToString = "Sill" Then
                            sumjambs = CType(lcs_Tempseg.CompLength - 12, Single)
                            sumheadsill = Math.Ceiling((sumjambs / datalen) - 1)
                            templist.Add(sumheadsill)
                        ElseIf lcs_Tempseg.Orientation.ToString = "LeftSide" Then
                            sumjambs = CType(lcs_Tempseg.CompLength - 12, Single)
                            sumheadsill = Math.Ceiling((sumjambs / datalen) - 1)
                            templist.Add(sumheadsill)
                        ElseIf lcs_Tempseg.Orientation.ToString = "Head" Then
                            sumjambs = CType(lcs_Tempseg.CompLength - 12, Single)
                            sumheadsill = Math.Ceiling((sumjambs / datalen) - 1)
                            templist.Add(sumheadsill)
                        ElseIf lcs_Tempseg.Orientation.ToString = "RightSide" Then
                            sumjambs = CType(lcs_Tempseg.CompLength - 12, Single)
                            sumheadsill = Math.Ceiling((sumjambs / datalen) - 1)
                            templist.Add(sumheadsill)
                        End If
                    Next
                    Dim groupcount As Integer = 0
                    Dim casecount As Integer = 0
                    Dim currentnumber As Single = 0
                    For Each currentnumber In templist
                        ' When datalen is 0, the division yields infinity or NaN, and those
                        ' entries are skipped. Only the 2 per segment is then counted.
                        If Single.IsNaN(currentnumber) OrElse Single.IsInfinity(currentnumber) Then Continue For
                        casecount = CType(currentnumber, Integer)
                        groupcount += casecount
                    Next
                    ld_clipcount = groupcount
                    lmbp_ClipsPart = New MultilevelBomPart("", ld_clipcount)
                    ' The ID depends only on whether the clip answer is the 5 7/8 size. Any other
                    ' clip answer gets the second ID, and both are always marked loose.
                    If ls_InstClips = "5 7/8"" Clips" Then
                        lmbp_ClipsPart.ID = "254095"
                    Else
                        lmbp_ClipsPart.ID = "1100000183"
                    End If
                    lmbp_ClipsPart.Description = "Installation Clips"
                    Me.AddBomPartInstruction(lmbp_ClipsPart, lmb_InteriorCasing, "Quantity", CStr(ld_clipcount))
                    lmb_InteriorCasing.Parts.Add(lmbp_ClipsPart)
                    Dim lmbInsProfile As MultilevelBomInstruction = New MultilevelBomInstruction("Part Type", "Installation Clips")
                    lmbp_ClipsPart.Instructions.Add(lmbInsProfile)
                    Dim lmbins_InstClipLoose As MultilevelBomInstruction
                    lmbins_InstClipLoose = New MultilevelBomInstruction("Loose Installation Clips", "Yes")
                    lmbp_ClipsPart.Instructions.Add(lmbins_InstClipLoose)
                End If
            End If

            Dim ls_FrameDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth")
            ' This answer and the "Jambs Applied" and interior casing answers pass False as the
            ' BOM-question flag, unlike the "Jamb Depth" read above.
            Dim ls_FrameJambBase As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False)
            Dim ls_HasJambs As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jambs Applied", False)
            Dim ls_ProtectorName As String = ""
            Dim ld_ProtectorLen As Single = 0
            Dim ld_UnitLen As Single = 0
            Dim ld_UnitWidth As Single = 0
            Dim ls_WindowProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, common.Windows(0))
            Dim ls_HorL As String = CStr(0)
            Dim lmbins_GeoInstructions As New MultilevelBomInstructionList
            Dim ls_SequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", CType(common.Windows(0), AWindow).ParentCommon, CType(common.Windows(0), AWindow))
            Dim ls_Description As String = "-"
            Dim ls_JambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Other Jamb Depth")
            Dim ls_InteriorAcc As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Interior Casing/Accessories", False)
            Dim ls_StoolPrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Stool Prep")

            ' Protectors are only added for the series tested here when jambs are applied with no
            ' interior casing, and not for component part kits.
            If ls_SeriesName = "Forgent Series" And ((ls_HasJambs = "Yes" And ls_InteriorAcc = "None") AndAlso ls_UnitType <> "Component Part Kit") Then
                ' "Other" means the depth was typed in separately, so the "Other Jamb Depth"
                ' answer is used in its place.
                If ls_FrameDepth = "Other" Then
                    ls_FrameDepth = ls_JambDepth
                End If

                ' Both answers may be fractions. They are compared as numbers, and protectors are
                ' only added when the jamb depth exceeds the jamb base.
                If CommonConstants.Frac2Num(ls_FrameDepth) > CommonConstants.Frac2Num(ls_FrameJambBase) Then

                    For Each lcs_CurSeg As CompSegment In lcs_CompSegments
                        Dim ls_Orientation As String
                        ls_Orientation = lcs_CurSeg.Orientation.ToString
                        Dim ls_direction As String = ""
                        ' Head and sill get "Horizontal" and the sides get "Vertical"; any other
                        ' orientation leaves the direction empty.
                        If ls_Orientation = "Head" Or ls_Orientation = "Sill" Then
                            ls_direction = "Horizontal"
                        End If
                        If ls_Orientation = "LeftSide" Or ls_Orientation = "RightSide" Then
                            ls_direction = "Vertical"
                        End If
                        ' With stool prep, the sill gets no protector, so at most head and sides
                        ' are added.
                        If ls_Orientation = "Sill" And ls_StoolPrep = "Yes" Then
                            Continue For
                        End If
                        'Each iteration of orientation will be a new part--parts will not be aggregated
                        ls_InteriorCasingAccLookupVal = "MW115"
                        ls_ProtectorName = "Shipping Protector"
                        ld_ProtectorLen = (120)

                        'Get the window height and width
                        If Not common.WrappingQuestionGroups.Item("Overall Dimensions") Is Nothing Then
                            If Not common.WrappingQuestionGroups.Item("Overall Dimensions").Questions.Item("Overall Frame Width") Is Nothing Then
                                ld_UnitWidth = common.WrappingQuestionGroups.Item("Overall Dimensions").Questions.Item("Overall Frame Width").CurrentFloatValue
                            End If
                            If Not common.WrappingQuestionGroups.Item("Overall Dimensions").Questions.Item("Overall Frame Height") Is Nothing Then
                                ld_UnitLen = common.WrappingQuestionGroups.Item("Overall Dimensions").Questions.Item("Overall Frame Height").CurrentFloatValue
                            End If
                        End If
                        'Find the length based on the window and the flashing orientation
                        If ls_Orientation = "Head" Or ls_Orientation = "Sill" Then
                            If ls_WindowProductName.Contains("Casement") = True Or ls_WindowProductName.Contains("Awning") Or ls_WindowProductName.Contains("Casement/Awning") Then
                                ls_HorL = ld_UnitWidth - (1 + 1.6875)
                            ElseIf ls_WindowProductName.Contains("Double Hung") = True Or ls_WindowProductName.Contains("Sliding Window") Or ls_WindowProductName.Contains("Double Hung/Sliding Window") Then
                                ' The variant tested here uses smaller deductions than the other
                                ' double-hung and sliding frames: 2.9375 versus 3.6875 for head
                                ' and sill, and 2.75 versus 3.5 for the sides.
                                If CSSharedFunctions.CC_IsForgent2_0(CType(common.Windows(0), AWindow)) Then
                                    ls_HorL = ld_UnitWidth - (1 + 1.9375)
                                Else
                                    ls_HorL = ld_UnitWidth - (1 + 2.6875)
                                End If
                            End If
                        ElseIf ls_Orientation = "LeftSide" Or ls_Orientation = "RightSide" Then
                            If ls_WindowProductName.Contains("Casement") = True Or ls_WindowProductName.Contains("Awning") Or ls_WindowProductName.Contains("Casement/Awning") Then
                                ls_HorL = ld_UnitLen - (1 + 1.5)
                            ElseIf ls_WindowProductName.Contains("Double Hung") = True Or ls_WindowProductName.Contains("Sliding Window") Or ls_WindowProductName.Contains("Double Hung/Sliding Window") Then
                                If CSSharedFunctions.CC_IsForgent2_0(CType(common.Windows(0), AWindow)) Then
                                    ls_HorL = ld_UnitLen - (1 + 1.75)
                                Else
                                    ls_HorL = ld_UnitLen - (1 + 2.5)
                                End If
                            End If
                        End If

                        'Populate instructions
                        lmbins_GeoInstructions.Add(New MultilevelBomInstruction("Cut Length", ls_HorL))
                        lmbins_GeoInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(ld_ProtectorLen)))
                        lmbins_GeoInstructions.Add(New MultilevelBomInstruction("Part Orientation", ls_direction))
                        ls_Description = CSSharedFunctions.BOM_CreatePartDescription(ls_ProtectorName, , , ls_Orientation)

                        ' The same lookup value serves as both part key and lookup key, with
                        ' quantity 1. The geometry instructions built above are passed along with
                        ' the part.
                        Me.CreatePartByLookup(lmb_InteriorCasing, "Vinyl Component", ls_InteriorCasingAccLookupVal, ls_InteriorCasingAccLookupVal, ls_Description, 1, , _
                                              ls_ProtectorName, ls_SequenceCode, lmbins_GeoInstructions)
                    Next
                    ' One "Cart Name" instruction is added to the BOM itself, once, after all
                    ' protector parts for the group.
                    Dim lmbins_CartName As New MultilevelBomInstruction("Cart Name", "Frame")
                    lmb_InteriorCasing.Instructions.Add(lmbins_CartName)
                End If
            End If
        End If

        ' This block covers the two named profiles, and any casing answer at all for the series
        ' excluded from the accessory loop.
        If ls_Interior = "Colonial - Profile 8802" Or ls_Interior = "Ranch - Profile 8800" Or (ls_SeriesName = "Forgent Series" AndAlso ls_Interior <> "") Then
            If ls_RadiusOnlyInterior = "Yes" Then
                For Each lcs_CurSegInner As CompSegment In lcs_CompSegments
                    ' Only a head segment with a radius segment gets a make-to-order part, with
                    ' quantity 1 and no length lookup. Straight heads and other orientations add
                    ' nothing here.
                    If lcs_CurSegInner.Orientation.ToString = "Head" And (Not (lcs_CurSegInner.RadSeg Is Nothing)) Then
                        'Each iteration of orientation will be a new part--parts will not be aggregated
                        lmbp_InteriorCasing = New MultilevelBomPart("InteriorCasing", 1)
                        lmbp_InteriorCasing.ID = "MakeToOrderWoodPart"
                        Dim ls_Orientation As String = lcs_CurSegInner.Orientation.ToString
                        lmbp_InteriorCasing.Description = ls_Interior & " " & ls_Orientation
                        'Tack on the new part to the BOM
                        lmb_InteriorCasing.Parts.Add(lmbp_InteriorCasing)
                        Dim lmbInsProfile As MultilevelBomInstruction = New MultilevelBomInstruction("Part Type", "Interior Casing")
                        lmbp_InteriorCasing.Instructions.Add(lmbInsProfile)
                        ' The same loose-casing rule as in the accessory loop: a "No" or blank
                        ' apply answer marks the radius piece loose.
                        If ls_ApplyInterior = "No" Or (ls_ApplyInterior = "" And ls_Interior <> "") Then
                            Me.AddBomPartInstruction(lmbp_InteriorCasing, lmb_InteriorCasing, "Loose Interior Casing/Accessories", "Yes")
                        End If
                    End If
                Next
            Else
                ' Without radius-only, the series tested here hands its casing to
                ' WoodAddInteriorCasingParts, which is passed common rather than this BOM.
                If ls_SeriesName = "Forgent Series" AndAlso ls_Interior <> "None" Then
                    Me.WoodAddInteriorCasingParts(common)
                End If
            End If
        End If

        ' A BOM that was fetched from common is already registered. Only a newly created BOM that
        ' received at least one part is added, so empty BOMs never appear on common.
        If lmb_InteriorCasing.Parts.Count >= 1 Then
            If common.MultiLevelBOM("Interior Casing/Accessories") Is Nothing Then
                common.MultiLevelBOM.Add(lmb_InteriorCasing)
            End If
        End If

        Dim lmb_Inter As MultilevelBom

        'Next group that mimics the multilevelbom in order to add a clicker part to the interior casing part 
        'This logic makes sure the interior casing contains the clips part
        For Each lmb_Inter In common.MultiLevelBOM
            ' Names are compared, so this also matches the BOM object itself. In that case both
            ' first parts are the same part and nothing is copied.
            If lmb_InteriorCasing.Name = lmb_Inter.Name Then
                'Make sure the internal collection does have a part at its lowest level
                'Also verify the parts exists in the external collection

                If lmb_InteriorCasing.Parts.Count >= 1 Then
                    If lmb_Inter.Parts.Count >= 1 Then
                        'If the lowest level for the current grup is not the clip part then add the clip part to the bom of interior casing
                        Dim lmb_Part As New MultilevelBomPart
                        lmb_Part = lmb_InteriorCasing.Parts(0)
                        ' The first part of this BOM is appended to a same-named BOM only when
                        ' that BOM's first part has a different description. This keeps a repeated
                        ' pass from adding a duplicate.
                        If lmb_Part.Description <> lmb_Inter.Parts(0).Description Then
                            lmb_Inter.Parts.Add(lmb_Part)
                        End If
                    End If
                End If
            End If

        Next

    End Sub


#End Region
End Class
