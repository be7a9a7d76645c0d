' Narrows a window's Glass question group to the questions and answers that fit the item being set
' up. FilterGlassQuestions looks up each Glass question by its display text and hands the Question
' objects to per-topic Filter and Validate routines in a fixed order. It then hides the whole
' group for non-glass item kinds and finishes with the Glass tab check. The two Validate routines
' read answers both from the window passed in and from the outermost window in its parent chain.
' Pane thickness runs after engineered glass because it reads that question's answer.
Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Every Filter and Validate call below works on the Question objects fetched here. The IsNot
    ''' Nothing checks further down show the code expects Item to yield Nothing for a name the group
    ''' lacks, so a filter may be handed Nothing. The hide-all checks near the end run after every
    ''' per-question filter, so they can undo visibility those filters set.
    ''' </summary>
    Public Sub FilterGlassQuestions(ByVal SourceWindow As AWindow)
        Dim GlassGroup As QuestionGroup
        Dim GlassSpacer As Question
        Dim CustomGlassSpacer As Question
        Dim CustomGlassSpacerApproval As Question
        Dim CustomGlassSpacerApprovedBy As Question
        Dim CustomGlassSpacerApprovalComments As Question
        Dim CustomGlassSpacerVendor As Question
        Dim CustomGlassSpacerQuoteFromVendor As Question
        Dim CustomGlassSpacerListAddOn As Question
        Dim CustomGlassSpacerShippingSetupListAddOn As Question
        Dim MilenixVendorQuoteLeadTime As Question
        Dim GlazingBead As Question
        Dim CustomGlazingBead As Question
        Dim CustomGlazingBeadApproval As Question
        Dim CustomGlazingBeadApprovedBy As Question
        Dim CustomGlazingBeadApprovalComments As Question
        Dim CustomGlazingBeadVendor As Question
        Dim CustomGlazingBeadQuoteFromVendor As Question
        Dim CustomGlazingBeadListAddOn As Question
        Dim CustomGlazingBeadShippingSetupListAddOn As Question
        Dim CustGlazingBeadLeadTimeDays As Question
        Dim CustomGlazingBeadProfileNum As Question
        Dim Glass As Question
        Dim OtherGlass As Question
        Dim GlassThickness As Question
        Dim FractionalStub As Question
        Dim GlassPreserveCoating As Question
        Dim HighAltitude As Question
        Dim IncludeFixedGlass As Question
        Dim ShipGlassLoose As Question
        Dim ShipGlassLooseApproval As Question
        Dim ShipGlassLooseApprovedBy As Question
        Dim ShipGlassLooseApprovalComments As Question
        Dim ShipGlassLooseListAddon As Question
        ' A window without a Glass group leaves at once, so no filter, hide-all check or
        ' ValidateGlassTab runs for it.
        GlassGroup = SourceWindow.QuestionGroups.Item("Glass")
        If GlassGroup Is Nothing Then
            Exit Sub
        End If
        ' Lookups use the exact display text, including #, / and spacing, so a question text
        ' changed in the window data must be changed to match here.
        HighAltitude = GlassGroup.Questions.Item("High Altitude")
        GlassSpacer = GlassGroup.Questions.Item("Glass Spacer")
        CustomGlassSpacer = GlassGroup.Questions.Item("Custom Glass Spacer")
        CustomGlassSpacerApproval = GlassGroup.Questions.Item("Custom Glass Spacer Approval")
        CustomGlassSpacerApprovedBy = GlassGroup.Questions.Item("Custom Glass Spacer Approved By")
        CustomGlassSpacerApprovalComments = GlassGroup.Questions.Item("Custom Glass Spacer Approval Comments")
        CustomGlassSpacerVendor = GlassGroup.Questions.Item("Custom Glass Spacer Vendor")
        CustomGlassSpacerQuoteFromVendor = GlassGroup.Questions.Item("Custom Glass Spacer Quote# from Vendor")
        CustomGlassSpacerListAddOn = GlassGroup.Questions.Item("Custom Glass Spacer List Add-on")
        CustomGlassSpacerShippingSetupListAddOn = GlassGroup.Questions.Item("Custom Glass Spacer Shipping/Setup List Add-on")
        MilenixVendorQuoteLeadTime = GlassGroup.Questions.Item("Custom Gls Spacer Milenix Vendor Quote LeadTime Days")
        GlazingBead = GlassGroup.Questions.Item("Glazing Bead")
        CustomGlazingBead = GlassGroup.Questions.Item("Custom Glazing Bead")
        CustomGlazingBeadApproval = GlassGroup.Questions.Item("Custom Glazing Bead Approval")
        CustomGlazingBeadApprovedBy = GlassGroup.Questions.Item("Custom Glazing Bead Approved By")
        CustomGlazingBeadApprovalComments = GlassGroup.Questions.Item("Custom Glazing Bead Approval Comments")
        CustomGlazingBeadVendor = GlassGroup.Questions.Item("Custom Glazing Bead Vendor")
        CustomGlazingBeadQuoteFromVendor = GlassGroup.Questions.Item("Custom Glazing Bead Quote# from Vendor")
        CustomGlazingBeadListAddOn = GlassGroup.Questions.Item("Custom Glazing Bead List Add-on")
        CustomGlazingBeadShippingSetupListAddOn = GlassGroup.Questions.Item("Custom Glazing Bead Shipping/Setup List Add-on")
        CustGlazingBeadLeadTimeDays = GlassGroup.Questions.Item("Cust Glazing Bead Milenix Vendor Quote LeadTime Days")
        CustomGlazingBeadProfileNum = GlassGroup.Questions.Item("Custom Glazing Bead Profile#")
        Glass = GlassGroup.Questions.Item("Glass")
        OtherGlass = GlassGroup.Questions.Item("Other Glass")
        GlassThickness = GlassGroup.Questions.Item("Glass Thickness")
        FractionalStub = GlassGroup.Questions.Item("Fractional Glass Thickness")
        GlassPreserveCoating = GlassGroup.Questions.Item("Glass Preserve / Neat+ Coating")
        IncludeFixedGlass = GlassGroup.Questions.Item("Include Fixed Glass")
        ShipGlassLoose = GlassGroup.Questions.Item("Ship Glass Loose")
        ShipGlassLooseApproval = GlassGroup.Questions.Item("Ship Glass Loose Approval")
        ShipGlassLooseApprovedBy = GlassGroup.Questions.Item("Ship Glass Loose Approved By")
        ShipGlassLooseApprovalComments = GlassGroup.Questions.Item("Ship Glass Loose Approval Comments")
        ShipGlassLooseListAddon = GlassGroup.Questions.Item("Ship Glass Loose List Add-on")
        ' FilterGlassSize and FilterCamingColor take only the window and find their own questions;
        ' the calls after them are handed the questions fetched above.
        FilterGlassSize(SourceWindow)
        FilterCamingColor(SourceWindow)
        FilterIncludeFixedGlass(SourceWindow, IncludeFixedGlass)
        FilterGlassThickness(SourceWindow, GlassThickness)
        FilterFractionalGlassThickness(SourceWindow, FractionalStub)
        FilterGlassOptions(SourceWindow, Glass, GlassSpacer, OtherGlass)
        FilterCustomGlassSpacer(SourceWindow, CustomGlassSpacer,
                                CustomGlassSpacerApproval, CustomGlassSpacerApprovedBy,
                                CustomGlassSpacerApprovalComments, CustomGlassSpacerVendor,
                                CustomGlassSpacerQuoteFromVendor, CustomGlassSpacerListAddOn,
                                CustomGlassSpacerShippingSetupListAddOn, MilenixVendorQuoteLeadTime)
        ' Filter Glazing Bead
        FilterGlazingBead(SourceWindow, GlazingBead)
        ' Filter the border around glass if any
        FilterCustomGlazingBead(SourceWindow, CustomGlazingBead,
                                CustomGlazingBeadApproval, CustomGlazingBeadApprovedBy,
                                CustomGlazingBeadApprovalComments, CustomGlazingBeadVendor,
                                CustomGlazingBeadQuoteFromVendor, CustomGlazingBeadListAddOn,
                                CustomGlazingBeadShippingSetupListAddOn, CustGlazingBeadLeadTimeDays,
                                CustomGlazingBeadProfileNum)
        ' Check for High Altitude
        FilterHighAltitude(SourceWindow, HighAltitude)
        ' Check for Glass Preserve / Neat+ Coating
        FilterGlassPreserve(SourceWindow, GlassPreserveCoating)
        ' Ship Glass Loose is filtered before its approval, approver, comments and list add-on
        ' questions, which are passed together in the next call.
        FilterShipGlassLoose(SourceWindow, ShipGlassLoose)
        FilterShipGlassLooseApproval(SourceWindow, ShipGlassLooseApproval,
                                     ShipGlassLooseApprovedBy, ShipGlassLooseApprovalComments,
                                     ShipGlassLooseListAddon)
        ' GlassGroup cannot be Nothing here because of the early exit above, so this block runs on
        ' every pass that gets this far; its locals exist only inside it.
        If GlassGroup IsNot Nothing Then
            Dim GlassShape As Question
            Dim GlassWidth As Question
            Dim GlassHeight As Question
            Dim GlassShortSide As Question
            Dim GlassHeadLength As Question
            Dim GlassRadius As Question
            Dim GlassMinorRadius As Question
            Dim GlassMajorRadius As Question
            Dim RoofPitchEntry As Question
            Dim RoofPitchRise As Question
            Dim RoofPitchRun As Question
            Dim Facing As Question
            Dim NarrowMargins As Question
            Dim GlassSize As Question
            Dim GlassType As Question
            Dim OpaqueGlass As Question
            Dim GlassPattern As Question
            Dim LaminateWhichPane As Question
            Dim LaminateColor As Question
            Dim SingleGlazedLowECoating As Question
            Dim CustomLaminateColor As Question
            Dim CustomLaminateColorApproval As Question
            Dim CustomLaminateColorApprovedBy As Question
            Dim CustomLaminateColorApprovalComments As Question
            Dim SpandrelType As Question
            Dim GlassPatternOn As Question
            Dim Tempered As Question
            Dim CustomGlassPattern As Question
            Dim ArtGlassPattern As Question
            Dim ArtGlassCaming As Question
            Dim CustomGlassPatternApproval As Question
            Dim CustomGlassPatternApprovedBy As Question
            Dim CustomGlassPatternApprovalComments As Question
            Dim CustomGlassPatternTotalWeight As Question
            Dim MilenixVendor As Question
            Dim MilenixQuoteFromVendor As Question
            Dim MilenixQuotedCost As Question
            Dim MilenixQuotedList As Question
            Dim MilenixQuoteShipping As Question
            ' Suffixed with 1 because Visual Basic does not let a block-level local reuse the name
            ' of the spacer lead-time variable declared at method scope; this one holds the
            ' lead-time question of the custom pattern set.
            Dim MilenixVendorQuoteLeadTime1 As Question
            Dim EngineeredGlass As Question
            Dim ExteriorPane As Question
            Dim CenterPane As Question
            Dim InteriorPane As Question
            Dim CustomGlassType As Question
            Dim CustomGlassTypeApproval As Question
            Dim CustomGlassTypeApprovedBy As Question
            Dim CustomGlassTypeApprovalComments As Question
            Dim CustomGlassTypeTotalWeight As Question
            Dim CustomGlassTypeThickness As Question
            Dim CustomGlassTypeVendor As Question
            Dim CustomGlassTypeQuoteFromVendor As Question
            Dim CustomGlassTypeQuotedCost As Question
            Dim CustomGlassTypeListAddOn As Question
            Dim CustomGlassTypeShippingSetupCost As Question
            Dim CustomGlassTypeLeadTime As Question
            Dim LogoBug As Question
            ' Glass Size is not fetched with these but just before its own check further down.
            GlassShape = GlassGroup.Questions.Item("Glass Shape")
            GlassWidth = GlassGroup.Questions.Item("Glass Width")
            GlassHeight = GlassGroup.Questions.Item("Glass Height")
            GlassShortSide = GlassGroup.Questions.Item("Glass Short Side")
            GlassHeadLength = GlassGroup.Questions.Item("Glass Head Length")
            GlassRadius = GlassGroup.Questions.Item("Glass Radius")
            GlassMinorRadius = GlassGroup.Questions.Item("Glass Minor Radius")
            GlassMajorRadius = GlassGroup.Questions.Item("Glass Major Radius")
            RoofPitchEntry = GlassGroup.Questions.Item("Roof Pitch Entry")
            RoofPitchRise = GlassGroup.Questions.Item("Roof Pitch Rise")
            RoofPitchRun = GlassGroup.Questions.Item("Roof Pitch Run")
            Facing = GlassGroup.Questions.Item("Facing")
            NarrowMargins = GlassGroup.Questions.Item("Narrow Margins for Cutlite")
            GlassType = GlassGroup.Questions.Item("Glass Type")
            OpaqueGlass = GlassGroup.Questions.Item("Obscure / Opaque Glass")
            GlassPattern = GlassGroup.Questions.Item("Glass Pattern")
            LaminateWhichPane = GlassGroup.Questions.Item("Laminate which Pane")
            LaminateColor = GlassGroup.Questions.Item("Laminate Color / Glass Tint")
            SingleGlazedLowECoating = GlassGroup.Questions.Item("Single Glazed Low-E Coating")
            CustomLaminateColor = GlassGroup.Questions.Item("Custom Laminate Color / Glass Tint")
            CustomLaminateColorApproval = GlassGroup.Questions.Item("Custom Laminate Color / Glass Tint Approval")
            CustomLaminateColorApprovedBy = GlassGroup.Questions.Item("Custom Laminate Color / Glass Tint Approved By")
            CustomLaminateColorApprovalComments = GlassGroup.Questions.Item("Custom Laminate Color/Glass Tint Approval Comments")
            SpandrelType = GlassGroup.Questions.Item("Spandrel Type")
            GlassPatternOn = GlassGroup.Questions.Item("Glass Pattern on which Surface of Glass")
            Tempered = GlassGroup.Questions.Item("Tempered")
            CustomGlassPattern = GlassGroup.Questions.Item("Custom Glass Pattern")
            ArtGlassPattern = GlassGroup.Questions.Item("Art Glass Color / Pattern")
            ArtGlassCaming = GlassGroup.Questions.Item("Art Glass Caming")
            CustomGlassPatternApproval = GlassGroup.Questions.Item("Custom Glass Pattern Approval")
            CustomGlassPatternApprovedBy = GlassGroup.Questions.Item("Custom Glass Pattern Approved By")
            CustomGlassPatternApprovalComments = GlassGroup.Questions.Item("Custom Glass Pattern Approval Comments")
            CustomGlassPatternTotalWeight = GlassGroup.Questions.Item("Custom Glass Pattern Total Weight")
            MilenixVendor = GlassGroup.Questions.Item("Milenix Vendor")
            MilenixQuoteFromVendor = GlassGroup.Questions.Item("Milenix Quote# from Vendor")
            MilenixQuotedCost = GlassGroup.Questions.Item("Milenix Quoted Cost")
            MilenixQuotedList = GlassGroup.Questions.Item("Milenix Quoted List")
            MilenixQuoteShipping = GlassGroup.Questions.Item("Milenix Quoted Shipping/Crating/Setup Cost")
            MilenixVendorQuoteLeadTime1 = GlassGroup.Questions.Item("Milenix Vendor Quote Lead Time (Days)")
            EngineeredGlass = GlassGroup.Questions.Item("Engineered Glass")
            ExteriorPane = GlassGroup.Questions.Item("Exterior Pane Thickness")
            CenterPane = GlassGroup.Questions.Item("Center Pane Thickness")
            InteriorPane = GlassGroup.Questions.Item("Interior Pane Thickness")
            CustomGlassType = GlassGroup.Questions.Item("Custom Glass Type")
            CustomGlassTypeApproval = GlassGroup.Questions.Item("Custom Glass Type Approval")
            CustomGlassTypeApprovedBy = GlassGroup.Questions.Item("Custom Glass Type Approved By")
            CustomGlassTypeApprovalComments = GlassGroup.Questions.Item("Custom Glass Type Approval Comments")
            CustomGlassTypeTotalWeight = GlassGroup.Questions.Item("Custom Glass Type Total Weight")
            CustomGlassTypeThickness = GlassGroup.Questions.Item("Custom Glass Type Thickness - need for bead sizing")
            CustomGlassTypeVendor = GlassGroup.Questions.Item("Custom Glass Type Vendor")
            CustomGlassTypeQuoteFromVendor = GlassGroup.Questions.Item("Custom Glass Type Quote# from Vendor")
            CustomGlassTypeQuotedCost = GlassGroup.Questions.Item("Custom Glass Type Quoted Cost")
            CustomGlassTypeListAddOn = GlassGroup.Questions.Item("Custom Glass Type List Add-on")
            CustomGlassTypeShippingSetupCost = GlassGroup.Questions.Item("Custom Glass Type Quoted Shipping/Setup Cost")
            CustomGlassTypeLeadTime = GlassGroup.Questions.Item("Custom Gls Type Milenix Vendor Quote Lead Time(Days)")
            LogoBug = GlassGroup.Questions.Item("Logo / Bug")
            ' The type, obscure, pattern, laminate, low-E, spandrel and both custom-glass filters
            ' run only when the Glass Type question exists; FilterGlassType also receives the
            ' obscure and pattern questions, ahead of their own filters.
            If GlassType IsNot Nothing Then
                FilterGlassType(SourceWindow, GlassType, OpaqueGlass, GlassPattern)
                FilterObscureOpaqueGlass(SourceWindow, OpaqueGlass)
                FilterGlassPattern(SourceWindow, GlassPattern)
                FilterLaminateWhichPane(SourceWindow, LaminateWhichPane)
                FilterLaminateColor(SourceWindow, LaminateColor)
                FilterSingleGlazedLowECoating(SourceWindow, SingleGlazedLowECoating)
                FilterSpandrelType(SourceWindow, SpandrelType)
                ' The custom pattern call passes the art glass color and caming, approval, weight
                ' and vendor quote questions (quote number, cost, list, shipping and lead time) in
                ' one set.
                FilterCustomGlass(SourceWindow, CustomGlassPattern, ArtGlassPattern,
                                  ArtGlassCaming, CustomGlassPatternApproval,
                                  CustomGlassPatternApprovedBy,
                                  CustomGlassPatternApprovalComments,
                                  CustomGlassPatternTotalWeight, MilenixVendor,
                                  MilenixQuoteFromVendor, MilenixQuotedCost,
                                  MilenixQuotedList, MilenixQuoteShipping,
                                  MilenixVendorQuoteLeadTime1)
                FilterCustomGlassType(SourceWindow, CustomGlassType,
                                      CustomGlassTypeApproval,
                                      CustomGlassTypeApprovedBy,
                                      CustomGlassTypeApprovalComments,
                                      CustomGlassTypeTotalWeight,
                                      CustomGlassTypeThickness,
                                      CustomGlassTypeVendor,
                                      CustomGlassTypeQuoteFromVendor,
                                      CustomGlassTypeQuotedCost,
                                      CustomGlassTypeListAddOn,
                                      CustomGlassTypeShippingSetupCost,
                                      CustomGlassTypeLeadTime)
            End If
            ' When Glass Size exists, FilterCustomGlassType runs with the same arguments as in the
            ' Glass Type branch, so with both questions present it runs twice in a row.
            GlassSize = GlassGroup.Questions.Item("Glass Size")
            If GlassSize IsNot Nothing Then
                FilterCustomGlassType(SourceWindow, CustomGlassType,
                                      CustomGlassTypeApproval,
                                      CustomGlassTypeApprovedBy,
                                      CustomGlassTypeApprovalComments,
                                      CustomGlassTypeTotalWeight,
                                      CustomGlassTypeThickness,
                                      CustomGlassTypeVendor,
                                      CustomGlassTypeQuoteFromVendor,
                                      CustomGlassTypeQuotedCost,
                                      CustomGlassTypeListAddOn,
                                      CustomGlassTypeShippingSetupCost,
                                      CustomGlassTypeLeadTime)
            End If
            ' Tempered, the custom-unit shape and size questions, narrow margins and the logo
            ' question are filtered whether or not Glass Type or Glass Size exist.
            FilterTempered(SourceWindow, Tempered)
            ' Shape, width, height, short side, head length, the three radii, the roof pitch
            ' entry, rise and run, and facing go in one call.
            FilterCustomUnitGlassQuestions(SourceWindow, GlassShape, GlassWidth, GlassHeight,
                                           GlassShortSide, GlassHeadLength, GlassRadius,
                                           GlassMinorRadius, GlassMajorRadius,
                                           RoofPitchEntry, RoofPitchRise, RoofPitchRun, Facing)
            FilterNarrowMargins(SourceWindow, NarrowMargins)
            FilterLogoBug(SourceWindow, LogoBug)
            ' Make sure current answers selected are in the filtered list of answers
            If GlassPatternOn IsNot Nothing Then ValidateCurrentQuestion(GlassPatternOn, SourceWindow)


            '' Engineered Glass - Description: Engineered glass uses thicker glass, either all tempered or laminated with PVB in order to satisfy impact test. Casement, crank out and hinged doors require tempered since they open and there is impact from flying debris. Stationary windows and doors can have laminated glass since there is no impact from debris driving into the window. Triple glass can have all three glass panes laminated. Dual will have the exterior glass pane laminated if it is using engineered glass versus tempered. Single glazed will have the glass laminated if there is engineered glass. Impact glass is a thicker PVB layer versus engineered glass which has a thin PVB layer. Engineered glass is a thicker glass to have a thin layer of PVB that does not meet impact requirements due to the answers selected above. Engineered glass is not an answer and it is not an option for lead times. 
            Validate_EngineeredGlass(SourceWindow, EngineeredGlass)
            ' Must stay after Validate_EngineeredGlass: Validate_PaneThickness reads the
            ' Engineered Glass answer from SourceWindow, and that answer has only just been
            ' checked by ValidateCurrentQuestion in the call above.
            Validate_PaneThickness(SourceWindow, ExteriorPane, CenterPane, InteriorPane)
        End If
        ' Specials
        FilterSpecialGlass(SourceWindow)

        'BIG CHANGE...after Glass comes out, there is no sense in showing it since it has already been picked.
        'Hides all Glass info in the Item Information (bottom section-list) screen for those even if sheilded under more general 
        'situations ie. "Is Spring Hinge" with glass.
        If (CSSharedFunctions.CC_IsComponentPartsHardwareNoGlass(SourceWindow) _
            Or CSSharedFunctions.CC_IsComponentPartsExtCasing(SourceWindow) _
            Or CSSharedFunctions.CC_IsComponentPartsIntCasing(SourceWindow) _
            Or CSSharedFunctions.CC_IsComponentPartsExtensionJambs(SourceWindow) _
            Or CSSharedFunctions.CC_IsBulkFastenersAdhesives(SourceWindow) _
            Or CSSharedFunctions.CC_IsBulkPaint(SourceWindow) _
            Or CSSharedFunctions.CC_IsComponentPartsWeatherstrip(SourceWindow) _
            Or CSSharedFunctions.CC_IsComponentPartsFrameComponents(SourceWindow) _
            Or CSSharedFunctions.CC_IsComponentPartsSashComponents(SourceWindow) _
            Or (CSSharedFunctions.CC_IsLinealGlazingBead(SourceWindow) _
                And CSSharedFunctions.CC_IsVinyl(SourceWindow)) _
            Or CSSharedFunctions.CC_IsComponentPartsOperatorCover(SourceWindow) _
            Or CSSharedFunctions.CC_IsComponentPartsOtherComponent(SourceWindow) _
            Or CSSharedFunctions.CC_IsComponentPartsMiscKit(SourceWindow) _
            Or (CSSharedFunctions.CC_IsComponentPartsStops(SourceWindow) _
                And Not CSSharedFunctions.CC_IsComponentPartsStopsNeedGlassOption(SourceWindow)) _
            Or CSSharedFunctions.CC_IsComponentPartsSillOnly(SourceWindow)) Then
            ' Runs after all per-question filters, so for these item kinds it overrides whatever
            ' visibility they set. Vinyl lineal glazing bead and stops without the glass option
            ' are the two cases that need a second condition.
            GlassGroup.HideAllQuestions()
        End If


        ' A separate hide-all for other and special-order items, test items, and stand-alone
        ' component parts other than glass. Either this test or the one above is enough to hide
        ' the group.
        If (CSSharedFunctions.CC_IsOtherMilenixItem(SourceWindow) Or
            CSSharedFunctions.CC_IsOtherMilenixPart(SourceWindow) Or
            CSSharedFunctions.CC_IsSpecialOrderItem(SourceWindow) Or
            CSSharedFunctions.CC_IsTestItem(SourceWindow) Or
            (CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow) And
            Not CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(SourceWindow))) Then
            ' ValidateGlassTab is called only after both hide-all checks, once each question's
            ' visibility for this pass is settled.
            GlassGroup.HideAllQuestions()
        End If
        ' Check the Glass Tab to see if it can be shown or not
        ValidateGlassTab(SourceWindow)
    End Sub

    ''' <summary>
    ''' Decides whether the Engineered Glass question is offered. It starts hidden and is shown with
    ''' Yes and No only for internal users on qualifying units whose glass, type, size and
    ''' performance answers allow it. It is hidden again for a Blank-Off louver on lamdoor products,
    ''' for Blast Mitigation performance and for component parts. Unit, glass, size, performance,
    ''' louver and piece-count answers come from the outermost window; Glass Type and most product
    ''' checks use SourceWindow.
    ''' </summary>
    Private Sub Validate_EngineeredGlass(ByVal SourceWindow As AWindow, ByRef EngineeredGlass As Question)
        ' A Glass group without this question skips the whole check.
        If EngineeredGlass Is Nothing Then Exit Sub
        ' Holds the answer values passed to ValidateInternalAnswers at the end; it stays empty
        ' unless the internal-user branch adds Yes and No.
        Dim ErrStr As List(Of String) = New List(Of String)
        Dim lamdoor As Boolean
        Dim Hung As Boolean
        Dim IntDoor As Boolean
        Dim Slider As Boolean
        Dim BayWin As Boolean
        Dim SingSlide As Boolean
        Dim Devel As Boolean
        Dim Vinyl As Boolean
        Dim Intern As Boolean
        Dim GlassOnly As Boolean
        Dim SubHeadText As String
        Dim GlassAns As String
        Dim GlassType As String
        Dim GlassSize1 As String
        Dim PerformanceAns As String
        Dim Quant As String
        Dim QuantInt As Integer
        Dim ptacLouvAns As String


        ' Follows ParentWindow links until one is Nothing, so LimitWin is the outermost window;
        ' with no parent it is SourceWindow itself.
        Dim DParent As Window = SourceWindow
        While (DParent.ParentWindow IsNot Nothing)
            DParent = DParent.ParentWindow
        End While
        Dim LimitWin As Window = DParent
        'LimitWin is window at the top of the stack

        SubHeadText = GetQuestionCurrentBackEndValue(LimitWin, "Unit", "Unit Type", True)
        GlassAns = GetQuestionCurrentBackEndValue(LimitWin, "Glass", "Glass", True)
        GlassSize1 = GetQuestionCurrentBackEndValue(LimitWin, "Glass", "Glass Size", True)
        PerformanceAns = GetQuestionCurrentBackEndValue(LimitWin, "Performance", "Performance", True)
        ' Glass Type alone comes from SourceWindow, so a child window's own answer decides the
        ' Custom test below.
        GlassType = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type", True)
        ptacLouvAns = GetQuestionCurrentBackEndValue(LimitWin, "PTAC", "PTAC Louver", True)

        ' QuantInt starts at 0 before the piece-count answer is converted by Frac2Num; 0 is the
        ' value the component-part check below compares against.
        QuantInt = 0
        Quant = GetQuestionCurrentBackEndValue(LimitWin, "Item Information", "Number of Pieces of Glass Required", True)
        QuantInt = Frac2Num(Quant)

        ' Vinyl, lamdoor and the hung, slider and bay checks test SourceWindow; interior door, dev
        ' server, internal user and glass-only test LimitWin.
        Vinyl = CC_IsVinyl(SourceWindow)
        lamdoor = CC_Is4500Fixed(SourceWindow)
        IntDoor = CC_IsInteriorDoor(LimitWin)
        Devel = CC_IsUserOnDevServer(LimitWin)
        Intern = CC_IsInternal(LimitWin)
        Hung = CC_IsDoubleHung(SourceWindow)
        SingSlide = CC_IsSingleHung(SourceWindow)
        BayWin = CC_IsDoubleHungBay(SourceWindow)
        Slider = CC_IsSingleSlider(SourceWindow)
        GlassOnly = CC_IsStandAloneComponentPartsGlass(LimitWin)

        ' Hidden by default; in this method only the internal-user branch below sets it visible
        ' again.
        EngineeredGlass.Visible = False

        ' And binds tighter than Or, so the hung or slider test pairs only with the dev-server
        ' vinyl Frame Only case. Complete Unit, Mull Kit, Sash Only, Glass Only and glass-only
        ' parts qualify alone. AndAlso then requires no No Glass answer, Glass Type not Custom, no
        ' Custom size, performance neither starting with Impact nor containing Hurricane Zone, and
        ' no interior door. Example: Frame Only passes only on the dev server, for vinyl, and for
        ' double hung, single hung, single slider or double hung bay.
        If (SubHeadText = "Complete Unit" Or
            SubHeadText = "Mull Kit" Or
            SubHeadText = "Sash Only" Or
            SubHeadText = "Glass Only" Or
            GlassOnly Or
            (Devel And Vinyl And SubHeadText = "Frame Only") And (Hung Or SingSlide Or Slider Or BayWin)) AndAlso
            Not (GlassAns.Contains("No Glass") Or
            GlassType = "Custom" Or
            GlassSize1.Contains("Custom")) And
            Not (PerformanceAns.StartsWith("Impact") Or PerformanceAns.Contains("Hurricane Zone")) And
            Not IntDoor Then
            ' Only internal users get the question shown and the Yes and No answers listed; other
            ' users on qualifying units leave it hidden.
            If Intern Then
                EngineeredGlass.Visible = True
                ErrStr.Add("Yes")
                ErrStr.Add("No")
            End If

            ' Parsed as (lamdoor And Blank-Off louver) Or Blast Mitigation. Blast Mitigation
            ' therefore hides the question for any product, while a Blank-Off louver hides it only
            ' when lamdoor is set. ErrStr keeps Yes and No even when the question is hidden here.
            If (lamdoor And ptacLouvAns.Contains("Blank-Off") Or
                PerformanceAns = "Blast Mitigation") Then
                EngineeredGlass.Visible = False
            End If
        End If

        ' Because And binds tighter than Or, the QuantInt = 0 test attaches only to
        ' CC_IsOtherShape. Every other listed component-part, bulk, saddle or corner kind hides
        ' the question regardless of piece count. Example: another shape with 2 pieces keeps the
        ' visibility decided above, while one with 0 pieces is hidden. Some checks test LimitWin
        ' and others SourceWindow.
        If CC_IsComponentPartsHardwareNoGlass(LimitWin) Or
        CC_IsComponentPartsExtCasing(LimitWin) Or
        CC_IsComponentPartsIntCasing(LimitWin) Or
        CC_IsComponentPartsExtensionJambs(LimitWin) Or
        CC_IsBulkFastenersAdhesives(SourceWindow) Or
        CC_IsBulkPaint(SourceWindow) Or
        CC_IsComponentPartsFrameComponents(SourceWindow) Or
        CC_IsComponentPartsSashComponents(SourceWindow) Or
        CC_IsComponentPartsWeatherstrip(LimitWin) Or
        CC_IsComponentPartsOperatorCover(SourceWindow) Or
        CC_IsComponentPartsGlazingBead(SourceWindow) Or
        CC_IsComponentPartsStops(SourceWindow) Or
        CC_IsComponentPartsSaddle(SourceWindow) Or
        CC_IsCornerSection(SourceWindow) Or
        CC_IsOtherShape(SourceWindow) And
        (QuantInt = 0 Or QuantInt = 0 Or False) Then
            EngineeredGlass.Visible = False
        End If

        ' ValidateInternalAnswers gets the Yes and No list or an empty one.
        ' ValidateCurrentQuestion then runs on the question whether it ended visible or hidden.
        ValidateInternalAnswers(SourceWindow, EngineeredGlass, ErrStr)
        ValidateCurrentQuestion(EngineeredGlass, SourceWindow)
    End Sub

    ''' <summary>
    ''' Shows the pane thickness questions when engineered glass is chosen and removes two thin
    ''' thickness answers for CC_IsAnyForgent products. It only turns visibility on, never off, so a
    ''' pane stays as earlier code left it unless these conditions make it visible.
    ''' </summary>
    Private Sub Validate_PaneThickness(ByVal SourceWindow As AWindow, ByRef ExteriorPane As Question,
                            ByRef CenterPane As Question, ByRef InteriorPane As Question)
        ' All three pane questions must exist; if any is missing, nothing is shown, trimmed or
        ' validated.
        If ExteriorPane Is Nothing Then Exit Sub
        If CenterPane Is Nothing Then Exit Sub
        If InteriorPane Is Nothing Then Exit Sub
        Dim Forgent As Boolean
        Dim GlassType As String
        Dim CalcThk As String
        Dim EngGlass As String


        ' Same parent walk as in Validate_EngineeredGlass; LimitWin is the outermost window.
        Dim DParent As Window = SourceWindow
        While (DParent.ParentWindow IsNot Nothing)
            DParent = DParent.ParentWindow
        End While
        Dim LimitWin As Window = DParent
        'LimitWin is window at the top of the stack

        GlassType = GetQuestionCurrentBackEndValue(LimitWin, "Glass", "Glass", True)
        ' Engineered glass counts as chosen if either the MOCK-UP question on LimitWin or the
        ' Engineered Glass question on SourceWindow is Yes.
        CalcThk = GetQuestionCurrentBackEndValue(LimitWin, "Glass", "Engineered Glass - MOCK-UP", True)
        EngGlass = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Engineered Glass", True)

        Forgent = CC_IsAnyForgent(LimitWin)

        ' GlassType here holds the Glass question's answer, not Glass Type. Example: EngGlass Yes,
        ' not triple glazed, Glass answer Single Glazed shows only the exterior pane. Any other
        ' Glass answer also shows the interior pane, and triple glazing shows all three.
        If EngGlass = "Yes" Or CalcThk = "Yes" Then
            ExteriorPane.Visible = True
            If CC_IsTripleGlazed(LimitWin) Then
                CenterPane.Visible = True
                InteriorPane.Visible = True
            Else
                ' The empty Then branch leaves single glazed units with the exterior pane alone.
                If GlassType = "Single Glazed" Then
                Else
                    InteriorPane.Visible = True
                End If
            End If
        End If

        ' Answers are removed by exact text, including the doubled inch mark, on all three panes,
        ' even when a pane was not made visible above.
        If Forgent Then
            ExteriorPane.Answers.SetVisible(False, "2.2 mm (3/32"")")
            ExteriorPane.Answers.SetVisible(False, "4.7 mm (3/16"")")
            InteriorPane.Answers.SetVisible(False, "2.2 mm (3/32"")")
            InteriorPane.Answers.SetVisible(False, "4.7 mm (3/16"")")
            CenterPane.Answers.SetVisible(False, "2.2 mm (3/32"")")
            CenterPane.Answers.SetVisible(False, "4.7 mm (3/16"")")
        End If
        ' Each pane is validated after the answer trimming, so a current 2.2 mm or 4.7 mm answer
        ' on such a product is checked against the shortened list.
        ValidateCurrentQuestion(ExteriorPane, SourceWindow)
        ValidateCurrentQuestion(CenterPane, SourceWindow)
        ValidateCurrentQuestion(InteriorPane, SourceWindow)
    End Sub

End Class
