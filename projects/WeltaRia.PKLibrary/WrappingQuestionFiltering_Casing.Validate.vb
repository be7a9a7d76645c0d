' Shows, hides and re-runs validators for the questions of a wrapping's casing, overall-dimension,
' miscellaneous, performance and mull-assembly groups, judged by the parent mull of the wrapping's
' first window. Validate looks up the groups and every question by display name once, then runs
' the rough-opening validators for any unit. It then takes one of two paths: a full sequence of
' per-question Validate_* and Filter* calls when the unit-type, component-part or shape flags
' allow it, or a reduced pass that hides most casing questions. After that, both paths share
' custom-profile completeness checks, corner side-question handling and product-category group
' hides. Every call works on the same Question objects, so a question's final visibility is
' whatever the last call touching it leaves, and later group-wide hides override earlier
' per-question results.
Partial Public Class WrappingQuestionFiltering_Casing

    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns before any question is touched when one of the four required groups is missing or no
    ''' parent mull is found. Otherwise every step below judges the unit by ParentMull.WIDs(0), the
    ''' first window of that mull, and uses the Question handles fetched once near the top.
    ''' </summary>
    Public Sub Validate(ByVal SourceWrap As WeltaRia.AVSAWrapping)
        '1. Get handles to Questions here
        '1A. Return if group not found

        Dim QGMullAssembly As QuestionGroup = SourceWrap.QuestionGroups("Mull Assembly")
        ' Groups are looked up by display name. Only the four groups tested below can stop the
        ' method; the mull-assembly group fetched above is only handed on to FilterMullAssembly
        ' later.
        Dim QGCasing As WeltaRia.QuestionGroup = SourceWrap.QuestionGroups("Casing-Jambs-Trim")
        Dim QGOverScrn As WeltaRia.QuestionGroup = SourceWrap.QuestionGroups("Overall Dimensions")
        Dim QGMisc As WeltaRia.QuestionGroup = SourceWrap.QuestionGroups("Miscellaneous")
        Dim QGOverallPerf As WeltaRia.QuestionGroup = SourceWrap.QuestionGroups("Overall Performance")

        ' Or evaluates all four tests, and any one missing group ends the method before the parent
        ' mull is looked up.
        If QGCasing Is Nothing Or QGOverScrn Is Nothing Or QGMisc Is Nothing Or QGOverallPerf Is Nothing Then
            Exit Sub
        End If

        ' These six handles are assigned only inside the Else branch below, once the parent mull
        ' is known to exist.
        Dim QIncreaseRO As Question
        Dim QROWidthIncrease As Question
        Dim QROHeightIncrease As Question
        Dim QOverallIncreasedROWidth As Question
        Dim QOverallIncreasedROHeight As Question
        Dim QOverallScreenRoundWidth As Question

        ' Set from the series name of the mull's first window and compared against series-name
        ' strings throughout, including the custom-profile checks and the series-specific block at
        ' the end.
        Dim SMGPartNumber As String

        '2. Obtain handle to the parent mull (SMG) holding the window which currently has focus.
        '   The filtering below is based on this parent mull, whether it contains a single window or a mulled window set.
        Dim ParentMull As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(SourceWrap.Windows.Item(0))

        ' Without a parent mull there is no window list to judge the unit by, so no question
        ' visibility is changed.
        If ParentMull Is Nothing Then
            Exit Sub

        Else
            ' The rough-opening questions are validated before any product-type branching, so they
            ' are processed for every unit that reaches this point, whichever path is taken below.
            QIncreaseRO = QGOverScrn.Questions("Increase Rough Opening Over Standard")
            QROWidthIncrease = QGOverScrn.Questions("Rough Opening Width Increase")
            QROHeightIncrease = QGOverScrn.Questions("Rough Opening Height Increase")
            QOverallIncreasedROWidth = QGOverScrn.Questions("Overall Increased Rough Opening Width")
            QOverallIncreasedROHeight = QGOverScrn.Questions("Overall Increased Rough Opening Height")

            Validate_IncreaseRO(SourceWrap, ParentMull, QIncreaseRO)
            Validate_ROWidthIncrease(SourceWrap, ParentMull, QROWidthIncrease)
            Validate_ROHeightIncrease(SourceWrap, ParentMull, QROHeightIncrease)
            Validate_OverallIncreasedROWidth(SourceWrap, ParentMull, QOverallIncreasedROWidth)
            Validate_OverallIncreasedROHeight(SourceWrap, ParentMull, QOverallIncreasedROHeight)

            ' Fetched apart from the five above but, like them, validated regardless of unit type
            ' or path.
            QOverallScreenRoundWidth = QGOverScrn.Questions("Overall Screen Rough Opening Width")
            Validate_OverallScreenROWidth(SourceWrap, ParentMull, QOverallScreenRoundWidth)

            ' Only the first window's series is used, so a mull whose windows belong to different
            ' series is filtered by that first window alone.
            SMGPartNumber = ParentMull.WIDs(0).SeriesName.ToString

            Dim QGCornerUnit As QuestionGroup
            QGCornerUnit = ParentMull.WIDs(0).QuestionGroups("Unit")

            ' Every casing-group question is fetched here by display name, so the main branch, the
            ' reduced branch and the completeness checks further down share the same Question
            ' objects and see each other's visibility changes.
            Dim QExteriorCasingAccessories As WeltaRia.Question = QGCasing.Questions("Exterior Casing/Accessories")

            Dim QCustomExteriorCasingAccessories As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing/Accessories")
            Dim QCustomBackBand As WeltaRia.Question = QGCasing.Questions("Custom Back Band")

            Dim QCasingWidth As WeltaRia.Question = QGCasing.Questions("Flat Casing Width")

            Dim QCasingWidthHead As WeltaRia.Question = QGCasing.Questions("Flat Casing Width for Head")

            Dim QCasingWidthLeft As WeltaRia.Question = QGCasing.Questions("Flat Casing Width for Left Side")

            Dim QCasingWidthRight As WeltaRia.Question = QGCasing.Questions("Flat Casing Width for Right Side")

            Dim QCasingWidthSill As WeltaRia.Question = QGCasing.Questions("Flat Casing Width for Sill")

            Dim QCasingTHKDefault As WeltaRia.Question = QGCasing.Questions("Standard Flat Casing Thickness")
            ' The standard and the chosen flat casing thickness are separate questions; both go to
            ' Validate_SpecialFlatCasingThicknessQuestion together with the four per-side
            ' thickness questions.
            Dim QCasingTHK As WeltaRia.Question = QGCasing.Questions("Flat Casing Thickness")

            Dim QCasingTHKHead As WeltaRia.Question = QGCasing.Questions("Flat Casing Thickness for Head")

            Dim QCasingTHKLeft As WeltaRia.Question = QGCasing.Questions("Flat Casing Thickness for Left Side")

            Dim QCasingTHKRight As WeltaRia.Question = QGCasing.Questions("Flat Casing Thickness for Right Side")

            Dim QCasingTHKSill As WeltaRia.Question = QGCasing.Questions("Flat Casing Thickness for Sill")

            Dim QCasing4Side As WeltaRia.Question = QGCasing.Questions("Casing All 4 Sides")
            Dim QCasingPlacement As WeltaRia.Question = QGCasing.Questions("Casing Placement")
            Dim QBackBevel As WeltaRia.Question = QGCasing.Questions("Back Bevel")
            Dim QBackBand As WeltaRia.Question = QGCasing.Questions("Back Band")
            Dim QBackPrimeCasing As WeltaRia.Question = QGCasing.Questions("Back Priming of Casing")
            Dim QBackPrimeFrame As WeltaRia.Question = QGCasing.Questions("Back Priming of Frame")
            Dim QSillNosing As WeltaRia.Question = QGCasing.Questions("Sill Nosing")
            Dim QCustomSillNosing As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing")
            Dim QSillNosingLocator As WeltaRia.Question = QGCasing.Questions("Sill Nosing Locator")
            Dim QExtendedHorns As WeltaRia.Question = QGCasing.Questions("Extended Horns")
            Dim QCustomExtendedHorns As WeltaRia.Question = QGCasing.Questions("Custom Extended Horns Size")
            Dim QExtendedHornsSize As WeltaRia.Question = QGCasing.Questions("Sill Nosing Cut Back Size")
            Dim QEndCaps As WeltaRia.Question = QGCasing.Questions("End Caps")
            Dim QExteriorCasing2 As WeltaRia.Question = QGCasing.Questions("Apply Exterior Casing/Accessories")
            Dim QPrepforInst As WeltaRia.Question = QGCasing.Questions("Prep for Installation")
            Dim QReplacementPrep As WeltaRia.Question = QGCasing.Questions("Replacement Prep")
            Dim QInstallationPrep As WeltaRia.Question = QGCasing.Questions("Installation Prep")
            Dim QInstallationMethod As WeltaRia.Question = QGCasing.Questions("Installation Method")
            Dim QNFextension As WeltaRia.Question = QGCasing.Questions("Nailing Fin")
            Dim QModExtension As WeltaRia.Question = QGCasing.Questions("Modern Trim Extension Jamb")
            Dim QMatchJambDepth As WeltaRia.Question = QGCasing.Questions("Match All Jamb Depths")
            ' Jamb Depth is the reference question handed to the match-all and depth-2/3
            ' validators in the main branch, and it is also matched by identity in the
            ' reduced-branch loop.
            Dim QJambDepth As WeltaRia.Question = QGCasing.Questions("Jamb Depth")

            Dim QJambDepthOther As WeltaRia.Question = QGCasing.Questions("Other Jamb Depth")
            Dim QJambDepth2 As WeltaRia.Question = QGCasing.Questions("Jamb Depth 2")
            Dim QJambDepth3 As WeltaRia.Question = QGCasing.Questions("Jamb Depth 3")
            Dim QBaseUnitDepth As WeltaRia.Question = QGCasing.Questions("Base Unit Depth")

            Dim QJambBuildup As WeltaRia.Question = QGCasing.Questions("Jamb Build-up")

            '   QFinishedJambDepth = Total of 
            '					  Base Unit Depth(on Casing tab)
            '					+ Jamb Build-up(on Casing tab)
            '					+ Depth Below Casing(on Overall Dimensions tab)
            Dim QFinishedJambDepth As WeltaRia.Question = QGCasing.Questions("Finished Jamb Depth")
            Dim QMinimumPocketDepth As WeltaRia.Question = QGCasing.Questions("Minimum Pocket Depth")

            ' QJambApplied and QJamds are validated together by a single call,
            ' Validate_JambsAppliedExact.
            Dim QJambAllIndividually As WeltaRia.Question = QGCasing.Questions("Jamb All Units Individually to Full Jamb Depth")
            Dim QJambApplied As WeltaRia.Question = QGCasing.Questions("Jambs Applied")
            Dim QJamds As WeltaRia.Question = QGCasing.Questions("Jambs Exact")
            Dim QInstallationClip As WeltaRia.Question = QGCasing.Questions("Installation L-Clips")
            Dim QCustomInstallationClip As WeltaRia.Question = QGCasing.Questions("Installation Clips")
            Dim QStools As WeltaRia.Question = QGCasing.Questions("Stool Prep")
            Dim QDripCap As WeltaRia.Question = QGCasing.Questions("Drip Cap")
            Dim QCasingStops As WeltaRia.Question = QGCasing.Questions("Casing Stops")

            Dim QWideBlindStop As WeltaRia.Question = QGCasing.Questions("Wide Blind Stop")


            ' The radius-only interior casing question goes both to Validate_InteriorCasing and to
            ' its own validator, so it passes through two validators in the main branch.
            Dim QInsteriorCasingAccessories As WeltaRia.Question = QGCasing.Questions("Interior Casing/Accessories")
            Dim QInsteriorCasingAccessoriesRadius As WeltaRia.Question = QGCasing.Questions("Interior Casing/Accessories Radius Piece Only")
            Dim QCustomInteriorCasingAccessories As WeltaRia.Question = QGCasing.Questions("Custom Interior Accessory")
            Dim QModifyInteriorMullCasing As WeltaRia.Question = QGCasing.Questions("Modify Interior Mull Casing")
            Dim QShowMullInfoOnDrawing As WeltaRia.Question = QGCasing.Questions("Show Mull Info on Drawing")
            Dim QFlushInteriorLook As WeltaRia.Question = QGCasing.Questions("Flush Interior Look")
            Dim QInteriorFramePrep As WeltaRia.Question = QGCasing.Questions("Interior Frame Prep")

            Dim QInteriorCasing2 As WeltaRia.Question = QGCasing.Questions("Apply Interior Casing/Accessories")

            Dim QHeadandSeatBoard As WeltaRia.Question = QGCasing.Questions("Head and Seat Board")
            Dim QInsulatedPlatform As WeltaRia.Question = QGCasing.Questions("Insulated Platform")
            Dim QSupportBrackets As WeltaRia.Question = QGCasing.Questions("Support Brackets")
            Dim QCableSupport As WeltaRia.Question = QGCasing.Questions("Cable Support")
            ' Building connection type, drainage system and subsill are validated only in the
            ' series-specific block at the end of the method.
            Dim QBuildingConnectionType As WeltaRia.Question = QGCasing.Questions("Building Connection Type")
            Dim QDrainageSystem As WeltaRia.Question = QGCasing.Questions("Drainage System")
            Dim QSubsill As WeltaRia.Question = QGCasing.Questions("Subsill")
            Dim QFloorSill As WeltaRia.Question = QGCasing.Questions("Floor Sill on Bottommost Window(s)")
            Dim QFloorSillColor As WeltaRia.Question = QGCasing.Questions("Floor Sill Color")
            Dim QDoorSill As WeltaRia.Question = QGCasing.Questions("Door Sill")
            Dim QDoorSillColor As WeltaRia.Question = QGCasing.Questions("Door Sill Color")
            Dim QReinforcedSill As WeltaRia.Question = QGCasing.Questions("Reinforced Sill")

            Dim QInteriorFrameNosingCover As WeltaRia.Question = QGCasing.Questions("Interior Frame Nosing Cover")
            ' The doubled quote inside the string literal stands for one quote character in the
            ' question name.
            Dim QNumberOfInteriorFlushExtensions As WeltaRia.Question = QGCasing.Questions("Number of Interior Flush Extensions (1/2"" each)")
            Dim QFrameGrooveFiller As WeltaRia.Question = QGCasing.Questions("Frame Groove Filler")
            Dim QKerfJambs As WeltaRia.Question = QGCasing.Questions("Kerf Jambs")
            Dim QOffsetJambs As WeltaRia.Question = QGCasing.Questions("Offset Jambs")
            Dim QOffsetJambsManor As WeltaRia.Question = QGCasing.Questions("Offset Jambs for Manor Door")
            Dim QFrameExtension As WeltaRia.Question = QGCasing.Questions("Frame Extension")

            Dim QFrameExtension2 As WeltaRia.Question = QGCasing.Questions("Apply Frame Extension")
            Dim QPrepBrickmould As WeltaRia.Question = QGCasing.Questions("Prep Brickmould for J-channel")


            Dim QDisplayUnit As WeltaRia.Question = QGCasing.Questions("Display Unit")

            Dim StandOff As WeltaRia.Question = QGCasing.Questions("Standoff")

            Dim QRDTestUnit As WeltaRia.Question = QGCasing.Questions("R&D Test Unit")

            ' The ship-mulled and installation-consulting questions each have their own filter
            ' call at the end of the main branch.
            Dim QShipFactMulled As WeltaRia.Question = QGCasing.Questions("Ship Factory Mulled, Mull Covers Loose")
            Dim QMilenixInstallConsulting As WeltaRia.Question = QGCasing.Questions("Milenix Installation Consulting")
            ' These handles feed FilterCustomExteriorCasing in the main branch. The profile,
            ' projection, thickness, width and offset handles are also read directly by the
            ' completeness check that decides whether the overall-unit-dimension questions stay
            ' visible.
            Dim QCustomExtCasingAppr As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Approval")
            Dim QCustomExtCasingApprBy As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Approved By")
            Dim QCustomExtCasingApprComm As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Approval Comments")
            Dim QCustomExtCasingVendor As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Vendor")
            Dim QCustomExtCasingQuote As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Quote# from Vendor")
            Dim QCustomExtCasingListAdd As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing List Add-on")
            Dim QCustomExtCasingshipcharge As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Shipping/Setup List Add-on")
            Dim QCustomExtCasingLTime As WeltaRia.Question = QGCasing.Questions("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)")
            Dim QCustomExtCasingProfile As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Profile#")
            Dim QCustomExtCasingProfileProj As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Profile Projection")
            Dim QCustomExtCasingProfileThick As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Profile Thickness")
            Dim QCustomExtCasingProfileWidth As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Profile Width")
            Dim QCustomExtCasingProfileOffset As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Profile UD Offset")
            Dim QCustomExtCasingProfileJoin As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Profile Joinery")
            Dim QCustomExtCasingProfileCap As WeltaRia.Question = QGCasing.Questions("Custom Exterior Casing Profile End Cap Thickness")


            ' Back band handles follow the same split: all go to FilterCustomBackBand, and
            ' profile, projection, thickness, width and offset are also read by the back band
            ' completeness check.
            Dim QCustBackBandAppr As WeltaRia.Question = QGCasing.Questions("Custom Back Band Approval")
            Dim QCustBackBandApprBy As WeltaRia.Question = QGCasing.Questions("Custom Back Band Approved By")
            Dim QCustBackBandApprComm As WeltaRia.Question = QGCasing.Questions("Custom Back Band Approval Comments")
            Dim QCustBackBandVendor As WeltaRia.Question = QGCasing.Questions("Custom Back Band Vendor")
            Dim QCustBackBandQuote As WeltaRia.Question = QGCasing.Questions("Custom Back Band Quote# from Vendor")

            Dim QCustBackBandListAdd As WeltaRia.Question = QGCasing.Questions("Custom Back Band List Add-on")
            Dim QCustBackBandshipCharge As WeltaRia.Question = QGCasing.Questions("Custom Back Band Shipping/Setup List Add-on")
            Dim QCustBackBandLTime As WeltaRia.Question = QGCasing.Questions("Custom Back Band Milenix Vendor Quote LeadTime(Days)")
            Dim QCustBackBandProfile As WeltaRia.Question = QGCasing.Questions("Custom Back Band Profile#")
            Dim QCustBackBandProfileProj As WeltaRia.Question = QGCasing.Questions("Custom Back Band Profile Projection")
            Dim QCustBackBandProfileThick As WeltaRia.Question = QGCasing.Questions("Custom Back Band Profile Thickness")
            Dim QCustBackBandProfileWidth As WeltaRia.Question = QGCasing.Questions("Custom Back Band Profile Width")
            Dim QCustBackBandOffset As WeltaRia.Question = QGCasing.Questions("Custom Back Band Profile UD Offset from Casing")


            ' Sill nosing handles go to FilterCustomSillNosing. Only the profile, projection,
            ' thickness, width and offset among them are read by the sill completeness check.
            Dim QCustSillNosingAppr As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Approval")
            Dim QCustSillNosingApprBy As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Approved By")
            Dim QCustSillNosingApprComm As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Approval Comments")
            Dim QCustSillNosingVendor As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Vendor")
            Dim QCustSillNosingQuote As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Quote# from Vendor")
            Dim QCustSillNosingListAdd As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing List Add-on")
            Dim QCustSillNosingshipCharge As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Shipping/Setup List Add-on")
            Dim QCustSillNosingLTime As WeltaRia.Question = QGCasing.Questions("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)")
            Dim QCustSillNosingProfile As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Profile#")
            Dim QCustSillNosingProfileProj As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Profile Projection")
            Dim QCustSillNosingProfileThick As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Profile Thickness")
            Dim QCustSillNosingProfileWidth As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Profile Width")
            Dim QCustSillNosingProfileWidth2 As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Profile Width at 0"" Projection")
            Dim QCustSillNosingProfileOffset As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Profile UD Offset")
            Dim QCustSillNosingProfileSlope As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Profile Slope")
            Dim QCustSillNosingProfileCap As WeltaRia.Question = QGCasing.Questions("Custom Sill Nosing Profile End Cap Thickness")

            ' The interior-casing set is only passed to FilterCustomInteriorCasing and plays no
            ' part in the completeness checks further down.
            Dim QCustIntCasingAppr As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Approval")
            Dim QCustIntCasingApprBy As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Approved By")
            Dim QCustIntCasingApprComm As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Approval Comments")
            Dim QCustIntCasingVendor As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Vendor")
            Dim QCustIntCasingQuote As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Quote# from Vendor")
            Dim QCustIntCasingListAdd As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing List Add-on")
            Dim QCustIntCasingshipCharge As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Shipping/Setup List Add-on")
            Dim QCustIntCasingLTime As WeltaRia.Question = QGCasing.Questions("Custom Int Csg Milenix Vendor Quote Lead Time (Days)")
            Dim QCustIntCasingProfile As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Profile#")
            Dim QCustIntCasingProfile2 As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Profile Projection")
            Dim QCustIntCasingProfile4 As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Profile Thickness")
            Dim QCustIntCasingProfile3 As WeltaRia.Question = QGCasing.Questions("Custom Interior Casing Profile Width")

            ' FilterCustomSill receives the species wood sill question plus its approval,
            ' approver, comment, list add-on and lead-time questions.
            Dim QCustomSpeciesWoodSill As WeltaRia.Question = QGCasing.Questions("Custom Species Wood Sill")
            Dim QCustomSpeciesWoodSillAppr As WeltaRia.Question = QGCasing.Questions("Custom Species Wood Sill Approval")
            Dim QCustomSpeciesWoodSillApprBy As WeltaRia.Question = QGCasing.Questions("Custom Species Wood Sill Approved By")
            Dim QCustomSpeciesWoodSillApprComm As WeltaRia.Question = QGCasing.Questions("Custom Species Wood Sill Approval Comments")
            Dim QCustomSpeciesWoodSillVendor As WeltaRia.Question = QGCasing.Questions("Custom Species Wood Sill Vendor")
            Dim QCustomSpeciesWoodSillQuote As WeltaRia.Question = QGCasing.Questions("Custom Species Wood Sill Quote# from Vendor")
            Dim QCustomSpeciesWoodSillListAdd As WeltaRia.Question = QGCasing.Questions("Custom Species Wood Sill List Add-on")
            Dim QCustomSpeciesWoodSillLTime As WeltaRia.Question = QGCasing.Questions("Custom Species Wood Sill Milenix Quote LeadTime Days")

            ' Despite the QG prefix, QGScooter and, below, QGCrate each hold a single question of
            ' the miscellaneous group, not a group.
            Dim QGScooter As WeltaRia.Question = QGMisc.Questions("Scooter")
            ' The mull group notes questions go to FilterMullGroupNotes, which runs on both paths
            ' after the profile checks.
            Dim QMullGroupNotesAddOn As WeltaRia.Question = QGMisc.Questions("Mull Group Notes Add-on")
            Dim QMullGroupNotesAppr As WeltaRia.Question = QGMisc.Questions("Mull Group Notes Approval")
            Dim QMullGroupNotesApprBy As WeltaRia.Question = QGMisc.Questions("Mull Group Notes Approved By")
            Dim QMullGroupNotesApprComm As WeltaRia.Question = QGMisc.Questions("Mull Group Notes Approval Comments")

            Dim QMullGroupNotesVendor As WeltaRia.Question = QGMisc.Questions("Mull Group Notes Vendor")
            Dim QMullGroupNotesQuoteFromVendor As WeltaRia.Question = QGMisc.Questions("Mull Group Notes Quote# from Vendor")
            Dim QMullGroupNotesLeadTime As WeltaRia.Question = QGMisc.Questions("Mull Group Notes Milenix Vendor Quote LeadTime Days")

            Dim QGCrate As WeltaRia.Question = QGMisc.Questions("Crating")

            Dim QSpecialOrderFlag As WeltaRia.Question = QGMisc.Questions("Set Special Order Flag Test")


            ' Rush-request questions are validated in the main branch, and again in the
            ' special-item block after that block hides the miscellaneous group.
            Dim QRushRequest As WeltaRia.Question = QGMisc.Questions("Request Rush for this Item")
            Dim QRushRequestApprv As WeltaRia.Question = QGMisc.Questions("Request Rush Approval")
            Dim QRushRequestAprvBy As WeltaRia.Question = QGMisc.Questions("Request Rush Approved By")
            Dim QRushRequestAprvComm As WeltaRia.Question = QGMisc.Questions("Request Rush Approval Comments")


            '----VARIABLES FOR SHOWING/HIDING QUESTIONS----
            Dim IsSashKit As Boolean = True

            ' IsSashKit ends up True only when CC_IsSashKit returns False for the first window.
            ' Every later use of the variable, such as the And IsSashKit = True term below, relies
            ' on this sense; code further down that calls CC_IsSashKit directly gets the opposite
            ' result.
            If CSSharedFunctions.CC_IsSashKit(CType(ParentMull.WIDs(0), WeltaRia.Window)) Then
                IsSashKit = False
            End If

            ' Each component-part flag comes from the first window only; any of them widens the
            ' main-branch condition below.
            Dim IsComponentPartsExtCasing As Boolean = False
            Dim IsComponentPartsIntCasing As Boolean = False
            Dim IsComponentPartsExtensionJambs As Boolean = False

            Dim IsComponentPartsMix As Boolean = False
            Dim IsComponentPartsMulled As Boolean = False

            If CSSharedFunctions.CC_IsComponentPartsExtCasing(CType(ParentMull.WIDs(0), WeltaRia.Window)) Then
                IsComponentPartsExtCasing = True
            End If

            If CSSharedFunctions.CC_IsComponentPartsIntCasing(CType(ParentMull.WIDs(0), WeltaRia.Window)) Then
                IsComponentPartsIntCasing = True
            End If

            If CSSharedFunctions.CC_IsComponentPartsExtensionJambs(CType(ParentMull.WIDs(0), WeltaRia.Window)) Then
                IsComponentPartsExtensionJambs = True
            End If

            If CSSharedFunctions.CC_CommonContainsMullflag(CType(ParentMull.WIDs(0), WeltaRia.Window)) Then
                IsComponentPartsMulled = True
            End If


            '--------MIXED PRODUCT------------'
            'set variables ISOTHERSHAPE and NOTOTHERSHAPE to false

            Dim ISOTHERSHAPE As Boolean = False
            ' NOTOTHERSHAPE records that at least one window of the mull is not an other shape.
            Dim NOTOTHERSHAPE As Boolean = False
            Dim IsOtherShapeComponentParts As Boolean = False

            ' Every window of the mull is checked, unlike the first-window tests above. Example:
            ' with three windows of which one is an other shape, both ISOTHERSHAPE and
            ' NOTOTHERSHAPE become True, so IsOtherShapeComponentParts is set. If all three are
            ' other shapes, only ISOTHERSHAPE is True and the mixed flag stays False.
            For Each winOther As WeltaRia.Window In ParentMull.WIDs
                If CSSharedFunctions.CC_IsOtherShape(winOther) Then
                    'if othershape is true set variable ISOTHERSHAPE to true
                    ISOTHERSHAPE = True
                Else
                    'if othershape is not true set variable NOTOTHERSHAPE to true
                    NOTOTHERSHAPE = True
                End If
            Next

            ' Mixed means at least one window of each kind; a mull of a single window can never
            ' set it.
            If ISOTHERSHAPE = True And NOTOTHERSHAPE = True Then
                'if both variables are true set variable IsOtherShapeComponentParts to true
                IsOtherShapeComponentParts = True
            End If


            '--------end of MIXED PRODUCT------------'

            Dim ShipOrderedType As String
            ' The unit type is read as a back-end value from the first window's Unit group and
            ' compared to fixed strings below. A value matching none of them depends on the other
            ' flags to reach the main branch.
            ShipOrderedType = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentMull.WIDs(0), "Unit", "Unit Type", True, "")

            ' VB And binds tighter than Or. Inside the parentheses, the last term is ISOTHERSHAPE
            ' combined with the dev-or-test-server check, and the whole Or chain is then combined
            ' with IsSashKit. Example: a Frame Only unit that CC_IsSashKit rejects takes the main
            ' branch, while the same unit accepted by CC_IsSashKit takes the reduced Else branch.
            ' An other-shape unit with none of the listed types reaches the main branch only on a
            ' dev or test server. Or and And evaluate every operand, so all these calls run.
            If (ShipOrderedType = "Complete Unit" Or ShipOrderedType = "Mull Kit" Or ShipOrderedType = "Frame Only" Or ShipOrderedType = "Parts Only" Or ShipOrderedType = "Sill Only" Or _
                IsComponentPartsExtCasing = True Or IsComponentPartsIntCasing = True Or IsComponentPartsExtensionJambs = True Or IsOtherShapeComponentParts = True Or _
                ISOTHERSHAPE = True And (CSSharedFunctions.CC_IsUserOnDevServer(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Or CSSharedFunctions.CC_IsUserOnTestServer(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True)) And IsSashKit = True Then

                ' Call order matters where a validator receives a question an earlier call already
                ' handled. Back band and back priming receive the exterior casing question after
                ' Validate_CasingQuestion. Extended horns receives sill nosing after its
                ' validator, and finished jamb depth receives base unit depth and build-up after
                ' theirs. The match-all and depth-2/3 validators receive Jamb Depth after
                ' Validate_JambDepth.
                Validate_DisplayUnitQuestion(SourceWrap, ParentMull, QDisplayUnit)
                Validate_StandoffQuestion(SourceWrap, ParentMull, StandOff)
                Validate_RDTestUnitQuestion(SourceWrap, ParentMull, QRDTestUnit)

                'Door Sill and Door Sill Color
                Validate_DoorSill(SourceWrap, ParentMull, SMGPartNumber, QDoorSill)
                ' Door sill and its color take the series name, while the floor sill calls below
                ' do not.
                Validate_DoorSillColor(SourceWrap, ParentMull, SMGPartNumber, QDoorSillColor)

                'execute function (FloorSill)(Variables: SourceWrap, ParentMull)
                Validate_FloorSill(SourceWrap, ParentMull, QFloorSill)
                'execute function (FloorSillColor)(Variables: SourceWrap, ParentMull)
                Validate_FloorSillColor(SourceWrap, ParentMull, QFloorSillColor)

                'execute function (InteriorFrameNosingCover)(Variables: SourceWrap, ParentMull)
                Validate_InteriorFrameNosingCoverQuestion(SourceWrap, ParentMull, QInteriorFrameNosingCover)

                'execute function (NumberOfInteriorFlushExtensions)(Variables: SourceWrap, ParentMull)
                Validate_NumberOfFlushExtensionsQuestion(SourceWrap, ParentMull, QNumberOfInteriorFlushExtensions)

                'execute function (PrepforInst)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_PrepForInstallation(SourceWrap, ParentMull, SMGPartNumber, QPrepforInst)
                'execute function (ReplacementPrep)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_ReplacementPrepQuestion(SourceWrap, ParentMull, SMGPartNumber, QReplacementPrep)
                'execute function (InstallationPrep)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_InstallationPrep(SourceWrap, ParentMull, SMGPartNumber, QInstallationPrep)
                'execute function (InstallationMethod)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_InstallationMethod(SourceWrap, ParentMull, SMGPartNumber, QInstallationMethod)

                ' Validate_CasingQuestion runs before the three later calls that receive
                ' QExteriorCasingAccessories, so they get that question after its own validator
                ' has acted on it.
                Validate_CasingQuestion(SourceWrap, ParentMull, SMGPartNumber, QExteriorCasingAccessories)
                'Call ExteriorCasingAccessories process
                Validate_CustomExteriorCasing(SourceWrap, ParentMull, QCustomExteriorCasingAccessories)
                'Subject to MJG Rules
                'execute function (Casing4Side)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_Casing4SidesQuestion(SourceWrap, ParentMull, SMGPartNumber, QCasing4Side)

                'MJG Rule - Not applicable when Frame Only is selected
                Validate_CasingPlacement(SourceWrap, ParentMull, SMGPartNumber, QCasingPlacement)

                'execute function (SpecialFlatCasing)(Variables: SourceWrap, ParentMull)
                Validate_SpecialFlatCasingQuestion(SourceWrap, ParentMull, QCasingWidth, QCasingWidthHead, QCasingWidthLeft, QCasingWidthRight, QCasingWidthSill)

                'Execute function(Back Bevel)(Variables: SourceWrap, ParentMull)
                Validate_BackBevelQuestion(SourceWrap, ParentMull, SMGPartNumber, QBackBevel)
                'Subject to MJG Rules
                'execute function (BackBand)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_BackBandQuestion(SourceWrap, ParentMull, QExteriorCasingAccessories, SMGPartNumber, QBackBand)
                ' The custom back band validator follows the back band validator. The matching
                ' detail questions are filtered separately by FilterCustomBackBand near the end of
                ' this branch.
                Validate_CustomBackBand(SourceWrap, ParentMull, QCustomBackBand)
                'execute function (SpecialFlatCasingThickness)(Variables: SourceWrap, ParentMull)
                Validate_SpecialFlatCasingThicknessQuestion(SourceWrap, ParentMull, QCasingTHKDefault, QCasingTHK, QCasingTHKHead, QCasingTHKLeft, QCasingTHKRight, QCasingTHKSill)
                'execute function (Prep Brickmould for J-channel)
                Validate_PrepBrickmouldforJchannel(SourceWrap, ParentMull, SMGPartNumber, QPrepBrickmould)

                'execute function (BackPrime)(Variables: SourceWrap, ParentMull, SMGPartNumber, QBackPrimeCasing)
                Validate_BackPrimeCasingQuestion(SourceWrap, ParentMull, QExteriorCasingAccessories, SMGPartNumber, QBackPrimeCasing)
                'execute function (BackPrime)(Variables: SourceWrap, ParentMull, SMGPartNumber, QBackPrimeFrame)
                Validate_BackPrimeFrameQuestion(SourceWrap, ParentMull, QExteriorCasingAccessories, SMGPartNumber, QBackPrimeFrame)
                'execute function (SillNosing)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_SillNosingQuestion(SourceWrap, ParentMull, SMGPartNumber, QSillNosing)
                'Custom Sill Nosing Questions
                Validate_CustomSillNosing(SourceWrap, ParentMull, QCustomSillNosing)
                'Not Subject to MJG Rule
                'execute function (SillNosingLocator)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_SillNosingLocatorQuestion(SourceWrap, ParentMull, SMGPartNumber, QSillNosingLocator)
                'Subject to MJG Rules
                'execute function (ExtendedHorns)(Variables: SourceWrap, ParentMull, QSillNosing)
                Validate_ExtendedHornsQuestion(SourceWrap, ParentMull, QSillNosing, QExtendedHorns)
                'Custom Extended Horns Size
                Validate_CustomExtendedHornsSize(SourceWrap, ParentMull, QCustomExtendedHorns)
                'execute function (SillNosingCutBackSize)(Variables: SourceWrap, ParentMull)
                Validate_SillNosingCutBackSize(SourceWrap, ParentMull, QExtendedHornsSize)
                'execute function (ApplyExteriorCasing)(Variables: SourceWrap, ParentMull)
                'Subject to MJG Rules
                Validate_ApplyExteriorCasingQuestion(SourceWrap, ParentMull, QExteriorCasing2)
                'execute function (Nailingfin)(Variables: SourceWrap, ParentMull)
                'Subject to MJG Rules
                Validate_NailingfinQuestion(SourceWrap, ParentMull, QNFextension)
                'Subject to MJG Rules
                'execute function (DripCap)(Variables: SourceWrap, ParentMull)
                Validate_DripCapQuestion(SourceWrap, ParentMull, QDripCap)
                'execute function (CasingStops)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_CasingStopsQuestion(SourceWrap, ParentMull, SMGPartNumber, QCasingStops)

                'execute function (Groove Filler)(Variables; Sourcewrap, ParentMull)
                Validate_FrameGrooveFillerQuestion(SourceWrap, ParentMull, QFrameGrooveFiller)

                'execute function (JambDepth)(Variables: SourceWrap, ParentMull)
                Validate_JambDepth(SourceWrap, ParentMull, QGCasing)
                'execute function (BaseUnitDepth)(Variables: SourceWrap, ParentMull)
                Validate_BaseUnitDepth(SourceWrap, ParentMull, QBaseUnitDepth)
                'execute function (JambBuildup)(Variables, SourceWrap, ParentMull)
                Validate_JambBuildup(SourceWrap, ParentMull, QGCasing, QJambBuildup)
                'execute function (FinishedJambDepth)(Variables: SourceWrap, ParentMull)
                Validate_FinishedJambDepth(SourceWrap, ParentMull, QBaseUnitDepth, QJambBuildup, QFinishedJambDepth)

                'execute function (FlushInteriorLook)(Variables: SourceWrap, ParentMull)
                Validate_FlushInteriorLook(SourceWrap, ParentMull, SMGPartNumber, QFlushInteriorLook)
                'execute function (MatchDepths)(Variables: SourceWrap, ParentMull)
                Validate_MatchAllJambDepths(SourceWrap, ParentMull, QJambDepth, QMatchJambDepth)
                'Match to the Lowest Step between 2 and 3
                'execute function (JambDepth2or3)(Variables: SourceWrap, ParentMull)
                Validate_JambDepth2or3(SourceWrap, ParentMull, QJambDepth, QJambDepth2)
                'Match to the Lowest Step between 2 and 3
                'execute function (JambDepth2or3)(Variables: SourceWrap, ParentMull)
                Validate_JambDepth2or3(SourceWrap, ParentMull, QJambDepth, QJambDepth3)
                'execute function (JambDepthOther)(Variables: SourceWrap, ParentMull)
                Validate_OtherJambDepth(SourceWrap, ParentMull, QJambDepthOther)
                'execute function (InstallationClips)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_InstallationClipsQuestion(SourceWrap, ParentMull, SMGPartNumber, QCustomInstallationClip)
                'Not subject to MJG Rule
                'execute function (Installation L-Clips)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_InstallationLClipsQuestion(SourceWrap, ParentMull, SMGPartNumber, QInstallationClip)

                'Subject to MJG Rules
                'execute function (KerfJambs)(Variables: SourceWrap, ParentMull)
                Validate_KerfJambsQuestion(SourceWrap, ParentMull, QKerfJambs)
                'execute function (Stool Prep)(Variables: SourceWrap, ParentMull)
                Validate_StoolPrepQuestion(SourceWrap, ParentMull, SMGPartNumber, QStools)
                'execute function (JambAllUnitsIndividually)(Variables: SourceWrap, ParentMull)
                Validate_JambAllUnitsIndividuallyToFullJambDepth(SourceWrap, ParentMull, QJambAllIndividually)
                'execute function (InteriorFramePrep)(Variables: SourceWrap, ParentMull)
                'Subject to MJG Rules
                Validate_InteriorFramePrep(SourceWrap, ParentMull, QInteriorFramePrep)
                'execute function (JambApplied)(Variables: SourceWrap, ParentMull)
                Validate_JambsAppliedExact(SourceWrap, ParentMull, QJambApplied, QJamds)
                'execute function (WideBlindStop)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_WideBlindStopQuestion(SourceWrap, ParentMull, SMGPartNumber, QWideBlindStop)
                'Not subject to MJG Rule
                'execute function (InteriorCasingAccessories)(Variables: SourceWrap, ParentMull)
                Validate_InteriorCasing(SourceWrap, ParentMull, SMGPartNumber, QInsteriorCasingAccessories, QInsteriorCasingAccessoriesRadius)
                ' Validate_InteriorCasing has already received the radius-only question, and this
                ' call validates that same question again; it is the later of the two.
                Validate_InteriorCasingRadiusOnly(SourceWrap, ParentMull, QInsteriorCasingAccessoriesRadius)

                'Custom Interior Casing
                Validate_CustomInteriorCasing(SourceWrap, ParentMull, QCustomInteriorCasingAccessories)
                'Subject to MJG Rules
                'execute function (InteriorCasing2)(Variables: SourceWrap, ParentMull)
                Validate_ApplyInteriorCasing(SourceWrap, ParentMull, QInteriorCasing2)
                'Subject to MJG Rules
                'execute function (HeadandSeatBoard)(Variables: SourceWrap, ParentMull)
                Validate_HeadandSeatBoardQuestion(SourceWrap, ParentMull, QHeadandSeatBoard)
                'execute function (InsulatedPlatform)(Variables: SourceWrap, ParentMull)
                Validate_InsulatedPlatform(SourceWrap, ParentMull, QInsulatedPlatform)
                'execute function (SupportBrackets)(Variables: SourceWrap, ParentMull)
                Validate_SupportBracketsQuestion(SourceWrap, ParentMull, QSupportBrackets)
                'execute function (CableSupport)(Variables: SourceWrap, ParentMull)
                Validate_CableSupportQuestion(SourceWrap, ParentMull, QCableSupport)
                'Subject to MJG Rules
                'execute function (OffsetJambs)(Variables: SourceWrap, ParentMull)
                Validate_OffsetJambsQuestion(SourceWrap, ParentMull, QOffsetJambs)
                'execute function (Modern Jamb Extensions)(Variables: SourceWrap, ParentMull, question)
                Validate_ModernTrimExtensionJamb(SourceWrap, ParentMull, SMGPartNumber, QModExtension)

                Validate_EndCapsQuestion(SourceWrap, ParentMull, QEndCaps)


                'execute function (FrameExtension)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_FrameExtensionQuestion(SourceWrap, ParentMull, SMGPartNumber, QFrameExtension)
                'execute function (ApplyFrameExtension)(Variables: SourceWrap, ParentMull, SMGPartNumber)
                Validate_ApplyFrameExtensionQuestion(SourceWrap, ParentMull, SMGPartNumber, QFrameExtension2)

                Validate_ShowMullInfoOnDrawing(SourceWrap, ParentMull, QShowMullInfoOnDrawing)
                'execute function (ModifyIntMullCasing)(Variables: SourceWrap, ParentMull)
                Validate_ModifyInteriorMullCasing(SourceWrap, ParentMull, QModifyInteriorMullCasing)

                'execute function (Crating)(Variables: SourceWrap, ParentMull)
                Validate_Crating(SourceWrap, ParentMull, QGCrate)

                'execute function (RushRequest)(Variables: SourceWrap, ParentMull)
                Validate_RushRequest(SourceWrap, ParentMull, QRushRequest, QRushRequestApprv, QRushRequestAprvBy, QRushRequestAprvComm)

                'Filter Special Custom Sill
                FilterCustomSill(SourceWrap, ParentMull, QCustomSpeciesWoodSill, QCustomSpeciesWoodSillAppr,
                                 QCustomSpeciesWoodSillApprBy, QCustomSpeciesWoodSillApprComm, QCustomSpeciesWoodSillListAdd, QCustomSpeciesWoodSillLTime)
                'Filter Custom Ext Casing
                FilterCustomExteriorCasing(SourceWrap, ParentMull, QCustomExtCasingAppr, QCustomExtCasingApprBy,
                                           QCustomExtCasingApprComm, QCustomExtCasingVendor, QCustomExtCasingQuote,
                                           QCustomExtCasingListAdd, QCustomExtCasingshipcharge, QCustomExtCasingLTime,
                                           QCustomExtCasingProfile, QCustomExtCasingProfileProj, QCustomExtCasingProfileThick, QCustomExtCasingProfileWidth, QCustomExtCasingProfileOffset, QCustomExtCasingProfileJoin, QCustomExtCasingProfileCap)
                'Filter Custom Back Band
                FilterCustomBackBand(SourceWrap, ParentMull, QCustBackBandAppr, QCustBackBandApprBy,
                                     QCustBackBandApprComm, QCustBackBandVendor, QCustBackBandQuote, QCustBackBandListAdd, QCustBackBandshipCharge, QCustBackBandLTime, QCustBackBandProfile,
                                     QCustBackBandProfileProj, QCustBackBandProfileThick, QCustBackBandProfileWidth, QCustBackBandOffset)
                'Filter Custom Sill Nosing
                FilterCustomSillNosing(SourceWrap, ParentMull, QCustSillNosingAppr, QCustSillNosingApprBy,
                                       QCustSillNosingApprComm, QCustSillNosingVendor, QCustSillNosingQuote, QCustSillNosingListAdd, QCustSillNosingshipCharge, QCustSillNosingLTime, QCustSillNosingProfile,
                                       QCustSillNosingProfileProj, QCustSillNosingProfileThick, QCustSillNosingProfileWidth, QCustSillNosingProfileWidth2, QCustSillNosingProfileOffset, QCustSillNosingProfileSlope, QCustSillNosingProfileCap)
                'Filter Custom Interior Casing
                FilterCustomInteriorCasing(SourceWrap, ParentMull, QCustIntCasingAppr, QCustIntCasingApprBy,
                                           QCustIntCasingApprComm, QCustIntCasingVendor, QCustIntCasingQuote, QCustIntCasingListAdd, QCustIntCasingshipCharge, QCustIntCasingLTime,
                                           QCustIntCasingProfile, QCustIntCasingProfile2, QCustIntCasingProfile4, QCustIntCasingProfile3)

                'Wrapper group-level calls
                '------------------------------------------------------------------
                'call the QuestionGroup level filter, passing to it ParentMull
                FilterMullAssembly(SourceWrap, ParentMull, QGMullAssembly)
                'call the QuestionGroup level filter, passing to it ParentMull
                FilterOverallPerformance(SourceWrap, ParentMull, QGOverallPerf)
                'Ship Factory Mulled, Mull Covers Loose
                FilterShipMullCoversLoose(SourceWrap, ParentMull, SMGPartNumber, QShipFactMulled)
                ' This is the last per-question filter of the branch, and the Do Not Remove check
                ' that follows runs only on this path.
                FilterMilenixInstallationAssist(SourceWrap, ParentMull, QMilenixInstallConsulting)

                'Make sure the 'Do Not Remove - See MJG' question is answered Yes
                Dim QDoNotRemove As WeltaRia.Question = SourceWrap.QuestionGroups.FindQuestion("Do Not Remove - See MJG")
                ' The question is searched across all groups of the wrapping, not just the casing
                ' group. AndAlso stops the test when the question is absent. The current answer is
                ' replaced only when a Yes answer exists, so a question without one is left as it
                ' is.
                If QDoNotRemove IsNot Nothing AndAlso QDoNotRemove.CurrentStringValue <> "Yes" Then
                    Dim AnswerYes As WeltaRia.Answer = QDoNotRemove.Answers("Yes")
                    If AnswerYes IsNot Nothing Then
                        QDoNotRemove.CurrentAnswer = AnswerYes
                    End If
                End If

            Else
                ' On the reduced path with IsSashKit True, the casing questions are walked in
                ' collection order. Only door sill, floor sill and, conditionally, the four
                ' jamb-depth questions are validated; every other casing question is hidden.
                If IsSashKit = True Then
                    ' Becomes True only once the floor sill question has been reached in the loop.
                    ' Jamb-depth questions are therefore validated only if they come after floor
                    ' sill in the group's order; any that come earlier fall to the Else and are
                    ' hidden.
                    Dim ShowDoorSillQuestion As Boolean = False

                    For Each loopQuestion As Question In QGCasing.Questions
                        If loopQuestion Is QDoorSill Then
                            Validate_DoorSill(SourceWrap, ParentMull, SMGPartNumber, QDoorSill)
                        ElseIf loopQuestion Is QDoorSillColor Then
                            Validate_DoorSillColor(SourceWrap, ParentMull, SMGPartNumber, QDoorSillColor)

                        ElseIf loopQuestion Is QFloorSill Then
                            Validate_FloorSill(SourceWrap, ParentMull, QFloorSill)
                            Dim DoorSillVal As String
                            ' The floor sill value is read back from the wrapping after
                            ' Validate_FloorSill has run. Example: a back-end value beginning with
                            ' Match enables the jamb-depth questions that follow in the loop,
                            ' while any other value leaves them to be hidden.
                            DoorSillVal = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
                            If DoorSillVal.StartsWith("Match") Then
                                ShowDoorSillQuestion = True
                            End If
                        ElseIf loopQuestion Is QJambDepth And ShowDoorSillQuestion = True Then
                            ' Validate_JambDepth receives the whole casing group, unlike the other
                            ' validators in this loop, which receive single questions.
                            Validate_JambDepth(SourceWrap, ParentMull, QGCasing)

                        ElseIf loopQuestion Is QMatchJambDepth And ShowDoorSillQuestion = True Then
                            Validate_MatchAllJambDepths(SourceWrap, ParentMull, QJambDepth, QMatchJambDepth)

                        ElseIf loopQuestion Is QJambDepth2 And ShowDoorSillQuestion = True Then
                            Validate_JambDepth2or3(SourceWrap, ParentMull, QJambDepth, QJambDepth2)

                        ElseIf loopQuestion Is QJambDepth3 And ShowDoorSillQuestion = True Then
                            Validate_JambDepth2or3(SourceWrap, ParentMull, QJambDepth, QJambDepth3)
                        Else
                            ' Questions are matched by object identity with Is, so only the exact
                            ' handles fetched above are spared. A question matching none of the
                            ' branches, or a jamb-depth question reached while the flag is still
                            ' False, is hidden.
                            loopQuestion.Visible = False
                        End If

                    Next
                End If

                ' This test calls CC_IsSashKit directly, so it is True for sash kits, the opposite
                ' of IsSashKit. It can also hold for pocket windows or one specific Model value,
                ' and then it hides both groups, overriding whatever the loop above left visible.
                If CSSharedFunctions.CC_IsSashKit(CType(ParentMull.WIDs(0), WeltaRia.Window)) Or _
                    CSSharedFunctions.CC_IsPocketWindow(CType(ParentMull.WIDs(0), WeltaRia.Window)) Or _
                    CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(ParentMull.WIDs(0), WeltaRia.AWindow), "Unit", "Model", True, "") = "Replacement : 1 7/16"" Sash" Then
                    QGCasing.HideAllQuestions()

                    QGOverScrn.HideAllQuestions()
                End If

                ' And binds tighter than Or. The display unit question is validated when any
                ' window is an other shape, or when the unit type is Complete Unit or Mull Kit and
                ' the first window is a sash kit or pocket window. It runs after the group-wide
                ' hide above, so that hide cannot overwrite its outcome.
                If ISOTHERSHAPE = True Or (ShipOrderedType = "Complete Unit" Or ShipOrderedType = "Mull Kit") And _
                    (CSSharedFunctions.CC_IsSashKit(CType(ParentMull.WIDs(0), WeltaRia.Window)) Or CSSharedFunctions.CC_IsPocketWindow(CType(ParentMull.WIDs(0), WeltaRia.Window))) Then

                    Validate_DisplayUnitQuestion(SourceWrap, ParentMull, QDisplayUnit)
                End If

            End If


            'Hide the 'Overall Unit Dimension' questions when a custom exterior casing, back band or sill nosing
            'profile has not been fully answered for a Heritage or Ultra unit.
            Dim ExtCasingHeightDeterminesVerticalHtAnswer As String
            ' GenericBoolFlag becomes True when any of the three custom profiles is selected but
            ' judged incomplete. It is never reset to False once set, and it alone decides whether
            ' the overall-unit-dimension questions are hidden.
            Dim GenericBoolFlag As Boolean

            GenericBoolFlag = False

            ' The exterior casing answer is read as a back-end value from the wrapping's casing
            ' group, so this check runs on both paths whether or not the casing question itself is
            ' visible.
            ExtCasingHeightDeterminesVerticalHtAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")


            If ExtCasingHeightDeterminesVerticalHtAnswer = "Custom Casing" Then

                Dim CustomCasingAnswered As Boolean = False

                ' The profile counts as answered only when all of these hold: its profile question
                ' is visible and non-empty, and the series is one of the two named. The first
                ' window's configuration must be neither ClkCompositeGridPatt nor CasingOnly, and
                ' the four dimension handles must exist. Projection must be at least zero, with
                ' positive thickness and width. For any other series the flag stays False, so
                ' choosing Custom Casing there always hides the overall-unit-dimension questions.
                If (QCustomExtCasingProfile IsNot Nothing) AndAlso QCustomExtCasingProfile.Visible = True AndAlso (QCustomExtCasingProfile.CurrentStringValue.Length > 0) AndAlso _
                   (((SMGPartNumber = "Heritage Series") Or (SMGPartNumber = "Ultra Series")) And _
                    Not (ParentMull.WIDs(0).ProductConfiguration = ProductConfigurations.ClkCompositeGridPatt Or ParentMull.WIDs(0).ProductConfiguration = ProductConfigurations.CasingOnly)) AndAlso _
                   QCustomExtCasingProfileProj IsNot Nothing AndAlso _
                   QCustomExtCasingProfileThick IsNot Nothing AndAlso QCustomExtCasingProfileWidth IsNot Nothing AndAlso _
                   QCustomExtCasingProfileOffset IsNot Nothing AndAlso _
                   QCustomExtCasingProfileProj.CurrentFloatValue >= 0 AndAlso QCustomExtCasingProfileThick.CurrentFloatValue > 0 AndAlso QCustomExtCasingProfileWidth.CurrentFloatValue > 0 Then

                    'A Heritage casing can not be offset from its outer mold, so the offset is not checked for it
                    If (SMGPartNumber = "Heritage Series") OrElse _
                       (QCustomExtCasingProfileOffset.CurrentFloatValue >= 0 AndAlso QCustomExtCasingProfileOffset.CurrentFloatValue < QCustomExtCasingProfileWidth.CurrentFloatValue) Then
                        ' Example for the series whose offset is checked: width 3.5 with offset
                        ' 0.5 passes, since 0 ≤ 0.5 < 3.5. Offset 3.5 fails because the upper
                        ' bound is strict, and so does any negative offset.
                        CustomCasingAnswered = True
                    End If
                End If

                ' An incomplete custom casing sets the shared flag; the back band and sill checks
                ' can only add to it, never clear it.
                If Not CustomCasingAnswered Then
                    GenericBoolFlag = True
                End If
            End If


            Dim ExtBackBandHeightDeterminesVerticalHtAnswer As String

            ' The back band is checked the same way, keyed on the Back Band question's back-end
            ' value.
            ExtBackBandHeightDeterminesVerticalHtAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Back Band", True, "")


            If ExtBackBandHeightDeterminesVerticalHtAnswer = "Custom Back Band" Then

                Dim CustomBackBandAnswered As Boolean = False

                ' Unlike the casing and sill checks, the offset is tested for both series and the
                ' upper bound is inclusive. Width 2.0 with offset 2.0 passes here, while the same
                ' numbers would fail the casing check for the offset-checked series.
                If (QCustBackBandProfile IsNot Nothing) AndAlso QCustBackBandProfile.Visible = True AndAlso (QCustBackBandProfile.CurrentStringValue.Length > 0) AndAlso _
                   (((SMGPartNumber = "Heritage Series") Or (SMGPartNumber = "Ultra Series")) And _
                    Not (ParentMull.WIDs(0).ProductConfiguration = ProductConfigurations.ClkCompositeGridPatt Or ParentMull.WIDs(0).ProductConfiguration = ProductConfigurations.CasingOnly)) AndAlso _
                   QCustBackBandProfileProj IsNot Nothing AndAlso _
                   QCustBackBandProfileThick IsNot Nothing AndAlso QCustBackBandProfileWidth IsNot Nothing AndAlso _
                   QCustBackBandOffset IsNot Nothing AndAlso _
                   (QCustBackBandProfileProj.CurrentFloatValue >= 0) AndAlso (QCustBackBandProfileThick.CurrentFloatValue > 0) AndAlso (QCustBackBandProfileWidth.CurrentFloatValue > 0) AndAlso _
                   QCustBackBandOffset.CurrentFloatValue >= 0 AndAlso QCustBackBandOffset.CurrentFloatValue <= QCustBackBandProfileWidth.CurrentFloatValue Then
                    'Required fields are Answered.
                    CustomBackBandAnswered = True
                End If

                If Not CustomBackBandAnswered Then
                    GenericBoolFlag = True
                End If
            End If


            Dim ExtSillNosingHeightDeterminesVerticalHtAnswer As String

            ' Sill nosing follows the casing pattern, including the exemption of one series from
            ' the offset test.
            ExtSillNosingHeightDeterminesVerticalHtAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Sill Nosing", True, "")


            If ExtSillNosingHeightDeterminesVerticalHtAnswer = "Custom Sill Nosing" Then

                Dim CustomSillNosingAnswered As Boolean = False

                ' Same conditions as the casing check; the second width, slope and end-cap
                ' questions fetched above play no part in it. Example: projection 0, thickness 1.0
                ' and width 2.5 with offset 1.0 count as answered for the offset-checked series,
                ' but offset 2.5 does not.
                If (QCustSillNosingProfile IsNot Nothing) AndAlso QCustSillNosingProfile.Visible = True AndAlso (QCustSillNosingProfile.CurrentStringValue.Length > 0) AndAlso _
                   (((SMGPartNumber = "Heritage Series") Or (SMGPartNumber = "Ultra Series")) And _
                    Not (ParentMull.WIDs(0).ProductConfiguration = ProductConfigurations.ClkCompositeGridPatt Or ParentMull.WIDs(0).ProductConfiguration = ProductConfigurations.CasingOnly)) AndAlso _
                   QCustSillNosingProfileProj IsNot Nothing AndAlso _
                   QCustSillNosingProfileThick IsNot Nothing AndAlso QCustSillNosingProfileWidth IsNot Nothing AndAlso _
                   QCustSillNosingProfileOffset IsNot Nothing AndAlso _
                   QCustSillNosingProfileProj.CurrentFloatValue >= 0 AndAlso QCustSillNosingProfileThick.CurrentFloatValue > 0 AndAlso _
                   QCustSillNosingProfileWidth.CurrentFloatValue > 0 Then

                    'A Heritage sill is never shallower at its base than at its top surface, so the offset is not checked for it
                    If (SMGPartNumber = "Heritage Series") OrElse _
                       (QCustSillNosingProfileOffset.CurrentFloatValue >= 0 AndAlso QCustSillNosingProfileOffset.CurrentFloatValue < QCustSillNosingProfileWidth.CurrentFloatValue) Then
                        'All required fields are Answered.
                        CustomSillNosingAnswered = True
                    End If
                End If

                If Not CustomSillNosingAnswered Then
                    GenericBoolFlag = True
                End If
            End If

            ' Matching uses Contains on the back-end name, so every overall-dimension question
            ' whose name includes that phrase is hidden. Nothing here makes them visible again
            ' when the profiles are complete.
            If GenericBoolFlag = True Then
                For Each QLoop As Question In QGOverScrn.Questions
                    If QLoop.BackendName.Contains("Overall Unit Dimension") Then
                        QLoop.Visible = False
                    End If
                Next

            End If


            ' These two filters run on both paths but before the category blocks below, so a later
            ' HideAllQuestions on the miscellaneous group overrides whatever they set.
            Filter_Scooter(SourceWrap, ParentMull, QGScooter)
            FilterMullGroupNotes(SourceWrap, ParentMull, _
                                QMullGroupNotesAppr, QMullGroupNotesApprBy, _
                                QMullGroupNotesApprComm, QMullGroupNotesVendor, _
                                QMullGroupNotesQuoteFromVendor, QMullGroupNotesLeadTime)


            ' Becomes True if any window of the mull, not just the first, has the CornerGrid
            ' configuration; the loop stops at the first match.
            Dim QCornerUnitPresent As Boolean = False

            'Determine if we need to fill out the Side # of questions.
            For Each WinTest As AWindow In ParentMull.WIDs
                If WinTest.ProductConfiguration = ProductConfigurations.CornerGrid Then
                    QCornerUnitPresent = True
                    Exit For
                End If
            Next

            If QCornerUnitPresent = True Then
                ' Holds one window list per side of the corner unit, and its count decides how
                ' many Side questions are left alone.
                Dim WIDs As List(Of WindowList) = CSSharedFunctions.Corner_GetWindowListsPerSideFromSMG(ParentMull)

                ' With a corner unit, every overall-dimension question not named Side is hidden.
                ' Side questions are only ever hidden here, never shown, so one hidden by earlier
                ' code stays hidden.
                For Each QTemp As Question In QGOverScrn.Questions
                    If QTemp.BackendName.StartsWith("Side ") Then
                        Dim Check As Boolean = False
                        For i As Integer = 0 To WIDs.Count - 1
                            ' The trailing space keeps prefixes apart. Example: with two sides,
                            ' Side 1 Width and Side 2 Height match and are left as they are, while
                            ' Side 3 Width is hidden. With one side, Side 10 Width does not start
                            ' with Side 1 plus a space and is hidden. A zero count hides every
                            ' Side question.
                            If QTemp.BackendName.StartsWith("Side " & (i + 1) & " ") Then
                                Check = True
                                Exit For
                            End If
                        Next

                        If Check = False Then
                            QTemp.Visible = False
                        End If

                    Else
                        QTemp.Visible = False
                    End If
                Next
            Else
                ' Without a corner unit, every Side question is hidden and the rest of the group
                ' keeps the state earlier code gave it.
                For Each QTemp As Question In QGOverScrn.Questions
                    If QTemp.BackendName.StartsWith("Side ") Then
                        QTemp.Visible = False
                    End If
                Next
            End If


            ' From here on, category tests on the first window hide whole groups. They run after
            ' both paths and the profile checks, so they override earlier per-question results.
            ' This block leaves the casing and mull-assembly groups untouched.
            If CSSharedFunctions.CC_IsLinealBulkParts(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Then
                QGOverScrn.HideAllQuestions()
                QGMisc.HideAllQuestions()
                QGOverallPerf.HideAllQuestions()
            End If

            'Hide questions for component parts - other component
            If CSSharedFunctions.CC_IsComponentPartsOtherComponent(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Then
                ' These are the same three groups as for lineal bulk parts; the casing group keeps
                ' its earlier state.
                QGOverScrn.HideAllQuestions()
                QGMisc.HideAllQuestions()
                QGOverallPerf.HideAllQuestions()


            End If

            ' Or evaluates every operand, so all these category functions are called. The last
            ' term covers stand-alone component parts except the screen kind, which the next block
            ' handles instead.
            If CSSharedFunctions.CC_IsOtherMilenixItem(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Or _
                CSSharedFunctions.CC_IsOtherMilenixPart(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Or _
                CSSharedFunctions.CC_IsCustomUnit(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Or _
                CSSharedFunctions.CC_IsTestItem(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Or _
                CSSharedFunctions.CC_IsSpecialOrderItem(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Or _
                (CSSharedFunctions.CC_IsStandAloneComponentParts(CType(ParentMull.WIDs(0), WeltaRia.Window)) And Not CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(CType(ParentMull.WIDs(0), WeltaRia.Window))) Then

                ' Of the category blocks here, this one alone also hides the casing group.
                QGCasing.HideAllQuestions()

                QGOverScrn.HideAllQuestions()
                QGMisc.HideAllQuestions()

                'For BSC2
                Validate_RushRequest(SourceWrap, ParentMull, QRushRequest, QRushRequestApprv, QRushRequestAprvBy, QRushRequestAprvComm)


                ' The rush-request validation above runs after the miscellaneous group is hidden,
                ' so those questions are evaluated again. The performance group is hidden
                ' afterwards and has no validator run for it.
                QGOverallPerf.HideAllQuestions()
            End If

            ' Stand-alone screen parts lose the overall-dimension, miscellaneous and performance
            ' groups, but their casing group keeps the state earlier code gave it.
            If CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(CType(ParentMull.WIDs(0), WeltaRia.Window)) Then

                QGOverScrn.HideAllQuestions()
                QGMisc.HideAllQuestions()

                QGOverallPerf.HideAllQuestions()
            End If

            'For Pocket Windows show Display Unit & R&D Test Unit Questions.
            If CSSharedFunctions.CC_IsPocketWindow(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True Then

                'Call the display unit question routine.
                If Not QGCasing.Questions("Display Unit") Is Nothing Then
                    ' The question is made visible before its validator runs, so a pocket window's
                    ' Display Unit question comes back even after an earlier group-wide hide,
                    ' unless the validator hides it again.
                    QGCasing.Questions("Display Unit").Visible = True
                End If
                Validate_DisplayUnitQuestion(SourceWrap, ParentMull, QDisplayUnit)

                'Call the R&D test unit question routine.
                If Not QGCasing.Questions("R&D Test Unit") Is Nothing Then
                    QGCasing.Questions("R&D Test Unit").Visible = True
                End If
                Validate_RDTestUnitQuestion(SourceWrap, ParentMull, QRDTestUnit)
            End If

            'For Other Items show Display Unit & Other Description Questions.
            If (CSSharedFunctions.CC_IsOtherShape(CType(ParentMull.WIDs(0), WeltaRia.Window)) = True) Or (IsOtherShapeComponentParts = True) Then

                'Call the display unit question routine.
                If Not QGCasing.Questions("Display Unit") Is Nothing Then
                    ' The same reveal-then-validate step applies when the first window is an other
                    ' shape or the mull mixes shapes. IsOtherShapeComponentParts comes from the
                    ' all-window loop earlier in the method.
                    QGCasing.Questions("Display Unit").Visible = True
                End If
                Validate_DisplayUnitQuestion(SourceWrap, ParentMull, QDisplayUnit)

                'Call the R&D test unit question routine.
                If Not QGCasing.Questions("R&D Test Unit") Is Nothing Then
                    QGCasing.Questions("R&D Test Unit").Visible = True
                End If
                Validate_RDTestUnitQuestion(SourceWrap, ParentMull, QRDTestUnit)

                ' Logic for "Other Casing-Jambs-Trim Description" Question
                ' Display this question for "Other" shape windows
                If Not QGCasing.Questions("Other Casing-Jambs-Trim Description") Is Nothing Then
                    ' Visible
                    QGCasing.Questions("Other Casing-Jambs-Trim Description").Visible = True
                End If

            End If


            ' For this category only the additional notes question is hidden; the rest of the
            ' miscellaneous group keeps its earlier state.
            If CSSharedFunctions.CC_IsAnyForgent(CType(ParentMull.WIDs(0), WeltaRia.Window)) Then
                If Not QGMisc.Questions("Additional Mull Group Notes") Is Nothing Then
                    QGMisc.Questions("Additional Mull Group Notes").Visible = False
                End If

            End If

            ' This runs last. For this series, unless the unit is an Other item, it overrides
            ' every earlier decision on the casing group: all questions are hidden and only
            ' those validated below are evaluated again. And does not short-circuit, so
            ' CC_IsOtherMilenixItem is always called.
            If SMGPartNumber = "VistaLuxe Collection AL" And CSSharedFunctions.CC_IsOtherMilenixItem(CType(ParentMull.WIDs(0), WeltaRia.Window)) = False Then
                QGCasing.HideAllQuestions()
                Validate_DisplayUnitQuestion(SourceWrap, ParentMull, QDisplayUnit)
                Validate_RDTestUnitQuestion(SourceWrap, ParentMull, QRDTestUnit)
                Validate_DoorSill(SourceWrap, ParentMull, SMGPartNumber, QDoorSill)
                ' Drainage system, subsill and building connection type are validated nowhere else
                ' in this method, and door sill is the only sill question re-validated in this
                ' block.
                Validate_DrainageSystemQuestion(SourceWrap, ParentMull, QDrainageSystem)
                Validate_SubsillQuestion(SourceWrap, ParentMull, QSubsill)
                Validate_BuildingConnectionTypeQuestion(SourceWrap, ParentMull, QBuildingConnectionType)
                Validate_NailingfinQuestion(SourceWrap, ParentMull, QNFextension)
            End If


        End If

    End Sub


End Class
