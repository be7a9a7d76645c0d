' Works out which hardware and accessory questions a window shows, using the question group named
' "Hardware-Accessories". Filter fetches each question from that group by its exact text. It then
' passes the window, with one or a few question references, to a long run of Filter_ routines in a
' fixed order, so a routine given a question that an earlier one already handled sees what that
' call left. After the custom-option and keyed-alike routines, several whole-group hide checks
' run. Five routines run last so those checks cannot undo their work.
Imports WeltaRia.ACommon
Imports WeltaRia.Interface.CommonConstants
Imports WeltaRia.ZALDETIAConstants


Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Entry point for this group's filtering. It returns nothing: its only effect is what the
    ''' called routines and the group-wide hide calls do to the questions of the window's
    ''' "Hardware-Accessories" group.
    ''' </summary>
    Public Sub Filter(ByVal SourceWindow As AWindow)
        ' Every question below is read from this one group, so the whole method depends on this
        ' lookup succeeding.
        Dim CCQGroup As QuestionGroup
        ' The key must match the group's name exactly, hyphen included, or the method stops at the
        ' next check.
        CCQGroup = SourceWindow.QuestionGroups("Hardware-Accessories")

        ' A window whose group lookup gives Nothing is left untouched: no question is fetched, no
        ' routine runs, and none of the hide rules at the end are applied.
        If (CCQGroup Is Nothing) Then
            Exit Sub
        End If

        ' Kept as text because the final hide rules compare it against literal product type names
        ' such as "Sash Set" and "DoubleSlidingDoor". The comparison is exact, so a value
        ' differing only in spacing or case matches none of them.
        Dim ProductType As String = SourceWindow.ProductType.ToString()
        ' Only the awning multi-point hardware routine receives this series name.
        Dim SeriesName As String = SourceWindow.SeriesName.ToString()

        ' Each lookup below is keyed by the question's exact wording in the group. If a question
        ' is reworded, the matching string here must change with it, or the routine it feeds gets
        ' whatever the collection returns for an unknown key.
        Dim RootQuestion As Question = CCQGroup.Questions("Include Folding Hardware Kit")
        Dim SashPlough As Question = CCQGroup.Questions("Sash Plough")
        Dim BottomSashLiftHandle As Question = CCQGroup.Questions("Bottom Sash Lift Handle(s)")
        Dim SashLiftHandleColor As Question = CCQGroup.Questions("Sash Lift Handle Color")
        Dim SashLiftHandleQuantity As Question = CCQGroup.Questions("Sash Lift Handle Quantity")
        Dim Screen As Question = CCQGroup.Questions("Screen")
        Dim RetractableScreen As Question = CCQGroup.Questions("Retractable Screen with Recessed Head Location")
        Dim RetractableScreenSideCover As Question = CCQGroup.Questions("Retractable Screen Side Cover")
        Dim ScreenTrack As Question = CCQGroup.Questions("Screen Track")
        Dim ScreenReceiverKit As Question = CCQGroup.Questions("Screen Receiver Kit")
        Dim ScreenMountingLocation As Question = CCQGroup.Questions("Screen Mounting Location")
        Dim ScreenOperation As Question = CCQGroup.Questions("Screen Operation")
        Dim ScreenDivision As Question = CCQGroup.Questions("Screen Division")
        Dim ScreenMeshType As Question = CCQGroup.Questions("Mesh Type")
        Dim ScreenApplied As Question = CCQGroup.Questions("Screen(s) Applied")
        Dim StormWindowCombination As Question = CCQGroup.Questions("Storm Window Combination")
        Dim StormWindowGlassType As Question = CCQGroup.Questions("Storm Window Insert Glass Type")
        Dim StormWindowMeshType As Question = CCQGroup.Questions("Storm Window Mesh Type")
        Dim SashLimitClips As Question = CCQGroup.Questions("Sash Limit Clips")
        Dim FixedSash As Question = CCQGroup.Questions("Fixed Sash")
        Dim Jambliner As Question = CCQGroup.Questions("Jambliner")
        Dim WithJambliner As Question = CCQGroup.Questions("With Jambliner")
        Dim WithHeadSillTrack As Question = CCQGroup.Questions("With Head and Sill Track")
        Dim UltraScreen As Question = CCQGroup.Questions("Ultra Screen")
        ' The variable name and the question text differ here, so search by the quoted text when
        ' tracing this question through the data.
        Dim NyplexScreen As Question = CCQGroup.Questions("#144 Screen")
        Dim LockStyle As Question = CCQGroup.Questions("Lock Style")
        Dim HardwareColor As Question = CCQGroup.Questions("Hardware Color")
        Dim WindowHandleLocation As Question = CCQGroup.Questions("Window Handle Location")
        Dim SpecifyHandleLocation As Question = CCQGroup.Questions("Specify Window Handle Location")
        Dim DoorHardware As Question = CCQGroup.Questions("Door Hardware")
        Dim DoorHandleType As Question = CCQGroup.Questions("Door Handle Type")
        Dim WindowHandleType As Question = CCQGroup.Questions("Window Handle Type")
        Dim HardwareColorPackage As Question = CCQGroup.Questions("Hardware Color Package")
        Dim HalfCylinder As Question = CCQGroup.Questions("Half Cylinder on Inactive Panel")
        Dim Boring As Question = CCQGroup.Questions("Boring")
        Dim BorePanel As Question = CCQGroup.Questions("Bore Which Panel")
        Dim DeadlockBore As Question = CCQGroup.Questions("Deadlock Bore")
        Dim EdgeBore As Question = CCQGroup.Questions("Edge Bore")
        Dim EdgeBoreSize As Question = CCQGroup.Questions("Edge Bore Size")
        Dim Mortise As Question = CCQGroup.Questions("Mortise")
        Dim StrikePrep As Question = CCQGroup.Questions("Strike Prep")
        Dim DLStrikePrep As Question = CCQGroup.Questions("Dead Lock Strike Prep")
        Dim StrikeType As Question = CCQGroup.Questions("Strike Type")
        Dim StrikeDistance As Question = CCQGroup.Questions("Center to Center Distance")
        Dim ApplyNewStrikes As Question = CCQGroup.Questions("Apply New Strikes")
        Dim Astragal As Question = CCQGroup.Questions("Astragal")
        Dim AstragalType As Question = CCQGroup.Questions("Astragal Type")
        Dim AstragalSeal As Question = CCQGroup.Questions("Astragal Margin Cover")
        Dim AstragalStrikePrep As Question = CCQGroup.Questions("Strike Prep on Astragal")
        Dim No_Astragal_With_Gap As Question = CCQGroup.Questions("Prep for No Astragal with Gap")
        Dim WithAstragal As Question = CCQGroup.Questions("With Astragal")
        Dim CenterClosureSeal As Question = CCQGroup.Questions("Center Closure Seal")
        Dim RadiusEdgePrep As Question = CCQGroup.Questions("Radius Edge Prep")
        Dim JambReinforcementPlate As Question = CCQGroup.Questions("Jamb Reinforcement Plate")
        Dim MailslotPrep As Question = CCQGroup.Questions("Mailslot Prep")
        Dim NumberOfSpringHinges As Question = CCQGroup.Questions("Number of Spring Hinges")
        Dim MailSlotLocation As Question = CCQGroup.Questions("Mailslot Location")
        Dim Peep As Question = CCQGroup.Questions("Peep Site")
        Dim PeepLocation As Question = CCQGroup.Questions("Peep Site Location")
        Dim ProtectiveSillCover As Question = CCQGroup.Questions("Protective Sill Cover")
        Dim Bevel As Question = CCQGroup.Questions("Beveled Panel Edge")
        Dim TopFlushBolt As Question = CCQGroup.Questions("Top Flush Bolts")
        Dim BottomFlushBolt As Question = CCQGroup.Questions("Bottom Flush Bolts")
        Dim WindowHardware As Question = CCQGroup.Questions("Window Hardware")
        ' The doubled quote inside the literal is the Visual Basic escape for one quote character,
        ' so the key is 54 followed by an inch mark and " Lock Height".
        Dim SpecialLockHeight As Question = CCQGroup.Questions("54"" Lock Height")
        Dim LockHeight As Question = CCQGroup.Questions("Lock Height")
        Dim BottomRailWeatherStrip As Question = CCQGroup.Questions("Bottom Rail Weatherstrip Profile")
        Dim DoorEscutcheonPlate As Question = CCQGroup.Questions("Door Escutcheon Plate")
        Dim WindowEscutcheonPlate As Question = CCQGroup.Questions("Window Escutcheon Plate")
        Dim KeyedCylinder As Question = CCQGroup.Questions("Keyed Cylinder")
        Dim TravelBag As Question = CCQGroup.Questions("Travel Bag")
        Dim Class5Balance As Question = CCQGroup.Questions("Class 5 Balance")
        Dim ScreenHardwareColor As Question = CCQGroup.Questions("Screen Hardware Color")
        Dim Backset As Question = CCQGroup.Questions("Backset")
        Dim PivotHardwarePrep As Question = CCQGroup.Questions("Pivot Hardware Prep")
        Dim PivotPointLocation As Question = CCQGroup.Questions("Pivot Point Location (From Outside of Frame)")
        Dim SpecifyPivotPointLocation As Question = CCQGroup.Questions("Specify Pivot Point Location")
        ' This question and the two "Additional Door Handle" questions after it are handled by
        ' separate routines below. The type and color routines also receive the main door handle
        ' type and hardware color questions.
        Dim AdditionalHandleSet As Question = CCQGroup.Questions("Additional Handle Set(s) to Split Int/Ext Look")
        Dim MultiDoorAdditionalHandleSetType As Question = CCQGroup.Questions("Additional Door Handle Type")
        Dim MultiDoorAdditionalHandleSetColor As Question = CCQGroup.Questions("Additional Door Handle Color")

        ' The lookups from here to the "Custom Screen Mesh" set come in clusters: a custom option
        ' followed by its approval, approved-by, comments, and then vendor, vendor part, quote,
        ' list add-on, shipping/setup add-on and lead time questions where they exist. Each
        ' cluster is passed whole, in this order, to one Filter_Custom routine near the end.
        Dim CustomPrep As Question = CCQGroup.Questions("Custom Prep")
        Dim CustomPrepApproval As Question = CCQGroup.Questions("Custom Prep Approval")
        Dim CustomPrepApprovedBy As Question = CCQGroup.Questions("Custom Prep Approved By")
        Dim CustomPrepApprovalComments As Question = CCQGroup.Questions("Custom Prep Approval Comments")
        Dim CustomPrepVendor As Question = CCQGroup.Questions("Custom Prep Vendor")
        Dim CustomPrepVendorTemplate As Question = CCQGroup.Questions("Custom Prep Vendor Template#")
        Dim CustomPrepQuoteFromVendor As Question = CCQGroup.Questions("Custom Prep Quote# from Vendor")
        Dim CustomPrepListAddOn As Question = CCQGroup.Questions("Custom Prep List Add-On")
        Dim CustomPrepSBAddOn As Question = CCQGroup.Questions("Custom Prep Shipping/Setup List Add-on")
        ' The lead-time keys are worded differently from cluster to cluster (some say "Lead Time
        ' (Days)", some "LeadTime Days", some abbreviate), so each one has to be copied exactly
        ' rather than built from a pattern.
        Dim CustomPrepVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Prep Milenix Vendor Quote Lead Time (Days)")

        Dim CustomDoorHandleType As Question = CCQGroup.Questions("Custom Door Handle Type")
        Dim CustomDoorHandleTypeApproval As Question = CCQGroup.Questions("Custom Door Handle Type Approval")
        Dim CustomDoorHandleTypeApprovedBy As Question = CCQGroup.Questions("Custom Door Handle Type Approved By")
        Dim CustomDoorHandleTypeApprovalComments As Question = CCQGroup.Questions("Custom Door Handle Type Approval Comments")
        Dim CustomDoorHandleTypeVendor As Question = CCQGroup.Questions("Custom Door Handle Type Vendor")
        Dim CustomDoorHandleTypeOtherVendor As Question = CCQGroup.Questions("Custom Door Handle Type Other Vendor")
        Dim CustomDoorHandleTypeVendorPart As Question = CCQGroup.Questions("Custom Door Handle Type Vendor Part#")
        Dim CustomDoorHandleTypeQuoteFromVendor As Question = CCQGroup.Questions("Custom Door Handle Type Quote# from Vendor")
        Dim CustomDoorHandleTypeListAddOn As Question = CCQGroup.Questions("Custom Door Handle Type List Add-On")
        Dim CustomDoorHandleTypeSBAddOn As Question = CCQGroup.Questions("Custom Door Handle Type Shipping/Setup List Add-on")
        Dim CustomDoorHandleTypeVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Door Handle Type Vendor Quote LeadTime Days")

        Dim CustomWindowHandleType As Question = CCQGroup.Questions("Custom Window Handle Type")
        Dim CustomWindowHandleTypeApproval As Question = CCQGroup.Questions("Custom Window Handle Type Approval")
        Dim CustomWindowHandleTypeApprovedBy As Question = CCQGroup.Questions("Custom Window Handle Type Approved By")
        Dim CustomWindowHandleTypeApprovalComments As Question = CCQGroup.Questions("Custom Window Handle Type Approval Comments")
        Dim CustomWindowHandleTypeVendor As Question = CCQGroup.Questions("Custom Window Handle Type Vendor")
        Dim CustomWindowHandleTypeOtherVendor As Question = CCQGroup.Questions("Custom Window Handle Type Other Vendor")
        Dim CustomWindowHandleTypeVendorPart As Question = CCQGroup.Questions("Custom Window Handle Type Vendor Part#")
        Dim CustomWindowHandleTypeQuoteFromVendor As Question = CCQGroup.Questions("Custom Window Handle Type Quote# from Vendor")
        Dim CustomWindowHandleTypeListAddOn As Question = CCQGroup.Questions("Custom Window Handle Type List Add-On")
        Dim CustomWindowHandleTypeSBAddOn As Question = CCQGroup.Questions("Custom Window Handle Type Ship/Setup List Add-on")
        Dim CustomWindowHandleTypeVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Window Handle Type Vendor Quote LeadTime")


        Dim CustomWinEscutcheonPlate As Question = CCQGroup.Questions("Custom Window Escutcheon Plate")
        Dim CustomWinEscutcheonPlateApproval As Question = CCQGroup.Questions("Custom Window Escutcheon Plate Approval")
        Dim CustomWinEscutcheonPlateApprovedBy As Question = CCQGroup.Questions("Custom Window Escutcheon Plate Approved By")
        Dim CustomWinEscutcheonPlateApprovalComments As Question = CCQGroup.Questions("Custom Window Escutcheon Plate Approval Comments")
        Dim CustomWinEscutcheonPlateVendor As Question = CCQGroup.Questions("Custom Window Escutcheon Plate Vendor")
        Dim CustomWinEscutcheonPlateOtherVendor As Question = CCQGroup.Questions("Custom Window Escutcheon Plate Other Vendor")
        Dim CustomWinEscutcheonPlateVendorPart As Question = CCQGroup.Questions("Custom Window Escutcheon Plate Vendor Part#")
        Dim CustomWinEscutcheonPlateQuoteFromVendor As Question = CCQGroup.Questions("Custom Window Escutcheon Plate Quote# from Vendor")
        Dim CustomWinEscutcheonPlateListAddOn As Question = CCQGroup.Questions("Custom Window Escutcheon Plate List Add-On")
        Dim CustomWinEscutcheonPlateSBAddOn As Question = CCQGroup.Questions("Custom Window Escutcheon Ship/Setup List Addon")
        Dim CustomWinEscutcheonPlateVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Window Escutcheon Vendor Quote LeadTime")

        Dim CustomDoorEscutcheonPlate As Question = CCQGroup.Questions("Custom Door Escutcheon Plate")
        Dim CustomDoorEscutcheonPlateApproval As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Approval")
        Dim CustomDoorEscutcheonPlateApprovedBy As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Approved By")
        Dim CustomDoorEscutcheonPlateApprovalComments As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Approval Comments")
        Dim CustomDoorEscutcheonPlateVendor As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Vendor")
        Dim CustomDoorEscutcheonPlateOtherVendor As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Other Vendor")
        Dim CustomDoorEscutcheonPlateVendorPart As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Vendor Part#")
        Dim CustomDoorEscutcheonPlateQuoteFromVendor As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Quote# from Vendor")
        Dim CustomDoorEscutcheonPlateListAddOn As Question = CCQGroup.Questions("Custom Door Escutcheon Plate List Add-On")
        Dim CustomDoorEscutcheonPlateSBAddOn As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Ship/Setup List Addon")
        Dim CustomDoorEscutcheonPlateVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Door Escutcheon Plate Vendor Quote LeadTime")

        ' The bore, deadlock bore, edge bore, mortise and strike clusters have no vendor, vendor
        ' part or quote questions. Their routines therefore take seven question arguments, not the
        ' ten or eleven of the handle, escutcheon, color and hinge clusters.
        Dim CustomBore As Question = CCQGroup.Questions("Custom Bore")
        Dim CustomBoreApproval As Question = CCQGroup.Questions("Custom Bore Approval")
        Dim CustomBoreApprovedBy As Question = CCQGroup.Questions("Custom Bore Approved By")
        Dim CustomBoreApprovalComments As Question = CCQGroup.Questions("Custom Bore Approval Comments")
        Dim CustomBoreListAddOn As Question = CCQGroup.Questions("Custom Bore List Add-On")
        Dim CustomBoreSBAddOn As Question = CCQGroup.Questions("Custom Bore Shipping/Setup List Add-on")
        Dim CustomBoreVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Bore Milenix Vendor Quote Lead Time (Days)")

        Dim CustomDeadlockBore As Question = CCQGroup.Questions("Custom Deadlock Bore")
        Dim CustomDeadlockBoreApproval As Question = CCQGroup.Questions("Custom Deadlock Bore Approval")
        Dim CustomDeadlockBoreApprovedBy As Question = CCQGroup.Questions("Custom Deadlock Bore Approved By")
        Dim CustomDeadlockBoreApprovalComments As Question = CCQGroup.Questions("Custom Deadlock Bore Approval Comments")
        Dim CustomDeadlockBoreListAddOn As Question = CCQGroup.Questions("Custom Deadlock Bore List Add-On")
        Dim CustomDeadlockBoreSBAddOn As Question = CCQGroup.Questions("Custom Deadlock Bore Shipping/Setup List Add-on")
        Dim CustomDeadlockBoreVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom DL Bore Milenix Vendor Quote Lead Time (Days)")

        Dim CustomEdgeBore As Question = CCQGroup.Questions("Custom Edge Bore")
        Dim CustomEdgeBoreApproval As Question = CCQGroup.Questions("Custom Edge Bore Approval")
        Dim CustomEdgeBoreApprovedBy As Question = CCQGroup.Questions("Custom Edge Bore Approved By")
        Dim CustomEdgeBoreApprovalComments As Question = CCQGroup.Questions("Custom Edge Bore Approval Comments")
        Dim CustomEdgeBoreListAddOn As Question = CCQGroup.Questions("Custom Edge Bore List Add-On")
        Dim CustomEdgeBoreSBAddOn As Question = CCQGroup.Questions("Custom Edge Bore Shipping/Setup List Add-on")
        Dim CustomEdgeBoreVendorQuoteLeadTime As Question = CCQGroup.Questions("Cust Edge Bore Milenix Vendor Quote Lead Time (Days)")

        Dim CustomMortise As Question = CCQGroup.Questions("Custom Mortise")
        Dim CustomMortiseApproval As Question = CCQGroup.Questions("Custom Mortise Approval")
        Dim CustomMortiseApprovedBy As Question = CCQGroup.Questions("Custom Mortise Approved By")
        Dim CustomMortiseApprovalComments As Question = CCQGroup.Questions("Custom Mortise Approval Comments")
        Dim CustomMortiseListAddOn As Question = CCQGroup.Questions("Custom Mortise List Add-On")
        Dim CustomMortiseSBAddOn As Question = CCQGroup.Questions("Custom Mortise Shipping/Setup List Add-on")
        Dim CustomMortiseVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Mortise Milenix Vendor Quote Lead Time (Days)")

        Dim CustomStrike As Question = CCQGroup.Questions("Custom Strike")
        Dim CustomStrikeApproval As Question = CCQGroup.Questions("Custom Strike Approval")
        Dim CustomStrikeApprovedBy As Question = CCQGroup.Questions("Custom Strike Approved By")
        Dim CustomStrikeApprovalComments As Question = CCQGroup.Questions("Custom Strike Approval Comments")
        Dim CustomStrikeListAddOn As Question = CCQGroup.Questions("Custom Strike List Add-On")
        Dim CustomStrikeSBAddOn As Question = CCQGroup.Questions("Custom Strike Shipping/Setup List Add-on")
        Dim CustomStrikeVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Strike Milenix Vendor Quote Lead Time (Days)")

        Dim CustomHardwareColor As Question = CCQGroup.Questions("Custom Hardware Color")
        Dim CustomHardwareColorApproval As Question = CCQGroup.Questions("Custom Hardware Color Approval")
        Dim CustomHardwareColorApprovedBy As Question = CCQGroup.Questions("Custom Hardware Color Approved By")
        Dim CustomHardwareColorApprovalComments As Question = CCQGroup.Questions("Custom Hardware Color Approval Comments")
        Dim CustomHardwareColorVendor As Question = CCQGroup.Questions("Custom Hardware Color Vendor")
        Dim CustomHardwareColorVendorPart As Question = CCQGroup.Questions("Custom Hardware Color Vendor Part#")
        Dim CustomHardwareColorQuoteFromVendor As Question = CCQGroup.Questions("Custom Hardware Color Quote# from Vendor")
        Dim CustomHardwareColorListAddOn As Question = CCQGroup.Questions("Custom Hardware Color List Add-On")
        Dim CustomHardwareColorSBAddOn As Question = CCQGroup.Questions("Custom Hardware Color Shipping/Setup List Add-on")
        Dim CustomHardwareColorVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Hardware Color Vendor Quote LeadTime Days")

        Dim CustomSashLiftHandleColor As Question = CCQGroup.Questions("Custom Sash Lift Handle Color")
        Dim CustomSashLiftHandleColorApproval As Question = CCQGroup.Questions("Custom Sash Lift Handle Color Approval")
        Dim CustomSashLiftHandleColorApprovedBy As Question = CCQGroup.Questions("Custom Sash Lift Handle Color Approved By")
        Dim CustomSashLiftHandleColorApprovalComments As Question = CCQGroup.Questions("Custom Sash Lift Handle Color Approval Comments")
        Dim CustomSashLiftHandleColorVendor As Question = CCQGroup.Questions("Custom Sash Lift Handle Color Vendor")
        Dim CustomSashLiftHandleColorVendorPart As Question = CCQGroup.Questions("Custom Sash Lift Handle Color Vendor Part#")
        Dim CustomSashLiftHandleColorQuoteFromVendor As Question = CCQGroup.Questions("Custom Sash Lift Handle Color Quote# from Vendor")
        Dim CustomSashLiftHandleColorListAddOn As Question = CCQGroup.Questions("Custom Sash Lift Handle Color List Add-On")
        Dim CustomSashLiftHandleColorSBAddOn As Question = CCQGroup.Questions("Custom Sash Lift Handle Color Ship/Setup List Add")
        Dim CustomSashLiftHandleColorVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Sash Lift Handle Color Quote LeadTime Days")

        Dim CustomHinges As Question = CCQGroup.Questions("Custom Hinges")
        Dim CustomHingesApproval As Question = CCQGroup.Questions("Custom Hinges Approval")
        Dim CustomHingesApprovedBy As Question = CCQGroup.Questions("Custom Hinges Approved By")
        Dim CustomHingesApprovalComments As Question = CCQGroup.Questions("Custom Hinges Approval Comments")
        Dim CustomHingesVendor As Question = CCQGroup.Questions("Custom Hinges Vendor")
        Dim CustomHingesVendorPart As Question = CCQGroup.Questions("Custom Hinges Vendor Part#")
        Dim CustomHingesQuoteFromVendor As Question = CCQGroup.Questions("Custom Hinges Quote# from Vendor")
        Dim CustomHingesListAddOn As Question = CCQGroup.Questions("Custom Hinges List Add-On")
        Dim CustomHingesSBAddOn As Question = CCQGroup.Questions("Custom Hinges Shipping/Setup List Add-on")
        Dim CustomHingesVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Hinges Milenix Vendor Quote Lead Time (Days)")


        Dim CustomHingeColor As Question = CCQGroup.Questions("Custom Hinge Color")
        Dim CustomHingeColorApproval As Question = CCQGroup.Questions("Custom Hinge Color Approval")
        Dim CustomHingeColorApprovedBy As Question = CCQGroup.Questions("Custom Hinge Color Approved By")
        Dim CustomHingeColorApprovalComments As Question = CCQGroup.Questions("Custom Hinge Color Approval Comments")
        Dim CustomHingeColorVendor As Question = CCQGroup.Questions("Custom Hinge Color Vendor")
        Dim CustomHingeColorVendorPart As Question = CCQGroup.Questions("Custom Hinge Color Vendor Part#")
        Dim CustomHingeColorQuoteFromVendor As Question = CCQGroup.Questions("Custom Hinge Color Quote# from Vendor")
        Dim CustomHingeColorListAddOn As Question = CCQGroup.Questions("Custom Hinge Color List Add-On")
        Dim CustomHingeColorSBAddOn As Question = CCQGroup.Questions("Custom Hinge Color Shipping/Setup List Add-on")
        Dim CustomHingeColorVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Hng Color Milenix Vendor Quote LeadTime Days")

        ' Variables in this cluster say "ComboGl" while the keys say "Combo Gls". It is passed to
        ' the routine named for storm window glass type.
        Dim CustomComboGlType As Question = CCQGroup.Questions("Custom Combo Gls Type")
        Dim CustomComboGlTypeApproval As Question = CCQGroup.Questions("Custom Combo Gls Type Approval")
        Dim CustomComboGlTypeApprovedBy As Question = CCQGroup.Questions("Custom Combo Gls Type Approved By")
        Dim CustomComboGlTypeApprovalComments As Question = CCQGroup.Questions("Custom Combo Gls Type Approval Comments")
        Dim CustomComboGlTypeVendor As Question = CCQGroup.Questions("Custom Combo Gls Type Vendor")
        Dim CustomComboGlTypeQuoteFromVendor As Question = CCQGroup.Questions("Custom Combo Gls Type Quote# from Vendor")
        Dim CustomComboGlTypeListAddOn As Question = CCQGroup.Questions("Custom Combo Gls Type List Add-On")
        Dim CustomComboGlTypeSBAddOn As Question = CCQGroup.Questions("Custom Combo Gls Type Shipping/Setup List Add-on")
        Dim CustomComboGlTypeVendorLeadTime As Question = CCQGroup.Questions("Custom Combo Gls Type Milenix Vendor Lead Time Days")

        Dim SwingScreenHardware As Question = CCQGroup.Questions("Swing Screen Hardware")
        Dim ScreenHingePrep As Question = CCQGroup.Questions("Screen Hinge Prep")
        Dim CustomScreenMesh As Question = CCQGroup.Questions("Custom Screen Mesh")
        Dim CustomScreenMeshApproval As Question = CCQGroup.Questions("Custom Screen Mesh Approval")
        Dim CustomScreenMeshApprovedBy As Question = CCQGroup.Questions("Custom Screen Mesh Approved By")
        Dim CustomScreenMeshApprovalComments As Question = CCQGroup.Questions("Custom Screen Mesh Approval Comments")
        Dim CustomScreenMeshVendor As Question = CCQGroup.Questions("Custom Screen Mesh Vendor")
        Dim CustomScreenMeshQuoteFromVendor As Question = CCQGroup.Questions("Custom Screen Mesh Quote# from Vendor")
        Dim CustomScreenMeshListAddOn As Question = CCQGroup.Questions("Custom Screen Mesh List Add-On")
        Dim CustomScreenMeshSBAddOn As Question = CCQGroup.Questions("Custom Screen Mesh Shipping/Setup List Add-on")
        Dim CustomScreenMeshVendorQuoteLeadTime As Question = CCQGroup.Questions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days")

        ' "Keyed Alike Approval" and the plain "Keyed Alike" question fetched further down are
        ' different keys. They go to two different routines: this one with its approved-by, sales
        ' order and comments questions, the other with the different-sales-order question.
        Dim KeyedAlike As Question = CCQGroup.Questions("Keyed Alike Approval")
        Dim KeyedAlikeApprovedBy As Question = CCQGroup.Questions("Keyed Alike Approved By")
        Dim KeyedAlikeComments As Question = CCQGroup.Questions("Keyed Alike Approval Comments")
        Dim KeyedAlikeSalesOrder As Question = CCQGroup.Questions("Keyed Alike Sales Order# and Line#")
        Dim ApplyHardware As Question = CCQGroup.Questions("Apply Hardware")
        Dim AwningHardware As Question = CCQGroup.Questions("Awning Multi-Point Hardware")
        Dim MarvelWallSwitches As Question = CCQGroup.Questions("Marvel Wall Switches")
        Dim MarvelRFReceivers As Question = CCQGroup.Questions("Marvel RF Receivers")
        Dim MarvelHandheldRemotes As Question = CCQGroup.Questions("Marvel Handheld Remotes")
        Dim MarvelRainSensors As Question = CCQGroup.Questions("Marvel Rain Sensors")


        ' Head and sill strike color are separate questions, but both are filtered by the same
        ' routine, called once for each.
        Dim HeadStrikeColor As Question = CCQGroup.Questions("Head Strike Color")
        Dim SillStrikeColor As Question = CCQGroup.Questions("Sill Strike Color")
        Dim StileLocks As Question = CCQGroup.Questions("Stile Locks")
        Dim StileLocksPanel As Question = CCQGroup.Questions("Stile Locks on Which Panel(s)")
        Dim StileLocksColor As Question = CCQGroup.Questions("Stile Locks Color")
        Dim StileLocksType As Question = CCQGroup.Questions("Stile Locks Handle Type")
        Dim StileLocksPrimary As Question = CCQGroup.Questions("Stile Locks on Primary Panel")
        Dim PullHandle As Question = CCQGroup.Questions("Pull Handle(s)")
        Dim PullHandleColor As Question = CCQGroup.Questions("Pull Handle(s) Color")
        Dim HandleStyle As Question = CCQGroup.Questions("Handle Style")

        Dim LockType As Question = CCQGroup.Questions("Lock Type")

        Dim HandleColor As Question = CCQGroup.Questions("Handle Color")

        Dim ApplyHinges As Question = CCQGroup.Questions("Apply Hinges")
        Dim HingeCoverColor As Question = CCQGroup.Questions("Hinge Cover Color")
        ' The variable names for these tilt-turn and hopper questions are shortened, so go by the
        ' quoted keys when matching them to the question set.
        Dim SecurityLock_TiltTurn As Question = CCQGroup.Questions("Security Lock - Tilt-Turn or Inswing Only Unit")
        Dim FrictionLimiter_TiltTurn As Question = CCQGroup.Questions("Friction Limiter")
        Dim SashLimiter_HoppUnit As Question = CCQGroup.Questions("Sash Limiter - Tilt Only / Hopper Unit")
        Dim HingeType As Question = CCQGroup.Questions("Hinge Type")
        Dim HingeColor As Question = CCQGroup.Questions("Hinge Color")

        Dim OverheadDoorHoldersStops As Question = CCQGroup.Questions("Overhead Door Holders/ Stops")
        Dim OverheadDoorHoldersStopsColor As Question = CCQGroup.Questions("Overhead Door Holders/ Stops Color")

        Dim DoorStrikeColor As Question = CCQGroup.Questions("Door Strike Color")
        Dim MeetingStileBracket As Question = CCQGroup.Questions("Meeting Stile Brackets")

        Dim AuxiliarySecurityLock As Question = CCQGroup.Questions("Auxiliary Security Lock")
        Dim AuxiliarySecurityLockApplied As Question = CCQGroup.Questions("Auxiliary Security Lock Applied")
        Dim CoastalHardware As Question = CCQGroup.Questions("Coastal Hardware")
        Dim OperatingLockingHardware As Question = CCQGroup.Questions("Operating/Locking Hardware")
        Dim OperatingHardware As Question = CCQGroup.Questions("Operating Hardware")
        Dim LockingHardware As Question = CCQGroup.Questions("Locking Hardware")
        Dim BypassHandle As Question = CCQGroup.Questions("Bypass Handle")
        Dim KeyedAlikeQuestion As Question = CCQGroup.Questions("Keyed Alike")
        Dim KeyedAlikeDifferentSalesOrder As Question = CCQGroup.Questions("Keyed Alike to a different Sales Order")
        Dim RollerCatch As Question = CCQGroup.Questions("Roller Catch")
        Dim FlushBoltsColor As Question = CCQGroup.Questions("Flush Bolts Color")
        Dim HandleLocation As Question = CCQGroup.Questions("Handle Location")
        Dim FingerPull As Question = CCQGroup.Questions("Finger Pull")
        Dim FingerPullPrimary As Question = CCQGroup.Questions("Finger Pull - Primary Panel")
        Dim FingerPullSecondary As Question = CCQGroup.Questions("Finger Pull - Secondary Panel")
        Dim EdgePull As Question = CCQGroup.Questions("Edge Pull")
        Dim EdgePullPrimary As Question = CCQGroup.Questions("Edge Pull - Primary Panel")
        Dim EdgePullSecondary As Question = CCQGroup.Questions("Edge Pull - Secondary Panel")
        Dim CorrosionResistantRollers As Question = CCQGroup.Questions("Corrosion Resistant Rollers")
        Dim PanelAutomation As Question = CCQGroup.Questions("Panel Automation")
        Dim InteriorWallSwitchKit As Question = CCQGroup.Questions("Interior Wall Switch Kits")
        Dim ExteriorWallSwitchKit As Question = CCQGroup.Questions("Exterior Wall Switch Kits")
        Dim WirelessInteriorWallSwitchKit As Question = CCQGroup.Questions("Wireless Interior Wall Switch Kits")
        Dim WirelessExteriorWallSwitchKit As Question = CCQGroup.Questions("Wireless Exterior Wall Switch Kits")
        Dim EyeBallSensorKit As Question = CCQGroup.Questions("Eye Ball Sensor Kits")
        Dim OverheadMotionSensorKit As Question = CCQGroup.Questions("Overhead Motion Sensor Kits")
        Dim TouchScreenKit As Question = CCQGroup.Questions("Touch Screens Kits")
        Dim WirelessRemoteKit As Question = CCQGroup.Questions("Wireless Remote Kits")
        Dim PanelAutomationExtendedWarranty As Question = CCQGroup.Questions("Panel Automation Extended Warranty")
        Dim PanelAutomationMotorType As Question = CCQGroup.Questions("Panel Automation-Motor Type")
        Dim PanelAutomationInvertedMotorKits As Question = CCQGroup.Questions("Panel Automation-Inverted Motor Kits")
        Dim PanelAutomation90DegreeGearBoxKits As Question = CCQGroup.Questions("Panel Automation-90 Degree Gear Box Kits")
        Dim ThinLineExteriorKeyPad As Question = CCQGroup.Questions("ThinLine Exterior KeyPad")
        Dim PhoneTabletApp As Question = CCQGroup.Questions("Phone/Tablet App")
        Dim PanelCollection As Question = CCQGroup.Questions("Panel Collection")
        Dim HardwareKit As Question = CCQGroup.Questions("Hardware Kit")

        ' Two keys here both begin "Nite": "Nite Lock/Opening Control Device" and "Nite Latch/Fall
        ' Protection". Only the fall-protection one is passed to the nite latch routine below.
        Dim NiteLatch As Question = CCQGroup.Questions("Nite Lock/Opening Control Device")
        Dim Night_LatchFallprotection As Question = CCQGroup.Questions("Nite Latch/Fall Protection")
        Dim WindowOpeningCD As Question = CCQGroup.Questions("Window Opening Control Device")
        Dim PanelStay As Question = CCQGroup.Questions("Panel Stay")
        Dim SashLimiter As Question = CCQGroup.Questions("Sash Limiter")
        Dim FrictionStay As Question = CCQGroup.Questions("Friction Stay")
        Dim TopSashHandle As Question = CCQGroup.Questions("Top Sash Handle")
        Dim PassThru As Question = CCQGroup.Questions("Pass Thru Option")
        Dim EgressHardware As Question = CCQGroup.Questions("Egress Hardware")
        Dim CustodialLock As Question = CCQGroup.Questions("Custodial Lock")
        Dim CheckRailLocks As Question = CCQGroup.Questions("Amount of Check Rail Locks")
        Dim SnubberPrep As Question = CCQGroup.Questions("Snubber Prep")

        ' "With Hardware" is a separate key from "Apply Hardware" fetched above, and each has its
        ' own routine.
        Dim WithHardware As Question = CCQGroup.Questions("With Hardware")
        Dim CrankHandleLoose As Question = CCQGroup.Questions("Crank Handle Loose")
        Dim HandleLoose As Question = CCQGroup.Questions("Handle(s) Shipped Loose")
        Dim CoverHandle As Question = CCQGroup.Questions("Crank Cover and Handle")
        Dim ChainPulleyAndScrews As Question = CCQGroup.Questions("Chain and Pulley and Complimentary Screws")
        Dim OgeeLugs As Question = CCQGroup.Questions("Ogee Lugs")
        Dim Mantel As Question = CCQGroup.Questions("Mantel")
        Dim DentilShelf As Question = CCQGroup.Questions("Dentil Shelf")
        Dim TiltDepth As Question = CCQGroup.Questions("Tilt Depth")
        Dim Closer As Question = CCQGroup.Questions("Closer")

        ' This is the last lookup; everything after it calls the routines or applies the
        ' group-wide hide rules.
        Dim ConsDoorPanel As Question = CCQGroup.Questions("Include Construction Door Panel")

        ' The calls run in this fixed order. Where two routines touch the same question, the later
        ' one runs on whatever state the earlier one left, so moving a call can change what the
        ' user sees.
        Call Filter_IncludeFoldingHardwareKit(SourceWindow, RootQuestion)
        Call Filter_HardwareColorPackage(SourceWindow, HardwareColorPackage)
        ' Sash plough is filtered twice: here by the routine that also takes the product type
        ' text, and again much later by Filter_SashPloughQuestion with only the window. The later
        ' call runs second on the same question.
        Call Filter_SashPloughQuestion_Old(SourceWindow, ProductType, SashPlough)
        Call Filter_DoorHardwareQuestion(SourceWindow, DoorHardware)
        ' This must stay ahead of the additional door handle type call, which is also handed
        ' DoorHandleType and so sees it after this routine has run.
        Call Filter_DoorHandleType(SourceWindow, DoorHandleType)
        ' One routine handles both the window handle type and the window escutcheon plate, so
        ' their rules are kept together.
        Call Filter_WindowHandleTypeAndEschutcheon(SourceWindow, WindowHandleType, WindowEscutcheonPlate)
        Call Filter_HalfCylinderQuestion(SourceWindow, HalfCylinder)
        Call Filter_BoringQuestion(SourceWindow, Boring)
        Call Filter_BoreWhichPanel(SourceWindow, BorePanel)
        Call Filter_DeadlockBore(SourceWindow, DeadlockBore)
        Call Filter_EdgeBore(SourceWindow, EdgeBore)
        Call Filter_EdgeBoreSize(SourceWindow, EdgeBoreSize)
        Call Filter_MortiseQuestion(SourceWindow, Mortise)
        ' Strike prep, dead lock strike prep and the center to center distance are filtered
        ' together in one call, so rules linking the three live in that routine.
        Call Filter_StrikePrep(SourceWindow, StrikePrep, DLStrikePrep, StrikeDistance)
        Call Filter_StrikeType(SourceWindow, StrikeType)
        Call Filter_ApplyNewStrikes(SourceWindow, ApplyNewStrikes)
        Call Filter_AdditionalHandleSetToSplitInt_ExtLook(SourceWindow, AdditionalHandleSet)
        ' Receives the main door handle type question as its third argument after
        ' Filter_DoorHandleType has already run on it.
        Call Filter_AdditionalDoorHandleType(SourceWindow, MultiDoorAdditionalHandleSetType, DoorHandleType)
        Call Filter_JambReinforcementPlate(SourceWindow, JambReinforcementPlate)
        Call Filter_MailslotPrep(SourceWindow, MailslotPrep)
        Call Filter_MailslotLocation(SourceWindow, MailSlotLocation)
        Call Filter_PeepSite(SourceWindow, Peep)
        Call Filter_PeepSiteLocation(SourceWindow, PeepLocation)
        Call Filter_ProtectiveSillCover(SourceWindow, ProtectiveSillCover)
        Call Filter_StileLocksOnPrimaryPanel(SourceWindow, StileLocksPrimary)
        Call Filter_StileLocksOnWhichPanels(SourceWindow, StileLocksPanel)
        ' The same routine is called twice in a row, first with the head strike color question and
        ' then with the sill strike color question, so both follow one rule set.
        Call Filter_HeadSillStrikeColor(SourceWindow, HeadStrikeColor)
        Call Filter_HeadSillStrikeColor(SourceWindow, SillStrikeColor)
        Call Filter_WindowHardwareQuestion(SourceWindow, WindowHardware)
        ' The four Marvel accessory questions are passed together to one routine, so they are
        ' filtered as one set.
        Call Filter_MarvelOptionalHardwareQuestions(SourceWindow, MarvelWallSwitches, MarvelRFReceivers, MarvelHandheldRemotes, MarvelRainSensors)
        ' The only call that receives the series name text read at the top of the method.
        Call Filter_AwningMultiPointHardwareQuestion(SourceWindow, SeriesName, AwningHardware)

        Call Filter_ApplyHardware(SourceWindow, ApplyHardware)
        Call Filter_WithHardware(SourceWindow, WithHardware)
        Call Filter_SterlingLockStyleQuestion(SourceWindow, LockStyle)
        ' Must run before the two calls below that also receive HardwareColor (additional door
        ' handle color, then screen hardware color), because each of them sees the question as
        ' this routine left it.
        Call Filter_HardwareColorQuestion(SourceWindow, HardwareColor)
        Call Filter_AdditionalDoorHandleColor(SourceWindow, MultiDoorAdditionalHandleSetColor, HardwareColor)
        ' Takes only the window, with no question reference, so any question it works on is found
        ' by the routine itself.
        Call Filter_MajestaDHHardware(SourceWindow)
        Call Filter_DHTradCheckRailLock(SourceWindow, CheckRailLocks)
        ' Window handle location and its "Specify" follow-up are passed together so one routine
        ' can decide both.
        Call Filter_WindowHandleLocation(SourceWindow, WindowHandleLocation, SpecifyHandleLocation)
        Call Filter_KeyedCylinder(SourceWindow, KeyedCylinder)

        ' Receives the product type text as well as the window, like the first sash plough call.
        Call Filter_BottomSashLiftHandlesQuestion(SourceWindow, ProductType, BottomSashLiftHandle)
        Call Filter_SashLiftHandleColorQuestion(SourceWindow, SashLiftHandleColor)
        Call Filter_SashLiftHandleQuantity(SourceWindow, SashLiftHandleQuantity)
        Call Filter_HandleStyle(SourceWindow, HandleStyle)
        Call Filter_Closer(SourceWindow, Closer)
        Call Filter_LockType(SourceWindow, LockType)
        Call Filter_CustodialLock(SourceWindow, CustodialLock)
        Call Filter_HandleColor(SourceWindow, HandleColor)
        Call Filter_HingeCoverColor(SourceWindow, HingeCoverColor)
        Call Filter_SecurityLockTiltTurn(SourceWindow, SecurityLock_TiltTurn)
        Call Filter_FrictionLimiterTiltTurn(SourceWindow, FrictionLimiter_TiltTurn)


        Call Filter_SashLimiterHopper(SourceWindow, SashLimiter_HoppUnit)
        Call Filter_HingeTypeQuestion(SourceWindow, HingeType)
        Call Filter_HingeColorQuestion(SourceWindow, HingeColor)

        Call Filter_ApplyHinges(SourceWindow, ApplyHinges)
        Call Filter_OverheadDoorHoldersStopsQuestion(SourceWindow, OverheadDoorHoldersStops)
        Call Filter_OverheadDoorHoldersStopsColorQuestion(SourceWindow, OverheadDoorHoldersStopsColor)

        Call Filter_NumberOfSpringHingesQuestion(SourceWindow, NumberOfSpringHinges)

        Call Filter_StileLocks(SourceWindow, StileLocks)
        Call Filter_StileLocksColor(SourceWindow, StileLocksColor)
        Call Filter_StileLocksHandleType(SourceWindow, StileLocksType)
        Call Filter_PullHandles(SourceWindow, PullHandle)
        Call Filter_PullHandlesColor(SourceWindow, PullHandleColor)
        ' The same Screen question goes through four routines in a row: this one, the CS one, the
        ' DR one (which also gets the Ultra and #144 screen questions) and the stand-alone
        ' component parts one. The last to run works on what the earlier three left.
        Call Filter_DHScreen(SourceWindow, Screen)
        Call Filter_CSScreen(SourceWindow, Screen)
        Call Filter_RecessedHeadLocation(SourceWindow, RetractableScreen)
        Call Filter_RetractableCover(SourceWindow, RetractableScreenSideCover)
        Call Filter_DRScreen(SourceWindow, Screen, UltraScreen, NyplexScreen)
        Call Filter_Screen_StandAloneComponentPartsScreen(SourceWindow, Screen)
        ' The screen track, receiver kit, mounting location, operation and division questions each
        ' have their own routine and run after the four Screen calls above.
        Call Filter_ScreenTrack(SourceWindow, ScreenTrack)
        Call Filter_ScreenReceiverKit(SourceWindow, ScreenReceiverKit)
        Call Filter_ScreenMountingLocation(SourceWindow, ScreenMountingLocation)
        Call Filter_ScreenOperation(SourceWindow, ScreenOperation)
        Call Filter_ScreenDivision(SourceWindow, ScreenDivision)
        ' Gets HardwareColor as a second question, after both the hardware color routine and the
        ' additional door handle color call have run.
        Call Filter_ScreenHardwareColor(SourceWindow, ScreenHardwareColor, HardwareColor)
        Call Filter_ScreenMeshType(SourceWindow, ScreenMeshType)
        Call Filter_ScreenHingePrep(SourceWindow, ScreenHingePrep)
        Call Filter_SwingScreenHardware(SourceWindow, SwingScreenHardware)
        Call Filter_ScreenAppliedQuestion(SourceWindow, ScreenApplied)
        Call Filter_PivotHardwarePrepQuestion(SourceWindow, PivotHardwarePrep)
        ' Pivot point location and its "Specify" follow-up are handled in one call, the same
        ' pattern as the window handle location.
        Call Filter_PivotPointLocationQuestion(SourceWindow, PivotPointLocation, SpecifyPivotPointLocation)
        ' First of two passes over astragal, astragal type and astragal margin cover. All three
        ' routines run again after the group-wide hide rules at the end of the method.
        Call Filter_Astragal(SourceWindow, Astragal)
        Call Filter_WithAstragal(SourceWindow, WithAstragal)
        Call Filter_AstragalType(SourceWindow, AstragalType)
        Call Filter_AstragalMarginCover(SourceWindow, AstragalSeal)
        Call Filter_BeveledPanelEdge(SourceWindow, Bevel)
        Call Filter_StrikePrepOnAstragal(SourceWindow, AstragalStrikePrep)
        Call Filter_CenterClosureSeal(SourceWindow, CenterClosureSeal)
        Call Filter_RadiusEdgePrep(SourceWindow, RadiusEdgePrep)
        Call Filter_TopFlushBolts(SourceWindow, TopFlushBolt)
        Call Filter_BottomFlushBolts(SourceWindow, BottomFlushBolt)
        Call Filter_StormWindowCombination(SourceWindow, StormWindowCombination)
        Call Filter_StormWindowInsertGlassType(SourceWindow, StormWindowGlassType)
        Call Filter_StormWindowMeshType(SourceWindow, StormWindowMeshType)
        Call Filter_DoorStrikeColorQuestion(SourceWindow, DoorStrikeColor)
        Call Filter_LockHeight(SourceWindow, LockHeight)
        Call Filter_Backset(SourceWindow, Backset)
        Call Filter_MeetingStileBrackets(SourceWindow, MeetingStileBracket)
        Call Filter_AuxiliarySecurityLockQuestion(SourceWindow, AuxiliarySecurityLock)
        Call Filter_CoastalHardware(SourceWindow, CoastalHardware)
        Call Filter_OperatingHardware(SourceWindow, OperatingHardware)
        Call Filter_LockingHardware(SourceWindow, LockingHardware)
        Call Filter_BypassHandle(SourceWindow, BypassHandle)
        ' Takes only the window. Like Lift_SlideHardwareforPanels further down, any question it
        ' works on is found inside the routine.
        Call Filter_LiftAndSlideHardware2021(SourceWindow)
        Call Filter_DoorEscutcheonPlate(SourceWindow, DoorEscutcheonPlate)
        ' The plain "Keyed Alike" question and "Keyed Alike to a different Sales Order" go
        ' together here. The approval cluster with the similar name is handled separately near the
        ' end.
        Call Filter_KeyedAlike(SourceWindow, KeyedAlikeQuestion, KeyedAlikeDifferentSalesOrder)
        Call Filter_RollerCatchFiltering(SourceWindow, RollerCatch)
        Call Filter_FlushBoltsColorFiltering(SourceWindow, FlushBoltsColor)
        ' Second call on the sash plough question, made without the product type text. It runs
        ' well after the earlier _Old call on the same question.
        Call Filter_SashPloughQuestion(SourceWindow, SashPlough)
        Call Filter_HandleLocation(SourceWindow, HandleLocation)
        Call Filter_FingerPull(SourceWindow, FingerPull)
        Call Filter_FingerPullPrimaryPanel(SourceWindow, FingerPullPrimary)
        Call Filter_FingerPullSecondaryPanel(SourceWindow, FingerPullSecondary)
        Call Filter_EdgePull(SourceWindow, EdgePull)
        Call Filter_EdgePullPrimaryPanel(SourceWindow, EdgePullPrimary)
        Call Filter_EdgePullSecondaryPanel(SourceWindow, EdgePullSecondary)
        Call Filter_CorrosionResistantRollers(SourceWindow, CorrosionResistantRollers)
        ' From here through the 90 degree gear box kits, each panel automation accessory question
        ' has its own routine. They run after the main Panel Automation call.
        Call Filter_PanelAutomation(SourceWindow, PanelAutomation)
        Call Filter_InteriorWallSwitchKits(SourceWindow, InteriorWallSwitchKit)
        Call Filter_ExteriorWallSwitchKits(SourceWindow, ExteriorWallSwitchKit)
        Call Filter_WirelessInteriorWallSwitchKits(SourceWindow, WirelessInteriorWallSwitchKit)
        Call Filter_WirelessExteriorWallSwitchKits(SourceWindow, WirelessExteriorWallSwitchKit)
        Call Filter_TouchScreensKits(SourceWindow, TouchScreenKit)
        Call Filter_ThinLineExteriorKeyPad(SourceWindow, ThinLineExteriorKeyPad)
        Call Filter_WirelessRemoteKits(SourceWindow, WirelessRemoteKit)
        Call Filter_PhoneTabletApp(SourceWindow, PhoneTabletApp)
        Call Filter_EyeBallSensorKits(SourceWindow, EyeBallSensorKit)
        Call Filter_OverheadMotionSensorKits(SourceWindow, OverheadMotionSensorKit)
        Call Filter_PanelAutomationExtendedWarranty(SourceWindow, PanelAutomationExtendedWarranty)
        Call Filter_PanelAutomationMotorType(SourceWindow, PanelAutomationMotorType)
        Call Filter_PanelAutomationInvertedMotorKits(SourceWindow, PanelAutomationInvertedMotorKits)
        Call Filter_PanelAutomation90DegreeGearBoxKits(SourceWindow, PanelAutomation90DegreeGearBoxKits)
        Call Filter_PanelCollection(SourceWindow, PanelCollection)
        Call Filter_HardwareKit(SourceWindow, HardwareKit)
        ' Takes only the window, like the other lift and slide hardware routine called earlier.
        Call Lift_SlideHardwareforPanels(SourceWindow)

        ' Only the "Nite Latch/Fall Protection" question is passed here, not the other "Nite Lock"
        ' question fetched above.
        Call Filter_NiteLatchQuestion(SourceWindow, Night_LatchFallprotection)
        Call Filter_WOCDQuestion(SourceWindow, WindowOpeningCD)
        Call Filter_SashLimiterQuestion(SourceWindow, SashLimiter)
        Call Filter_FixedSashQuestion(SourceWindow, FixedSash)
        Call Filter_FrictionStayQuestion(SourceWindow, FrictionStay)
        Call Filter_TopSashHandleQuestion(SourceWindow, TopSashHandle)
        Call Filter_PassThruQuestion(SourceWindow, PassThru)
        Call Filter_EgressHardwareQuestion(SourceWindow, EgressHardware)
        Call Filter_SnubberPrep(SourceWindow, SnubberPrep)
        Call Filter_CrankHandleLoose(SourceWindow, CrankHandleLoose)
        Call Filter_Jambliner(SourceWindow, Jambliner)
        Call Filter_WithJambliner(SourceWindow, WithJambliner)
        Call Filter_WithHeadAndSillTrack(SourceWindow, WithHeadSillTrack)
        Call Filter_SashLimitClipsQuestion(SourceWindow, SashLimitClips)
        Call Filter_HandleShippedLoose(SourceWindow, HandleLoose)
        Call Filter_CrankCoverandHandle(SourceWindow, CoverHandle)
        Call Filter_ChainAndPulleyColor(SourceWindow, ChainPulleyAndScrews)
        Call Filter_OgeeLugs(SourceWindow, OgeeLugs)
        Call Filter_TiltDepth(SourceWindow, TiltDepth)

        ' Runs alone between the window hardware accessory calls and the travel bag, class 5
        ' balance, construction door panel and panel stay calls.
        Call Filter_BottomRailWeatherstripProfile(SourceWindow, BottomRailWeatherStrip)

        Call Filter_TravelBag(SourceWindow, TravelBag)
        Call Filter_Class5Balance(SourceWindow, Class5Balance)
        Call Filter_IncludeConstructionDoorPanel(SourceWindow, ConsDoorPanel)
        Call Filter_PanelStay(SourceWindow, PanelStay)

        ' The custom-option routines get every question of their cluster in the order they were
        ' fetched: the option, its approval, approved by, comments, then any vendor questions, and
        ' the add-ons and lead time last. Reordering the arguments here, or in any routine's
        ' parameter list, would bind answers to the wrong questions.
        Call Filter_CustomLockQuestion(SourceWindow, CustomPrep, CustomPrepApproval, CustomPrepApprovedBy, _
        CustomPrepApprovalComments, CustomPrepVendor, CustomPrepVendorTemplate, CustomPrepQuoteFromVendor, _
        CustomPrepListAddOn, CustomPrepSBAddOn, CustomPrepVendorQuoteLeadTime)

        ' One of the seven-argument clusters with no vendor questions. The deadlock bore, edge
        ' bore, mortise and strike calls below have the same shape.
        Call Filter_CustomBoreQuestion(SourceWindow, CustomBore, CustomBoreApproval, CustomBoreApprovedBy, _
        CustomBoreApprovalComments, CustomBoreListAddOn, CustomBoreSBAddOn, CustomBoreVendorQuoteLeadTime)

        Call Filter_CustomDeadlockBoreQuestion(SourceWindow, CustomDeadlockBore, CustomDeadlockBoreApproval, _
        CustomDeadlockBoreApprovedBy, CustomDeadlockBoreApprovalComments, CustomDeadlockBoreListAddOn, _
        CustomDeadlockBoreSBAddOn, CustomDeadlockBoreVendorQuoteLeadTime)

        Call Filter_CustomEdgeBoreQuestion(SourceWindow, CustomEdgeBore, CustomEdgeBoreApproval, CustomEdgeBoreApprovedBy, _
        CustomEdgeBoreApprovalComments, CustomEdgeBoreListAddOn, CustomEdgeBoreSBAddOn, CustomEdgeBoreVendorQuoteLeadTime)

        Call Filter_CustomMortiseQuestion(SourceWindow, CustomMortise, CustomMortiseApproval, CustomMortiseApprovedBy, _
        CustomMortiseApprovalComments, CustomMortiseListAddOn, CustomMortiseSBAddOn, CustomMortiseVendorQuoteLeadTime)

        Call Filter_CustomStrikeQuestion(SourceWindow, CustomStrike, CustomStrikeApproval, CustomStrikeApprovedBy, _
        CustomStrikeApprovalComments, CustomStrikeListAddOn, CustomStrikeSBAddOn, CustomStrikeVendorQuoteLeadTime)

        ' The door handle, window handle, window escutcheon and door escutcheon clusters each pass
        ' an extra "Other Vendor" question, so these calls take eleven questions.
        Call Filter_CustomDoorHandleTypeQuestion(SourceWindow, CustomDoorHandleType, CustomDoorHandleTypeApproval, _
        CustomDoorHandleTypeApprovedBy, CustomDoorHandleTypeApprovalComments, CustomDoorHandleTypeVendor, _
        CustomDoorHandleTypeOtherVendor, CustomDoorHandleTypeVendorPart, CustomDoorHandleTypeQuoteFromVendor, _
        CustomDoorHandleTypeListAddOn, CustomDoorHandleTypeSBAddOn, CustomDoorHandleTypeVendorQuoteLeadTime)

        Call Filter_CustomWindowHandleTypeQuestion(SourceWindow, CustomWindowHandleType, CustomWindowHandleTypeApproval, _
        CustomWindowHandleTypeApprovedBy, CustomWindowHandleTypeApprovalComments, CustomWindowHandleTypeVendor, _
        CustomWindowHandleTypeOtherVendor, CustomWindowHandleTypeVendorPart, CustomWindowHandleTypeQuoteFromVendor, _
        CustomWindowHandleTypeListAddOn, CustomWindowHandleTypeSBAddOn, CustomWindowHandleTypeVendorQuoteLeadTime)

        Call Filter_CustomWindowEscutcheonPlateQuestion(SourceWindow, CustomWinEscutcheonPlate, CustomWinEscutcheonPlateApproval, _
        CustomWinEscutcheonPlateApprovedBy, CustomWinEscutcheonPlateApprovalComments, CustomWinEscutcheonPlateVendor, _
        CustomWinEscutcheonPlateOtherVendor, CustomWinEscutcheonPlateVendorPart, CustomWinEscutcheonPlateQuoteFromVendor, _
        CustomWinEscutcheonPlateListAddOn, CustomWinEscutcheonPlateSBAddOn, CustomWinEscutcheonPlateVendorQuoteLeadTime)

        Call Filter_CustomDoorEscutcheonPlateQuestion(SourceWindow, CustomDoorEscutcheonPlate, CustomDoorEscutcheonPlateApproval, _
        CustomDoorEscutcheonPlateApprovedBy, CustomDoorEscutcheonPlateApprovalComments, CustomDoorEscutcheonPlateVendor, _
        CustomDoorEscutcheonPlateOtherVendor, CustomDoorEscutcheonPlateVendorPart, CustomDoorEscutcheonPlateQuoteFromVendor, _
        CustomDoorEscutcheonPlateListAddOn, CustomDoorEscutcheonPlateSBAddOn, CustomDoorEscutcheonPlateVendorQuoteLeadTime)

        ' The hardware color, hinges, hinge color and sash lift handle color clusters have a
        ' vendor and vendor part but no "Other Vendor", so these calls take ten questions.
        Call Filter_CustomHardwareColorQuestion(SourceWindow, CustomHardwareColor, CustomHardwareColorApproval, _
        CustomHardwareColorApprovedBy, CustomHardwareColorApprovalComments, CustomHardwareColorVendor, _
        CustomHardwareColorVendorPart, CustomHardwareColorQuoteFromVendor, CustomHardwareColorListAddOn, _
        CustomHardwareColorSBAddOn, CustomHardwareColorVendorQuoteLeadTime)

        Call Filter_CustomHingesQuestion(SourceWindow, CustomHinges, CustomHingesApproval, CustomHingesApprovedBy, _
        CustomHingesApprovalComments, CustomHingesVendor, CustomHingesVendorPart, CustomHingesQuoteFromVendor, _
        CustomHingesListAddOn, CustomHingesSBAddOn, CustomHingesVendorQuoteLeadTime)

        Call Filter_CustomHingeColorQuestion(SourceWindow, CustomHingeColor, CustomHingeColorApproval, _
        CustomHingeColorApprovedBy, CustomHingeColorApprovalComments, CustomHingeColorVendor, _
        CustomHingeColorVendorPart, CustomHingeColorQuoteFromVendor, CustomHingeColorListAddOn, _
        CustomHingeColorSBAddOn, CustomHingeColorVendorQuoteLeadTime)

        Call Filter_CustomSashLiftHandleColorQuestion(SourceWindow, CustomSashLiftHandleColor, _
        CustomSashLiftHandleColorApproval, CustomSashLiftHandleColorApprovedBy, CustomSashLiftHandleColorApprovalComments, _
        CustomSashLiftHandleColorVendor, CustomSashLiftHandleColorVendorPart, CustomSashLiftHandleColorQuoteFromVendor, _
        CustomSashLiftHandleColorListAddOn, CustomSashLiftHandleColorSBAddOn, CustomSashLiftHandleColorVendorQuoteLeadTime)

        ' This storm window glass type cluster and the screen mesh cluster below have a vendor but
        ' no vendor part, so these calls take nine questions.
        Call Filter_CustomStormWindowGlassTypeQuestion(SourceWindow, CustomComboGlType, CustomComboGlTypeApproval, _
        CustomComboGlTypeApprovedBy, CustomComboGlTypeApprovalComments, CustomComboGlTypeVendor, _
        CustomComboGlTypeQuoteFromVendor, CustomComboGlTypeListAddOn, _
        CustomComboGlTypeSBAddOn, CustomComboGlTypeVendorLeadTime)

        Call Filter_CustomScreenMeshQuestion(SourceWindow, CustomScreenMesh, _
            CustomScreenMeshApproval, CustomScreenMeshApprovedBy, _
            CustomScreenMeshApprovalComments, CustomScreenMeshVendor, _
            CustomScreenMeshQuoteFromVendor, CustomScreenMeshListAddOn, _
            CustomScreenMeshSBAddOn, CustomScreenMeshVendorQuoteLeadTime)

        ' Last per-question routine before the group-wide hide rules. Its arguments come in a
        ' different order from the lookups: approved by, then sales order, then comments.
        Call Filter_KeyedAlikeApproval(SourceWindow, KeyedAlike, KeyedAlikeApprovedBy, KeyedAlikeSalesOrder, KeyedAlikeComments)

        ' Visual Basic's Or does not short-circuit, so all six shared checks run on every window
        ' even once one returns True. If any is True, the hide below runs after every routine
        ' above and overrides whatever they made visible.
        If CSSharedFunctions.CC_IsOtherMilenixItem(SourceWindow) Or CSSharedFunctions.CC_IsOtherMilenixPart(SourceWindow) Or CSSharedFunctions.CC_IsCustomUnit(SourceWindow) Or CSSharedFunctions.CC_IsTestItem(SourceWindow) Or CSSharedFunctions.CC_IsOtherShape(SourceWindow) Or CSSharedFunctions.CC_IsSpecialOrderItem(SourceWindow) Then
            ' Applies to the whole group, so it also covers the two description questions handled
            ' just below.
            CCQGroup.HideAllQuestions()
        End If
        ' A window of this kind was already hidden by the check above. Setting these two questions
        ' visible afterwards leaves them as the only ones the earlier hide does not cover.
        If CSSharedFunctions.CC_IsOtherShape(SourceWindow) Then
            ' These two description keys are not fetched with the rest, so each lookup is tested
            ' for Nothing before use. A group without one of them just skips that line.
            If Not CCQGroup.Questions("Other Hardware-Accessories Description") Is Nothing Then CCQGroup.Questions("Other Hardware-Accessories Description").Visible = True
            If Not CCQGroup.Questions("Other Screen-Combo Description") Is Nothing Then CCQGroup.Questions("Other Screen-Combo Description").Visible = True
        End If

        ' Reads the current back-end value of "Unit Type" in the "Unit" group. Below it is
        ' compared only with "Glass Only", "Grille Only" and "Frame Only".
        Dim BaseCurrentBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        ' Reads the current back-end value of "Hinging" from the same group. Below it is compared
        ' only with "FF" and "Stationary".
        Dim CurrentBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' Stored as the text of the Boolean result ("True" or "False"). The later comparisons
        ' against True turn it back into a Boolean, so a True result matches.
        Dim IsSlidingDoor As String = CType(CSSharedFunctions.CC_IsSlidingDoor(SourceWindow), System.String)
        Dim IsVivante As String = CType(CSSharedFunctions.CC_IsVivante(SourceWindow), System.String)
        ' Kept as a real Boolean, unlike the two text copies above. It is used only in the last
        ' hide rule.
        Dim IsCornerSection As Boolean = CSSharedFunctions.CC_IsCornerSection(SourceWindow)

        ' And binds tighter than Or, and = tighter than And, so the group is hidden when
        ' CC_IsAllStat is True unless the window is lift and slide but not VistaLuxeAL, or is
        ' multi-slide. Example: an all-stat multi-slide window makes the bracket True, Not turns
        ' it False, and the remaining rules are checked instead.
        If CSSharedFunctions.CC_IsAllStat(SourceWindow) And Not (CSSharedFunctions.CC_IsLiftandSlide(SourceWindow) And CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow) = False Or CSSharedFunctions.CC_IsMultiSlide(SourceWindow)) Then
            CCQGroup.HideAllQuestions()
        ElseIf CSSharedFunctions.CC_IsTransom(SourceWindow) Or CSSharedFunctions.CC_IsVistaLuxeDirectSet(SourceWindow) Or CSSharedFunctions.CC_IsForgentDirectSet(SourceWindow) Or CSSharedFunctions.CC_IsVivanteDirectSet(SourceWindow) Or CSSharedFunctions.CC_Is4500Fixed(SourceWindow) Then
            CCQGroup.HideAllQuestions()
        ElseIf CSSharedFunctions.CC_IsStatSash(SourceWindow) Then
            ' A window that fails the earlier all-stat rule can still be hidden here by this
            ' separate check.
            CCQGroup.HideAllQuestions()

        ElseIf ProductType = "Sash Set" Or ProductType = "Direct Set" Or ProductType = "SingleSlidingDoor" Or IsSlidingDoor = True And ProductType = "StileAndRailDoor" Then
            CCQGroup.HideAllQuestions()


        ElseIf BaseCurrentBackendValue = "Glass Only" Or BaseCurrentBackendValue = "Grille Only" Then 'WR5402 Hide Hardware filter for Glass Only
            CCQGroup.HideAllQuestions()
        ElseIf BaseCurrentBackendValue = "Frame Only" And IsSlidingDoor = True And CSSharedFunctions.CC_IsVinyl(SourceWindow) Then  '9932 Hide Hardware filter for Vinyl Sliding Doors Frame only
            CCQGroup.HideAllQuestions()
        ElseIf (ProductType = "DoubleSlidingDoor" Or IsSlidingDoor = True And ProductType = "DoubleStileAndRailDoor") And CurrentBackendValue = "FF" Then
            CCQGroup.HideAllQuestions()
        ElseIf IsVivante = True And CurrentBackendValue = "Stationary" Then
            CCQGroup.HideAllQuestions()
        ElseIf IsCornerSection = True And CSSharedFunctions.CC_IsMultiSlide(SourceWindow) = False Then
            CCQGroup.HideAllQuestions()
        End If

        ' These five routines run after every group-wide hide, so whatever they set stays. Mantel
        ' and dentil shelf are filtered only here, while the three astragal routines run for the
        ' second time.
        Call Filter_Mantel(SourceWindow, Mantel)
        Call Filter_DentilShelf(SourceWindow, DentilShelf)
        ' Repeats the astragal calls made in the main sequence. This second pass means their
        ' outcome, not a blanket hide, decides these three questions on windows caught by the
        ' rules above.
        Call Filter_Astragal(SourceWindow, Astragal)
        Call Filter_AstragalType(SourceWindow, AstragalType)
        Call Filter_AstragalMarginCover(SourceWindow, AstragalSeal)
    End Sub

End Class
