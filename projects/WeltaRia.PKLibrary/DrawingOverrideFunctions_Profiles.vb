' Sets the glass offset values that a drawing uses for one configured window or door. It reads the
' window's answers, product tests, shape, series, model, panel count and glass sub-units into
' locals, then runs a fixed sequence of product blocks. Each block tests those locals, or calls a
' CSSharedFunctions predicate, and then writes named entries of DrawingInfo.Parameters. That
' parameter collection is the only shared state, so moving a block changes the result. The transom
' profile table, wood core override and corner rules come late and can replace earlier edges, and
' the floor/sill amount is added after everything else.
Imports WeltaRia.Data

Partial Public Class DrawingOverrideFunctions
    Inherits VSAPKLibrary

#Region "Profiles"

    ''' <summary>
    ''' Adjusts the glass offset parameters in DrawingInfo in place for one window. The blocks run
    ''' top to bottom and many of them test overlapping product types. A later block that assigns
    ''' with "=" replaces what an earlier block set, while "+=" and "-=" build on whatever the
    ''' drawing or an earlier block left. Parameters are looked up by name, and most writes do not
    ''' check for Nothing, so each branch expects the drawing for that product to define every name
    ''' it touches. The window is only read, except on one three-panel sliding door path that
    ''' changes a glass sub-unit's Width.
    ''' </summary>
    Public Sub OverrideGlassOffsetParameters(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation)
        'Please document all changes to this function below.  Be as descriptive as possible.

        Dim DoubleHung, DoubleHungStudio, DoubleHungTransom, RadiusHead, HalfRound As Boolean
        ' Ellipse and QuarterRound, together with HalfRound, feed the curved-shape test. In
        ' several wide-stile branches and in the transom profile table, that test copies the side
        ' or stile value onto the head.
        Dim Ellipse, Vinyl, QuarterRound As Boolean
        Dim SingleSlider, TiltTurnTransom As Boolean
        ' These answer strings are read once from the window's question groups. Every later test
        ' compares them with = or Contains against literal back-end text. An answer that matches
        ' none of a block's literals takes no branch in that block, and the parameters keep the
        ' values they had.
        Dim S_Model As String
        Dim S_SashStyle As String
        ' S_CurrentSill holds the door sill answer and is used only by the exterior door block.
        ' The Teutonic block reads the same question again into its own local, windowsill.
        Dim S_CurrentSill As String
        Dim S_VintageDoor As String
        Dim S_Operation As String
        Dim S_ReverseOperation As String
        Dim S_FrameType As String
        ' S_ProductConfiguration is read from the "Hinging" question. Sliding door code compares
        ' it with letter codes such as AF, FA, AFS, SAF, AFA and the four-letter three-panel
        ' codes. The Latitude exterior door chain compares it with SDLT, and the Teutonic block
        ' tests for "S".
        Dim S_ProductConfiguration As String
        Dim S_SashMaterial As String
        Dim S_ReturnWindowName As String
        ' S_radiusblindstop is compared only with "Yes", and only in the double/single hung head
        ' block and its Old World Classic exception.
        Dim S_radiusblindstop As String
        ' S_Shape is taken from window.WindowType. Ellipse2, Sashkit and the Latitude/Windquest
        ' shape flags read window.Shape instead, so the two properties are tested separately in
        ' different blocks. Keep that in mind when adding a shape test.
        Dim S_Shape As WindowTypes

        Dim prc As PricingReturnCodes
        Dim UnitProfile As String
        ' S_SeriesName is the series name as text. Every series test compares it exactly, for
        ' example with "Ultra Series", "Classic Series" or "Latitude Series".
        Dim S_SeriesName As String

        Dim Ellipse2 As Boolean
        Dim Sashkit As Boolean
        ' Holds the answer of the "Modify Window Stiles and Rails" dimension. It is assigned only
        ' inside the transom profile block, where its text chooses between preset values and
        ' measured rail values plus a fixed amount.
        Dim strModifyDoubleHungTransomStiles As String

        ' SashHeight and SashWidth are filled only in the sash kit block, from custom value
        ' lookups. Each sash kit edge there moves by half of the matching amount.
        Dim SashHeight As Single
        Dim SashWidth As Single

        ' S_Model comes from the "Model" question and picks profile branches such as the Match
        ' Magnum, Match Majesta, Craftsman, Royal, Magnum and 3 1/4 inch replacement frame
        ' answers. Some tests use Contains instead of =, for example "Sterling" and "Narrow
        ' Profile".
        S_Model = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Model", True, "")
        ' S_SashStyle reads the "Panel Style" question. Branches compare it with "Regular Stiles",
        ' "Wide Stiles" and "Specify Stiles and Rails". The Teutonic block reads a different
        ' question, "Sash Style", into its own local.
        S_SashStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", True, "")
        S_SeriesName = window.SeriesName.ToString
        ' The door sill answer is read from the parent wrapping, not from the unit.
        S_CurrentSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(window.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True, "")
        ' S_Operation is compared only with "Inswing" and "Outswing". Any other answer skips every
        ' operation-dependent branch in the door and swinging door transom blocks.
        S_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Operation", True, "")
        S_ReverseOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Reverse Operation", True, "")
        ' S_FrameType is matched exactly in some blocks and with Contains in others. A value such
        ' as "OGEE Direct Set" passes only the Contains tests and the explicit OGEE comparisons.
        S_FrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Frame Type", True, "")
        S_ProductConfiguration = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True, "")
        S_Shape = window.WindowType
        ' S_SashMaterial is compared with "Wood", "Clad" and "Extruded". The tests are in the
        ' three-panel AFA sliding door case, the wood sash kit bevel step and several transom
        ' profiles.
        S_SashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material", True, "")
        ' S_VintageDoor is tested in the Ultra crank-out casement branch, where
        ' Contains("Pre-#106") is also accepted, and in the VistaLuxe wood core exclusion for
        ' exactly "Pre-#1116".
        S_VintageDoor = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Vintage", True, "")
        S_radiusblindstop = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Radius Blind Stop/Casing", True, "")
        ' Latitude branches compare this name as a whole string, while the Windquest branches test
        ' parts of it with Contains.
        S_ReturnWindowName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, window)

        ' These flags are computed once from the window. DoubleHung, DoubleHungStudio and
        ' DoubleHungTransom are read only by the Latitude branches near the end. Earlier blocks
        ' call the matching predicates again directly.
        SingleSlider = CSSharedFunctions.CC_IsSingleSlider(window)
        DoubleHung = CSSharedFunctions.CC_IsDoubleHung(window)
        DoubleHungStudio = CSSharedFunctions.CC_IsDoubleHungStudio(window)
        DoubleHungTransom = CSSharedFunctions.CC_IsDoubleHungTransom(window)
        TiltTurnTransom = CSSharedFunctions.CC_IsTiltTurnTransom(window)
        ' Vinyl keeps vinyl exterior doors, hung units, swinging and sliding door transoms, and
        ' sliding doors out of their main blocks. A vinyl sliding door transom instead reaches a
        ' separate branch that changes only the Latitude series.
        Vinyl = CSSharedFunctions.CC_IsVinyl(window)

        prc = Nothing
        UnitProfile = ""

        ' UnitProfile stays empty unless the Profile question exists and is visible. An empty
        ' profile skips the transom profile table near the end.
        If window.QuestionGroups("Unit") IsNot Nothing Then
            If window.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
                If window.QuestionGroups("Unit").Questions("Profile").Visible Then
                    ' The Profile text becomes the key for the exact-name table in the transom
                    ' profile block, for example "CDS", "UDH134" or "MDSS".
                    UnitProfile = window.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                End If
            End If
        End If

        ' RadiusHead splits the sliding door transom table and chooses values in the DHDS and MDSS
        ' profiles. The Heritage Magnum transom branch calls the radius-head predicate again
        ' instead of reading this local.
        RadiusHead = CSSharedFunctions.CC_IsRadiusHead(window)
        HalfRound = CSSharedFunctions.CC_IsHalfRound(window)
        QuarterRound = CSSharedFunctions.CC_IsQuarterRound(window)
        Ellipse = CSSharedFunctions.CC_IsEllipse(window)

        Ellipse2 = False
        Sashkit = False

        ' Ellipse2 and Sashkit come only from window.Shape, separately from the CC_IsSashKit
        ' checks used elsewhere. At most one of them is True.
        If window.Shape = WindowTypes.VSAEllipseCasement Then
            Ellipse2 = True
        ElseIf window.Shape = WindowTypes.VSAEllipsePicture Then
            Sashkit = True
        End If

        Dim NumOfPanelsWide As Single

        ' NumOfPanelsWide stays 0 when there is no parent windowset or no "Number of Panels Wide"
        ' question. In that case none of the panel-count branches below match. It is a Single,
        ' compared with exact whole numbers.
        If (window.ParentWindowset IsNot Nothing) AndAlso (window.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing) Then
            ' CurrentFloatValue is stored as a Single, and the panel counts are then compared with
            ' =. A value of 2 selects the two-panel branches, while a value such as 2.5 selects
            ' none of them.
            NumOfPanelsWide = window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If


        ' Door-specific profile callouts
        If CSSharedFunctions.CC_IsExteriorDoor(window) And Not Vinyl Then
            ' VB And does not short-circuit, so both sides are evaluated. For outswing exterior
            ' doors the sill is set outright by series. 8.78125 is 8 25/32, 8.84375 is 8 27/32 and
            ' 9.09375 is 9 3/32. Ultra uses 8 27/32 except for Craftsman, which shares 8 25/32
            ' with the other non-Classic series.
            If S_SeriesName <> "Classic Series" AndAlso S_SeriesName <> "Ultra Series" AndAlso S_Operation = "Outswing" Then
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 8.78125

            ElseIf S_SeriesName = "Ultra Series" AndAlso S_Model <> "Craftsman" AndAlso S_Operation = "Outswing" Then
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 8.84375

            ElseIf S_SeriesName = "Ultra Series" AndAlso S_Model = "Craftsman" AndAlso S_Operation = "Outswing" Then
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 8.78125

            ElseIf S_SeriesName = "Classic Series" AndAlso S_Operation = "Outswing" Then
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 9.09375

            End If

            ' Inswing doors get no absolute sill above, so these adjustments apply to the
            ' drawing's own value. Outswing adjustments apply to the value just set. For example,
            ' Ultra non-Craftsman with the ADA thermal-break sill gives 8.84375 - 0.375 = 8.46875.
            ' At most one sill adjustment applies per door.
            If S_Operation = "Inswing" AndAlso S_CurrentSill = "Adjustable Wood Cap" Then
                ' Subtracts 0.1875, so a drawing sill of 9 becomes 8.8125. Inswing doors whose
                ' sill answer is not listed in this chain keep the drawing's sill unchanged.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue -= 3 / 16

            ElseIf S_Operation = "Inswing" AndAlso S_CurrentSill = "ADA-compliant w/ Thermal Break" Then
                ' Subtracts 0.6875, the largest inswing reduction. A sill of 9 becomes 8.3125.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue -= 11 / 16

            ElseIf S_Operation = "Inswing" AndAlso
                (S_CurrentSill = "Mahogany - No Edge Glue" Or S_CurrentSill = "Mahogany - Edge Glue" Or
                S_CurrentSill = "Oak - Edge Glue" Or S_CurrentSill = "Custom Species Wood Sill") Then
                ' The four wood sill answers raise the sill by 0.5625 instead of lowering it, so a
                ' sill of 9 becomes 9.5625. The Or operators evaluate all four string comparisons.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue += 9 / 16

            ElseIf S_Operation = "Outswing" AndAlso S_CurrentSill = "ADA-compliant w/ Thermal Break" Then
                ' Subtracts 0.375 from the outswing value assigned above. Classic outswing gives
                ' 9.09375 - 0.375 = 8.71875.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue -= 3 / 8

            ElseIf S_Operation = "Outswing" AndAlso S_CurrentSill = "ADA-compliant w/o Thermal Break" Then
                ' Subtracts 0.625. Classic outswing without a thermal break gives 9.09375 - 0.625
                ' = 8.46875, and a non-Classic, non-Ultra outswing door gives 8.78125 - 0.625 =
                ' 8.15625.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue -= 5 / 8

            End If

        End If

        ' Calls the double and single hung predicates again instead of reading the DoubleHung
        ' flag, and VB Or evaluates both. Only the upper glass head changes in this block, and
        ' only for the shapes tested next.
        If (CSSharedFunctions.CC_IsDoubleHung(window) Or CSSharedFunctions.CC_IsSingleHung(window)) And Not Vinyl Then

            ' These are the four blind-stop shapes. For them, and for half-in-square-out units
            ' with the radius blind stop, the upper glass head is made to match the upper side.
            Dim blnBlindStopShape As Boolean = (S_Shape = WindowTypes.VSABS2SO Or S_Shape = WindowTypes.VSABS2DO Or S_Shape = WindowTypes.VSABS2SOFHC Or S_Shape = WindowTypes.VSABS2DOFHC)

            ' The four blind-stop shapes enter whatever the radius blind stop answer is. The
            ' half-in-square-out test is called here and again in each Old World Classic check
            ' below.
            If blnBlindStopShape Or (CSSharedFunctions.CC_IsHalfInSquareOut(window) AndAlso S_radiusblindstop = "Yes") Then

                ' Drawings name these parameters in one of two orders, "Glass Upper ..." or "Upper
                ' Glass ...". Each branch checks which set exists before writing, and nothing
                ' changes when neither head name exists.
                If DrawingInfo.Parameters("Glass Upper Head Offset") IsNot Nothing Then

                    ' Old World Classic half-in-square-out with the radius blind stop takes a
                    ' fixed head of 3 - 1/32 = 2.96875 instead of copying the side.
                    If S_Model = "Old World Classic" AndAlso CSSharedFunctions.CC_IsHalfInSquareOut(window) AndAlso S_radiusblindstop = "Yes" Then
                        DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = 3 - 1 / 32
                    ElseIf DrawingInfo.Parameters("Glass Upper Side Offset") IsNot Nothing Then
                        ' The shared side offset is preferred, with the left side as fallback. If
                        ' neither exists, the head keeps its earlier value.
                        DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = DrawingInfo.Parameters("Glass Upper Side Offset").FloatValue
                    ElseIf DrawingInfo.Parameters("Glass Upper Left Side Offset") IsNot Nothing Then
                        DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = DrawingInfo.Parameters("Glass Upper Left Side Offset").FloatValue
                    End If

                ElseIf DrawingInfo.Parameters("Upper Glass Head Offset") IsNot Nothing Then

                    ' The same Old World Classic exception, written under the "Upper Glass ..."
                    ' naming. All three conditions must hold, otherwise the side value is copied
                    ' onto the head.
                    If S_Model = "Old World Classic" AndAlso CSSharedFunctions.CC_IsHalfInSquareOut(window) AndAlso S_radiusblindstop = "Yes" Then
                        DrawingInfo.Parameters("Upper Glass Head Offset").FloatValue = 3 - 1 / 32
                    ElseIf DrawingInfo.Parameters("Upper Glass Side Offset") IsNot Nothing Then
                        ' Copies the shared upper side onto the head. For example, a side of 2.75
                        ' gives a head of 2.75 and replaces the drawing's own head value.
                        DrawingInfo.Parameters("Upper Glass Head Offset").FloatValue = DrawingInfo.Parameters("Upper Glass Side Offset").FloatValue
                    ElseIf DrawingInfo.Parameters("Upper Glass Left Side Offset") IsNot Nothing Then
                        DrawingInfo.Parameters("Upper Glass Head Offset").FloatValue = DrawingInfo.Parameters("Upper Glass Left Side Offset").FloatValue
                    End If

                End If

            End If

        End If


        'Sash kit
        If CSSharedFunctions.CC_IsSashKit(window) Then

            ' Each sash kit edge is pulled in by half the returned amount. For example, a height
            ' offset of 1 moves both the upper head and the lower sill in by 0.5.
            SashWidth = CSSharedFunctions.CustomValue("ReturnSashKitBS2SOWidthOffset", CType(window.ParentCommon, VSACommon), window)
            ' Both amounts come from CSSharedFunctions.CustomValue, called with the window's
            ' ParentCommon cast to VSACommon. The width amount is applied to the four side edges,
            ' and the height amount to the upper head and the lower sill.
            SashHeight = CSSharedFunctions.CustomValue("ReturnSashKitBS2SOHeightOffset", CType(window.ParentCommon, VSACommon), window)

            ' Only the head name is tested. This branch expects the five other "Glass Upper/Lower
            ' ..." names to exist alongside it, and the Else branch expects the full "Upper
            ' Glass/Lower Glass ..." set.
            If DrawingInfo.Parameters("Glass Upper Head Offset") IsNot Nothing Then
                ' For example, an upper head of 2.5 with a height offset of 1.5 becomes 2.5 - 0.75
                ' = 1.75. A negative returned amount moves the edge outward, because the half is
                ' subtracted as it is.
                DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue - SashHeight / 2
                DrawingInfo.Parameters("Glass Upper Left Side Offset").FloatValue = DrawingInfo.Parameters("Glass Upper Left Side Offset").FloatValue - SashWidth / 2
                DrawingInfo.Parameters("Glass Upper Right Side Offset").FloatValue = DrawingInfo.Parameters("Glass Upper Right Side Offset").FloatValue - SashWidth / 2

                'Lower sash
                DrawingInfo.Parameters("Glass Lower Sill Offset").FloatValue = DrawingInfo.Parameters("Glass Lower Sill Offset").FloatValue - SashHeight / 2
                ' Lower sash edges mirror the upper ones: the sill takes the height half and both
                ' sides take the width half. All six edges move whatever the shape.
                DrawingInfo.Parameters("Glass Lower Left Side Offset").FloatValue = DrawingInfo.Parameters("Glass Lower Left Side Offset").FloatValue - SashWidth / 2
                DrawingInfo.Parameters("Glass Lower Right Side Offset").FloatValue = DrawingInfo.Parameters("Glass Lower Right Side Offset").FloatValue - SashWidth / 2
            Else
                'Upper sash
                DrawingInfo.Parameters("Upper Glass Head Offset").FloatValue = DrawingInfo.Parameters("Upper Glass Head Offset").FloatValue - SashHeight / 2
                ' The same six reductions are written under the "Upper Glass/Lower Glass" names.
                ' This path is used when the "Glass Upper Head Offset" name is absent from the
                ' drawing.
                DrawingInfo.Parameters("Upper Glass Left Side Offset").FloatValue = DrawingInfo.Parameters("Upper Glass Left Side Offset").FloatValue - SashWidth / 2
                DrawingInfo.Parameters("Upper Glass Right Side Offset").FloatValue = DrawingInfo.Parameters("Upper Glass Right Side Offset").FloatValue - SashWidth / 2

                'Lower sash
                DrawingInfo.Parameters("Lower Glass Sill Offset").FloatValue = DrawingInfo.Parameters("Lower Glass Sill Offset").FloatValue - SashHeight / 2
                DrawingInfo.Parameters("Lower Glass Left Side Offset").FloatValue = DrawingInfo.Parameters("Lower Glass Left Side Offset").FloatValue - SashWidth / 2
                DrawingInfo.Parameters("Lower Glass Right Side Offset").FloatValue = DrawingInfo.Parameters("Lower Glass Right Side Offset").FloatValue - SashWidth / 2
            End If

        End If


        'Transom windows
        If CSSharedFunctions.CC_IsSwingingDoorTransom(window) And Not Vinyl Then
            ' VB And evaluates all three comparisons, and the chain takes only the first match.
            ' Inswing frames other than Direct Set fall through without a write. So do outswing
            ' Sash Set frames with Wide Stiles, and outswing frames that are neither Sash Set nor
            ' Direct Set.
            If S_Operation = "Inswing" And S_FrameType = "Direct Set" And S_SeriesName <> "Classic Series" Then
                ' 1.125 - 5/16 = 0.8125, which is 13/16 on every edge for non-Classic inswing
                ' Direct Set transoms.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1.125 - 5 / 16
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1.125 - 5 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1.125 - 5 / 16
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1.125 - 5 / 16

                ' Glass Side Offset is written only for non-rectangular shapes; rectangles use the
                ' four separate edges. The same rule repeats throughout this method.
                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1.125 - 5 / 16
                End If

            ElseIf S_Operation = "Inswing" And S_FrameType = "Direct Set" And S_SeriesName = "Classic Series" Then
                ' Classic inswing Direct Set uses 0.875, which is 1/16 more than the 0.8125 given
                ' to the other series in the branch above.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 7 / 8
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 7 / 8
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 7 / 8
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 7 / 8

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 7 / 8
                End If

            ElseIf S_SeriesName = "Ultra Series" And S_Operation = "Outswing" And S_FrameType = "Sash Set" And S_SashStyle <> "Wide Stiles" Then
                ' Wide Stiles is excluded from both Sash Set outswing branches, so those transoms
                ' get their stile values from the wide-stile block below instead.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 5 / 16
                ' 3 + 5/16 is 3.3125 on every edge for Ultra outswing Sash Set transoms without
                ' wide stiles.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 5 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 5 / 16
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 5 / 16

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 5 / 16
                End If

            ElseIf S_Operation = "Outswing" And S_FrameType = "Sash Set" And S_SashStyle <> "Wide Stiles" Then
                ' This covers outswing Sash Set for every series except Ultra, which is caught by
                ' the branch above.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 1 / 16
                ' 3 + 1/16 is 3.0625, which is 1/4 less than the Ultra value in the branch above.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 1 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 1 / 16
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 1 / 16

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 1 / 16
                End If

            ElseIf S_Operation = "Outswing" And S_FrameType = "Direct Set" And S_SeriesName <> "Ultra Series" Then
                ' For outswing Direct Set, 15/16 + 1/4 = 1 3/16 for series other than Ultra, and 1
                ' 1/4 for Ultra in the next branch.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 15 / 16 + 1 / 4
                ' Each edge becomes 1.1875 here. Ultra, in the next branch, gets 1.25, which is
                ' 1/16 more.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 15 / 16 + 1 / 4
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 15 / 16 + 1 / 4
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 15 / 16 + 1 / 4

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 15 / 16 + 1 / 4
                End If

            ElseIf S_Operation = "Outswing" And S_FrameType = "Direct Set" And S_SeriesName = "Ultra Series" Then
                ' 1 + 1/4 is 1.25 on every edge. Wide stiles are not excluded from the two Direct
                ' Set outswing branches. For Heritage and Ultra the wide-stile block below then
                ' replaces these values; other series keep them.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 1 / 4

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 1 / 4
                End If

            End If

        End If

        ' This runs after the block above and replaces its values for wide-stile swinging door
        ' transoms. Series and operations not listed here keep what the earlier block set.
        If (S_SashStyle = "Wide Stiles") And (CSSharedFunctions.CC_IsSwingingDoorTransom(window) And Not Vinyl) Then
            ' For Heritage inswing only the stiles change. The head and sill keep the values
            ' already present.
            If (S_Operation = "Inswing") And (S_SeriesName = "Heritage Series") Then
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = DrawingInfo.Parameters("Glass Head Offset").FloatValue
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = DrawingInfo.Parameters("Glass Sill Offset").FloatValue
                ' 4 + 27/32 is 4.84375 on both stiles. Head and sill keep whatever the drawing or
                ' the earlier transom chain produced, for example 0.8125 when that chain matched a
                ' non-Classic inswing Direct Set transom.
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 4 + 27 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 4 + 27 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 4 + 27 / 32
                    ' On half round, quarter round and ellipse shapes, and on the two shapes
                    ' flagged near the top, the head takes the stile value as well.
                    If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                        ' On curved shapes the head is raised to the stile value. A half round
                        ' Heritage inswing transom therefore ends with 4.84375 on the head, both
                        ' stiles and the shared side, while the sill keeps its earlier value.
                        DrawingInfo.Parameters("Glass Head Offset").FloatValue = 4 + 27 / 32
                    End If
                End If

            ElseIf (S_Operation = "Inswing") And (S_SeriesName = "Ultra Series") Then
                ' Ultra inswing wide stiles set head and sill to 2 + 15/16 = 2.9375 and the stiles
                ' to 4.84375. For curved shapes the test below then lifts only the head to the
                ' stile value.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 15 / 16
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 15 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 4 + 27 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 4 + 27 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 4 + 27 / 32
                    If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                        DrawingInfo.Parameters("Glass Head Offset").FloatValue = 4 + 27 / 32
                    End If
                End If

            ElseIf (S_Operation = "Outswing") And (S_SeriesName = "Heritage Series") Then
                ' Heritage outswing: head and sill become 3.0625 and the stiles 5 + 7/32 =
                ' 5.21875. These assignments replace whatever the earlier transom chain wrote for
                ' this transom.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 1 / 16
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 1 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 7 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 7 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 7 / 32
                    If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                        DrawingInfo.Parameters("Glass Head Offset").FloatValue = 5 + 7 / 32
                    End If
                End If

            ElseIf (S_Operation = "Outswing") And (S_SeriesName = "Ultra Series") Then
                ' Ultra outswing wide stiles take 3.3125 on head and sill, the same value as Ultra
                ' Sash Set regular stiles above, with 5.21875 on the stiles.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 5 / 16
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 5 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 7 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 7 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 7 / 32
                    If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                        DrawingInfo.Parameters("Glass Head Offset").FloatValue = 5 + 7 / 32
                    End If
                End If

            End If
        End If

        'Sliding door windows
        If CSSharedFunctions.CC_IsSlidingDoorTransom(window) And Not Vinyl Then
            ' Sliding door transoms split first on radius head, then on series, sash style and
            ' frame type. The first matching branch wins.
            If Not RadiusHead Then
                ' 3 + 39/64 is 3.609375 on every edge. Regular Stiles need a Sash Set frame here,
                ' while the wide-stile and specified-stile branches below accept any frame type.
                If (S_SeriesName = "Heritage Series" Or S_SeriesName = "Classic Series") And (S_SashStyle = "Regular Stiles") And (S_FrameType = "Sash Set") Then
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 39 / 64
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 39 / 64
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 39 / 64
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 39 / 64

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 39 / 64
                    End If

                ElseIf (S_SeriesName = "Heritage Series" Or S_SeriesName = "Classic Series") And (S_SashStyle = "Wide Stiles") Then
                    ' Head and sill stay at 3.609375 while the stiles widen to 5.25. Unlike the
                    ' Ultra and VistaLuxe wide branches, this one does not lift the head for
                    ' curved shapes.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 39 / 64
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 39 / 64
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 1 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 1 / 4

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 1 / 4
                    End If

                ElseIf (S_SeriesName = "Heritage Series" Or S_SeriesName = "Classic Series") And (S_SashStyle = "Specify Stiles and Rails") Then
                    ' Each sub-unit named exactly "Glass" adds its rail and stile increments onto
                    ' the current offsets, so the drawing's values are the base. If there is more
                    ' than one such sub-unit, their increments add up.
                    Dim damSubUnit As Window

                    ' Walks every sub-unit of the window. Only sub-units named exactly "Glass"
                    ' contribute, so a transom whose glass sub-unit has another name gets no
                    ' increment at all.
                    For Each damSubUnit In window.SubUnits
                        If damSubUnit.SubUnitName = "Glass" Then

                            ' The four increments restart at 0 for each matching sub-unit because
                            ' each declaration carries an initializer. Nothing from one sub-unit's
                            ' answers carries over to the next.
                            Dim toprailoffset As Single = 0
                            Dim bottomrailoffset As Single = 0
                            Dim leftstileoffset As Single = 0
                            Dim rightstileoffset As Single = 0

                            ' The rail and stile choices are read from each sub-unit's own Unit
                            ' group, not from the parent window.
                            Dim S_DamTopRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Top Rail", True, "")
                            Dim S_DamBottomRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Bottom Rail", True, "")

                            Dim S_DamleftStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Left Stile", True, "")
                            Dim S_DamrightStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Right Stile", True, "")


                            ' A preset 4 9/16 rail adds 2 1/2 and the standard 3 inch rail adds
                            ' 55/64. A rail answer not matched here adds 0.
                            If S_DamTopRail = "4 9/16""" Then
                                toprailoffset = 2 + 1 / 2
                            ElseIf S_DamTopRail = "Standard Top Rail (3"")" Then
                                ' 55/64 is 0.859375, the amount added for the standard 3 inch top
                                ' rail.
                                toprailoffset = 55 / 64
                            ElseIf (S_DamTopRail = "Custom Top Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail") IsNot Nothing Then

                                ' The custom width is read only after the Unit group and the
                                ' Custom Top Rail question are both confirmed present. AndAlso
                                ' stops at the first False, so neither lookup is made on Nothing.
                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue

                                ' A custom width of 0 or less leaves the increment at 0. Otherwise
                                ' the increment is the width less 2 3/4, so a 4 inch custom rail
                                ' adds 1.25.
                                If customdimension > 0 Then
                                    ' CType narrows the result to Single. A custom width above 0
                                    ' but under 2 3/4 gives a negative increment: a width of 2
                                    ' gives -0.75, which pulls the edge in.
                                    toprailoffset = CType(customdimension - (2 + 3 / 4), Single)
                                End If
                            End If


                            ' The bottom rail follows the top rail's table. The only difference is
                            ' that the standard answer reads "Standard Bottom Rail (3")".
                            If S_DamBottomRail = "4 9/16""" Then
                                bottomrailoffset = 2 + 1 / 2
                            ElseIf S_DamBottomRail = "Standard Bottom Rail (3"")" Then
                                bottomrailoffset = 55 / 64
                            ElseIf (S_DamBottomRail = "Custom Bottom Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    bottomrailoffset = CType(customdimension - (2 + 3 / 4), Single)
                                End If
                            End If

                            ' Stile presets use different answer text from the rails, "Wide Stile
                            ' (4 9/16")" and "Standard Left Stile (3")", but they add the same 2
                            ' 1/2 and 55/64.
                            If S_DamleftStile = "Wide Stile (4 9/16"")" Then
                                leftstileoffset = 2 + 1 / 2
                            ElseIf S_DamleftStile = "Standard Left Stile (3"")" Then
                                leftstileoffset = 55 / 64
                            ElseIf (S_DamleftStile = "Custom Left Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    leftstileoffset = CType(customdimension - (2 + 3 / 4), Single)
                                End If
                            End If

                            ' The right stile repeats the left stile table, with the "Standard
                            ' Right Stile (3")" answer and its own custom question.
                            If S_DamrightStile = "Wide Stile (4 9/16"")" Then
                                rightstileoffset = 2 + 1 / 2
                            ElseIf S_DamrightStile = "Standard Right Stile (3"")" Then
                                rightstileoffset = 55 / 64
                            ElseIf (S_DamrightStile = "Custom Right Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    rightstileoffset = CType(customdimension - (2 + 3 / 4), Single)
                                End If
                            End If


                            ' Each increment is added with +=, so a drawing head of 3 with a 4
                            ' 9/16 top rail becomes 5.5. Glass Side Offset is not touched in this
                            ' loop, even on non-rectangular shapes.
                            DrawingInfo.Parameters("Glass Head Offset").FloatValue += toprailoffset
                            DrawingInfo.Parameters("Glass Sill Offset").FloatValue += bottomrailoffset
                            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue += leftstileoffset
                            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue += rightstileoffset

                        End If
                    Next

                ElseIf (S_SeriesName = "Ultra Series") And (S_SashStyle = "Regular Stiles") And (S_FrameType = "Sash Set") Then
                    ' Ultra regular stiles on a Sash Set frame take 3.3125 on every edge.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 5 / 16
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 5 / 16
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 5 / 16
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 5 / 16

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 5 / 16
                    End If

                ElseIf (S_SeriesName = "Ultra Series") And (S_SashStyle = "Wide Stiles") Then
                    ' Ultra wide stiles: head and sill 3.3125 and stiles 5 + 3/16 = 5.1875, for
                    ' any frame type.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 5 / 16
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 5 / 16
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 3 / 16
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 3 / 16

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 3 / 16

                        ' Curved shapes in this branch use 4 25/32 for the head, not the 5 3/16
                        ' side value.
                        If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 4 + 25 / 32
                        End If
                    End If

                ElseIf (S_SeriesName = "Ultra Series") And (S_SashStyle = "Specify Stiles and Rails") Then
                    ' The same per-sub-unit loop as the Heritage and Classic case, using Ultra's
                    ' smaller preset increments.
                    Dim damSubUnit As Window

                    For Each damSubUnit In window.SubUnits
                        If damSubUnit.SubUnitName = "Glass" Then

                            Dim toprailoffset As Single = 0
                            Dim bottomrailoffset As Single = 0
                            Dim leftstileoffset As Single = 0
                            Dim rightstileoffset As Single = 0

                            Dim S_DamTopRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Top Rail", True, "")
                            Dim S_DamBottomRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Bottom Rail", True, "")

                            Dim S_DamleftStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Left Stile", True, "")
                            Dim S_DamrightStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Right Stile", True, "")

                            ' For the same presets Ultra adds less than Heritage and Classic: 2
                            ' 7/16 and 9/16. The custom rule is still the width less 2 3/4.
                            If S_DamTopRail = "4 9/16""" Then
                                ' 2 + 7/16 is 2.4375, which is 1/16 less than the Heritage/Classic
                                ' preset. The standard rail adds 9/16 = 0.5625.
                                toprailoffset = 2 + 7 / 16
                            ElseIf S_DamTopRail = "Standard Top Rail (3"")" Then
                                toprailoffset = 9 / 16
                            ElseIf (S_DamTopRail = "Custom Top Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    ' A 4 inch custom rail adds 1.25 here too, so custom rails
                                    ' give the same increment as in the Heritage and Classic loop.
                                    toprailoffset = CType(customdimension - (2 + 3 / 4), Single)
                                End If
                            End If

                            If S_DamBottomRail = "4 9/16""" Then
                                bottomrailoffset = 2 + 7 / 16
                            ElseIf S_DamBottomRail = "Standard Bottom Rail (3"")" Then
                                bottomrailoffset = 9 / 16
                            ElseIf (S_DamBottomRail = "Custom Bottom Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    bottomrailoffset = CType(customdimension - (2 + 3 / 4), Single)
                                End If
                            End If

                            If S_DamleftStile = "Wide Stile (4 9/16"")" Then
                                leftstileoffset = 2 + 7 / 16
                            ElseIf S_DamleftStile = "Standard Left Stile (3"")" Then
                                leftstileoffset = 9 / 16
                            ElseIf (S_DamleftStile = "Custom Left Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    leftstileoffset = CType(customdimension - (2 + 3 / 4), Single)
                                End If
                            End If

                            If S_DamrightStile = "Wide Stile (4 9/16"")" Then
                                rightstileoffset = 2 + 7 / 16
                            ElseIf S_DamrightStile = "Standard Right Stile (3"")" Then
                                rightstileoffset = 9 / 16
                            ElseIf (S_DamrightStile = "Custom Right Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    rightstileoffset = CType(customdimension - (2 + 3 / 4), Single)
                                End If
                            End If


                            ' Added with +=, so two "Glass" sub-units that both choose the preset
                            ' 4 9/16 top rail raise the head by 2 × 2.4375 = 4.875.
                            DrawingInfo.Parameters("Glass Head Offset").FloatValue += toprailoffset
                            DrawingInfo.Parameters("Glass Sill Offset").FloatValue += bottomrailoffset
                            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue += leftstileoffset
                            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue += rightstileoffset
                        End If
                    Next

                ElseIf (S_SeriesName = "VistaLuxe Collection") And (S_SashStyle = "Regular Stiles") And (S_FrameType = "Sash Set") Then
                    ' 3 + 13/16 is 3.8125 on every edge for VistaLuxe regular stiles on a Sash Set
                    ' frame.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 13 / 16
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 13 / 16
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 13 / 16
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 13 / 16

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 13 / 16
                    End If

                ElseIf (S_SeriesName = "VistaLuxe Collection") And (S_SashStyle = "Wide Stiles") Then
                    ' VistaLuxe wide stiles keep 3.8125 on head and sill and widen the stiles to
                    ' 5.8125. Curved shapes then lift the head to the same 5.8125.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 13 / 16
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 13 / 16
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 13 / 16
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 13 / 16

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 13 / 16

                        If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 5 + 13 / 16
                        End If
                    End If
                Else
                    ' VistaLuxe with specified stiles and rails is left unchanged by this block.
                    If (S_SeriesName = "VistaLuxe Collection") And (S_SashStyle = "Specify Stiles and Rails") Then
                    Else
                        ' Not applies only to the parenthesised series test, so this reads
                        ' (neither Ultra nor VistaLuxe) And Direct Set. Sash Set frames with a
                        ' style not handled above reach neither branch and keep their values.
                        If Not (S_SeriesName = "Ultra Series" Or S_SeriesName = "VistaLuxe Collection") And S_FrameType = "Direct Set" Then
                            ' 13/16 is 0.8125 on every edge for Direct Set frames outside Ultra
                            ' and VistaLuxe that no earlier branch took.
                            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 13 / 16
                            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 13 / 16
                            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 13 / 16
                            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 13 / 16

                            If S_Shape <> WindowTypes.VSARectangle Then
                                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 13 / 16
                            End If

                        ElseIf (S_SeriesName = "Ultra Series" Or S_SeriesName = "VistaLuxe Collection") And S_FrameType = "Direct Set" Then
                            ' Ultra and VistaLuxe Direct Set frames take 1.25. This branch is
                            ' reached only after the branches above failed, for example Ultra with
                            ' regular stiles on a Direct Set frame.
                            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 1 / 4
                            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 1 / 4
                            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 1 / 4
                            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 1 / 4

                            If S_Shape <> WindowTypes.VSARectangle Then
                                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 1 / 4
                            End If

                        End If

                    End If

                End If

            ElseIf RadiusHead Then
                ' Radius-head sliding door transoms use their own table. Heritage and Classic with
                ' regular stiles both get 2 3/4 on every edge.
                If (S_SeriesName = "Heritage Series") And Not (S_SashStyle = "Wide Stiles") And (S_FrameType = "Sash Set") Then
                    ' Not (Wide Stiles) lets both Regular Stiles and Specify Stiles and Rails
                    ' through. Radius-head transoms never run the sub-unit loops, so Heritage with
                    ' specified stiles on a Sash Set frame gets these fixed values.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 3 / 4
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 3 / 4
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 3 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 3 / 4

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 3 / 4
                    End If

                ElseIf (S_SeriesName = "Ultra Series") And Not (S_SashStyle = "Wide Stiles") And (S_FrameType = "Sash Set") Then
                    ' 3 + 19/32 is 3.59375 on every edge for Ultra radius-head Sash Set transoms
                    ' without wide stiles.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 19 / 32
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 19 / 32
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 19 / 32
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 19 / 32

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 19 / 32
                    End If

                ElseIf (S_SeriesName = "Classic Series") And Not (S_SashStyle = "Wide Stiles") And (S_FrameType = "Sash Set") Then
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 3 / 4
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 3 / 4
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 3 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 3 / 4

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 3 / 4
                    End If

                ElseIf (S_SeriesName = "Heritage Series" Or S_SeriesName = "Classic Series") And (S_SashStyle = "Wide Stiles") Then
                    ' Radius-head Heritage and Classic wide stiles take 2.75 on head and sill and
                    ' 4 + 25/32 = 4.78125 on the stiles. Curved shapes then lift the head to
                    ' 4.78125.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 3 / 4
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 3 / 4
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 4 + 25 / 32
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 4 + 25 / 32

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 4 + 25 / 32
                        If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 4 + 25 / 32
                        End If
                    End If

                ElseIf (S_SeriesName = "Ultra Series") And (S_SashStyle = "Wide Stiles") Then
                    ' For Ultra wide stiles with a radius head, curved shapes get 4 3/16 on head
                    ' and sill and other shapes get 3 1/8. The stiles are 5 1/4 either way.
                    If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                        ' 4 + 3/16 is 4.1875. For curved shapes both the head and the sill take
                        ' it, not only the head.
                        DrawingInfo.Parameters("Glass Head Offset").FloatValue = 4 + 3 / 16
                        DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 4 + 3 / 16

                    Else
                        ' 3 + 1/8 is 3.125 for the remaining, non-curved radius-head shapes.
                        DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 1 / 8
                        DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 1 / 8

                    End If

                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 1 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 1 / 4

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 1 / 4
                    End If

                ElseIf (S_SeriesName = "VistaLuxe Collection") And Not (S_SashStyle = "Wide Stiles") And (S_FrameType = "Sash Set") Then
                    ' VistaLuxe radius-head transoms without wide stiles on a Sash Set frame take
                    ' the same 3.8125 as the non-radius VistaLuxe branch.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 13 / 16
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 13 / 16
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 13 / 16
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 13 / 16

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 13 / 16
                    End If

                ElseIf (S_SeriesName = "VistaLuxe Collection") And (S_SashStyle = "Wide Stiles") Then
                    ' For VistaLuxe wide stiles, curved shapes put 5.8125 on both head and sill,
                    ' matching the stiles. Other shapes keep 3.8125.
                    If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                        DrawingInfo.Parameters("Glass Head Offset").FloatValue = 5 + 13 / 16
                        DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 5 + 13 / 16

                    Else
                        DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 13 / 16
                        DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 13 / 16

                    End If

                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 13 / 16
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 13 / 16

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 13 / 16
                    End If

                ElseIf Not (S_SeriesName = "Ultra Series" Or S_SeriesName = "VistaLuxe Collection") And S_FrameType = "Direct Set" Then
                    ' Direct Set radius-head frames outside Ultra and VistaLuxe take 0.8125, the
                    ' same as the non-radius case.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 13 / 16
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 13 / 16
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 13 / 16
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 13 / 16

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 13 / 16
                    End If

                ElseIf (S_SeriesName = "Ultra Series" Or S_SeriesName = "VistaLuxe Collection") And S_FrameType = "Direct Set" Then
                    ' Ultra and VistaLuxe radius-head Direct Set frames take 1.25. A radius-head
                    ' combination matched by no branch keeps its values, for example Ultra regular
                    ' stiles on a frame that is neither Sash Set nor Direct Set.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 1 / 4

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 1 / 4
                    End If

                End If

            End If

        ElseIf CSSharedFunctions.CC_IsSlidingDoorTransom(window) Then
            ' Only vinyl sliding door transoms reach this branch, and only Latitude is changed.
            If window.SeriesName.ToString = "Latitude Series" Then
                ' 2 + 1/32 is 2.03125 on every edge. Vinyl sliding door transoms of any other
                ' series pass through here unchanged.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 1 / 32
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 1 / 32
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 1 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 1 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 1 / 32
                End If

            End If

        End If

        'Double hung transom windows
        If CSSharedFunctions.CC_IsDoubleSingleHungTransom(window) And S_FrameType = "Direct Set" Then
            ' This ElseIf chain applies at most one transom family. Hung transoms match Direct Set
            ' exactly, but the later tests use Contains, so "OGEE Direct Set" passes the
            ' casement/awning and tilt-turn tests.
            If S_Model <> "Match Majesta Profile" Then
                ' Applies to every model except Match Majesta, including an empty model answer.
                ' The Direct Set test is exact, so an "OGEE Direct Set" hung transom skips this
                ' branch and the Sash Set branch.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 13 / 16
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 13 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 13 / 16
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 13 / 16

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 13 / 16
                End If

            ElseIf S_Model = "Match Majesta Profile" Then
                ' Match Majesta takes 7/8 = 0.875. The ElseIf restates the negation of the If, so
                ' exactly one of the two branches runs.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 7 / 8
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 7 / 8
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 7 / 8
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 7 / 8

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 7 / 8
                End If

            End If

        ElseIf CSSharedFunctions.CC_IsDoubleSingleHungTransom(window) And S_FrameType.Contains("Sash Set") Then

            ' This branch is Heritage Magnum without a radius head. The next branch catches the
            ' radius-head case with 4 9/32 on head and sides. The sill is 3 3/16 in both.
            If S_SeriesName = "Heritage Series" And S_Model = "Match Magnum Profile" And Not CSSharedFunctions.CC_IsRadiusHead(window) Then
                ' Heritage Magnum on a Sash Set frame: head and stiles 3.25, sill 3 + 3/16 =
                ' 3.1875.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 1 / 4
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 3 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 1 / 4
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 1 / 4

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 1 / 4
                End If

            ElseIf S_SeriesName = "Heritage Series" And S_Model = "Match Magnum Profile" Then
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 4 + 9 / 32
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 3 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 4 + 9 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 4 + 9 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 4 + 9 / 32
                End If

            ElseIf S_SeriesName = "Ultra Series" And S_Model = "Match Magnum Profile" Then
                ' Ultra Magnum puts 4 + 9/32 = 4.28125 on every edge, sill included, with no
                ' radius-head split.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 4 + 9 / 32
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 4 + 9 / 32
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 4 + 9 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 4 + 9 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 4 + 9 / 32
                End If

            ElseIf S_Model = "Match Majesta Profile" Then
                ' Match Majesta on a Sash Set frame: head and sill 3 + 7/16 = 3.4375 and stiles 3
                ' + 11/16 = 3.6875, for any series.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 7 / 16
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 7 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 11 / 16
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 11 / 16

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 11 / 16
                End If

            ElseIf S_Model = "Match Old World Classic Profile" Then
                ' Old World Classic sets only the stiles, so head and sill keep their earlier
                ' values.
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 21 / 32
                ' 2 + 21/32 is 2.65625 on both stiles. A Sash Set hung transom whose model matches
                ' none of these branches keeps every edge as it was.
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 21 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 21 / 32
                End If

            End If

        ElseIf CSSharedFunctions.CC_IsCasementAwningTransom(window) And S_FrameType.Contains("Direct Set") Then
            ' Every series except Ultra takes 1.1875 on all edges. Contains also lets OGEE and any
            ' other Direct Set variant in.
            If S_SeriesName <> "Ultra Series" Then
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 3 / 16
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 3 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 3 / 16
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 3 / 16

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 3 / 16
                End If

            ElseIf S_SeriesName = "Ultra Series" And Not (S_FrameType = "OGEE Direct Set") Then
                ' Both Ultra branches assign 1 1/4 to every edge. OGEE Direct Set is split into
                ' its own branch.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 1 / 4

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 1 / 4
                End If

            ElseIf S_SeriesName = "Ultra Series" And S_FrameType = "OGEE Direct Set" Then
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 1 / 4

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 1 / 4
                End If

            End If

        ElseIf CSSharedFunctions.CC_IsTiltTurnTransom(window) And S_FrameType.Contains("Direct Set") AndAlso S_SeriesName = "Ultra Series" Then
            ' Tilt-turn transoms are changed only for Ultra with a Direct Set frame.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 1 / 8
            ' 3 + 1/8 is 3.125 on every edge. This is the last ElseIf of the chain, so it is
            ' reached only when the hung and casement/awning transom tests above did not match.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 1 / 8
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 1 / 8
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 1 / 8

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 1 / 8
            End If

        End If

        'Double hung studio windows
        If CSSharedFunctions.CC_IsDoubleSingleHungStudio(window) Then
            If S_Model = "Match Magnum Profile" Then
                ' Magnum studios: head and stiles 3 + 9/32 = 3.28125 and sill 5 + 9/32 = 5.28125,
                ' exactly 2 inches more than the head.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 9 / 32
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 5 + 9 / 32
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 9 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 9 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 9 / 32
                End If

            ElseIf S_Model = "Match Majesta Profile" Then
                ' Majesta studio head 3 + 59/64 = 3.921875 and sill 5 + 33/64 = 5.515625, before
                ' the curved-shape head adjustment below.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 59 / 64
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 5 + 33 / 64

                ' Majesta studios keep 3 59/64 on the head unless the shape is half round, quarter
                ' round or ellipse. In those cases the head matches the 3 11/16 stiles. Ellipse2
                ' and Sashkit are not checked here.
                If HalfRound Or QuarterRound Or Ellipse Then
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 11 / 16
                End If

                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 11 / 16
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 11 / 16

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 11 / 16
                End If

            ElseIf (S_Model = "Match Traditional Profile" Or S_Model = "Match Sterling Profile" Or S_Model = "Match XL Sterling Profile") AndAlso (S_Shape = WindowTypes.VSABS2DO Or S_Shape = WindowTypes.VSABS2DOFHC) Then
                ' This covers only the two blind-stop double-out shapes, which are never
                ' rectangles, so Glass Side Offset is set without the shape test.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 1 / 2
                ' Sill 4 + 11/16 = 4.6875, with 2.5 on head and sides. The model is compared
                ' exactly, so only the three listed model names match.
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 4 + 11 / 16
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 1 / 2
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 1 / 2
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 1 / 2

            End If

        End If

        'Sliding door
        If CSSharedFunctions.CC_IsSlidingDoor(window) And Not Vinyl _
        And Not S_Model = "Viewport" _
        And Not CSSharedFunctions.IsStileAndRailOverlapProduct(window) Then

            ' Viewport and stile-and-rail overlap products are excluded and keep the drawing's
            ' values. A panel count outside 1 to 4, including the 0 default, changes nothing here.
            If NumOfPanelsWide = 1 Then
                ' One-panel wide stiles are set outright, while the two-, three- and four-panel
                ' wide-stile branches add to the drawing's values.
                If S_SashStyle = "Wide Stiles" Then
                    ' One panel with wide stiles: head 5 + 7/16 = 5.4375, sill 8 + 9/16 = 8.5625
                    ' and stiles 5.25. Regular Stiles has no one-panel branch and keeps the
                    ' drawing's values.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 5 + 7 / 16
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 8 + 9 / 16
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 1 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 1 / 4

                    If S_Shape <> WindowTypes.VSARectangle Then
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 1 / 4
                    End If

                ElseIf S_SashStyle = "Specify Stiles and Rails" Then
                    Dim damSubUnit As Window

                    ' Uses the same exact "Glass" name test as the transom loops. Each matching
                    ' sub-unit adds its own increments to the same four edges.
                    For Each damSubUnit In window.SubUnits
                        If damSubUnit.SubUnitName = "Glass" Then

                            Dim toprailoffset As Single = 0
                            Dim bottomrailoffset As Single = 0
                            Dim leftstileoffset As Single = 0
                            Dim rightstileoffset As Single = 0

                            Dim S_DamTopRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Top Rail", True, "")
                            Dim S_DamBottomRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Bottom Rail", True, "")

                            Dim S_DamleftStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Left Stile", True, "")
                            Dim S_DamrightStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Right Stile", True, "")

                            ' On sliding door panels a preset 4 9/16 top rail adds 1 13/16. The
                            ' standard rail has no branch and adds 0.
                            If S_DamTopRail = "4 9/16""" Then
                                ' 1 + 13/16 is 1.8125 for the preset 4 9/16 top rail on sliding
                                ' door panels.
                                toprailoffset = 1 + 13 / 16
                            ElseIf (S_DamTopRail = "Custom Top Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue

                                ' A custom rail adds width - 2 53/64 + 1/64, which is the width
                                ' less 2 13/16. A 4 9/16 custom rail gives 4.5625 - 2.8125 = 1.75.
                                If customdimension > 0 Then
                                    toprailoffset = CType(customdimension - (2 + 53 / 64) + 1 / 64, Single)
                                End If
                            End If


                            ' The taller preset bottom rails add more: 7 9/16 adds 4 3/4 and 12
                            ' 5/8 adds 9 13/16.
                            If S_DamBottomRail = "4 9/16""" Then
                                bottomrailoffset = 1 + 13 / 16
                            ElseIf S_DamBottomRail = "7 9/16""" Then
                                bottomrailoffset = 4 + 3 / 4
                            ElseIf S_DamBottomRail = "12 5/8""" Then
                                bottomrailoffset = 9 + 13 / 16
                            ElseIf (S_DamBottomRail = "Custom Bottom Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    bottomrailoffset = CType(customdimension - (2 + 53 / 64) + 1 / 64, Single)
                                End If
                            End If


                            If S_DamleftStile = "Wide Stile (4 9/16"")" Then
                                ' 1 + 5/8 is 1.625 for the preset wide stile, which is 1/16 more
                                ' than a custom stile of the same 4 9/16 width. Standard stiles
                                ' have no branch and add 0.
                                leftstileoffset = 1 + 5 / 8
                            ElseIf (S_DamleftStile = "Custom Left Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue

                                ' A custom stile adds width - 2 63/64 - 1/64, which is the width
                                ' less 3. A 4 9/16 custom stile gives 1.5625.
                                If customdimension > 0 Then
                                    leftstileoffset = CType(customdimension - (2 + 63 / 64) - 1 / 64, Single)
                                End If
                            End If


                            If S_DamrightStile = "Wide Stile (4 9/16"")" Then
                                rightstileoffset = 1 + 5 / 8
                            ElseIf (S_DamrightStile = "Custom Right Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    rightstileoffset = CType(customdimension - (2 + 63 / 64) - 1 / 64, Single)
                                End If
                            End If

                            ' The increments are added, not assigned, so the drawing's offsets are
                            ' the base. Glass Side Offset is not changed, even for non-rectangular
                            ' panels.
                            DrawingInfo.Parameters("Glass Head Offset").FloatValue += toprailoffset
                            DrawingInfo.Parameters("Glass Sill Offset").FloatValue += bottomrailoffset
                            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue += leftstileoffset
                            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue += rightstileoffset

                        End If

                    Next

                End If

            ElseIf NumOfPanelsWide = 2 Then

                ' Two-panel wide stiles add to the drawing's values. The Classic regular-stile
                ' branch below sets them outright instead.
                If S_SashStyle = "Wide Stiles" Then
                    ' Adds 1 + 25/32 = 1.78125 to both heads and 4.75 to both sills, so a drawing
                    ' fixed head of 3.5 becomes 5.28125. The sides gain 1 + 41/64 = 1.640625 and
                    ' the distance between panes gains 3 + 7/32 = 3.21875.
                    DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue += 1 + 25 / 32
                    DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue += 4 + 3 / 4
                    DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue += 1 + 25 / 32
                    DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue += 4 + 3 / 4
                    DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue += 1 + 41 / 64
                    DrawingInfo.Parameters("Glass Operating Side Offset").FloatValue += 1 + 41 / 64
                    DrawingInfo.Parameters("Distance Between Glass").FloatValue += 3 + 7 / 32

                ElseIf S_SashStyle = "Regular Stiles" And S_SeriesName = "Classic Series" Then
                    ' Classic regular stiles set head 3.6875, sill 3.75, sides 3.609375 and
                    ' distance 2 + 9/32 = 2.28125. Regular Stiles in other series has no branch
                    ' and keeps the drawing's values.
                    DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue = 3 + 11 / 16
                    DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue = 3 + 3 / 4
                    DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue = 3 + 11 / 16
                    DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue = 3 + 3 / 4
                    DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue = 3 + 39 / 64
                    DrawingInfo.Parameters("Glass Operating Side Offset").FloatValue = 3 + 39 / 64
                    DrawingInfo.Parameters("Distance Between Glass").FloatValue = 2 + 9 / 32

                ElseIf S_SashStyle = "Specify Stiles and Rails" Then
                    Dim damSubUnit As Window

                    For Each damSubUnit In window.SubUnits
                        ' Contains matches "Left Glass" and "Right Glass", unlike the one-panel
                        ' loop, which needs exactly "Glass".
                        If damSubUnit.SubUnitName.Contains("Glass") Then

                            Dim toprailoffset As Single = 0
                            Dim bottomrailoffset As Single = 0
                            Dim leftstileoffset As Single = 0
                            Dim rightstileoffset As Single = 0

                            Dim S_DamTopRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Top Rail", True, "")
                            Dim S_DamBottomRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Bottom Rail", True, "")

                            Dim S_DamleftStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Left Stile", True, "")
                            Dim S_DamrightStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Right Stile", True, "")

                            ' The rail and stile tables match the one-panel loop, including the
                            ' custom formulas that subtract 2 13/16 for rails and 3 for stiles.
                            If S_DamTopRail = "4 9/16""" Then
                                toprailoffset = 1 + 13 / 16

                            ElseIf (S_DamTopRail = "Custom Top Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    toprailoffset = CType(customdimension - (2 + 53 / 64) + 1 / 64, Single)
                                End If
                            End If


                            If S_DamBottomRail = "4 9/16""" Then
                                bottomrailoffset = 1 + 13 / 16
                            ElseIf S_DamBottomRail = "7 9/16""" Then
                                bottomrailoffset = 4 + 3 / 4
                            ElseIf S_DamBottomRail = "12 5/8""" Then
                                bottomrailoffset = 9 + 13 / 16
                            ElseIf (S_DamBottomRail = "Custom Bottom Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    bottomrailoffset = CType(customdimension - (2 + 53 / 64) + 1 / 64, Single)
                                End If
                            End If


                            If S_DamleftStile = "Wide Stile (4 9/16"")" Then
                                leftstileoffset = 1 + 5 / 8

                            ElseIf (S_DamleftStile = "Custom Left Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    leftstileoffset = CType(customdimension - (2 + 63 / 64) - 1 / 64, Single)
                                End If
                            End If


                            If S_DamrightStile = "Wide Stile (4 9/16"")" Then
                                rightstileoffset = 1 + 5 / 8
                            ElseIf (S_DamrightStile = "Custom Right Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    rightstileoffset = CType(customdimension - (2 + 63 / 64) - 1 / 64, Single)
                                End If
                            End If

                            ' And binds tighter than Or, so this reads (Left Glass And AF) Or
                            ' (Right Glass And FA). That is the fixed pane. Every other glass
                            ' sub-unit goes to the operating offsets, including every sub-unit in
                            ' a configuration that is neither AF nor FA.
                            If (damSubUnit.SubUnitName = "Left Glass") And (S_ProductConfiguration = "AF") Or (damSubUnit.SubUnitName = "Right Glass") And (S_ProductConfiguration = "FA") Then

                                DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue += toprailoffset
                                DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue += bottomrailoffset

                                ' The fixed pane's outer stile goes to its side offset and its
                                ' inner stile goes to the distance between the two panes. In AF
                                ' the fixed pane is on the left, so its left stile is the outer
                                ' one.
                                If S_ProductConfiguration = "AF" Then
                                    DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue += leftstileoffset
                                    DrawingInfo.Parameters("Distance Between Glass").FloatValue += rightstileoffset
                                Else
                                    ' For FA the fixed pane is on the right. A right wide stile of
                                    ' 1.625 widens the fixed side, and the left stile adds to the
                                    ' distance between panes.
                                    DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue += rightstileoffset
                                    DrawingInfo.Parameters("Distance Between Glass").FloatValue += leftstileoffset
                                End If
                            Else
                                ' Operating head and sill take this sub-unit's rail increments. In
                                ' AF "Right Glass" lands here, in FA "Left Glass" does, and a
                                ' sub-unit named only "Glass" always lands here.
                                DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue += toprailoffset
                                DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue += bottomrailoffset

                                ' This mirrors the fixed case: in AF the operating pane's outer
                                ' stile is the right one. Any configuration other than AF is
                                ' handled as FA.
                                If S_ProductConfiguration = "AF" Then
                                    DrawingInfo.Parameters("Glass Operating Side Offset").FloatValue += rightstileoffset
                                    DrawingInfo.Parameters("Distance Between Glass").FloatValue += leftstileoffset
                                Else
                                    ' For FA and every configuration other than AF, the operating
                                    ' pane is treated as the left one, so its left stile is the
                                    ' outer edge.
                                    DrawingInfo.Parameters("Glass Operating Side Offset").FloatValue += leftstileoffset
                                    DrawingInfo.Parameters("Distance Between Glass").FloatValue += rightstileoffset
                                End If
                            End If
                        End If
                    Next

                End If

            ElseIf NumOfPanelsWide = 3 Then
                ' These Select assignments must come before the wide-stile increments below,
                ' because those increments add onto them. Three-panel configurations not listed
                ' keep the drawing's distances.
                Select Case S_ProductConfiguration
                    Case "AFS", "FAS"
                        ' 7 + 7/32 is 7.21875. AFS and FAS set the right-hand distance, and SAF
                        ' and SFA, below, set the left-hand distance to the same amount.
                        DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 7 + 7 / 32

                    Case "SAF", "SFA"
                        DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 7 + 7 / 32

                    Case "AFA"
                        ' For AFA, extruded sashes with regular stiles set only the two distances.
                        ' Regular-stile sashes of any other material set both sides and distances.
                        ' All other AFA cases set only the sides.
                        If S_SashMaterial = "Extruded" Then
                            ' Only Regular Stiles on an extruded sash set the two distances, to 2
                            ' + 3/8 = 2.375. Other extruded styles set the sides to 3 + 17/32 =
                            ' 3.53125 instead.
                            If S_SashStyle = "Regular Stiles" Then
                                DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 2 + 3 / 8
                                DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 2 + 3 / 8

                            Else
                                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 17 / 32
                                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 17 / 32
                            End If

                        ElseIf S_SashStyle = "Regular Stiles" Then
                            ' Non-extruded regular stiles set the sides to 3 + 35/64 = 3.546875
                            ' and both distances to 2 + 11/32 = 2.34375.
                            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 35 / 64
                            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 35 / 64
                            DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 2 + 11 / 32
                            DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 2 + 11 / 32

                        Else
                            ' Wide and specified stiles on non-extruded sashes take the same
                            ' 3.53125 sides as extruded wide stiles. Their distances keep their
                            ' earlier values.
                            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 17 / 32
                            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 17 / 32
                        End If

                End Select


                ' Wide stiles add onto the values from the Select above, or onto the drawing's
                ' values when the configuration is not listed there.
                If S_SashStyle = "Wide Stiles" Then
                    ' Builds on the Select values: for AFS the right distance becomes 7.21875 +
                    ' 3.21875 = 10.4375. The sides gain 1 + 21/32 = 1.65625, 1/64 more than the
                    ' two-panel increment, and all three heads and sills gain 1.78125 and 4.75.
                    DrawingInfo.Parameters("Glass Left Head Offset").FloatValue += 1 + 25 / 32
                    DrawingInfo.Parameters("Glass Left Sill Offset").FloatValue += 4 + 3 / 4
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue += 1 + 21 / 32
                    DrawingInfo.Parameters("Glass Right Head Offset").FloatValue += 1 + 25 / 32
                    DrawingInfo.Parameters("Glass Right Sill Offset").FloatValue += 4 + 3 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue += 1 + 21 / 32
                    DrawingInfo.Parameters("Glass Center Head Offset").FloatValue += 1 + 25 / 32
                    DrawingInfo.Parameters("Glass Center Sill Offset").FloatValue += 4 + 3 / 4
                    DrawingInfo.Parameters("Distance Between Left Glass").FloatValue += 3 + 7 / 32
                    DrawingInfo.Parameters("Distance Between Right Glass").FloatValue += 3 + 7 / 32

                ElseIf S_SashStyle = "Specify Stiles and Rails" Then
                    Dim damSubUnit As Window

                    ' Reads every sub-unit with "Glass" anywhere in its name. The routing below
                    ' handles only "Left Glass", "Right Glass" and "Center Glass", so any other
                    ' glass name adds nothing.
                    For Each damSubUnit In window.SubUnits
                        If damSubUnit.SubUnitName.Contains("Glass") Then

                            Dim toprailoffset As Single = 0
                            Dim bottomrailoffset As Single = 0
                            Dim leftstileoffset As Single = 0
                            Dim rightstileoffset As Single = 0

                            Dim S_DamTopRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Top Rail", True, "")
                            Dim S_DamBottomRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Bottom Rail", True, "")

                            Dim S_DamleftStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Left Stile", True, "")
                            Dim S_DamrightStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Right Stile", True, "")

                            If S_DamTopRail = "4 9/16""" Then
                                toprailoffset = 1 + 13 / 16

                            ElseIf (S_DamTopRail = "Custom Top Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    toprailoffset = CType(customdimension - (2 + 53 / 64) + 1 / 64, Single)
                                End If
                            End If


                            If S_DamBottomRail = "4 9/16""" Then
                                bottomrailoffset = 1 + 13 / 16
                            ElseIf S_DamBottomRail = "7 9/16""" Then
                                bottomrailoffset = 4 + 3 / 4
                            ElseIf S_DamBottomRail = "12 5/8""" Then
                                bottomrailoffset = 9 + 13 / 16
                            ElseIf (S_DamBottomRail = "Custom Bottom Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    bottomrailoffset = CType(customdimension - (2 + 53 / 64) + 1 / 64, Single)
                                End If
                            End If


                            If S_DamleftStile = "Wide Stile (4 9/16"")" Then
                                leftstileoffset = 1 + 5 / 8

                            ElseIf (S_DamleftStile = "Custom Left Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    leftstileoffset = CType(customdimension - (2 + 63 / 64) - 1 / 64, Single)
                                End If
                            End If


                            If S_DamrightStile = "Wide Stile (4 9/16"")" Then
                                rightstileoffset = 1 + 5 / 8
                            ElseIf (S_DamrightStile = "Custom Right Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    rightstileoffset = CType(customdimension - (2 + 63 / 64) - 1 / 64, Single)
                                End If
                            End If

                            ' Left and right panes send their outer stile to the side offset and
                            ' their inner stile to the distance to the center pane. The center
                            ' pane sends its two stiles to the two distances.
                            If damSubUnit.SubUnitName = "Left Glass" Then
                                ' Left pane: its left stile is the outer edge and goes to the left
                                ' side, and its right stile faces the center pane and widens the
                                ' left-hand distance.
                                DrawingInfo.Parameters("Glass Left Head Offset").FloatValue += toprailoffset
                                DrawingInfo.Parameters("Glass Left Sill Offset").FloatValue += bottomrailoffset
                                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue += leftstileoffset
                                DrawingInfo.Parameters("Distance Between Left Glass").FloatValue += rightstileoffset
                                ' This also widens the left glass sub-unit itself by its left
                                ' stile increment. The right and center sub-units are not resized.
                                damSubUnit.Width = damSubUnit.Width + leftstileoffset

                            ElseIf damSubUnit.SubUnitName = "Right Glass" Then
                                ' The right pane mirrors the left: the right stile goes to the
                                ' outer right side and the left stile to the right-hand distance.
                                DrawingInfo.Parameters("Glass Right Head Offset").FloatValue += toprailoffset
                                DrawingInfo.Parameters("Glass Right Sill Offset").FloatValue += bottomrailoffset
                                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue += rightstileoffset
                                DrawingInfo.Parameters("Distance Between Right Glass").FloatValue += leftstileoffset

                            ElseIf damSubUnit.SubUnitName = "Center Glass" Then
                                ' The center pane has no side offset of its own; each of its
                                ' stiles widens the distance on that side. A wide left stile on
                                ' the center and a wide right stile on the left pane together add
                                ' 1.625 twice, 3.25, to the left distance.
                                DrawingInfo.Parameters("Glass Center Head Offset").FloatValue += toprailoffset
                                DrawingInfo.Parameters("Glass Center Sill Offset").FloatValue += bottomrailoffset
                                DrawingInfo.Parameters("Distance Between Left Glass").FloatValue += leftstileoffset
                                DrawingInfo.Parameters("Distance Between Right Glass").FloatValue += rightstileoffset
                            End If
                        End If

                    Next

                End If

            ElseIf NumOfPanelsWide = 4 Then
                ' Four panels with wide stiles: heads 1.78125 and sills 4.75 as for two panels,
                ' fixed side 1 + 25/32 = 1.78125, operating astragal 1 + 5/8 = 1.625 and both
                ' interlocks 1 + 35/64 = 1.546875.
                If S_SashStyle = "Wide Stiles" Then
                    DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue += 1 + 25 / 32
                    DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue += 4 + 3 / 4
                    DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue += 1 + 25 / 32
                    DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue += 4 + 3 / 4
                    DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue += 1 + 25 / 32
                    DrawingInfo.Parameters("Glass Operating Astragal Offset").FloatValue += 1 + 5 / 8
                    DrawingInfo.Parameters("Glass Operating Interlock Offset").FloatValue += 1 + 35 / 64
                    DrawingInfo.Parameters("Glass Fixed Interlock Offset").FloatValue += 1 + 35 / 64

                ElseIf S_SashStyle = "Specify Stiles and Rails" Then
                    Dim damSubUnit As Window

                    For Each damSubUnit In window.SubUnits
                        ' Contains("Glass") is checked in SubUnits order, so the first glass-named
                        ' sub-unit's answers alone decide the four-panel increments.
                        If damSubUnit.SubUnitName.Contains("Glass") Then

                            Dim toprailoffset As Single = 0
                            Dim bottomrailoffset As Single = 0
                            Dim leftstileoffset As Single = 0
                            Dim rightstileoffset As Single = 0

                            Dim S_DamTopRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Top Rail", True, "")
                            Dim S_DamBottomRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Bottom Rail", True, "")

                            Dim S_DamleftStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Left Stile", True, "")
                            Dim S_DamrightStile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(damSubUnit, "Unit", "Specify Right Stile", True, "")

                            If S_DamTopRail = "4 9/16""" Then
                                ' On four panels the preset top rail adds 1 51/64, against 1 13/16
                                ' for one to three panels.
                                toprailoffset = 1 + 51 / 64

                            ElseIf (S_DamTopRail = "Custom Top Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    toprailoffset = CType(customdimension - (2 + 53 / 64) + 1 / 64, Single)
                                End If
                            End If


                            If S_DamBottomRail = "4 9/16""" Then
                                ' The bottom rail presets match the one- to three-panel table.
                                ' Only the preset top rail differs on four panels.
                                bottomrailoffset = 1 + 13 / 16
                            ElseIf S_DamBottomRail = "7 9/16""" Then
                                bottomrailoffset = 4 + 3 / 4
                            ElseIf S_DamBottomRail = "12 5/8""" Then
                                bottomrailoffset = 9 + 13 / 16
                            ElseIf (S_DamBottomRail = "Custom Bottom Rail") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue

                                If customdimension > 0 Then
                                    bottomrailoffset = CType(customdimension - (2 + 53 / 64) + 1 / 64, Single)
                                End If
                            End If


                            If S_DamleftStile = "Wide Stile (4 9/16"")" Then
                                leftstileoffset = 1 + 5 / 8

                            ElseIf (S_DamleftStile = "Custom Left Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    leftstileoffset = CType(customdimension - (2 + 63 / 64) - 1 / 64, Single)
                                End If
                            End If


                            If S_DamrightStile = "Wide Stile (4 9/16"")" Then
                                rightstileoffset = 1 + 5 / 8
                            ElseIf (S_DamrightStile = "Custom Right Stile") AndAlso damSubUnit.QuestionGroups("Unit") IsNot Nothing AndAlso damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile") IsNot Nothing Then

                                Dim customdimension As Single = damSubUnit.QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue

                                If customdimension > 0 Then
                                    rightstileoffset = CType(customdimension - (2 + 63 / 64) - 1 / 64, Single)
                                End If
                            End If


                            ' Only the first glass sub-unit is read (see Exit For below). Its top,
                            ' bottom and left values go to every panel's offsets, including the
                            ' astragal and both interlocks.
                            DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue += toprailoffset
                            ' The bottom rail increment goes to both the fixed and the operating
                            ' sills.
                            DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue += bottomrailoffset
                            DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue += toprailoffset
                            DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue += bottomrailoffset
                            DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue += leftstileoffset
                            DrawingInfo.Parameters("Glass Operating Astragal Offset").FloatValue += leftstileoffset
                            DrawingInfo.Parameters("Glass Operating Interlock Offset").FloatValue += leftstileoffset
                            DrawingInfo.Parameters("Glass Fixed Interlock Offset").FloatValue += leftstileoffset
                            ' Stops after the first matching sub-unit, so further glass sub-units
                            ' add nothing.
                            Exit For

                        End If

                    Next

                End If

            End If

        End If


        ' This runs after the sliding door block and replaces its values for these two series,
        ' vinyl included. Only panel counts 1 to 4 are handled.
        If (S_SeriesName = "Teutonic Series" Or S_SeriesName = "Forgent Series") And CSSharedFunctions.CC_IsSlidingDoor(window) Then

            ' One panel: 2 + 9/32 = 2.28125 on every edge, replacing any earlier sliding door
            ' values for these two series.
            If NumOfPanelsWide = 1 Then
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 9 / 32
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 9 / 32
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 9 / 32
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 9 / 32

                If S_Shape <> WindowTypes.VSARectangle Then
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 9 / 32
                End If

            ElseIf NumOfPanelsWide = 2 Then
                ' Two panels: fixed and operating heads share one value and sills another, while
                ' the fixed and operating sides differ (3.953 and 4.012). All seven parameters are
                ' assigned, so anything the sliding door block above added to them is replaced.
                DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue = 4.718
                DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue = 4.795
                DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue = 4.718
                DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue = 4.795
                DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue = 3.953
                DrawingInfo.Parameters("Glass Operating Side Offset").FloatValue = 4.012
                DrawingInfo.Parameters("Distance Between Glass").FloatValue = 2.353

            ElseIf NumOfPanelsWide = 3 Then
                ' Only the four listed configurations are set. Other three-panel configurations
                ' keep their earlier values.
                Select Case S_ProductConfiguration
                    ' The two case pairs share heads and sills. They differ in which outer side
                    ' gets 3.953, and in which distance is the wider one (6.329 or 6.388 against
                    ' 2.385).
                    Case "AFFR", "FFAL"
                        DrawingInfo.Parameters("Glass Left Head Offset").FloatValue = 4.718
                        DrawingInfo.Parameters("Glass Left Sill Offset").FloatValue = 4.795
                        DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 4.012
                        DrawingInfo.Parameters("Glass Right Head Offset").FloatValue = 4.718
                        DrawingInfo.Parameters("Glass Right Sill Offset").FloatValue = 4.795
                        DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3.953
                        DrawingInfo.Parameters("Glass Center Head Offset").FloatValue = 4.718
                        DrawingInfo.Parameters("Glass Center Sill Offset").FloatValue = 4.795
                        DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 6.329
                        DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 2.385

                    Case "FAFR", "FAFL"
                        DrawingInfo.Parameters("Glass Left Head Offset").FloatValue = 4.718
                        DrawingInfo.Parameters("Glass Left Sill Offset").FloatValue = 4.795
                        DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3.953
                        DrawingInfo.Parameters("Glass Right Head Offset").FloatValue = 4.718
                        DrawingInfo.Parameters("Glass Right Sill Offset").FloatValue = 4.795
                        DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 4.017
                        DrawingInfo.Parameters("Glass Center Head Offset").FloatValue = 4.718
                        DrawingInfo.Parameters("Glass Center Sill Offset").FloatValue = 4.795
                        DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 2.385
                        DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 6.388

                End Select


            ElseIf NumOfPanelsWide = 4 Then
                ' Four panels: the same head and sill values as two panels, with fixed side 3.953,
                ' astragal 3.194 and both interlocks 1.1925.
                DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue = 4.718
                DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue = 4.795
                DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue = 4.718
                DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue = 4.795
                DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue = 3.953
                DrawingInfo.Parameters("Glass Operating Astragal Offset").FloatValue = 3.194
                DrawingInfo.Parameters("Glass Operating Interlock Offset").FloatValue = 1.1925
                DrawingInfo.Parameters("Glass Fixed Interlock Offset").FloatValue = 1.1925

            End If

        End If

        ' Runs for vinyl and non-vinyl transoms alike, after the sliding door transom block. It
        ' replaces what that block, or the vinyl Latitude branch, wrote for these two series.
        If (S_SeriesName = "Teutonic Series" Or S_SeriesName = "Forgent Series") And CSSharedFunctions.CC_IsSlidingDoorTransom(window) Then
            ' Only the four edges are set. Glass Side Offset is left as it is for these transoms.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 9 / 32
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 9 / 32
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 9 / 32
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 9 / 32
        End If


        'Triple slider windows
        If CSSharedFunctions.CC_IsTripleSlider(window) And (S_SeriesName = "Heritage Series" Or S_SeriesName = "Classic Series" Or S_SeriesName = "Ultra Series") Then
            ' Royal triple sliders get 1 3/8 between panes and the others get 1 1/4. The side
            ' offsets are 2 5/8 for both.
            If S_Model = "Royal" Then
                ' Royal gets 1 + 3/8 = 1.375 between panes and other models 1.25. Only Heritage,
                ' Classic and Ultra enter, so Latitude triple sliders are handled only by the
                ' Latitude chain below.
                DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 1 + 3 / 8
                DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 1 + 3 / 8
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 5 / 8
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 5 / 8

            Else
                DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 1 + 1 / 4
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 5 / 8
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 5 / 8

            End If

        End If


        'Latitude picture windows
        If CSSharedFunctions.CC_IsPictureSlider(window) And S_SeriesName = "Latitude Series" And Not (S_Model = "Replacement : 3 1/4"" Frame") Then
            ' At most one branch of this chain runs, so a unit matching an earlier test never
            ' reaches the later ones. The 3 1/4 inch replacement frame is excluded here and
            ' handled by the branches that follow.
            DrawingInfo.Parameters("Glass Left Head Offset").FloatValue = 2 + 1 / 32
            ' Head and sill 2 + 1/32 = 2.03125, outer sides 1 + 23/32 = 1.71875 and 1.25 between
            ' panes. This covers Latitude picture sliders of any model except the replacement
            ' frame.
            DrawingInfo.Parameters("Glass Left Sill Offset").FloatValue = 2 + 1 / 32
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 23 / 32
            DrawingInfo.Parameters("Glass Right Head Offset").FloatValue = 2 + 1 / 32
            DrawingInfo.Parameters("Glass Right Sill Offset").FloatValue = 2 + 1 / 32
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 23 / 32
            DrawingInfo.Parameters("Glass Center Head Offset").FloatValue = 2 + 1 / 32
            DrawingInfo.Parameters("Glass Center Sill Offset").FloatValue = 2 + 1 / 32
            DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 1 + 1 / 4
            DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 1 + 1 / 4

        ElseIf (DoubleHung And S_Model = "Replacement : 3 1/4"" Frame" Or S_ReturnWindowName = "Double Hung-Replacement : 3 1/4"" Frame") And S_SeriesName = "Latitude Series" Then
            'Latitude and Vantage double hung window
            DrawingInfo.Parameters("Upper Glass Head Offset").FloatValue = 2 + 5 / 8
            ' This branch is reached by a double hung with the replacement-frame model or the
            ' matching return name, and Latitude is required in either case. It uses the "Upper
            ' Glass/Lower Glass" parameter names.
            DrawingInfo.Parameters("Upper Glass Left Side Offset").FloatValue = 2 + 75 / 128
            ' Upper head 2.625, sides 2 + 75/128 = 2.5859375 on both sashes, lower sill 2.03125
            ' and 25/32 = 0.78125 between sashes. Because And binds tighter than Or, a matching
            ' return name enters without the DoubleHung flag.
            DrawingInfo.Parameters("Upper Glass Right Side Offset").FloatValue = 2 + 75 / 128
            DrawingInfo.Parameters("Lower Glass Sill Offset").FloatValue = 2 + 1 / 32
            DrawingInfo.Parameters("Lower Glass Left Side Offset").FloatValue = 2 + 75 / 128
            DrawingInfo.Parameters("Lower Glass Right Side Offset").FloatValue = 2 + 75 / 128
            DrawingInfo.Parameters("Distance Between Glass").FloatValue = 25 / 32

        ElseIf ((DoubleHungStudio Or DoubleHungTransom) And S_Model = "Replacement : 3 1/4"" Frame" Or S_ReturnWindowName = "Double Hung Studio-Replacement : 3 1/4"" Frame" Or S_ReturnWindowName = "Double Hung Transom-Replacement : 3 1/4"" Frame") And S_SeriesName = "Latitude Series" Then
            ' Studio and transom variants of the replacement frame, matched by model or by return
            ' name, get 2 17/32 on every edge.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 17 / 32
            ' 2 + 17/32 is 2.53125. Because And binds tighter than Or, either return name enters
            ' without the studio or transom flag, but the outer And still requires Latitude.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 17 / 32
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 17 / 32
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 17 / 32

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 17 / 32
            End If

        ElseIf CSSharedFunctions.CC_IsDoubleSlider(window) And S_SeriesName = "Latitude Series" And S_Model = "Replacement : 3 1/4"" Frame" Then
            'Latitude double slider windows
            DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue = 2 + 7 / 8
            ' Latitude double sliders with the replacement frame use separate fixed and operating
            ' values, with 1/2 between the panes.
            DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue = 3 + 1 / 64
            ' Head 2 + 7/8 = 2.875, sill 3 + 1/64 = 3.015625 and sides 3 + 3/64 = 3.046875, the
            ' same on the fixed and the operating pane.
            DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue = 2 + 7 / 8
            DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue = 3 + 1 / 64
            DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue = 3 + 3 / 64
            DrawingInfo.Parameters("Glass Operating Side Offset").FloatValue = 3 + 3 / 64
            DrawingInfo.Parameters("Distance Between Glass").FloatValue = 1 / 2

        ElseIf CSSharedFunctions.CC_IsTripleSlider(window) And S_SeriesName = "Latitude Series" And S_Model = "Replacement : 3 1/4"" Frame" Then
            'Latitude triple slider windows
            DrawingInfo.Parameters("Glass Left Head Offset").FloatValue = 2 + 7 / 8
            ' All three panes share head 2.875, sill 3.015625 and outer sides 3.046875, and both
            ' distances are 0.52.
            DrawingInfo.Parameters("Glass Left Sill Offset").FloatValue = 3 + 1 / 64
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 3 / 64
            DrawingInfo.Parameters("Glass Right Head Offset").FloatValue = 2 + 7 / 8
            DrawingInfo.Parameters("Glass Right Sill Offset").FloatValue = 3 + 1 / 64
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 3 / 64
            DrawingInfo.Parameters("Glass Center Head Offset").FloatValue = 2 + 7 / 8
            DrawingInfo.Parameters("Glass Center Sill Offset").FloatValue = 3 + 1 / 64
            DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = 0.52
            DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = 0.52

        ElseIf CSSharedFunctions.CC_IsSingleSlider(window) And S_SeriesName = "Windquest Series" Then
            'Windquest single slider
            DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue = 2 + 1 / 4
            ' The Windquest single slider sets the operating and fixed panes separately: the
            ' operating head is 2 1/4 and the fixed head 1 15/16.
            DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue = 2 + 7 / 16
            ' Fixed head and sill are both 1 + 15/16 = 1.9375, the operating sill is 2 + 7/16 =
            ' 2.4375, the distance 13/32 = 0.40625 and both sides 2 + 19/64 = 2.296875. Any
            ' Windquest model qualifies.
            DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue = 1 + 15 / 16
            DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue = 1 + 15 / 16
            DrawingInfo.Parameters("Distance Between Glass").FloatValue = 13 / 32
            DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue = 2 + 19 / 64
            DrawingInfo.Parameters("Glass Operating Side Offset").FloatValue = 2 + 19 / 64

        ElseIf NumOfPanelsWide = 2 And S_SeriesName = "Latitude Series" And CSSharedFunctions.CC_IsExteriorDoor(window) Then
            ' These exterior door branches depend on NumOfPanelsWide, which stays 0 when the
            ' window has no windowset, so no branch matches in that case.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 4 + 1 / 8
            ' Two-panel Latitude doors: head 4.125, sill 4 + 11/16 = 4.6875 and sides 4 + 5/32 =
            ' 4.15625.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 4 + 11 / 16
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 4 + 5 / 32
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 4 + 5 / 32

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 4 + 5 / 32
            End If

        ElseIf NumOfPanelsWide = 2 And S_SeriesName = "Teutonic Series" And CSSharedFunctions.CC_IsExteriorDoor(window) Then
            ' Two-panel Teutonic doors: head and sill 5 + 41/64 = 5.640625 and sides 5.125. For
            ' products whose type is VSADoor, the Teutonic block further down then subtracts mull
            ' amounts from these same four edges.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 5 + 41 / 64
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 5 + 41 / 64
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 5 + 1 / 8
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 5 + 1 / 8

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 5 + 1 / 8
            End If

        ElseIf NumOfPanelsWide = 1 And S_SeriesName = "Latitude Series" And CSSharedFunctions.CC_IsExteriorDoor(window) And S_ProductConfiguration = "SDLT" And S_FrameType = "Direct Set" Then
            ' This branch needs Latitude, one panel, configuration SDLT and an exact Direct Set
            ' frame.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 11 / 16
            ' 11/16 is 0.6875 on every edge.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 11 / 16
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 11 / 16
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 11 / 16

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 11 / 16
            End If

        ElseIf S_SeriesName = "Latitude Series" And CSSharedFunctions.CC_IsSwingingDoorTransom(window) Then
            ' 23/32 is 0.71875 on every edge, for Latitude swinging door transoms that no earlier
            ' branch of this chain took.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 23 / 32
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 23 / 32
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 23 / 32
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 23 / 32

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 23 / 32
            End If

        End If

        'Casement awning NFRC profile call outs
        If (CSSharedFunctions.CC_IsCasementAwningTransom(window) Or CSSharedFunctions.CC_IsCasementAwningPicture(window) Or CSSharedFunctions.CC_IsCasementBay(window)) And S_SeriesName = "Ultra Series" _
            And (S_Model = "Match Push Out Profile" Or S_Model = "Match EP Push Out Profile") Then
            ' Ultra push-out profiles on casement/awning transoms, pictures and bays get 3 1/16.
            ' This block runs after the casement transom block above and replaces its values.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 1 / 16
            ' 3 + 1/16 is 3.0625 for both the Match Push Out and the Match EP Push Out model on
            ' Ultra. This branch has no frame type test.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 1 / 16
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 1 / 16
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 1 / 16

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 1 / 16
            End If

        ElseIf (CSSharedFunctions.CC_IsCasementAwningTransom(window) Or CSSharedFunctions.CC_IsCasementAwningPicture(window) Or CSSharedFunctions.CC_IsCasementBay(window)) And S_SeriesName = "Ultra Series" _
            And S_Model = "Match Crank Out Profile" And (S_VintageDoor = "#106" Or S_VintageDoor.Contains("Pre-#106") Or S_VintageDoor = "Lock Box") And S_FrameType = "Sash Set" Then
            ' Crank-out applies only with a Sash Set frame and one of the listed vintage answers.
            ' Any vintage containing "Pre-#106" also matches.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 3 / 8
            ' 2 + 3/8 is 2.375 on every edge.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 3 / 8
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 3 / 8
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 3 / 8

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 3 / 8
            End If

        ElseIf (CSSharedFunctions.CC_IsCasementAwningTransom(window) Or CSSharedFunctions.CC_IsCasementAwningPicture(window) Or CSSharedFunctions.CC_IsCasementBay(window)) And S_SeriesName = "Heritage Series" _
            And S_Model = "Match Push Out Profile" Then
            ' Heritage push-out takes 3 + 3/32 = 3.09375. Only the exact "Match Push Out Profile"
            ' model counts here.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 3 + 3 / 32
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 3 + 3 / 32
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 3 + 3 / 32
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 3 + 3 / 32

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 3 + 3 / 32
            End If

        End If

        'Latitude sash kit profile call-outs
        If CSSharedFunctions.CC_IsSashKit(window) And S_Model = "Magnum" And (window.Shape = WindowTypes.VSAMitBS2SO Or window.Shape = WindowTypes.VSAMitBS2DO) Then
            ' Magnum sets these sides outright.
            DrawingInfo.Parameters("Glass Upper Left Side Offset").FloatValue = 3 + 7 / 32
            ' These assignments replace the half-width reductions that the sash kit block made to
            ' the same Glass Upper/Lower names. They also set the shared upper and lower side
            ' offsets. Only the two mitered blind-stop shapes qualify.
            DrawingInfo.Parameters("Glass Upper Right Side Offset").FloatValue = 3 + 7 / 32
            DrawingInfo.Parameters("Glass Lower Left Side Offset").FloatValue = 3 + 7 / 32
            DrawingInfo.Parameters("Glass Lower Right Side Offset").FloatValue = 3 + 7 / 32
            DrawingInfo.Parameters("Glass Lower Side Offset").FloatValue = 3 + 7 / 32
            DrawingInfo.Parameters("Glass Upper Side Offset").FloatValue = 3 + 7 / 32
        ElseIf CSSharedFunctions.CC_IsSashKit(window) And (S_Model = "Traditional" Or S_Model.Contains("Sterling")) And (window.Shape = WindowTypes.VSAMitBS2SO Or window.Shape = WindowTypes.VSAMitBS2DO) Then
            'Sash Kit Widths modified for official offering 2012-07-10 BZ 4818
            DrawingInfo.Parameters("Glass Upper Left Side Offset").FloatValue -= 3 / 4
            ' Traditional and Sterling subtract 3/4 from values that the sash kit block near the
            ' top has already reduced by half the returned width.
            DrawingInfo.Parameters("Glass Upper Right Side Offset").FloatValue -= 3 / 4
            ' Traditional and Sterling build on earlier values: a side of 3, reduced to 2.75 by a
            ' 0.5 width offset, ends at 2.0. S_Model.Contains("Sterling") admits any model text
            ' that includes Sterling.
            DrawingInfo.Parameters("Glass Lower Left Side Offset").FloatValue -= 3 / 4
            DrawingInfo.Parameters("Glass Lower Right Side Offset").FloatValue -= 3 / 4
            DrawingInfo.Parameters("Glass Lower Side Offset").FloatValue -= 3 / 4
            DrawingInfo.Parameters("Glass Upper Side Offset").FloatValue -= 3 / 4
        End If

        'Windquest barn sash offsets from center of sash
        If CSSharedFunctions.CC_IsBarnSash(window) Then
            ' Barn sash gets 1 1/8 on every edge regardless of series.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 1 / 8
            ' 1 + 1/8 is 1.125. Barn sash values replace those from the blocks above. The
            ' Latitude/Windquest shape block and the later overrides below can still change them.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 1 / 8
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 1 / 8
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 1 / 8

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 1 / 8
            End If

        End If

        'Windquest narrow profile
        If (CSSharedFunctions.CC_IsCasementAwningTransom(window) Or CSSharedFunctions.CC_IsCasementAwningPicture(window) Or CSSharedFunctions.CC_IsDoubleHungStudio(window) Or CSSharedFunctions.CC_IsDoubleHungTransom(window) Or CSSharedFunctions.CC_IsSingleHungStudio(window) Or CSSharedFunctions.CC_IsSingleHungTransom(window)) And S_SeriesName = "Windquest Series" And S_Model.Contains("Narrow Profile") Then
            ' 1 + 35/128 is 1.2734375. The non-rectangular Windquest block below can still replace
            ' these values.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 35 / 128
            ' Applies to any of the six product types on Windquest when the model contains "Narrow
            ' Profile". Non-rectangular Windquest narrow units then also enter the NP call-outs
            ' below, which can replace these values.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 35 / 128
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 35 / 128
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 35 / 128

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 35 / 128
            End If

        End If

        ' Only non-rectangular Latitude and Windquest units enter here. The flags below mark
        ' exactly one shape, or none.
        If (S_SeriesName = "Latitude Series" Or S_SeriesName = "Windquest Series") _
            And Not (S_Shape = WindowTypes.VSARectangle) Then

            ' Both flags are read only by the two Latitude half circle branches below.
            Dim blnSingleHungTransom As Boolean = CSSharedFunctions.CC_IsSingleHungTransom(window)
            Dim blnCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(window)
            ' Stays empty when the window has no parent windowset, so both the Half Circle and
            ' Quarter Circle name tests are then False.
            Dim strWindowsetName As String = ""

            ' The windowset display name is checked with Contains, so "Half Circle" or "Quarter
            ' Circle" anywhere in the name selects those values.
            If window.ParentWindowset IsNot Nothing Then
                strWindowsetName = window.ParentWindowset.DisplayName
            End If

            Dim bBS2SO As Boolean = False
            Dim bBS2DO As Boolean = False
            Dim bBS2SFHC As Boolean = False
            Dim bBS2DFHC As Boolean = False
            Dim bMitBS2SO As Boolean = False
            Dim bMitBS2DO As Boolean = False
            Dim bNoMitBS2SO As Boolean = False
            Dim bNoMitBS2DO As Boolean = False

            If window.Shape = WindowTypes.VSABS2DO Then
                bBS2DO = True
            ElseIf window.Shape = WindowTypes.VSAMitBS2DO Then
                bMitBS2DO = True
            ElseIf window.Shape = WindowTypes.VSAMitBS2SO And CommonConstants.SinglesAreEqual(CSng(window.Width / 2 - 0.25), window.Height) Then
                bBS2SO = True
            ElseIf window.Shape = WindowTypes.VSAMitBS2SO Then
                bMitBS2SO = True
            ElseIf window.Shape = WindowTypes.VSABS2DOFHC Then
                bBS2DFHC = True
            ElseIf window.Shape = WindowTypes.VSANoMitBS2DO Then
                bNoMitBS2DO = True
            ElseIf window.Shape = WindowTypes.VSABS2SOFHC Then
                bBS2SFHC = True
            ElseIf window.Shape = WindowTypes.VSANoMitBS2SO Then
                bNoMitBS2SO = True
            End If

            ' And binds tighter than Or, so this reads: single-hung transom, or double-hung
            ' transom that is not the 3 1/4 inch replacement frame. The next branch takes
            ' casement/awning transoms and replacement-frame double-hung transoms.
            If S_SeriesName = "Latitude Series" And (blnSingleHungTransom Or DoubleHungTransom And Not (S_Model = "Replacement : 3 1/4"" Frame")) _
                And (bBS2DO Or bBS2SO Or strWindowsetName.Contains("Half Circle")) Then
                ' Head and sides 2.102, with the sill 0.142 lower at 1.96. The half circle test
                ' accepts either blind-stop flag or the windowset name.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2.102
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1.96
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2.102
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2.102
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2.102

            ElseIf S_SeriesName = "Latitude Series" And (blnCasementAwningTransom Or DoubleHungTransom And S_Model = "Replacement : 3 1/4"" Frame") _
                And (bBS2DO Or bBS2SO Or strWindowsetName.Contains("Half Circle")) Then
                ' 2.606 on head and sides, with the sill again 0.142 lower at 2.464.
                DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2.606
                DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2.464
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2.606
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2.606
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2.606

            End If

            'Windquest existing profiles (Fancode and Quantum)
            If window.SeriesName.ToString = "Windquest Series" AndAlso (S_ReturnWindowName.Contains("Picture") Or S_ReturnWindowName.Contains("Studio") Or S_ReturnWindowName.Contains("Transom")) AndAlso Not S_Model.Contains("Narrow Profile") Then
                ' For non-narrow Windquest units the order is half circle, quarter circle,
                ' mitered, then ellipse, and the first match wins. Half circle gets a sill 0.084
                ' lower than its head.
                If bBS2DO Or bBS2SO Or strWindowsetName.Contains("Half Circle") Then
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2.54425
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2.54425
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2.54425
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2.54425
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2.46025

                ElseIf bBS2DFHC Or bBS2SFHC Or strWindowsetName.Contains("Quarter Circle") Then
                    ' 2 + 31/64 is 2.484375 on every edge, for the quarter circle flags or a
                    ' windowset name containing Quarter Circle.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 31 / 64
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 31 / 64
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 31 / 64
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 31 / 64
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 31 / 64

                ElseIf bMitBS2DO Or bMitBS2SO Then
                    ' 2 + 35/64 is 2.546875 for mitered shapes not taken above. A mitered
                    ' single-out shape that meets the half-width height rule was already taken as
                    ' half circle.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 35 / 64
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 35 / 64
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 35 / 64
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 35 / 64
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 35 / 64

                ElseIf S_Shape = WindowTypes.VSAEllipse Then
                    ' 2 + 33/64 is 2.515625. This test uses S_Shape, from window.WindowType, while
                    ' the flags above come from window.Shape.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 2 + 33 / 64
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 2 + 33 / 64
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 2 + 33 / 64
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 2 + 33 / 64
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 2 + 33 / 64

                End If

            End If

            'Windquest NP profile call-outs
            If window.SeriesName.ToString = "Windquest Series" AndAlso (S_ReturnWindowName.Contains("Picture") Or S_ReturnWindowName.Contains("Studio") Or S_ReturnWindowName.Contains("Transom")) AndAlso S_Model.Contains("Narrow Profile") Then
                ' And binds tighter than Or, so this reads bBS2SO Or (bMitBS2SO And the name
                ' contains Half Circle). Head and sides become 1 + 5/16 = 1.3125 and the sill
                ' 1.2385.
                If bBS2SO Or bMitBS2SO And strWindowsetName.Contains("Half Circle") Then
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 5 / 16
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 5 / 16
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 5 / 16
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 5 / 16
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1.2385

                ElseIf bBS2SFHC Or bMitBS2DO Or S_Shape = WindowTypes.VSAEllipse Then
                    ' This branch and the Else write the same 1.25 on all five parameters, so
                    ' every other shape gets the same NP result as these.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 1 / 4

                Else
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 1 / 4
                    DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 1 / 4

                End If

            End If

        End If

        ' Only Forgent casements and awnings enter. Each edge is pulled in by 0.25 from its
        ' current value only where a narrow mull post joins that side.
        If S_SeriesName = "Forgent Series" And (CSSharedFunctions.CC_IsCasement(window) Or CSSharedFunctions.CC_IsAwning(window)) Then
            'BZ2876 Handles mulled casements differently.
            Dim headoffset As Single = 0
            ' Each edge starts at 0 and drops by 1/4 only where a narrow mull post joins that
            ' side.
            Dim sillcasementbmulloffset As Single = 0
            Dim leftsideoffset As Single = 0
            Dim rightsideoffset As Single = 0

            ' A side counts only when it has at least one mull, its single mull is a plain mull,
            ' and the chosen option reads "Narrow (Mull Post)".
            If window.TopMulls IsNot Nothing AndAlso window.TopMulls.Count > 0 AndAlso window.TopMull IsNot Nothing AndAlso window.TopMull.MullType = MullTypes.VSAMull AndAlso window.TopMull.SelectedMullOption IsNot Nothing AndAlso window.TopMull.SelectedMullOption.ToString = "Narrow (Mull Post)" Then
                ' AndAlso checks each link in order, so TopMull and its selected option are read
                ' only after the collection is known to hold at least one mull.
                headoffset = 0.25
            End If

            If window.LeftMulls IsNot Nothing AndAlso window.LeftMulls.Count > 0 AndAlso window.LeftMull IsNot Nothing AndAlso window.LeftMull.MullType = MullTypes.VSAMull AndAlso window.LeftMull.SelectedMullOption IsNot Nothing AndAlso window.LeftMull.SelectedMullOption.ToString = "Narrow (Mull Post)" Then
                leftsideoffset = 0.25
            End If

            If window.RightMulls IsNot Nothing AndAlso window.RightMulls.Count > 0 AndAlso window.RightMull IsNot Nothing AndAlso window.RightMull.MullType = MullTypes.VSAMull AndAlso window.RightMull.SelectedMullOption IsNot Nothing AndAlso window.RightMull.SelectedMullOption.ToString = "Narrow (Mull Post)" Then
                rightsideoffset = 0.25
            End If

            If window.BottomMulls IsNot Nothing AndAlso window.BottomMulls.Count > 0 AndAlso window.BottomMull IsNot Nothing AndAlso window.BottomMull.MullType = MullTypes.VSAMull AndAlso window.BottomMull.SelectedMullOption IsNot Nothing AndAlso window.BottomMull.SelectedMullOption.ToString = "Narrow (Mull Post)" Then
                sillcasementbmulloffset = 0.25
            End If


            ' These are subtracted from the current values. For example, a head of 1 3/16 with a
            ' narrow top post becomes 0.9375.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = DrawingInfo.Parameters("Glass Head Offset").FloatValue - headoffset
            ' A window with narrow posts on both sides loses 0.25 on each, so two sides of 1.1875
            ' both become 0.9375.
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = DrawingInfo.Parameters("Glass Left Side Offset").FloatValue - leftsideoffset
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = DrawingInfo.Parameters("Glass Right Side Offset").FloatValue - rightsideoffset
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = DrawingInfo.Parameters("Glass Sill Offset").FloatValue - sillcasementbmulloffset
        End If


        'Teutonic Series Feature
        If S_SeriesName = "Teutonic Series" And Not CSSharedFunctions.CC_IsSlidingDoor(window) And Not CSSharedFunctions.CC_IsSlidingDoorTransom(window) Then
            ' This block applies to every Teutonic product except sliding doors and their
            ' transoms. It rebuilds offsets from the parts below.
            Dim windowsill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(window.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True, "")
            ' Reads "Sash Style", a question separate from the "Panel Style" answer held in
            ' S_SashStyle. Its text picks the sash width delta below.
            Dim sashstyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sash Style", True, "")
            ' Compared only with "Yes", which decides whether the 12 inch bottom rail amount is
            ' added to awning and transom sills.
            Dim botrail12less As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "12"" Bottom Rail", True, "")
            ' Read from the "Performance" group. It is tested with Contains("Commercial") for the
            ' three sidelite product types.
            Dim performanceprofile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Performance", "Performance", True, "")

            ' The base values, in inches, are casing width, header fitting and sill height, plus
            ' mosdep, which is used only in the distances between panes.
            Dim casingwidth As Single = 1 + 37 / 64
            ' 3/16 is 0.1875, added once to each edge and twice in the distances between panes.
            Dim headerfitting As Single = 3 / 16
            ' 1 + 11/64 is 1.171875, the amount added to each distance between panes.
            Dim mosdep As Single = 1 + 11 / 64
            ' Starts equal to casingwidth, 1 + 37/64 = 1.578125, so the sill matches the head
            ' until a listed sill answer lowers it.
            Dim heightsillsash As Single = 1 + 37 / 64
            Dim deltasashwidth As Single = 0
            Dim deltamulltop As Single = 0
            Dim deltamullbottom As Single = 0
            Dim deltamullleft As Single = 0
            Dim deltamullright As Single = 0
            Dim deltasill As Single = 0

            ' The ADA test runs second, so a sill answer containing both texts ends at 7/32.
            ' Configuration "S" keeps 1 37/64 either way.
            If windowsill.Contains("Thermally Broken Aluminum Sill") And Not S_ProductConfiguration = "S" Then
                ' 21/64 is 0.328125.
                heightsillsash = 21 / 64
            End If

            If windowsill.Contains("ADA-compliant w/ Thermal Break") And Not S_ProductConfiguration = "S" Then
                ' 7/32 is 0.21875, lower than the 21/64 set just above.
                heightsillsash = 7 / 32
            End If

            ' A sash style not listed leaves deltasashwidth at 0, so only casing plus fitting
            ' remains.
            Select Case sashstyle
                Case "60mm Z Sash"
                    ' 2 + 23/64 is 2.359375.
                    deltasashwidth = 2 + 23 / 64
                Case "74mm Z Sash"
                    ' 2 + 59/64 is 2.921875.
                    deltasashwidth = 2 + 59 / 64
                Case "94mm T Sash"
                    ' 2 + 15/16 is 2.9375, 1/64 more than the 74mm value.
                    deltasashwidth = 2 + 15 / 16
                Case "98mm Z Sash"
                    ' 3 + 7/8 is 3.875.
                    deltasashwidth = 3 + 7 / 8
                Case "118mm T Sash"
                    ' 3 + 55/64 is 3.859375, 1/64 less than the 98mm value.
                    deltasashwidth = 3 + 55 / 64
            End Select

            ' Adds 7 3/32 to the sill when "12" Bottom Rail" is Yes.
            If botrail12less = "Yes" Then
                ' 7 + 3/32 is 7.09375. It is added only to sills in the awning and transom case.
                deltasill = 7 + 3 / 32
            End If

            ' For commercial sidelites mosdep rises from 1 11/64 to 2 29/64, which widens only the
            ' distances between panes.
            If (window.ProductType = ProductTypes.VSADoorSidelite Or window.ProductType = ProductTypes.VSATripleSidelite Or window.ProductType = ProductTypes.VSAQuadSidelite) AndAlso performanceprofile.Contains("Commercial") Then
                ' 2 + 29/64 is 2.453125, which is 1.28125 more than the default.
                mosdep = 2 + 29 / 64
            End If

            'Mull values
            If window.TopMulls IsNot Nothing AndAlso window.TopMulls.Count > 0 AndAlso window.TopMull IsNot Nothing AndAlso window.TopMull.MullType = MullTypes.VSAMull AndAlso window.TopMull.CurrentAnswer IsNot Nothing Then
                ' The mull delta is subtracted only on the edge where the mull sits. Answers other
                ' than these two subtract nothing.
                If window.TopMull.CurrentAnswer.ToString = "3 3/8"" (86mm)" Then
                    ' 63/64 is 0.984375 for the 86mm mull, while the 118mm mull gives 11/32 =
                    ' 0.34375, so the wider mull subtracts less.
                    deltamulltop = 63 / 64
                ElseIf window.TopMull.CurrentAnswer.ToString = "4 5/8"" (118mm)" Then
                    deltamulltop = 11 / 32
                End If
            End If

            If window.LeftMulls IsNot Nothing AndAlso window.LeftMulls.Count > 0 AndAlso window.LeftMull IsNot Nothing AndAlso window.LeftMull.MullType = MullTypes.VSAMull AndAlso window.LeftMull.CurrentAnswer IsNot Nothing Then
                If window.LeftMull.CurrentAnswer.ToString = "3 3/8"" (86mm)" Then
                    deltamullleft = 63 / 64
                ElseIf window.LeftMull.CurrentAnswer.ToString = "4 5/8"" (118mm)" Then
                    deltamullleft = 11 / 32
                End If
            End If

            If window.RightMulls IsNot Nothing AndAlso window.RightMulls.Count > 0 AndAlso window.RightMull IsNot Nothing AndAlso window.RightMull.MullType = MullTypes.VSAMull AndAlso window.RightMull.CurrentAnswer IsNot Nothing Then
                If window.RightMull.CurrentAnswer.ToString = "3 3/8"" (86mm)" Then
                    deltamullright = 63 / 64
                ElseIf window.RightMull.CurrentAnswer.ToString = "4 5/8"" (118mm)" Then
                    deltamullright = 11 / 32
                End If
            End If

            If window.BottomMulls IsNot Nothing AndAlso window.BottomMulls.Count > 0 AndAlso window.BottomMull IsNot Nothing AndAlso window.BottomMull.MullType = MullTypes.VSAMull AndAlso window.BottomMull.CurrentAnswer IsNot Nothing Then
                If window.BottomMull.CurrentAnswer.ToString = "3 3/8"" (86mm)" Then
                    deltamullbottom = 63 / 64
                ElseIf window.BottomMull.CurrentAnswer.ToString = "4 5/8"" (118mm)" Then
                    deltamullbottom = 11 / 32
                End If
            End If

            ' Product types not listed keep their earlier values.
            Select Case window.ProductType
                ' Sill example: an awning with a 74mm Z sash, a thermally broken aluminum sill, a
                ' configuration other than S and no mulls gets 0.328125 + 2.921875 + 0.1875 =
                ' 3.4375. A Yes on the 12 inch bottom rail adds 7.09375, giving 10.53125.
                Case ProductTypes.VSAAwning, ProductTypes.VSATransom, ProductTypes.VSADoorTransom, ProductTypes.VSAFixedTransom, ProductTypes.VSADoorFixedTransom
                    ' For example, an awning with a 74mm Z sash and no mulls gets 1.578125 +
                    ' 2.921875 + 0.1875 = 4.6875. With an 86mm top mull it gets 4.6875 - 0.984375
                    ' = 3.703125.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = casingwidth + deltasashwidth + headerfitting - deltamulltop
                    ' The sill uses the sill height instead of the casing width, and it also takes
                    ' the 12 inch bottom rail amount.
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = heightsillsash + deltasashwidth + deltasill + headerfitting - deltamullbottom

                    ' Door fixed transoms set only head and sill; their sides keep their earlier
                    ' values.
                    If window.ProductType <> ProductTypes.VSADoorFixedTransom Then
                        ' Each side subtracts its own mull delta. With a 74mm Z sash and a 118mm
                        ' left mull, the left side is 4.6875 - 0.34375 = 4.34375.
                        DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = casingwidth + deltasashwidth + headerfitting - deltamullleft
                        DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = casingwidth + deltasashwidth + headerfitting - deltamullright
                        ' The shared Glass Side Offset ignores the mull deltas and is written for
                        ' rectangles too, unlike the shape-tested writes elsewhere in this method.
                        DrawingInfo.Parameters("Glass Side Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    End If

                Case ProductTypes.VSADoorSidelite
                    ' Door sidelites put one value, casing plus sash delta plus fitting, on every
                    ' head, sill and side. The sill height, the 12 inch rail and the mull deltas
                    ' are not used here.
                    DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Operating Side Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    ' Twice the sash delta plus twice the fitting plus mosdep. With a 60mm Z sash
                    ' this is 4.71875 + 0.375 + 1.171875 = 6.265625.
                    DrawingInfo.Parameters("Distance Between Glass").FloatValue = deltasashwidth * 2 + headerfitting * 2 + mosdep

                Case ProductTypes.VSATripleSidelite
                    ' Triple sidelites use that same single value on all three panes and the
                    ' sidelite formula for both distances. With a 98mm Z sash each edge is
                    ' 1.578125 + 3.875 + 0.1875 = 5.640625.
                    DrawingInfo.Parameters("Glass Left Head Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Left Sill Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Right Head Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Right Sill Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Center Head Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Center Sill Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Distance Between Left Glass").FloatValue = deltasashwidth * 2 + headerfitting * 2 + mosdep
                    DrawingInfo.Parameters("Distance Between Right Glass").FloatValue = deltasashwidth * 2 + headerfitting * 2 + mosdep

                Case ProductTypes.VSAQuadSidelite
                    ' Quad sidelites set the fixed and operating heads and sills and the fixed
                    ' side to the same single value. This case writes no operating side.
                    DrawingInfo.Parameters("Glass Fixed Head Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Fixed Sill Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Operating Head Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Operating Sill Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    DrawingInfo.Parameters("Glass Fixed Side Offset").FloatValue = casingwidth + deltasashwidth + headerfitting
                    ' This formula differs from the sidelite one: sash delta minus twice the
                    ' fitting plus mosdep. With a 60mm Z sash this is 2.359375 - 0.375 + 1.171875
                    ' = 3.15625.
                    DrawingInfo.Parameters("Glass Operating Astragal Offset").FloatValue = deltasashwidth - headerfitting * 2 + mosdep
                    DrawingInfo.Parameters("Glass Operating Interlock Offset").FloatValue = deltasashwidth - headerfitting * 2 + mosdep
                    DrawingInfo.Parameters("Glass Fixed Interlock Offset").FloatValue = deltasashwidth - headerfitting * 2 + mosdep

                Case ProductTypes.VSADoor
                    ' Doors keep their current offsets and only lose the mull deltas.
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = DrawingInfo.Parameters("Glass Head Offset").FloatValue - deltamulltop
                    ' For example, a left side of 4 with an 86mm left mull becomes 3.015625. All
                    ' other door offsets keep what earlier blocks set.
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = DrawingInfo.Parameters("Glass Left Side Offset").FloatValue - deltamullleft
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = DrawingInfo.Parameters("Glass Right Side Offset").FloatValue - deltamullright
                    DrawingInfo.Parameters("Glass Sill Offset").FloatValue = DrawingInfo.Parameters("Glass Sill Offset").FloatValue - deltamullbottom
            End Select
        End If

        ' Wood sash kits only. This step runs after the Teutonic block and before the interior
        ' door zeroing, and it touches only the "Glass Lower Sill Offset" name.
        If CSSharedFunctions.CC_IsSashKit(window) And S_SashMaterial = "Wood" Then
            Dim bevelDifference As Single = 0
            ' Fetched through CustomValue with the ParentCommon cast, like the other sash kit
            ' amounts.
            bevelDifference = CSSharedFunctions.CustomValue("ReturnSashKitCustomBevelDifference", CType(window.ParentCommon, VSACommon), window)

            ' Only a positive bevel difference lowers the lower sill. Zero, a negative value or a
            ' missing parameter leaves it unchanged.
            If bevelDifference > 0 AndAlso DrawingInfo.Parameters("Glass Lower Sill Offset") IsNot Nothing Then
                ' For example, a lower sill of 3 with a bevel difference of 0.125 becomes 2.875.
                DrawingInfo.Parameters("Glass Lower Sill Offset").FloatValue = DrawingInfo.Parameters("Glass Lower Sill Offset").FloatValue - bevelDifference
            End If
        End If

        ' Interior doors are set to 0 on all four edges here. Blocks further down can still change
        ' these values: the transom profile table, the VistaLuxe wood core block, the corner block
        ' and the final floor/sill addition.
        If CSSharedFunctions.CC_IsInteriorDoor(window) Then
            ' Interior doors get 0 on the four edges whatever earlier blocks wrote. Glass Side
            ' Offset is not changed.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 0
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 0
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 0
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 0
        End If

        'Transom profiles
        If UnitProfile <> "" AndAlso CSSharedFunctions.CC_RunTransomProfiles(window) Then
            ' These start at 0 and are written to the drawing unconditionally after the table. A
            ' profile name with no branch below therefore sets all four edges to 0.
            Dim sngHead As Single = 0
            Dim sngSill As Single = 0
            Dim sngLeft As Single = 0
            Dim sngRight As Single = 0

            ' This stays "No" unless both the modify dimension and its answer are visible. Both
            ' "No" and "" select the preset values in the table below.
            strModifyDoubleHungTransomStiles = "No"

            ' Looked up by name on the window's Dimensions. The result may be Nothing, which the
            ' check below handles before any property is read.
            Dim modifyDimension As Dimension = window.Dimensions("Modify Window Stiles and Rails")

            ' The answer text is compared in the table below against stile names and against "No"
            ' or "". Any other text uses the measured rails plus a fixed amount.
            If modifyDimension IsNot Nothing AndAlso modifyDimension.Visible AndAlso modifyDimension.CurrentAnswer IsNot Nothing AndAlso modifyDimension.CurrentAnswer.Visible Then
                ' The answer's text replaces "No", for example "Wide Stiles", "Regular Stile" or
                ' another choice. Each profile branch then tests this exact text.
                strModifyDoubleHungTransomStiles = modifyDimension.CurrentAnswer.ToString
            End If

            ' Rails and stiles measured from the glass sub-units. Only branches that add a fixed
            ' amount to them use these values, and they stay 0 when no glass sub-unit supplies a
            ' value.
            Dim sngTopRail As Single = 0
            Dim sngBottomRail As Single = 0
            Dim sngLeftStile As Single = 0
            Dim sngRightStile As Single = 0

            ' Each glass sub-unit that holds glass overwrites the rail and stile values, so the
            ' last sub-unit with a visible answer decides each one. A dimension that is absent or
            ' hidden keeps the value from an earlier sub-unit, or 0.
            For Each glassUnit As AWindow In CommonConstants.FindSubUnits(window, "Glass")
                ' Sub-units returned by CommonConstants.FindSubUnits for "Glass" that hold no
                ' glass entries are skipped, so they cannot change the measurements.
                If glassUnit.glass.Count > 0 Then
                    Dim dimTopRail As Dimension = glassUnit.Dimensions("Window Top Rail")
                    Dim dimLeftStile As Dimension = glassUnit.Dimensions("Window Left Stile")
                    Dim dimRightStile As Dimension = glassUnit.Dimensions("Window Right Stile")
                    Dim dimBottomRail As Dimension = glassUnit.Dimensions("Window Bottom Rail")

                    If dimTopRail IsNot Nothing AndAlso dimTopRail.CurrentAnswer IsNot Nothing AndAlso dimTopRail.CurrentAnswer.Visible Then
                        ' A "Custom" answer is read from the matching "Specify ..." dimension. If
                        ' that dimension is hidden or absent, the value from an earlier sub-unit
                        ' or 0 stays.
                        If dimTopRail.CurrentAnswer.ToString <> "Custom" Then
                            ' A non-Custom answer's FloatValue is used directly as the rail width.
                            sngTopRail = dimTopRail.CurrentAnswer.FloatValue
                        Else
                            Dim dimSpecify As Dimension = glassUnit.Dimensions("Specify Window Top Rail")
                            If dimSpecify IsNot Nothing AndAlso dimSpecify.CurrentAnswer IsNot Nothing AndAlso dimSpecify.CurrentAnswer.Visible Then
                                sngTopRail = dimSpecify.CurrentAnswer.FloatValue
                            End If
                        End If
                    End If

                    If dimBottomRail IsNot Nothing AndAlso dimBottomRail.CurrentAnswer IsNot Nothing AndAlso dimBottomRail.CurrentAnswer.Visible Then
                        If dimBottomRail.CurrentAnswer.ToString <> "Custom" Then
                            sngBottomRail = dimBottomRail.CurrentAnswer.FloatValue
                        Else
                            Dim dimSpecify As Dimension = glassUnit.Dimensions("Specify Window Bottom Rail")
                            If dimSpecify IsNot Nothing AndAlso dimSpecify.CurrentAnswer IsNot Nothing AndAlso dimSpecify.CurrentAnswer.Visible Then
                                sngBottomRail = dimSpecify.CurrentAnswer.FloatValue
                            End If
                        End If
                    End If

                    If dimLeftStile IsNot Nothing AndAlso dimLeftStile.CurrentAnswer IsNot Nothing AndAlso dimLeftStile.CurrentAnswer.Visible Then
                        If dimLeftStile.CurrentAnswer.ToString <> "Custom" Then
                            sngLeftStile = dimLeftStile.CurrentAnswer.FloatValue
                        Else
                            Dim dimSpecify As Dimension = glassUnit.Dimensions("Specify Window Left Stile")
                            If dimSpecify IsNot Nothing AndAlso dimSpecify.CurrentAnswer IsNot Nothing AndAlso dimSpecify.CurrentAnswer.Visible Then
                                sngLeftStile = dimSpecify.CurrentAnswer.FloatValue
                            End If
                        End If
                    End If

                    If dimRightStile IsNot Nothing AndAlso dimRightStile.CurrentAnswer IsNot Nothing AndAlso dimRightStile.CurrentAnswer.Visible Then
                        If dimRightStile.CurrentAnswer.ToString <> "Custom" Then
                            sngRightStile = dimRightStile.CurrentAnswer.FloatValue
                        Else
                            Dim dimSpecify As Dimension = glassUnit.Dimensions("Specify Window Right Stile")
                            If dimSpecify IsNot Nothing AndAlso dimSpecify.CurrentAnswer IsNot Nothing AndAlso dimSpecify.CurrentAnswer.Visible Then
                                sngRightStile = dimSpecify.CurrentAnswer.FloatValue
                            End If
                        End If
                    End If
                End If
            Next

            Dim blnNotModified As Boolean

            ' Profiles are compared by exact name. The first group ignores the modify answer
            ' entirely.
            If UnitProfile = "CDS" Then
                ' CDS puts 1 + 3/16 = 1.1875 on all four edges, whatever the modify answer.
                sngHead = 1 + 3 / 16
                sngSill = 1 + 3 / 16
                sngLeft = 1 + 3 / 16
                sngRight = 1 + 3 / 16

            ElseIf UnitProfile = "UCDS706" Or UnitProfile = "UODS706" Or UnitProfile = "UCBDS706" Or UnitProfile = "UEPCBDS706" Or UnitProfile = "UXLCBDS706" Then
                ' The five 706 door-style profiles take 1.25 on every edge.
                sngHead = 1 + 1 / 4
                sngSill = 1 + 1 / 4
                sngLeft = 1 + 1 / 4
                sngRight = 1 + 1 / 4

            ElseIf UnitProfile = "DHDS" Then
                ' DHDS uses 7/8 for Classic without a radius head. It uses 13/16 for Classic with
                ' a radius head and for every other series.
                If S_SeriesName = "Classic Series" Then
                    If RadiusHead Then
                        sngHead = 13 / 16
                        sngSill = 13 / 16
                        sngLeft = 13 / 16
                        sngRight = 13 / 16
                    Else
                        sngHead = 7 / 8
                        sngSill = 7 / 8
                        sngLeft = 7 / 8
                        sngRight = 7 / 8
                    End If
                Else
                    sngHead = 13 / 16
                    sngSill = 13 / 16
                    sngLeft = 13 / 16
                    sngRight = 13 / 16
                End If

            ElseIf UnitProfile = "UDHDS" Then
                ' UDHDS takes 0.8125 with no series or radius-head split.
                sngHead = 13 / 16
                sngSill = 13 / 16
                sngLeft = 13 / 16
                sngRight = 13 / 16

            ElseIf UnitProfile = "UCSS706" Or UnitProfile = "UCSSEP706" Or UnitProfile = "UCSSXL706" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' The preset is 2 + 11/16 = 2.6875 on every edge.
                    sngHead = 2 + 11 / 16
                    sngSill = 2 + 11 / 16
                    sngLeft = 2 + 11 / 16
                    sngRight = 2 + 11 / 16
                Else
                    ' Modified rails and stiles add a fixed amount to the measured width. For
                    ' example, a 2 1/4 top rail gives 2.25 + 7/16 = 2.6875.
                    sngHead = sngTopRail + 7 / 16
                    sngSill = sngBottomRail + 7 / 16
                    sngLeft = sngLeftStile + 7 / 16
                    sngRight = sngRightStile + 7 / 16
                End If

            ElseIf UnitProfile = "UCSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' UCSS preset is 2.375. Any other modify answer uses the measured rails plus
                    ' 7/16.
                    sngHead = 2 + 3 / 8
                    sngSill = 2 + 3 / 8
                    sngLeft = 2 + 3 / 8
                    sngRight = 2 + 3 / 8
                Else
                    sngHead = sngTopRail + 7 / 16
                    sngSill = sngBottomRail + 7 / 16
                    sngLeft = sngLeftStile + 7 / 16
                    sngRight = sngRightStile + 7 / 16
                End If

            ElseIf UnitProfile = "CSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' CSS shares the 2.375 preset of UCSS but adds 15/32 = 0.46875 to measured
                    ' rails, 1/32 more than UCSS.
                    sngHead = 2 + 3 / 8
                    sngSill = 2 + 3 / 8
                    sngLeft = 2 + 3 / 8
                    sngRight = 2 + 3 / 8
                Else
                    sngHead = sngTopRail + 15 / 32
                    sngSill = sngBottomRail + 15 / 32
                    sngLeft = sngLeftStile + 15 / 32
                    sngRight = sngRightStile + 15 / 32
                End If

            ElseIf UnitProfile = "UCSSPO706" Or UnitProfile = "UCSSEPPO706" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' Preset 3 + 1/16 = 3.0625 for the two push-out 706 profiles.
                    sngHead = 3 + 1 / 16
                    sngSill = 3 + 1 / 16
                    sngLeft = 3 + 1 / 16
                    sngRight = 3 + 1 / 16
                Else
                    sngHead = sngTopRail + 7 / 16
                    sngSill = sngBottomRail + 7 / 16
                    sngLeft = sngLeftStile + 7 / 16
                    sngRight = sngRightStile + 7 / 16
                End If

            ElseIf UnitProfile = "CSSPO" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' CSSPO preset is 3 + 3/32 = 3.09375, and modified values add 15/32.
                    sngHead = 3 + 3 / 32
                    sngSill = 3 + 3 / 32
                    sngLeft = 3 + 3 / 32
                    sngRight = 3 + 3 / 32
                Else
                    sngHead = sngTopRail + 15 / 32
                    sngSill = sngBottomRail + 15 / 32
                    sngLeft = sngLeftStile + 15 / 32
                    sngRight = sngRightStile + 15 / 32
                End If

            ElseIf UnitProfile = "UDH134" Then
                ' UDH134 reads the modify answer three ways. No or empty follows the sash style,
                ' "Regular Stiles" and "Wide Stiles" pick presets, and any other text uses the
                ' measured rails plus 5/16.
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' UDH134 requires both Wood sash material and Wide Stiles for the wide values.
                    ' DH134 below checks only the style.
                    If S_SashMaterial = "Wood" And S_SashStyle = "Wide Stiles" Then
                        sngHead = 2 + 3 / 4
                        sngSill = 2 + 3 / 4
                        sngLeft = 4 + 27 / 32
                        sngRight = 4 + 27 / 32
                    Else
                        sngHead = 2 + 3 / 4
                        sngSill = 2 + 3 / 4
                        sngLeft = 2 + 3 / 4
                        sngRight = 2 + 3 / 4
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stiles" Then
                    sngHead = 2 + 3 / 4
                    sngSill = 2 + 3 / 4
                    sngLeft = 2 + 3 / 4
                    sngRight = 2 + 3 / 4
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stiles" Then
                    sngHead = 2 + 3 / 4
                    sngSill = 2 + 3 / 4
                    sngLeft = 4 + 27 / 32
                    sngRight = 4 + 27 / 32
                Else
                    ' Example: a 3 inch measured top rail gives 3.3125 on the head.
                    sngHead = sngTopRail + 5 / 16
                    sngSill = sngBottomRail + 5 / 16
                    sngLeft = sngLeftStile + 5 / 16
                    sngRight = sngRightStile + 5 / 16
                End If

            ElseIf UnitProfile = "DH134" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' DH134 wide stiles need no Wood material: head and sill 2.75, stiles 4.84375.
                    If S_SashStyle = "Wide Stiles" Then
                        sngHead = 2 + 3 / 4
                        sngSill = 2 + 3 / 4
                        sngLeft = 4 + 27 / 32
                        sngRight = 4 + 27 / 32
                    Else
                        sngHead = 2 + 3 / 4
                        sngSill = 2 + 3 / 4
                        sngLeft = 2 + 3 / 4
                        sngRight = 2 + 3 / 4
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stiles" Then
                    sngHead = 2 + 3 / 4
                    sngSill = 2 + 3 / 4
                    sngLeft = 2 + 3 / 4
                    sngRight = 2 + 3 / 4
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stiles" Then
                    sngHead = 2 + 3 / 4
                    sngSill = 2 + 3 / 4
                    sngLeft = 4 + 27 / 32
                    sngRight = 4 + 27 / 32
                Else
                    sngHead = sngTopRail + 5 / 16
                    sngSill = sngBottomRail + 5 / 16
                    sngLeft = sngLeftStile + 5 / 16
                    sngRight = sngRightStile + 5 / 16
                End If

            ElseIf UnitProfile = "URDHSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashStyle = "Wide Stiles" Then
                        ' URDHSS wide stiles raise head and sill to 2 + 15/16 = 2.9375, with
                        ' 4.84375 on the stiles.
                        sngHead = 2 + 15 / 16
                        sngSill = 2 + 15 / 16
                        sngLeft = 4 + 27 / 32
                        sngRight = 4 + 27 / 32
                    Else
                        sngHead = 2 + 3 / 4
                        sngSill = 2 + 3 / 4
                        sngLeft = 2 + 3 / 4
                        sngRight = 2 + 3 / 4
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stiles" Then
                    sngHead = 2 + 3 / 4
                    sngSill = 2 + 3 / 4
                    sngLeft = 2 + 3 / 4
                    sngRight = 2 + 3 / 4
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stiles" Then
                    sngHead = 2 + 15 / 16
                    sngSill = 2 + 15 / 16
                    sngLeft = 4 + 27 / 32
                    sngRight = 4 + 27 / 32
                Else
                    sngHead = sngTopRail + 5 / 16
                    sngSill = sngBottomRail + 5 / 16
                    sngLeft = sngLeftStile + 5 / 16
                    sngRight = sngRightStile + 5 / 16
                End If

            ElseIf UnitProfile = "134SS-107" Or UnitProfile = "134SS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashStyle = "Wide Stiles" Then
                        ' 134SS wide stiles use 4 + 25/32 = 4.78125 on the stiles, 1/16 less than
                        ' DH134.
                        sngHead = 2 + 3 / 4
                        sngSill = 2 + 3 / 4
                        sngLeft = 4 + 25 / 32
                        sngRight = 4 + 25 / 32
                    Else
                        sngHead = 2 + 3 / 4
                        sngSill = 2 + 3 / 4
                        sngLeft = 2 + 3 / 4
                        sngRight = 2 + 3 / 4
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stiles" Then
                    sngHead = 2 + 3 / 4
                    sngSill = 2 + 3 / 4
                    sngLeft = 2 + 3 / 4
                    sngRight = 2 + 3 / 4
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stiles" Then
                    sngHead = 2 + 3 / 4
                    sngSill = 2 + 3 / 4
                    sngLeft = 4 + 25 / 32
                    sngRight = 4 + 25 / 32
                Else
                    sngHead = sngTopRail + 5 / 16
                    sngSill = sngBottomRail + 5 / 16
                    sngLeft = sngLeftStile + 5 / 16
                    sngRight = sngRightStile + 5 / 16
                End If

            ElseIf UnitProfile = "UDH134B" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashMaterial = "Wood" And S_SashStyle = "Wide Stiles" Then
                        ' UDH134B differs from UDH134 in its 2.5 head and 4 + 11/16 = 4.6875 sill.
                        ' Wide stiles still need Wood.
                        sngHead = 2 + 1 / 2
                        sngSill = 4 + 11 / 16
                        sngLeft = 4 + 27 / 32
                        sngRight = 4 + 27 / 32
                    Else
                        sngHead = 2 + 1 / 2
                        sngSill = 4 + 11 / 16
                        sngLeft = 2 + 1 / 2
                        sngRight = 2 + 1 / 2
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stiles" Then
                    sngHead = 2 + 1 / 2
                    sngSill = 4 + 11 / 16
                    sngLeft = 2 + 1 / 2
                    sngRight = 2 + 1 / 2
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stiles" Then
                    sngHead = 2 + 1 / 2
                    sngSill = 4 + 11 / 16
                    sngLeft = 4 + 27 / 32
                    sngRight = 4 + 27 / 32
                Else
                    sngHead = sngTopRail + 5 / 16
                    sngSill = sngBottomRail + 5 / 16
                    sngLeft = sngLeftStile + 5 / 16
                    sngRight = sngRightStile + 5 / 16
                End If

            ElseIf UnitProfile = "DH134B" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashStyle = "Wide Stiles" Then
                        sngHead = 2 + 1 / 2
                        sngSill = 4 + 11 / 16
                        sngLeft = 4 + 27 / 32
                        sngRight = 4 + 27 / 32
                    Else
                        sngHead = 2 + 1 / 2
                        sngSill = 4 + 11 / 16
                        sngLeft = 2 + 1 / 2
                        sngRight = 2 + 1 / 2
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stile" Then
                    ' Here the modify answer is compared with the singular "Regular Stile" and
                    ' "Wide Stile". The plural forms tested by UDH134 and DH134 match neither, so
                    ' they take the measured-rail Else.
                    sngHead = 2 + 1 / 2
                    sngSill = 4 + 11 / 16
                    sngLeft = 2 + 1 / 2
                    sngRight = 2 + 1 / 2
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stile" Then
                    sngHead = 2 + 1 / 2
                    sngSill = 4 + 11 / 16
                    sngLeft = 4 + 27 / 32
                    sngRight = 4 + 27 / 32
                Else
                    sngHead = sngTopRail + 5 / 16
                    sngSill = sngBottomRail + 5 / 16
                    sngLeft = sngLeftStile + 5 / 16
                    sngRight = sngRightStile + 5 / 16
                End If

            ElseIf UnitProfile = "UMDSS" Or UnitProfile = "URMDSS" Then
                ' UMDSS and URMDSS: wide stiles give 3.3125 on head and sill with 5.21875 stiles.
                ' Otherwise a Clad sash takes 3.0625 and every other material 3.3125.
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashStyle = "Wide Stiles" Then
                        sngHead = 3 + 5 / 16
                        sngSill = 3 + 5 / 16
                        sngLeft = 5 + 7 / 32
                        sngRight = 5 + 7 / 32
                    ElseIf S_SashMaterial = "Clad" Then
                        sngHead = 3 + 1 / 16
                        sngSill = 3 + 1 / 16
                        sngLeft = 3 + 1 / 16
                        sngRight = 3 + 1 / 16
                    Else
                        sngHead = 3 + 5 / 16
                        sngSill = 3 + 5 / 16
                        sngLeft = 3 + 5 / 16
                        sngRight = 3 + 5 / 16
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stile" Then
                    ' For the singular "Regular Stile" answer only Clad changes the value, to
                    ' 3.0625.
                    If S_SashMaterial = "Clad" Then
                        sngHead = 3 + 1 / 16
                        sngSill = 3 + 1 / 16
                        sngLeft = 3 + 1 / 16
                        sngRight = 3 + 1 / 16
                    Else
                        sngHead = 3 + 5 / 16
                        sngSill = 3 + 5 / 16
                        sngLeft = 3 + 5 / 16
                        sngRight = 3 + 5 / 16
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stile" Then
                    sngHead = 3 + 5 / 16
                    sngSill = 3 + 5 / 16
                    sngLeft = 5 + 7 / 32
                    sngRight = 5 + 7 / 32
                Else
                    ' Measured rails plus 11/16 = 0.6875, so a 2 inch bottom rail gives a 2.6875
                    ' sill.
                    sngHead = sngTopRail + 11 / 16
                    sngSill = sngBottomRail + 11 / 16
                    sngLeft = sngLeftStile + 11 / 16
                    sngRight = sngRightStile + 11 / 16
                End If

            ElseIf UnitProfile = "MDSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' Order matters here. Wood radius-head wide stiles are tested before plain
                    ' wide stiles, because they take a 3 1/8 head instead of 3 1/16.
                    If S_SashStyle = "Wide Stiles" And S_SashMaterial = "Wood" And RadiusHead Then
                        sngHead = 3 + 1 / 8
                        sngSill = 3 + 1 / 8
                        sngLeft = 5 + 7 / 32
                        sngRight = 5 + 7 / 32
                    ElseIf S_SashStyle = "Wide Stiles" Then
                        sngHead = 3 + 1 / 16
                        sngSill = 3 + 1 / 16
                        sngLeft = 5 + 7 / 32
                        sngRight = 5 + 7 / 32
                    ElseIf S_SashMaterial = "Wood" And RadiusHead Then
                        sngHead = 3 + 1 / 8
                        sngSill = 3 + 1 / 8
                        sngLeft = 3 + 1 / 8
                        sngRight = 3 + 1 / 8
                    Else
                        sngHead = 3 + 1 / 16
                        sngSill = 3 + 1 / 16
                        sngLeft = 3 + 1 / 16
                        sngRight = 3 + 1 / 16
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stile" Then
                    ' Wood radius-head sashes take 3.125 here, and all others 3.0625.
                    If S_SashMaterial = "Wood" And RadiusHead Then
                        sngHead = 3 + 1 / 8
                        sngSill = 3 + 1 / 8
                        sngLeft = 3 + 1 / 8
                        sngRight = 3 + 1 / 8
                    Else
                        sngHead = 3 + 1 / 16
                        sngSill = 3 + 1 / 16
                        sngLeft = 3 + 1 / 16
                        sngRight = 3 + 1 / 16
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stile" Then
                    If S_SashMaterial = "Wood" And RadiusHead Then
                        sngHead = 3 + 1 / 8
                        sngSill = 3 + 1 / 8
                        sngLeft = 5 + 7 / 32
                        sngRight = 5 + 7 / 32
                    Else
                        sngHead = 3 + 1 / 16
                        sngSill = 3 + 1 / 16
                        sngLeft = 5 + 7 / 32
                        sngRight = 5 + 7 / 32
                    End If
                Else
                    ' MDSS adds 5/8 = 0.625 to the measured rails and stiles.
                    sngHead = sngTopRail + 5 / 8
                    sngSill = sngBottomRail + 5 / 8
                    sngLeft = sngLeftStile + 5 / 8
                    sngRight = sngRightStile + 5 / 8
                End If

            ElseIf UnitProfile = "USPSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashStyle = "Wide Stiles" Then
                        sngHead = 3 + 5 / 16
                        sngSill = 3 + 5 / 16
                        ' USPSS wide stiles: head and sill 3.3125, stiles 5 + 3/16 = 5.1875.
                        sngLeft = 5 + 3 / 16
                        sngRight = 5 + 3 / 16
                    ElseIf S_SashMaterial = "Clad" Then
                        ' Clad USPSS takes 3 + 5/8 = 3.625 on every edge, more than the 3.3125 for
                        ' other materials.
                        sngHead = 3 + 5 / 8
                        sngSill = 3 + 5 / 8
                        sngLeft = 3 + 5 / 8
                        sngRight = 3 + 5 / 8
                    Else
                        sngHead = 3 + 5 / 16
                        sngSill = 3 + 5 / 16
                        sngLeft = 3 + 5 / 16
                        sngRight = 3 + 5 / 16
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stile" Then
                    If S_SashMaterial = "Clad" Then
                        sngHead = 3 + 5 / 8
                        sngSill = 3 + 5 / 8
                        sngLeft = 3 + 5 / 8
                        sngRight = 3 + 5 / 8
                    Else
                        sngHead = 3 + 5 / 16
                        sngSill = 3 + 5 / 16
                        sngLeft = 3 + 5 / 16
                        sngRight = 3 + 5 / 16
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stile" Then
                    sngHead = 3 + 5 / 16
                    sngSill = 3 + 5 / 16
                    sngLeft = 5 + 3 / 16
                    sngRight = 5 + 3 / 16
                Else
                    sngHead = sngTopRail + 11 / 16
                    sngSill = sngBottomRail + 11 / 16
                    sngLeft = sngLeftStile + 11 / 16
                    sngRight = sngRightStile + 11 / 16
                End If

            ElseIf UnitProfile = "URSPSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' URSPSS tests extruded wide stiles first. Wood sashes then get 3 1/8 all
                    ' round whatever their style.
                    If S_SashMaterial = "Extruded" And S_SashStyle = "Wide Stiles" Then
                        ' 3 + 19/32 is 3.59375, with 5.21875 stiles, for extruded wide stiles.
                        sngHead = 3 + 19 / 32
                        sngSill = 3 + 19 / 32
                        sngLeft = 5 + 7 / 32
                        sngRight = 5 + 7 / 32
                    ElseIf S_SashMaterial = "Wood" Then
                        sngHead = 3 + 1 / 8
                        sngSill = 3 + 1 / 8
                        sngLeft = 3 + 1 / 8
                        sngRight = 3 + 1 / 8
                    Else
                        sngHead = 3 + 19 / 32
                        sngSill = 3 + 19 / 32
                        sngLeft = 3 + 19 / 32
                        sngRight = 3 + 19 / 32
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stile" Then
                    If S_SashMaterial = "Wood" Then
                        sngHead = 3 + 1 / 8
                        sngSill = 3 + 1 / 8
                        sngLeft = 3 + 1 / 8
                        sngRight = 3 + 1 / 8
                    Else
                        sngHead = 3 + 19 / 32
                        sngSill = 3 + 19 / 32
                        sngLeft = 3 + 19 / 32
                        sngRight = 3 + 19 / 32
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stile" Then
                    sngHead = 3 + 19 / 32
                    sngSill = 3 + 19 / 32
                    sngLeft = 5 + 7 / 32
                    sngRight = 5 + 7 / 32
                Else
                    sngHead = sngTopRail + 11 / 16
                    sngSill = sngBottomRail + 11 / 16
                    sngLeft = sngLeftStile + 11 / 16
                    sngRight = sngRightStile + 11 / 16
                End If

            ElseIf UnitProfile = "SPSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashStyle = "Wide Stiles" Then
                        ' SPSS puts 3.609375 on head and sill, and wide stiles raise the stiles to
                        ' 5.25.
                        sngHead = 3 + 39 / 64
                        sngSill = 3 + 39 / 64
                        sngLeft = 5 + 1 / 4
                        sngRight = 5 + 1 / 4
                    Else
                        sngHead = 3 + 39 / 64
                        sngSill = 3 + 39 / 64
                        sngLeft = 3 + 39 / 64
                        sngRight = 3 + 39 / 64
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stiles" Then
                    sngHead = 3 + 39 / 64
                    sngSill = 3 + 39 / 64
                    sngLeft = 3 + 39 / 64
                    sngRight = 3 + 39 / 64
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stiles" Then
                    sngHead = 3 + 39 / 64
                    sngSill = 3 + 39 / 64
                    sngLeft = 5 + 1 / 4
                    sngRight = 5 + 1 / 4
                Else
                    sngHead = sngTopRail + 5 / 8
                    sngSill = sngBottomRail + 5 / 8
                    sngLeft = sngLeftStile + 5 / 8
                    sngRight = sngRightStile + 5 / 8
                End If

            ElseIf UnitProfile = "VLSPSS" Or UnitProfile = "VLRSPSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashStyle = "Wide Stiles" Then
                        ' The VistaLuxe profiles use 3.8125, with 5.8125 stiles for wide stiles.
                        sngHead = 3 + 13 / 16
                        sngSill = 3 + 13 / 16
                        sngLeft = 5 + 13 / 16
                        sngRight = 5 + 13 / 16
                    Else
                        sngHead = 3 + 13 / 16
                        sngSill = 3 + 13 / 16
                        sngLeft = 3 + 13 / 16
                        sngRight = 3 + 13 / 16
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stiles" Then
                    sngHead = 3 + 13 / 16
                    sngSill = 3 + 13 / 16
                    sngLeft = 3 + 13 / 16
                    sngRight = 3 + 13 / 16
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stiles" Then
                    sngHead = 3 + 13 / 16
                    sngSill = 3 + 13 / 16
                    sngLeft = 5 + 13 / 16
                    sngRight = 5 + 13 / 16
                Else
                    sngHead = sngTopRail + 11 / 16
                    sngSill = sngBottomRail + 11 / 16
                    sngLeft = sngLeftStile + 11 / 16
                    sngRight = sngRightStile + 11 / 16
                End If

            ElseIf UnitProfile = "UID134" Or UnitProfile = "URID134" Or UnitProfile = "UID214" Or UnitProfile = "URID214" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    If S_SashStyle = "Wide Stiles" Then
                        ' The four ID profiles put 3 on head and sill, and wide stiles take 4 +
                        ' 29/32 = 4.90625.
                        sngHead = 3
                        sngSill = 3
                        sngLeft = 4 + 29 / 32
                        sngRight = 4 + 29 / 32
                    Else
                        sngHead = 3
                        sngSill = 3
                        sngLeft = 3
                        sngRight = 3
                    End If
                ElseIf strModifyDoubleHungTransomStiles = "Regular Stiles" Then
                    sngHead = 3
                    sngSill = 3
                    sngLeft = 3
                    sngRight = 3
                ElseIf strModifyDoubleHungTransomStiles = "Wide Stiles" Then
                    sngHead = 3
                    sngSill = 3
                    sngLeft = 4 + 29 / 32
                    sngRight = 4 + 29 / 32
                Else
                    ' Measured values plus 3/8 = 0.375.
                    sngHead = sngTopRail + 3 / 8
                    sngSill = sngBottomRail + 3 / 8
                    sngLeft = sngLeftStile + 3 / 8
                    sngRight = sngRightStile + 3 / 8
                End If

            ElseIf UnitProfile = "UMGSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' UMGSS preset is 4 + 9/32 = 4.28125 on every edge.
                    sngHead = 4 + 9 / 32
                    sngSill = 4 + 9 / 32
                    sngLeft = 4 + 9 / 32
                    sngRight = 4 + 9 / 32
                Else
                    sngHead = sngTopRail + 999
                    sngSill = sngBottomRail + 999
                    sngLeft = sngLeftStile + 999
                    sngRight = sngRightStile + 999
                End If

            ElseIf UnitProfile = "MGSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' MGSS preset: head and sill 3 + 9/32 = 3.28125, stiles 3.25.
                    sngHead = 3 + 9 / 32
                    sngSill = 3 + 9 / 32
                    sngLeft = 3 + 1 / 4
                    sngRight = 3 + 1 / 4
                Else
                    sngHead = sngTopRail + 999
                    sngSill = sngBottomRail + 999
                    sngLeft = sngLeftStile + 999
                    sngRight = sngRightStile + 999
                End If

            ElseIf UnitProfile = "UMGSSB" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' UMGSSB preset: head and sill 4.28125, stiles 3.28125.
                    sngHead = 4 + 9 / 32
                    sngSill = 4 + 9 / 32
                    sngLeft = 3 + 9 / 32
                    sngRight = 3 + 9 / 32
                Else
                    ' Modified rails add 1 + 3/16 = 1.1875 and stiles add 23/32 = 0.71875, so a 2
                    ' inch top rail gives a 3.1875 head.
                    sngHead = sngTopRail + (1 + 3 / 16)
                    sngSill = sngBottomRail + (1 + 3 / 16)
                    sngLeft = sngLeftStile + 23 / 32
                    sngRight = sngRightStile + 23 / 32
                End If

            ElseIf UnitProfile = "MGSSB" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' MGSSB produces the same four results as UMGSSB in both the preset and the
                    ' modified case.
                    sngHead = 4 + 9 / 32
                    sngSill = 4 + 9 / 32
                    sngLeft = 3 + 9 / 32
                    sngRight = 3 + 9 / 32
                Else
                    sngHead = sngTopRail + (1 + 3 / 16)
                    sngSill = sngBottomRail + (1 + 3 / 16)
                    sngLeft = sngLeftStile + 23 / 32
                    sngRight = sngRightStile + 23 / 32
                End If

            ElseIf UnitProfile = "UMJSSB" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' UMJSSB preset: head and sill 4 + 23/32 = 4.71875, stiles 3.6875.
                    sngHead = 4 + 23 / 32
                    sngSill = 4 + 23 / 32
                    sngLeft = 3 + 11 / 16
                    sngRight = 3 + 11 / 16
                Else
                    ' UMJSSB adds different amounts to the top and bottom rails: 17/32 on the top
                    ' and 1 11/32 on the bottom.
                    sngHead = sngTopRail + 17 / 32
                    ' A 2 inch bottom rail gives a 3.34375 sill, and the stiles add 1/2.
                    sngSill = sngBottomRail + (1 + 11 / 32)
                    sngLeft = sngLeftStile + 1 / 2
                    sngRight = sngRightStile + 1 / 2
                End If

            ElseIf UnitProfile = "MJSSB" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    sngHead = 4 + 23 / 32
                    sngSill = 4 + 23 / 32
                    sngLeft = 3 + 11 / 16
                    sngRight = 3 + 11 / 16
                Else
                    ' MJSSB modified: the top rail adds 3/8 and the bottom rail 1 + 25/64 =
                    ' 1.390625, both different from UMJSSB, while the stiles add 1/2.
                    sngHead = sngTopRail + 3 / 8
                    sngSill = sngBottomRail + (1 + 25 / 64)
                    sngLeft = sngLeftStile + 1 / 2
                    sngRight = sngRightStile + 1 / 2
                End If

            ElseIf UnitProfile = "UMJSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    ' UMJSS preset: head and sill 3 + 7/16 = 3.4375, stiles 3.6875.
                    sngHead = 3 + 7 / 16
                    sngSill = 3 + 7 / 16
                    sngLeft = 3 + 11 / 16
                    sngRight = 3 + 11 / 16
                Else
                    sngHead = sngTopRail + 7 / 16
                    sngSill = sngBottomRail + 7 / 16
                    sngLeft = sngLeftStile + 11 / 16
                    sngRight = sngRightStile + 11 / 16
                End If

            ElseIf UnitProfile = "MJSS" Then
                If strModifyDoubleHungTransomStiles = "No" Or strModifyDoubleHungTransomStiles = "" Then
                    sngHead = 3 + 7 / 16
                    sngSill = 3 + 7 / 16
                    sngLeft = 3 + 11 / 16
                    sngRight = 3 + 11 / 16
                Else
                    ' MJSS modified: the top adds 11/16, the bottom 1/2 and the stiles 45/64 =
                    ' 0.703125.
                    sngHead = sngTopRail + 11 / 16
                    sngSill = sngBottomRail + 1 / 2
                    sngLeft = sngLeftStile + 45 / 64
                    sngRight = sngRightStile + 45 / 64
                End If

            ElseIf UnitProfile = "UMJDS" Then
                sngHead = 999
                sngSill = 999
                sngLeft = 999
                sngRight = 999

            ElseIf UnitProfile = "MJDS" Then
                sngHead = 999
                sngSill = 999
                sngLeft = 999
                sngRight = 999

            End If

            ' This writes every edge, so the table replaces all earlier head, sill and side values
            ' for transoms that reach it.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = sngHead
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = sngSill
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = sngLeft
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = sngRight

            ' Non-rectangular shapes use the left value for the shared side, and curved shapes
            ' also use it for the head.
            If S_Shape <> WindowTypes.VSARectangle Then
                ' For example, a half round with sngLeft 4.84375 gets 4.84375 on both the head and
                ' the shared side, while the sill keeps sngSill.
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = sngLeft

                If HalfRound Or QuarterRound Or Ellipse Or Ellipse2 Or Sashkit Then
                    DrawingInfo.Parameters("Glass Head Offset").FloatValue = sngLeft
                End If
            End If
        End If

        ' VistaLuxe wood core replaces every value above, including the transom table, unless the
        ' vintage is exactly "Pre-#1116".
        If CSSharedFunctions.CC_IsVistaLuxeWoodCore(window) And Not (S_VintageDoor = "Pre-#1116") Then
            ' 1 + 3/64 is 1.046875 on every edge. Any vintage text other than exactly "Pre-#1116"
            ' gets this override.
            DrawingInfo.Parameters("Glass Head Offset").FloatValue = 1 + 3 / 64
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue = 1 + 3 / 64
            DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 1 + 3 / 64
            DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 1 + 3 / 64

            If S_Shape <> WindowTypes.VSARectangle Then
                DrawingInfo.Parameters("Glass Side Offset").FloatValue = 1 + 3 / 64
            End If

        End If

        ' Only box-out-and-fin units with a mitered corner, or a boxed corner with a post, get
        ' corner side offsets.
        If window.ProductConfiguration = ProductConfigurations.BoxOutandFin Then
            Dim cornerleft As Boolean
            Dim cornerright As Boolean
            Dim boxleft As Boolean
            Dim boxright As Boolean
            Dim boxedpost As Boolean
            ' angle and angle2 receive GetMiteredCornerInfo_UnitAngle results and are compared
            ' exactly with 90 or 135.
            Dim angle As Single
            Dim angle2 As Single
            ' offset holds the single value that is finally written to every cornered side.
            Dim offset As Single
            ' corners becomes True only on the Boxed Corner Post path for casement products.
            Dim corners As Boolean
            Dim scratch As String
            Dim glassthickness As String
            Dim glasstype As String
            Dim windowstyle As String
            ' tg holds the triple-glazed predicate, and istg combines it with the thickness and
            ' glass answers.
            Dim tg As Boolean
            Dim istg As Boolean

            ' Mitered and boxed corner flags come from separate predicates. A side flagged both
            ' ways is still written only once by the side tests at the end.
            cornerleft = CSSharedFunctions.CC_IsMiteredCornerOnLeftSide(window)
            cornerright = CSSharedFunctions.CC_IsMiteredCornerOnRightSide(window)
            boxleft = CSSharedFunctions.CC_IsBoxedCornerOnLeftSide(window)
            boxright = CSSharedFunctions.CC_IsBoxedCornerOnRightSide(window)
            boxedpost = CSSharedFunctions.CC_IsBoxedCornerPost(window)


            If (cornerleft Or cornerright) Or ((boxleft Or boxright) And boxedpost) Then

                corners = False
                scratch = ""

                ' ParentWindowset is read here without a Nothing check, so this configuration
                ' expects a parent windowset.
                Dim connectionDimension As Dimension = window.ParentWindowset.Dimensions("Corner Connection Type")

                ' The connection type is taken only from a visible dimension. Otherwise scratch
                ' stays "", no branch matches and offset stays 0.
                If connectionDimension IsNot Nothing AndAlso connectionDimension.CurrentAnswer IsNot Nothing AndAlso connectionDimension.Visible Then
                    ' The answer's BackendName is compared with three exact connection type names
                    ' below.
                    scratch = connectionDimension.CurrentAnswer.BackendName
                End If

                glassthickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass Thickness", True, "")
                glasstype = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass", True, "")
                tg = CSSharedFunctions.CC_IsTripleGlazed(window)

                istg = False

                ' Any of the three signals counts as triple glazed.
                If glassthickness = "Triple Glazed" Or glasstype.Contains("Triple") Or tg Then
                    istg = True
                End If

                ' Frame Style chooses between the Accent group and Flush. Any other style leaves
                ' offset at 0 on the mitered paths.
                windowstyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Frame Style", True, "")
                ' offset starts at 0 and is written to the cornered sides whether or not a branch
                ' below assigns it. An unmatched connection type, frame style or angle therefore
                ' puts the glass at 0 on those sides.
                offset = 0

                If scratch = "Mitered Corner w/ Post" Then
                    angle = CSSharedFunctions.GetMiteredCornerInfo_UnitAngle(window)
                    ' For a mitered corner with post, only VistaLuxe Direct Set is handled. Any
                    ' other product writes 0 to its mitered sides.
                    If CSSharedFunctions.CC_IsVistaLuxeDirectSet(window) Then

                        Select Case windowstyle

                            Case "Accent Match Casement/Awning", "Accent Match Door", "Accent Plus", "Accent 2.0"

                                ' Angles are compared exactly with 135 and 90. Any other angle
                                ' leaves the offset at 0.
                                If angle = 135 Then
                                    ' 1 + 15/64 is 1.234375 at 135 degrees.
                                    offset = 1 + 15 / 64
                                ElseIf angle = 90 Then
                                    ' 1 + 27/32 is 1.84375 at 90 degrees.
                                    offset = 1 + 27 / 32
                                    ' Triple glazing raises the 90 degree post offset from 1 27/32
                                    ' to 2 9/32.
                                    If istg Then
                                        offset = 2 + 9 / 32
                                    End If
                                End If

                            Case "Flush"
                                If angle = 135 Then
                                    ' Flush frames take 1 + 5/64 = 1.078125 at 135 degrees and
                                    ' 1.46875 at 90, rising to 1 + 29/32 = 1.90625 when triple
                                    ' glazed.
                                    offset = 1 + 5 / 64
                                ElseIf angle = 90 Then
                                    offset = 1 + 15 / 32
                                    If istg Then
                                        offset = 1 + 29 / 32
                                    End If
                                End If
                        End Select

                    End If
                ElseIf scratch = "Mitered Corner w/o Post" Then

                    If CSSharedFunctions.CC_IsVistaLuxeDirectSet(window) Then
                        Select Case windowstyle
                            Case "Accent Match Casement/Awning", "Accent Match Door", "Accent Plus", "Accent 2.0"
                                ' The helper's result is negated, and the last argument depends on
                                ' the frame style.
                                offset = -CSSharedFunctions.GetMiteredCornerInfo_SideOffset(window, 0, -23 / 32)

                            Case "Flush"
                                ' Flush passes -11/32 as the last argument, where the Accent
                                ' styles pass -23/32.
                                offset = -CSSharedFunctions.GetMiteredCornerInfo_SideOffset(window, 0, -11 / 32)

                        End Select

                    ElseIf CSSharedFunctions.CC_IsCasementProduct(window) Then
                        ' Casement products that are not VistaLuxe Direct Set use -1 1/2 as the
                        ' last argument.
                        offset = -CSSharedFunctions.GetMiteredCornerInfo_SideOffset(window, 0, -1 - 1 / 2)

                    End If
                ElseIf scratch = "Boxed Corner Post" Then

                    ' A non-casement product with a boxed corner post leaves corners False, so its
                    ' boxed sides are not written. Its mitered sides, if any, still get 0.
                    If CSSharedFunctions.CC_IsCasementProduct(window) Then
                        ' corners is set True only on this path, so boxed sides are written only
                        ' for casement products with a boxed corner post.
                        corners = True
                        ' angle2 is read with the same mitered-corner angle helper as the mitered
                        ' path.
                        angle2 = CSSharedFunctions.GetMiteredCornerInfo_UnitAngle(window)

                        ' Only a 90 degree boxed post gets 1 3/16. Other angles write 0 to the
                        ' boxed sides.
                        If angle2 = 90 Then
                            ' Casement Corner 1-3/16
                            offset = 1 + 3 / 16
                        End If
                    End If
                End If
                ' And binds tighter than Or, so mitered sides are always written, and boxed sides
                ' only when corners was set on the Boxed Corner Post path.
                If cornerleft Or boxleft And corners Then
                    ' Example: a casement with a boxed left corner post at 90 degrees gets 1.1875
                    ' on the left side. The right side is untouched unless it is also cornered.
                    DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = offset
                End If
                If cornerright Or boxright And corners Then
                    ' The right side follows the same rule: a mitered right side always takes
                    ' offset, and a boxed right side only when corners is True.
                    DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = offset
                End If
            End If
        End If

        ' Add the floor/sill offset to the glass sill offset
        If DrawingInfo.Parameters("Glass Sill Offset") IsNot Nothing Then
            ' This must stay the last write to Glass Sill Offset. Any block above that assigns the
            ' sill with "=" would otherwise drop the floor/sill amount. It runs for every product,
            ' including interior doors zeroed earlier, but only when the drawing defines the sill
            ' parameter.
            DrawingInfo.Parameters("Glass Sill Offset").FloatValue += CSSharedFunctions.CustomValue("ReturnFloorSillOffset", CType(window.ParentCommon, VSACommon), window)
        End If

    End Sub
#End Region


End Class
