' Filters a unit window's questions. It first climbs to the top-most window, then looks up the
' question groups and questions by their exact display names and passes them to a long series of
' filter helpers, most of which receive that top window. The early calls handle the pet-portal
' questions, the catalog, production dates, Operation, and the general unit, display, panel,
' lineal-bulk and architectural-detail questions. Later blocks handle special window kinds:
' stand-alone component parts, aluminum and vinyl extrusions, other items and shapes, other parts,
' special orders, custom units and test items. Most of these blocks hide the Unit group and
' re-show only their own questions. Because the steps share question objects, and some locals are
' rebound to other groups' questions, a later step can override an earlier one, so call order is
' part of the behaviour.
Imports WeltaRia
Imports TormeVex
Imports System.Math

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

    'this is the entry point function for unit question filtering
    Public Sub QuestionFilters_Unit(ByVal SourceWindow As AWindow)
        
#Region " -- Dimension, Control, Object and Variable Declarations -- "

        'dimension the window object
        Dim WindowObject As Window = SourceWindow
        'get the cap window
        While Not WindowObject.ParentWindow Is Nothing
            ' Walk up to the top-most window. All question groups except qgItem are read from it,
            ' so a sub-window is filtered with the answers of the unit it belongs to.
            WindowObject = WindowObject.ParentWindow
        End While

        'declare the question group objects
        Dim qgDisplay As QuestionGroup = WindowObject.QuestionGroups("Display")
        ' Unit is the group that most later blocks clear with HideAllQuestions before re-showing
        ' their own questions. Its questions are looked up once here, so those later blocks still
        ' work on these same objects after the group has been hidden.
        Dim qgUnit As QuestionGroup = WindowObject.QuestionGroups("Unit")
        ' Lineal-Bulk Parts is one of the five groups the existence check requires. Its nine
        ' questions are only passed to the lineal-bulk filters, and two of them go to the
        ' component part filters a second time near the end.
        Dim qgLinealPart As QuestionGroup = WindowObject.QuestionGroups("Lineal-Bulk Parts")
        ' qgItem comes from the source window, not the top window, and can be Nothing. It is not
        ' part of the existence check below; its stile and rail questions are guarded by their own
        ' check further down.
        Dim qgItem As QuestionGroup = SourceWindow.QuestionGroups("Unit")
        ' Both pet-portal groups are required by the existence check below. A window lacking
        ' either one gets no unit filtering at all, not just no pet-portal filtering.
        Dim qgMyQPetPortal As QuestionGroup = WindowObject.QuestionGroups("myQ Pet Portal")
        ' The site verification group's questions feed FiltermyQPetPortalSiteVerification. The
        ' Operation step further down reads how the door is hung from a group of this same name on
        ' the top window.
        Dim qgMyQPetPortalSiteVerification As QuestionGroup = WindowObject.QuestionGroups("myQ Pet Portal Site Verification")

        'make sure needed question groups exist
        If qgUnit Is Nothing Or qgLinealPart Is Nothing Or qgDisplay Is Nothing Or qgMyQPetPortal Is Nothing Or qgMyQPetPortalSiteVerification Is Nothing Then Exit Sub

        'get product type credentials
        Dim strProductType As String = WindowObject.ProductType.ToString
        ' The series name is passed to many filters below. The other-shape and custom-unit blocks
        ' also compare it with one exact series literal, so it must be the plain series text for
        ' those comparisons to match.
        Dim strProductSeries As String = WindowObject.SeriesName.ToString
        ' The base product type is used only by FilterModelFromTable, together with the product
        ' type and the series.
        Dim strBaseProductType As String = WindowObject.BaseProductType.ToString

        'get the number of panels in the unit
        Dim intNumFillerPanels As Single
        ' The panel count stays 0 when the window has no parent windowset, or the windowset has no
        ' "Number of Panels Wide" question. Every filter below that takes intNumFillerPanels then
        ' receives 0. It is a Single despite its name and holds the value as read.
        If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            ' For example, a windowset whose Number of Panels Wide answer holds 4 gives 4 here.
            ' That value then reaches the vintage, model, pocket, sill, hinging, sash material,
            ' sash hinging and sash operation filters, as well as the stacking, stationary,
            ' floating, left-panel and right-panel filters.
            intNumFillerPanels = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        'display unit questions
        Dim qSeriesOfUnit As Question = qgUnit.Questions("Model")
        Dim qSashMaterial As Question = qgUnit.Questions("Sash Material")
        Dim qRadiusBlindStopCasing As Question = qgUnit.Questions("Radius Blind Stop/Casing")
        Dim qWhichPanelStyles As Question = qgUnit.Questions("Which Panel Styles")
        Dim qPanelType As Question = qgUnit.Questions("Panel Type")
        Dim qPanelGrain As Question = qgUnit.Questions("Panel Grain")
        Dim qPanelWithGlass As Question = qgUnit.Questions("Panel with Glass")
        Dim qDecorativeGlassDesign As Question = qgUnit.Questions("Decorative Glass Design")
        Dim qPanelStyle As Question = qgUnit.Questions("Panel Style")
        Dim qSashConstruction As Question = qgUnit.Questions("Sash Construction")
        Dim qFixedPanelGlazingBead As Question = qgUnit.Questions("Fixed Panel Glazing Bead")
        Dim qPanelSticking As Question = qgUnit.Questions("Panel Sticking")
        Dim qPanelProfile As Question = qgUnit.Questions("Panel Profile")
        Dim qPanelGroove As Question = qgUnit.Questions("Panel Groove")
        Dim qPanelGrooveDirection As Question = qgUnit.Questions("Panel Groove Direction")
        Dim qRaisedMoulding As Question = qgUnit.Questions("Raised Moulding")
        Dim qPanelThickness As Question = qgUnit.Questions("Panel Thickness")
        Dim qFrameThickness As Question = qgUnit.Questions("Frame Thickness")
        Dim qSashStyle As Question = qgUnit.Questions("Sash Style")
        Dim qFrameStyle As Question = qgUnit.Questions("Frame Style")
        Dim qBasicJambProfile As Question = qgUnit.Questions("Basic Jamb Profile")
        Dim qStopProfile As Question = qgUnit.Questions("Stop Profile")
        ' Operation is touched by three steps in this order: the swinging-door-transom hide, the
        ' folding door or window validation, and the site-hung answer for CC_IsCGImyQ windows.
        ' FilterReverseOperation, which runs after them, receives the separate Reverse Operation
        ' question.
        Dim qOperation As Question = qgUnit.Questions("Operation")
        Dim qPocket As Question = qgUnit.Questions("Pocket")
        Dim qBaseFrameSill As Question = qgUnit.Questions("Base Frame/Sill")
        Dim qSillType As Question = qgUnit.Questions("Sill Type")
        ' The doubled quote inside the literal stands for a single inch mark in the question name,
        ' so the name looked up ends in 1/2" each) exactly.
        Dim qNumberOfInteriorFlushExtensions As Question = qgUnit.Questions("Number of Interior Flush Extensions (1/2"" each)")
        Dim qCladProfile As Question = qgUnit.Questions("Clad Profile")
        Dim qInvertedUnit As Question = qgUnit.Questions("Inverted Unit")
        Dim qFireRating As Question = qgUnit.Questions("Fire Rating")
        Dim qProduction As Question = qgUnit.Questions("Production")
        Dim qMonthProduced As Question = qgUnit.Questions("Month Produced")
        Dim qYearProduced As Question = qgUnit.Questions("Year Produced")
        Dim qVintage As Question = qgUnit.Questions("Vintage")
        Dim qConstructionType As Question = qgUnit.Questions("Construction Type")
        Dim qFrameType As Question = qgUnit.Questions("Frame Type")
        Dim qProfile As Question = qgUnit.Questions("Profile")
        ' FilterHinging filters this with the series and the panel count, and it is hidden again
        ' near the end for stand-alone wood parts. It is not the site verification hinging
        ' question that goes to the pet-portal filter.
        Dim qHinging As Question = qgUnit.Questions("Hinging")
        ' The three hinging approval questions go together to FilterHingingApproval. That call
        ' runs after FilterHinging and after the transom and sidelite filters.
        Dim qHingingApproval As Question = qgUnit.Questions("Hinging Approval")
        Dim qHingingApprovedBy As Question = qgUnit.Questions("Hinging Approved By")
        Dim qHingingApprovedComments As Question = qgUnit.Questions("Hinging Approved Comments")
        Dim qShipInteriorStopsLoose As Question = qgUnit.Questions("Ship Interior Stops Loose")
        Dim qSidelitesOperation As Question = qgUnit.Questions("Sidelite Operation")
        Dim qSashOnlyHingingReference As Question = qgUnit.Questions("Sash Only Hinging Reference")
        Dim qTransomForWhichDoorHinging As Question = qgUnit.Questions("Transom for Which Door Hinging")
        Dim qTransomforWhichDoor As Question = qgUnit.Questions("Transom for Which Door")
        Dim qSidelitesforWhichDoor As Question = qgUnit.Questions("Sidelite for Which Door")
        Dim qCenterPicture As Question = qgUnit.Questions("Center Picture")
        Dim qNumberOfSashInTransomFrame As Question = qgUnit.Questions("Number of Sash in Transom Frame")
        Dim qTotalNumOfTracks As Question = qgUnit.Questions("Total Number of Tracks")
        Dim qNumOfContTracks As Question = qgUnit.Questions("Number of Continuous Tracks")
        Dim qNumOfLHTracks As Question = qgUnit.Questions("Number of LH Tracks")
        Dim qNumOfRHTracks As Question = qgUnit.Questions("Number of RH Tracks")
        Dim qFrameAssembly As Question = qgUnit.Questions("Frame Assembly")
        Dim qUnitPackage As Question = qgUnit.Questions("Unit Package")
        ' Unit Notes Add-on is referenced directly only in the three notes blocks. Each of them
        ' makes it visible when Additional Unit Notes is exactly Yes.
        Dim qUnitNotesAddOn As Question = qgUnit.Questions("Unit Notes Add-on")
        Dim qSubUnitType As Question = qgUnit.Questions("Sub Unit Type")
        Dim qFactoryInstallIntoAnotherLine As Question = qgUnit.Questions("Factory Install Into Another Line")
        Dim qWhichLinetoInstall As Question = qgUnit.Questions("Which Line to Install")
        ' Component Part Type is filtered by FilterComponentPartType late in the method, after the
        ' stand-alone and extrusion blocks and the PTAC step.
        Dim qCompPartType As Question = qgUnit.Questions("Component Part Type")
        Dim qComponentPart As Question = qgUnit.Questions("Component Part")
        Dim qWhichPiece As Question = qgUnit.Questions("Which Piece")
        Dim qReverseOperation As Question = qgUnit.Questions("Reverse Operation")
        ' As with the flush extensions name, the doubled quote makes the looked-up name begin with
        ' 12 followed by an inch mark.
        Dim q12BottomRail As Question = qgUnit.Questions("12"" Bottom Rail")
        Dim qShipSashLoose As Question = qgUnit.Questions("Ship Sash Loose")
        ' Both Sash Stationary and Ship Sash Loose are filtered one after the other, after the
        ' lineal-bulk filters and before the architectural detail filters.
        Dim qBothSashStationary As Question = qgUnit.Questions("Both Sash Stationary")
        'display group questions
        Dim qSeriesOfDisplayUnit As Question = qgDisplay.Questions("Series of Unit")
        ' FilterGenerationDisplay filters the display unit's series and type together. After it
        ' come FilterDisplayUnit, FilterColorScheme and the custom color scheme call, each with
        ' its own questions.
        Dim qTypeOfDisplayUnit As Question = qgDisplay.Questions("Type of Unit")
        Dim qDisplayUnit As Question = qgDisplay.Questions("Display Unit")
        Dim qColorScheme As Question = qgDisplay.Questions("Color Scheme")
        Dim qCustomColorScheme As Question = qgDisplay.Questions("Custom Color Scheme")
        ' The custom color scheme set, from the scheme itself through the vendor lead time, goes
        ' in one call to FilterCustomColorScheme, which runs right after FilterColorScheme.
        Dim qCustomColorSchemeApproval As Question = qgDisplay.Questions("Custom Color Scheme Approval")
        Dim qCustomColorSchemeApprovedBy As Question = qgDisplay.Questions("Custom Color Scheme Approved By")
        Dim qCustomColorSchemeApprovalComments As Question = qgDisplay.Questions("Custom Color Scheme Approval Comments")
        Dim qCustomColorSchemeVendor As Question = qgDisplay.Questions("Custom Color Scheme Vendor")
        Dim qCustomColorSchemeQuoteFromVendor As Question = qgDisplay.Questions("Custom Color Scheme Quote# from Vendor")
        Dim qCustomColorSchemeUnit1 As Question = qgDisplay.Questions("Custom Color Scheme Unit 1")
        Dim qCustomColorSchemeUnit2 As Question = qgDisplay.Questions("Custom Color Scheme Unit 2")
        Dim qCustomColorSchemeUnit3 As Question = qgDisplay.Questions("Custom Color Scheme Unit 3")
        Dim qCustomColorSchemeVendorQuoteLeadTime As Question = qgDisplay.Questions("Custom Color Scheme Vendor Quote LeadTime Days")
        Dim qShowRoomDisplay As Question = qgDisplay.Questions("Show Room Display")
        Dim qDisplayUnitAddOn As Question = qgDisplay.Questions("Display Unit Add-On")
        'shared questions
        Dim qExtendedLeadtimeGroup As Question = qgUnit.Questions("Extended Leadtime Group")
        ' All these shared panel questions except Primary Panel are filtered with the panel count
        ' read from the windowset. FilterPrimaryPanel receives only the window and its question.
        Dim qStackingDirection As Question = qgUnit.Questions("Stacking Direction")
        Dim qStationaryPanels As Question = qgUnit.Questions("Stationary Panels")
        Dim qFloatingPanels As Question = qgUnit.Questions("Floating Panels")
        Dim qNumberOfLeftPanels As Question = qgUnit.Questions("Number of Left Panels")
        Dim qNumberOfRightPanels As Question = qgUnit.Questions("Number of Right Panels")
        Dim qPrimaryPanel As Question = qgUnit.Questions("Primary Panel")
        'item qestions
        Dim qCatalog As Question = qgUnit.Questions("Catalog")
        ' Kit Quantity, Component Part Sub Unit and Complete Kit are filtered only inside the
        ' block gated by RunComponentPartFilteringForWindow near the end.
        Dim qKitQty As Question = qgUnit.Questions("Kit Quantity")
        Dim qComponentPartSubUnit As Question = qgUnit.Questions("Component Part Sub Unit")
        Dim qCompleteKit As Question = qgUnit.Questions("Complete Kit")
        Dim qModifyWindowStilesAndRails As Question = qgUnit.Questions("Modify Window Stiles and Rails")
        ' This question goes to FilterUnitMulledtoRadiusUnit, which runs right after the fire
        ' rating filter.
        Dim qUnitMulledtoRadiusUnit As Question = qgUnit.Questions("Unit being mulled to a Radius Unit")
        ' FilterCustomPanelStyle receives the custom panel style set. It runs after the stile and
        ' rail block whether or not that block ran, because it sits outside the qgItem check.
        Dim qCustomPanelStyle As Question = qgUnit.Questions("Custom Panel Style")
        Dim qCustomPanelStyleApproval As Question = qgUnit.Questions("Custom Panel Style Approval")
        Dim qCustomPanelStyleApprovedBy As Question = qgUnit.Questions("Custom Panel Style Approved By")
        Dim qCustomPanelStyleApprovalComments As Question = qgUnit.Questions("Custom Panel Style Approval Comments")
        Dim qCustomPanelStyleVendor As Question = qgUnit.Questions("Custom Panel Style Vendor")
        Dim qCustomPanelStyleQuoteFromVendor As Question = qgUnit.Questions("Custom Panel Style Quote# from Vendor")
        Dim qCustomPanelStyleListAddon As Question = qgUnit.Questions("Custom Panel Style List Add-on")
        Dim qCustomPanelStyleShippingSetupListAddon As Question = qgUnit.Questions("Custom Panel Style Shipping/Setup List Add-on")
        Dim qCustomPanelStyleMilenixVendorQuoteLeadTime As Question = qgUnit.Questions("Custom Pnl Style Milenix Vendor Quote LeadTime Days")
        ' The other component questions are filtered by FilterOtherComponentQuestion and
        ' FilterOtherComponentApproval. Both calls run only inside the
        ' RunComponentPartFilteringForWindow block.
        Dim qOtherComponentPartNumber As Question = qgUnit.Questions("Other Component Part Number (If Available)")
        Dim qOtherComponentDescription As Question = qgUnit.Questions("Other Component Description (Required)")
        Dim qOtherComponentTypeOfPart As Question = qgUnit.Questions("Other Component Type of Part")
        Dim qExteriorFinishandColor As Question = qgUnit.Questions("Exterior Finish and Color")
        Dim qInteriorFinishandColor As Question = qgUnit.Questions("Interior Finish and Color")
        Dim qComponentSpecies As Question = qgUnit.Questions("Component Species")
        Dim qComponentFingerJoints As Question = qgUnit.Questions("Component Fingerjoints")
        Dim qComponentLength As Question = qgUnit.Questions("Component Length")
        Dim qAdditionalInformation As Question = qgUnit.Questions("Additional Information")
        Dim qOtherComponentApproval As Question = qgUnit.Questions("Other Component Approval")
        Dim qOtherComponentApprovedBy As Question = qgUnit.Questions("Other Component Approved By")
        Dim qOtherComponentApprovalComments As Question = qgUnit.Questions("Other Component Approval Comments")
        Dim qOtherComponentListAddOn As Question = qgUnit.Questions("Other Component List Add-On")
        Dim qOtherComponentShippingSetuplistAddOn As Question = qgUnit.Questions("Other Component Shipping/Setup List Add-on")
        Dim qOtherComponentMilenixVendorQuoteLeadTime As Question = qgUnit.Questions("Other Component Milenix Vendor Quote Lead Time(Days)")
        ' The package question and its five detail questions go to
        ' FilterArchitecturalDetailPackage. Each detail then has its own custom set, filtered by a
        ' separate call further down.
        Dim qArchitecturalDetailPackage As Question = qgUnit.Questions("Architectural Detail Package")
        Dim qExteriorStickingArchitecturalDetail As Question = qgUnit.Questions("Exterior Sticking Architectural Detail")
        Dim qGlazingBeadArchitecturalDetail As Question = qgUnit.Questions("Glazing Bead Architectural Detail")
        Dim qInteriorStopsArchitecturalDetail As Question = qgUnit.Questions("Interior Stops Architectural Detail")
        Dim qInteriorMullCasingArchitecturalDetail As Question = qgUnit.Questions("Interior Mull Casing Architectural Detail")
        Dim qAstragalArchitecturalDetail As Question = qgUnit.Questions("Astragal Architectural Detail")
        Dim qCustomExtStickingArchitectDetailDesc As Question = qgUnit.Questions("Custom Ext Sticking Architect Detail Desc")
        Dim qCustomExtStickingArchitDetailApproval As Question = qgUnit.Questions("Custom Ext Sticking Architectural Detail Approval")
        Dim qCustomExtStickingArchitectDetailApprovedBy As Question = qgUnit.Questions("Custom Ext Sticking Architect Detail Approved By")
        Dim qCustExtStickArchitectDetailApprovalComments As Question = qgUnit.Questions("Cust Ext Sticking Architect Detail Appvl Comments")
        Dim qCustomExtStickingArchitDetailListAddon As Question = qgUnit.Questions("Custom Ext Sticking Architect Detail List Add-on")
        Dim qCustExtStickArchitDetailShipSetListAddon As Question = qgUnit.Questions("Cust Ext Stick Archit Detail Ship/Set List Add-on")
        Dim qCustomGlazingBeadArchitectDetailDesc As Question = qgUnit.Questions("Custom Glazing Bead Architect Detail Desc")
        Dim qCustomGlazingBeadArchitDetailApproval As Question = qgUnit.Questions("Custom Glazing Bead Architectural Detail Approval")
        Dim qCustomGlazingBeadArchitectDetailApprovedBy As Question = qgUnit.Questions("Custom Glazing Bead Architect Detail Approved By")
        Dim qCustGlazingBeadArchitectDetailApprovalComments As Question = qgUnit.Questions("Cust Glazing Bead Architect Detail Appvl Comments")
        Dim qCustomGlazingBeadArchitDetailListAddon As Question = qgUnit.Questions("Custom Glazing Bead Architect Detail List Add-on")
        Dim qCustGlazBeadArchitDetailShipSetListAddon As Question = qgUnit.Questions("Cust Glaz Bead Archit Detail Ship/Set List Add-on")
        Dim qCustomIntStopsArchitectDetailDesc As Question = qgUnit.Questions("Custom Int Stops Architectural Detail Desc")
        Dim qCustomIntStopsArchitDetailApproval As Question = qgUnit.Questions("Custom Int Stops Architectural Detail Approval")
        Dim qCustomIntStopsArchitDetailApprovedBy As Question = qgUnit.Questions("Custom Int Stops Architectural Detail Approved By")
        Dim qCustIntStopsArchitectDetailApprovalComments As Question = qgUnit.Questions("Cust Int Stops Architect Detail Approval Comments")
        Dim qCustInteriorStopsArchitectDetailAddon As Question = qgUnit.Questions("Cust Interior Stops Architect Detail List Add-on")
        Dim qCustIntStopArchitectDetailShipSetListAddon As Question = qgUnit.Questions("Cust Int Stop Architect Detail Ship/Set List Addon")
        Dim qCustomIntMullArchitectDetailDesc As Question = qgUnit.Questions("Custom Int Mull Architectural Detail Description")
        Dim qCustomIntMullArchitDetailApproval As Question = qgUnit.Questions("Custom Int Mull Architectural Detail Approval")
        Dim qCustomIntMullArchitDetailApprovedBy As Question = qgUnit.Questions("Custom Int Mull Architectural Detail Approved By")
        Dim qCustIntMullArchitectDetailApprovalComments As Question = qgUnit.Questions("Cust Int Mull Architect Detail Approval Comments")
        Dim qCustInteriorMullArchitectDetailAddon As Question = qgUnit.Questions("Cust Interior Mull Architect Detail List Add-on")
        Dim qCustIntMullArchitDetailShipSetListAddon As Question = qgUnit.Questions("Cust Int Mull Architect Detail Ship/Set List Addon")
        Dim qCustomAstragalArchitDetailDesc As Question = qgUnit.Questions("Custom Astragal Architectural Detail Description")
        Dim qCustomAstragalArchitDetailApproval As Question = qgUnit.Questions("Custom Astragal Architectural Detail Approval")
        Dim qCustomAstragalArchitDetailApprovedBy As Question = qgUnit.Questions("Custom Astragal Architectural Detail Approved By")
        Dim qCustAstragalArchitDetailApprovalComments As Question = qgUnit.Questions("Custom Astragal Architect Detail Approval Comments")
        Dim qCustomAstragalArchitectDetailAddon As Question = qgUnit.Questions("Custom Astragal Architectural Detail List Add-on")
        Dim qCustAstragalArchitectDetailShipSetListAddon As Question = qgUnit.Questions("Cust Astragal Architect Detail Ship/Set List Addon")
        ' FilterUnitNotesApproval filters these notes approval questions. The stand-alone and
        ' extrusion blocks later show parts of the same set again from the notes answers.
        Dim qUnitNotesApproval As Question = qgUnit.Questions("Unit Notes Approval")
        Dim qUnitNotesApprovedBy As Question = qgUnit.Questions("Unit Notes Approved By")
        Dim qUnitNotesApprovalComments As Question = qgUnit.Questions("Unit Notes Approval Comments")
        Dim qUnitNotesVendor As Question = qgUnit.Questions("Unit Notes Vendor")
        Dim qUnitNotesQuoteFromVendor As Question = qgUnit.Questions("Unit Notes Quote# from Vendor")
        Dim qUnitNotesMilenixVendorQuoteLeadTime As Question = qgUnit.Questions("Unit Notes Milenix Vendor Quote Lead Time (Days)")
        ' SetDisplayUnitsHelper receives this question and only ever makes it visible, and only
        ' when both the dev-server check and the display-units flag are true. It runs early, so
        ' any later HideAllQuestions on the Unit group comes after it.
        Dim qDisplayUnitsHelper As Question = qgUnit.Questions("Display Units Helper")
        ' SetQuickCodesHelper handles this question as the very last step. It shows the question
        ' only when both the dev-server check and the quick-codes flag are true, and it comes
        ' after every HideAllQuestions call on the Unit group.
        Dim qQuickCodesHelper As Question = qgUnit.Questions("Quick Codes Helper")
        'lineal-bulk questions
        Dim qTypeOfPart As Question = qgLinealPart.Questions("Type of Part")
        ' These lineal-bulk questions are each filtered by their own call, in the same order as
        ' they are declared here.
        Dim qPaintColor As Question = qgLinealPart.Questions("Paint Color")
        Dim qTypeOfScrew As Question = qgLinealPart.Questions("Type of Screw")
        Dim qTypeOfWeatherstrip As Question = qgLinealPart.Questions("Type of Weatherstrip")
        Dim qPartColor As Question = qgLinealPart.Questions("Part Color")
        Dim qComponentPartNumber As Question = qgLinealPart.Questions("Component Part Number")
        Dim qPartQuantity As Question = qgLinealPart.Questions("Part Quantity")
        Dim qBoxPackageQuantity As Question = qgLinealPart.Questions("Box/Package Quantity")
        Dim qPartLength As Question = qgLinealPart.Questions("Part Length")
        'myq pet portal questions
        Dim qPetSize As Question = qgMyQPetPortal.Questions("What size is your pooch?")
        ' The pet-portal names are full question texts, punctuation included. All of these
        ' questions are passed to FiltermyQPetPortal in their declaration order.
        Dim qPetSupportTip As Question = qgMyQPetPortal.Questions("myQ Support Tip")
        Dim qPetProblem As Question = qgMyQPetPortal.Questions("Ruh Roh, there is a problem")
        ' FiltermyQPetPortalSiteVerification reads this question's answer by its text. An answer
        ' containing Extruded decides which jamb depth choices it hides.
        Dim qPetChoosePanelConst As Question = qgMyQPetPortal.Questions("Please select a door panel construction")

        Dim qStandardDoorDimWidth As Question = qgMyQPetPortal.Questions("How wide is the door you are replacing? (round up)")
        Dim qStandardDoorDimHeight As Question = qgMyQPetPortal.Questions("How tall is the door you are replacing?")
        Dim qGlassType As Question = qgMyQPetPortal.Questions("Glass")
        Dim qWhatcolorisyourcurrentextdoor As Question = qgMyQPetPortal.Questions("What color would you like for the door EXTERIOR?")
        Dim qWhatcolorisyourcurrentintdoor As Question = qgMyQPetPortal.Questions("What color would you like for the door INTERIOR?")
        Dim qLockType As Question = qgMyQPetPortal.Questions("What type of lock set is on your current door?")
        Dim qLockTypeHeadsUp As Question = qgMyQPetPortal.Questions("Lock Set Heads Up!")
        Dim qHardware As Question = qgMyQPetPortal.Questions("What type of hardware is on your current door?")
        Dim qHardWareHeadsUp As Question = qgMyQPetPortal.Questions("Hardware Heads Up!")
        ' FiltermyQPetPortalSiteVerification reads this same question by its text when it decides
        ' on the old storm question.
        Dim qScreenDoor As Question = qgMyQPetPortal.Questions("Is there a storm/screen door on the current door?")
        Dim qScreenDoorHeadsUp As Question = qgMyQPetPortal.Questions("Storm/Screen Door Heads Up!")
        Dim qFenceType As Question = qgMyQPetPortal.Questions("Do you have an invisible or physical fenced yard?")
        Dim qDoorCasing As Question = qgMyQPetPortal.Questions("Would you like casing around the door frame?")

        'myq pet portal site verification
        Dim qStandardDoorPetSiteHung As Question = qgMyQPetPortalSiteVerification.Questions("Standing INSIDE the home...how is the door hung?")

        'myq pet portal site verification measurement check
        Dim qMeasurementDoorWidth As Question = qgMyQPetPortalSiteVerification.Questions("Door Width (to 1/16 of an inch)")
        ' The site verification filter shows and validates door width, height and thickness and
        ' frame width and height for every window it does not leave early. It shows jamb depth
        ' only for windows that are not panel-only.
        Dim qMeasurementDoorHeight As Question = qgMyQPetPortalSiteVerification.Questions("Door Height (to 1/16 of an inch)")
        Dim qMeasurementDoorThickness As Question = qgMyQPetPortalSiteVerification.Questions("Door Thickness (to 1/16 of an inch)")
        Dim qMeasurementFrameWidth As Question = qgMyQPetPortalSiteVerification.Questions("Frame Width (to 1/16 of an inch)")
        Dim qMeasurementFrameHeight As Question = qgMyQPetPortalSiteVerification.Questions("Frame Height (to 1/16 of an inch)")
        ' The site verification filter hides a set of jamb depth answers. The panel construction
        ' answer chooses the set, and for extruded panels the hinging answer chooses as well.
        Dim qMeasurementJambDepth As Question = qgMyQPetPortalSiteVerification.Questions("Jamb Depth")
        Dim qMeasurementHinge1To1Upper As Question = qgMyQPetPortalSiteVerification.Questions("Top of Door to Top of Hinge 1 (Upper)")
        Dim qMeasurementHinge1To2 As Question = qgMyQPetPortalSiteVerification.Questions("Top of Door to Top of Hinge 2")
        Dim qMeasurementHinge2To3 As Question = qgMyQPetPortalSiteVerification.Questions("Top of Door to Top of Hinge 3")
        Dim qMeasurementHinge3To4 As Question = qgMyQPetPortalSiteVerification.Questions("Top of Door to Top of Hinge 4 (if applicable)")
        Dim qMeasurementHingeLg As Question = qgMyQPetPortalSiteVerification.Questions("Hinge Length")
        Dim qMeasurementHingeSm As Question = qgMyQPetPortalSiteVerification.Questions("Hinge Width")
        Dim qMeasurementHingeThickness As Question = qgMyQPetPortalSiteVerification.Questions("Hinge Thickness")
        Dim qThreeMeasurementsCheck As Question = qgMyQPetPortalSiteVerification.Questions("Measurements eligible?")
        Dim qWhyMeasurementNotEligible As Question = qgMyQPetPortalSiteVerification.Questions("Why are the measurements not eligible?")

        'myq pet portal site verification electrical check
        Dim qElectricalSideOfTheDoor As Question = qgMyQPetPortalSiteVerification.Questions("Side of the door with the nearest WORKING outlet")
        ' For Hinge Side, the cord cover total is this distance plus the two baseboard-to-outlet
        ' distances. For Strike Side, it is the three casing distances plus those same two.
        Dim qElectricalOutletDistUpToBaseboardMid As Question = qgMyQPetPortalSiteVerification.Questions("From middle hinge to the TOP of baseboard")
        Dim qElectricalOutletDistUpToCasingMid As Question = qgMyQPetPortalSiteVerification.Questions("From middle hinge to TOP of door casing")
        Dim qElectricalOutletDistAboveCasingCorner As Question = qgMyQPetPortalSiteVerification.Questions("Width from corner to corner above the door casing")
        Dim qElectricalOutletDistDownFromCasingToBaseboard As Question = qgMyQPetPortalSiteVerification.Questions("From top of door casing to baseboard below")
        ' This question fills the filter's Door to Outlet slot. It is one of the two distances
        ' counted for both outlet sides.
        Dim qElectricalOutletDistPast3Inches As Question = qgMyQPetPortalSiteVerification.Questions("Along top of baseboard to 3"" past the outlet")
        Dim qElectricalOutletDistDownFromBaseboard As Question = qgMyQPetPortalSiteVerification.Questions("From top of the baseboard to top of the outlet")
        Dim qElectricalCordCtrDistIntoHome As Question = qgMyQPetPortalSiteVerification.Questions("This is how much cord cover to bring for install")
        Dim qElectricalOKtoDrillWallAndFrame As Question = qgMyQPetPortalSiteVerification.Questions("Installer will drill hole In frame And wall. OK?")
        Dim qElectricalOKCoverWiring As Question = qgMyQPetPortalSiteVerification.Questions("Installer will connect And cover wiring. OK?")

        'myq pet portal site verification tasks to complete
        Dim qTaskTodoOldDoorPick As Question = qgMyQPetPortalSiteVerification.Questions("What to do with the old door?")
        Dim qTaskTodoStormScreenDoorPick As Question = qgMyQPetPortalSiteVerification.Questions("What to do with the storm/screen door?")
        ' The WiFi, outdoor outlet and flat area questions are shown and validated with no
        ' condition once the site verification filter gets past its early exits.
        Dim qWifiRouterNearDoor As Question = qgMyQPetPortalSiteVerification.Questions("How far is the WiFi router from the door?")
        Dim qTaskTodoPowerToolOutletPick As Question = qgMyQPetPortalSiteVerification.Questions("Grounded 3-prong outlet outside for power tools?")
        Dim qTaskTodoFlatAreaForDoorPick As Question = qgMyQPetPortalSiteVerification.Questions("Where is a flat area nearby for door prep?")


        'myq pet portal site verification additional notes to installer
        Dim qAdditionalInstallerNotes As Question = qgMyQPetPortalSiteVerification.Questions("Additional notes For the installer")

        'declare question filtering object variables
        Dim blnIsInternal As Boolean
        ' This flag is set only after the PTAC step, from CC_IsComponentParts on the top window.
        ' It gates the two calls into WindowQuestionFiltering_Service.
        Dim blnIsComponentParts As Boolean
        Dim blnIsFieldService As Boolean
        ' An other-shape window passes through both the other-item block and the custom-unit
        ' block, so this flag is read in several places further down.
        Dim blnIsOtherShape As Boolean
        Dim blnIsOtherMilenixItem As Boolean
        Dim blnIsOtherMilenixPart As Boolean
        ' A custom unit without the other-shape flag reaches only the custom-unit block, not the
        ' other-item block.
        Dim blnIsCustomUnit As Boolean
        ' Special order items get their own block, which hides the Unit group and shows Part group
        ' questions instead.
        Dim blnIsSpecialOrderItem As Boolean
        Dim blnIsVistaLuxeAL As Boolean


#End Region

        'get the internal user and vista luxe AL credentials
        blnIsInternal = CC_IsInternal(SourceWindow)
        ' Both flags are read from the source window, not the top window. blnIsInternal controls
        ' lead-time visibility in the item, part and custom-unit blocks, and it also gates the
        ' glass pieces step. blnIsVistaLuxeAL is used only in the folding door or window check.
        blnIsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)

        'set up catalog questions (these will be filtered by setting catalogs on this window, its sub-windows and replacement windows
        SetCatalog(WindowObject, qCatalog)
        'set up window identifier questions
        SetDisplayUnitsHelper(WindowObject, qDisplayUnitsHelper)

        'filter elements on the petportal
        FiltermyQPetPortal(WindowObject, qPetSize, qPetSupportTip, qPetProblem, qPetChoosePanelConst, qStandardDoorDimWidth, qStandardDoorDimHeight, qGlassType, qWhatcolorisyourcurrentextdoor, qWhatcolorisyourcurrentintdoor, qLockType, qLockTypeHeadsUp, qHardware, qHardWareHeadsUp, qScreenDoor, qScreenDoorHeadsUp, qFenceType, qDoorCasing)

        'filter elements on the petportal site verification check
        FiltermyQPetPortalSiteVerification(WindowObject, qStandardDoorPetSiteHung, qMeasurementDoorWidth, qMeasurementDoorHeight, qMeasurementDoorThickness, qMeasurementFrameWidth, qMeasurementFrameHeight, qMeasurementJambDepth, qMeasurementHinge1To1Upper, qMeasurementHinge1To2, qMeasurementHinge2To3, qMeasurementHinge3To4, qMeasurementHingeLg, qMeasurementHingeSm, qMeasurementHingeThickness, qThreeMeasurementsCheck, qWhyMeasurementNotEligible, qElectricalSideOfTheDoor, qElectricalOutletDistUpToBaseboardMid, qElectricalOutletDistUpToCasingMid, qElectricalOutletDistAboveCasingCorner, qElectricalOutletDistDownFromCasingToBaseboard, qElectricalOutletDistPast3Inches, qElectricalOutletDistDownFromBaseboard, qElectricalCordCtrDistIntoHome, qElectricalOKtoDrillWallAndFrame, qElectricalOKCoverWiring, qTaskTodoOldDoorPick, qTaskTodoStormScreenDoorPick, qWifiRouterNearDoor, qTaskTodoPowerToolOutletPick, qTaskTodoFlatAreaForDoorPick, qAdditionalInstallerNotes)

        'display unit filtering
        FilterProduction(WindowObject, qProduction)
        FilterMonthYearProduced(WindowObject, qMonthProduced, qYearProduced)
        ' FilterVintage receives the month and year questions after FilterMonthYearProduced has
        ' filtered them, so keep this order.
        FilterVintage(WindowObject, qVintage, qMonthProduced, qYearProduced, intNumFillerPanels)

        'filter the door for hinging based on transoms on the unit
        If Not qOperation Is Nothing Then
            ' For a swinging door transom of this product line, Operation is hidden when the
            ' source window is itself a window. It stays visible when the unit uses complementary
            ' sizing while being non-complementary.
            If CC_IsVistaLuxe(SourceWindow) AndAlso CC_IsSwingingDoorTransom(SourceWindow) AndAlso SourceWindow.ProductType = ProductTypes.Window AndAlso Not CC_IsNonComplementaryUsingComplementarySizing(WindowObject) Then
                qOperation.Visible = False
            End If
        End If

        ' For folding doors and windows under CC_IsVistaLuxeAL, the current Operation answer is
        ' validated. Both conditions are always evaluated because And does not short-circuit.
        If CC_IsFoldingDoorOrWindow(WindowObject) And blnIsVistaLuxeAL Then
            ValidateCurrentQuestion(qOperation, WindowObject)
        End If


        'grab all selected answers
        If Not qOperation Is Nothing Then
            ' CC_IsCGImyQ is tested on the source window, while the hung answer is read from the
            ' top window. A sub-window of such a unit therefore gets its Operation from its
            ' parent's site verification answer.
            If CC_IsCGImyQ(SourceWindow) Then
                ' This reads the back-end value of the site verification question asking how the
                ' door is hung. The question name must match that question exactly for the value
                ' to be found.
                Dim strSiteHung As String = GetQuestionCurrentBackEndValue(WindowObject, "myQ Pet Portal Site Verification", "Standing INSIDE the home...how Is the door hung?", True)
                ' A value containing INSIDE, an empty value or "Unanswered" gives Inswing; a value
                ' containing OUTSIDE gives Outswing. INSIDE is tested first, so text holding both
                ' words gives Inswing. Any other value keeps the current answer.
                If strSiteHung.Contains("INSIDE") Or strSiteHung = "" Or strSiteHung = "Unanswered" Then
                    qOperation.SetCurrentAnswer("Inswing")
                ElseIf strSiteHung.Contains("OUTSIDE") Then
                    qOperation.SetCurrentAnswer("Outswing")
                End If
                ' The answer is marked as set by the application on every pass where CC_IsCGImyQ
                ' is true, even when neither branch above changed it.
                qOperation.AnsweredBy = AnsweredBy.Application
                ' Validation comes after both the answer change and the AnsweredBy change, so it
                ' checks the forced Inswing or Outswing value.
                ValidateCurrentQuestion(qOperation, WindowObject)
            End If
        End If

        'most of the unit filtering is carried out in functions as this class inherits from the WindowQuestionFiltering
        'class. This allows for sub classes (i.e. Entryway and Window) to override base (unit) question filtering for 
        'products that could be on an assembly or as itself

        FilterReverseOperation(WindowObject, qReverseOperation)
        ' The calls from here on mostly take the top window and one or more questions.
        ' FilterUnitType, FilterViewType and FilterSashOperation receive no question argument.
        FilterUnitType(WindowObject)
        FilterSubUnitType(WindowObject, qSubUnitType)
        FilterFactoryInstallIntoAnotherLine(WindowObject, qFactoryInstallIntoAnotherLine)
        FilterWhichLinetoInstall(WindowObject, qWhichLinetoInstall)
        FilterUnitPackage(WindowObject, qUnitPackage)
        ' FilterModelFromTable is the only call that receives all three product strings read at
        ' the top, plus the panel count.
        FilterModelFromTable(WindowObject, strProductType, strBaseProductType, strProductSeries, qSeriesOfUnit, intNumFillerPanels)
        ' strProductSeries also reaches FilterFrameType, FilterHinging, FilterSashMaterial,
        ' FilterPanelStyle, the stile and rail filter, FilterPanelSticking,
        ' FilterFixedPanelGlazingBead and FilterStopProfile.
        FilterCladPro(WindowObject, strProductSeries, qCladProfile)
        FilterConstructionType(WindowObject, qConstructionType)
        FilterFrameType(WindowObject, strProductSeries, qFrameType)
        FilterSashStyle(WindowObject, qSashStyle)
        ' The display series and type go to FilterGenerationDisplay before the display unit, color
        ' scheme and custom color scheme filters run.
        FilterGenerationDisplay(WindowObject, qSeriesOfDisplayUnit, qTypeOfDisplayUnit)
        FilterDisplayUnit(WindowObject, qDisplayUnit)
        FilterColorScheme(WindowObject, qColorScheme)
        FilterCustomColorScheme(WindowObject, qCustomColorScheme, qCustomColorSchemeApproval, qCustomColorSchemeApprovedBy, qCustomColorSchemeApprovalComments, qCustomColorSchemeVendor, qCustomColorSchemeQuoteFromVendor, qCustomColorSchemeUnit1, qCustomColorSchemeUnit2, qCustomColorSchemeUnit3, qCustomColorSchemeVendorQuoteLeadTime)
        FilterDisplayUnitAddon(WindowObject, qDisplayUnitAddOn)
        FilterShowRoomDisplay(WindowObject, qShowRoomDisplay)
        FilterPocket(WindowObject, intNumFillerPanels, qPocket)
        FilterBaseFrameSill(WindowObject, qBaseFrameSill)
        FilterSillType(WindowObject, intNumFillerPanels, qSillType)
        FilterNumberOfInteriorFlushExtensions(WindowObject, qNumberOfInteriorFlushExtensions)
        ' FilterHinging receives the series and the panel count. The sidelite operation filter
        ' that follows receives only its own question.
        FilterHinging(WindowObject, strProductSeries, intNumFillerPanels, qHinging)
        FilterSideliteOperation(WindowObject, qSidelitesOperation)

        FilterFrameStyle(WindowObject, qFrameStyle)
        FilterRadiusBlindStopCasing(WindowObject, qRadiusBlindStopCasing)
        FilterSashMaterial(WindowObject, strProductSeries, qSashMaterial, intNumFillerPanels)
        FilterWhichPanelStyles(WindowObject, qWhichPanelStyles)
        ' This filter receives qSashMaterial, which FilterSashMaterial has just filtered.
        FilterKDoorPanels(WindowObject, qPanelType, qPanelWithGlass, qDecorativeGlassDesign, qPanelGrain, qPanelStyle, qSashMaterial)
        FilterFireRating(WindowObject, qFireRating)
        FilterUnitMulledtoRadiusUnit(WindowObject, qUnitMulledtoRadiusUnit)
        FilterProfile(WindowObject, qProfile)
        ' FilterSashHinging receives the panel count and runs after the unit-level hinging and
        ' profile filters.
        FilterSashHinging(WindowObject, qSashOnlyHingingReference, intNumFillerPanels)
        FilterPanelStyle(WindowObject, strProductSeries, qPanelStyle)
        FilterBottomRail12(WindowObject, q12BottomRail)

        'component parts filtering (component parts from a unit, not for stand alone
        If Not qgItem Is Nothing Then
            ' qgItem is the source window's Unit group. When the source window has no parent, it
            ' is the same group as qgUnit. The stile and rail filters therefore receive
            ' SourceWindow, not the top window.
            Dim qSpecifyTopRail As Question = qgItem.Questions("Specify Top Rail")
            Dim qSpecifyLeftStile As Question = qgItem.Questions("Specify Left Stile")
            Dim qSpecifyRightStile As Question = qgItem.Questions("Specify Right Stile")
            Dim qSecifyBottomRail As Question = qgItem.Questions("Specify Bottom Rail")
            Dim qCustomTopRail As Question = qgItem.Questions("Custom Top Rail")
            Dim qCustomLeftStile As Question = qgItem.Questions("Custom Left Stile")
            Dim qCustomRightStile As Question = qgItem.Questions("Custom Right Stile")
            Dim qCustomBottomRail As Question = qgItem.Questions("Custom Bottom Rail")
            Dim qCustomStileRailApproval As Question = qgItem.Questions("Custom Stile/Rail Approval")
            Dim qCustomStileRailApprovedBy As Question = qgItem.Questions("Custom Stile/Rail Approved By")
            Dim qCustomStileRailApprovalComments As Question = qgItem.Questions("Custom Stile/Rail Approval Comments")
            Dim qCustomStileRailVendor As Question = qgItem.Questions("Custom Stile/Rail Vendor")
            Dim qCustomStileRailQuoteFromVendor As Question = qgItem.Questions("Custom Stile/Rail Quote# from Vendor")
            Dim qCustomStileRailListAddOn As Question = qgItem.Questions("Custom Stile/Rail List Add-On")
            Dim qCustomStileRailShippingSetupListAddOn As Question = qgItem.Questions("Custom Stile/Rail Shipping/Setup List Add-On")
            Dim qCustomStileRailVendorQuoteLeadtime As Question = qgItem.Questions("Custom Stile/Rail Vendor Quote LeadTime Days")

            'filter specify rail and stile questions
            FilterSpecifyStilesAndRails(SourceWindow, strProductSeries, qSpecifyTopRail, qSpecifyLeftStile, qSpecifyRightStile, qSecifyBottomRail)
            'filter custom rail and stile questions
            FilterCustomStilesAndRails(SourceWindow, qCustomTopRail, qCustomLeftStile, qCustomRightStile, qCustomBottomRail)
            'filter custom rail and stile approval questions
            FilterCustomStileRailApproval(SourceWindow, qCustomStileRailApproval, qCustomStileRailApprovedBy, qCustomStileRailApprovalComments, qCustomStileRailVendor, qCustomStileRailQuoteFromVendor, qCustomStileRailListAddOn, qCustomStileRailShippingSetupListAddOn, qCustomStileRailVendorQuoteLeadtime)
        End If
        'filter custom panel style approval questions 
        FilterCustomPanelStyle(WindowObject, qCustomPanelStyle, qCustomPanelStyleApproval, qCustomPanelStyleApprovedBy, qCustomPanelStyleApprovalComments, qCustomPanelStyleVendor, qCustomPanelStyleQuoteFromVendor, qCustomPanelStyleListAddon, qCustomPanelStyleShippingSetupListAddon, qCustomPanelStyleMilenixVendorQuoteLeadTime)
        ' From here on, the panel, frame, stop, transom, sidelite and panel-count filters run for
        ' every window, after any stile and rail filtering above.
        FilterPanelSticking(WindowObject, strProductSeries, qPanelSticking)
        FilterPanelProfile(WindowObject, qPanelProfile)
        FilterSashConstruction(WindowObject, qSashConstruction)
        FilterFixedPanelGlazingBead(WindowObject, strProductSeries, qFixedPanelGlazingBead)
        FilterPanelGroove(WindowObject, qPanelGroove)
        FilterPanelGrooveDirection(WindowObject, qPanelGrooveDirection)
        FilterRaisedMoulding(WindowObject, qRaisedMoulding)
        FilterPanelThickness(WindowObject, qPanelThickness)
        FilterFrameThickness(WindowObject, qFrameThickness)
        FilterBasicJambProfile(WindowObject, qBasicJambProfile)
        FilterStopProfile(WindowObject, strProductSeries, qStopProfile)
        ' The transom-over-door filter receives Transom for Which Door. The next call receives the
        ' hinging variant of that question.
        FilterWhichTransomOverDoor(WindowObject, qTransomforWhichDoor)
        FilterWhichTransom(WindowObject, qTransomForWhichDoorHinging)
        FilterWhichSideliteNextToDoor(WindowObject, qSidelitesforWhichDoor)
        ' FilterSashOperation receives only the window and the panel count, not a question.
        FilterSashOperation(WindowObject, intNumFillerPanels)
        FilterStackingDirection(WindowObject, intNumFillerPanels, qStackingDirection)
        FilterStationaryPanels(WindowObject, intNumFillerPanels, qStationaryPanels)
        FilterFloatingPanels(WindowObject, intNumFillerPanels, qFloatingPanels)
        FilterNumberOfLeftPanels(WindowObject, intNumFillerPanels, qNumberOfLeftPanels)
        FilterNumberOfRightPanels(WindowObject, intNumFillerPanels, qNumberOfRightPanels)
        FilterPrimaryPanel(WindowObject, qPrimaryPanel)
        ' Hinging approval is filtered after FilterHinging and after the transom and sidelite
        ' filters have run.
        FilterHingingApproval(WindowObject, qHingingApproval, qHingingApprovedBy, qHingingApprovedComments)
        FilterCenterPicture(WindowObject, qCenterPicture)
        ' FilterViewType receives no question argument, only the top window.
        FilterViewType(WindowObject)
        FilterNumberOfSashInFrame(WindowObject, qNumberOfSashInTransomFrame)
        FilterFrameAssembly(WindowObject, qFrameAssembly)
        ' This call filters the notes approval set for every window. The stand-alone and extrusion
        ' blocks later re-show parts of it, and ValidateUnitNotes runs again near the end.
        FilterUnitNotesApproval(WindowObject, qUnitNotesApproval, qUnitNotesApprovedBy, qUnitNotesApprovalComments, qUnitNotesVendor, qUnitNotesQuoteFromVendor, qUnitNotesMilenixVendorQuoteLeadTime)
        FilterInvertedUnit(WindowObject, qInvertedUnit)


        'lineal-bulk paarts filter
        FilterTypeOfPart(WindowObject, qTypeOfPart)
        FilterPaintColor(WindowObject, qPaintColor)
        FilterTypeOfScrew(WindowObject, qTypeOfScrew)
        FilterTypeOfWeatherstrip(WindowObject, qTypeOfWeatherstrip)
        FilterPartColor(WindowObject, qPartColor)
        FilterComponentPartNumber(WindowObject, qComponentPartNumber)
        FilterPartQuantity(WindowObject, qPartQuantity)
        FilterBoxPackageQuantity(WindowObject, qBoxPackageQuantity)
        FilterPartLength(WindowObject, qPartLength)


        ' Both sash questions are filtered here, between the lineal-bulk filters and the
        ' architectural detail filters.
        FilterBothSashStationary(WindowObject, qBothSashStationary)
        FilterShipSashLoose(WindowObject, qShipSashLoose)

        'architecture detail filter
        FilterArchitecturalDetailPackage(WindowObject, qArchitecturalDetailPackage, qExteriorStickingArchitecturalDetail, qGlazingBeadArchitecturalDetail, qInteriorStopsArchitecturalDetail, qInteriorMullCasingArchitecturalDetail, qAstragalArchitecturalDetail)
        ' Each custom architectural detail call receives six questions in this order: description,
        ' approval, approver, comments, list add-on and shipping/setup add-on.
        FilterCustomExteriorStickingArchitecturalDetail(WindowObject, qCustomExtStickingArchitectDetailDesc, qCustomExtStickingArchitDetailApproval, qCustomExtStickingArchitectDetailApprovedBy, qCustExtStickArchitectDetailApprovalComments, qCustomExtStickingArchitDetailListAddon, qCustExtStickArchitDetailShipSetListAddon)
        FilterCustomGlazingBeadArchitecturalDetail(WindowObject, qCustomGlazingBeadArchitectDetailDesc, qCustomGlazingBeadArchitDetailApproval, qCustomGlazingBeadArchitectDetailApprovedBy, qCustGlazingBeadArchitectDetailApprovalComments, qCustomGlazingBeadArchitDetailListAddon, qCustGlazBeadArchitDetailShipSetListAddon)
        FilterCustomIntStopsArchitecturalDetail(WindowObject, qCustomIntStopsArchitectDetailDesc, qCustomIntStopsArchitDetailApproval, qCustomIntStopsArchitDetailApprovedBy, qCustIntStopsArchitectDetailApprovalComments, qCustInteriorStopsArchitectDetailAddon, qCustIntStopArchitectDetailShipSetListAddon)
        FilterCustomInteriorMullArchitecturalDetail(WindowObject, qCustomIntMullArchitectDetailDesc, qCustomIntMullArchitDetailApproval, qCustomIntMullArchitDetailApprovedBy, qCustIntMullArchitectDetailApprovalComments, qCustInteriorMullArchitectDetailAddon, qCustIntMullArchitDetailShipSetListAddon)
        FilterCustomAstragalArchitecturalDetail(WindowObject, qCustomAstragalArchitDetailDesc, qCustomAstragalArchitDetailApproval, qCustomAstragalArchitDetailApprovedBy, qCustAstragalArchitDetailApprovalComments, qCustomAstragalArchitectDetailAddon, qCustAstragalArchitectDetailShipSetListAddon)

        'stand alone component parts
        If CC_IsStandAloneComponentParts(WindowObject) And Not CC_IsStandAloneComponentPartsAluminumExtrusion(WindowObject) And Not CC_IsStandAloneComponentPartsVinylExtrusion(WindowObject) Then
            'check if the stand Alone component parts is a panel insert or not
            If CC_IsStandAloneComponentPartsPanelInsert(SourceWindow) Then
                'if the unit was a panel insert then show the applicable questions
                Dim qList As New QuestionList
                ' Only these two questions are spared by the loop below. The loop never makes them
                ' visible, so they keep whatever FilterFactoryInstallIntoAnotherLine and
                ' FilterWhichLinetoInstall set earlier.
                qList.AddRange(New Question() {qFactoryInstallIntoAnotherLine, qWhichLinetoInstall})
                For Each qQuest As Question In qgUnit.Questions
                    If Not qList.Contains(qQuest) Then qQuest.Visible = False
                Next
            Else
                'if the unit is not a panel insert then hide all questions unless the component parts are coming from the unit
                If Not CC_IsComponentPartsFromUnit(WindowObject) Then qgUnit.HideAllQuestions()
            End If

            'filter the additional notes question
            If CC_IsStandAloneComponentPartsWoodPart(WindowObject) Or CC_IsStandAloneComponentPartsPanelInsert(SourceWindow) Then
                ' Unit Notes Approval is looked up again under another variable name. It is the
                ' same question as qUnitNotesApproval declared at the top.
                Dim qAdditionalUnitNotes As Question = qgUnit.Questions("Additional Unit Notes")
                Dim qUnitNotesApproval1 As Question = qgUnit.Questions("Unit Notes Approval")
                If Not qAdditionalUnitNotes Is Nothing Then
                    qAdditionalUnitNotes.Visible = True
                    ' The notes answer is read as a back-end value from the top window's Unit
                    ' group, so the test below compares the answer's back-end name with Yes.
                    Dim strAdditionalUnitNotes As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Additional Unit Notes")
                    Dim strUnitNotesApproved As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Unit Notes Approved By")
                    ' The notes questions open in two steps. Additional Unit Notes is always
                    ' shown. Approval and the add-on appear only when the notes answer is exactly
                    ' "Yes". The approver, comments, vendor, quote and lead time questions appear
                    ' only when the approval answer is also exactly "Yes".
                    If strAdditionalUnitNotes = "Yes" Then
                        qUnitNotesApproval1.Visible = True
                        qUnitNotesAddOn.Visible = True
                        Dim UnitNotesApproval As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Unit Notes Approval")
                        If UnitNotesApproval = "Yes" Then
                            qUnitNotesApprovedBy.Visible = True
                            qUnitNotesApprovalComments.Visible = True
                            qUnitNotesVendor.Visible = True
                            qUnitNotesQuoteFromVendor.Visible = True
                            qUnitNotesMilenixVendorQuoteLeadTime.Visible = True
                        End If
                    End If
                End If

                ' Notes are validated after their visibility is set, and validated again near the
                ' end for every window.
                ValidateUnitNotes(WindowObject, qgUnit)
            End If

            ' This same notes logic appears in the aluminum and vinyl extrusion blocks below. A
            ' change to the notes rules has to be made in all three places.
            Dim qgComponents As QuestionGroup = WindowObject.QuestionGroups("Component Parts")
            ' These groups are looked up only for stand-alone component parts that are not
            ' extrusions. Complementary Parts is passed whole to
            ' FilterStandAloneComponentPartsComplementaryItems.
            Dim qgCompItems As QuestionGroup = WindowObject.QuestionGroups("Complementary Parts")
            Dim qgAdditionalItems As QuestionGroup = WindowObject.QuestionGroups("Additional Items")
            ' The minimum DP rating and custom shape description go to the glass filter. The shape
            ' description is passed again to the panel insert filter.
            Dim qMinDPRating As Question = qgComponents.Questions("Minimum DP Rating For Glass")
            Dim qCustomShapeDescription As Question = qgComponents.Questions("Custom Shape Description")
            Dim qComponentSeries As Question = qgComponents.Questions("Component Series")
            Dim qComponentProduct As Question = qgComponents.Questions("Component Product")
            Dim qPartAttachedTo As Question = qgComponents.Questions("This Part Is Attached To Or Associated With")
            ' Part Category is passed to the first stand-alone filter and again to the wood part
            ' filter.
            Dim qPartCategory As Question = qgComponents.Questions("Part Category")
            ' Width, Color, Length, Size, Finish Type and Specify Part Length are each shared by
            ' several of the stand-alone filters below, so the last call that sets one of them
            ' decides its final state.
            Dim qWidth As Question = qgComponents.Questions("Width")
            Dim qColor As Question = qgComponents.Questions("Color")
            Dim qScrewColor As Question = qgComponents.Questions("Screw Color")
            Dim qLength As Question = qgComponents.Questions("Length")
            Dim qSize As Question = qgComponents.Questions("Size")
            Dim qFinishType As Question = qgComponents.Questions("Finish Type")
            Dim qSpecifyPartLength As Question = qgComponents.Questions("Specify Part Length")
            Dim qClipType As Question = qgComponents.Questions("Clip Type")
            Dim qType As Question = qgComponents.Questions("Type")
            ' Part Number, Base Part Number, Profile Number, Part Description and Part Lead Time
            ' go to most of the hardware-style filters. Whatever the last of those calls sets on
            ' them is what remains.
            Dim qPartNumber As Question = qgComponents.Questions("Part Number")
            Dim qBasePartNumber As Question = qgComponents.Questions("Base Part Number")
            Dim qPartDescription As Question = qgComponents.Questions("Part Description")
            ' Component Part Unit Of Measure goes only to the weatherstrip filter. Unit Of Measure
            ' below goes to the quantity filter and the silicone filter.
            Dim qComponentPartUnitOfMeasure As Question = qgComponents.Questions("Component Part Unit Of Measure")
            Dim qPartLeadTime As Question = qgComponents.Questions("Part Lead Time (Days)")
            Dim qDiameter As Question = qgComponents.Questions("Diameter")
            Dim qHeadDriveType As Question = qgComponents.Questions("Head Drive Type")
            Dim qHeadShape As Question = qgComponents.Questions("Head Shape")
            Dim qThreadType As Question = qgComponents.Questions("Thread Type")
            Dim qMaterial As Question = qgComponents.Questions("Material")
            Dim qUnitOperation As Question = qgComponents.Questions("Unit Operation")
            Dim qHingeType As Question = qgComponents.Questions("Hinge Type")
            ' Panel Hinging is shared by the door handle set filter and the door hinge filter.
            Dim qPanelHinging As Question = qgComponents.Questions("Panel Hinging")
            Dim qHingeColor As Question = qgComponents.Questions("Hinge Color")
            ' Hardware Type is passed to the handle set, hinge, window operating hardware and misc
            ' hardware filters.
            Dim qHardwareType As Question = qgComponents.Questions("Hardware Type")
            Dim qDoorHardware As Question = qgComponents.Questions("Door Hardware")
            Dim qDoorHandleType As Question = qgComponents.Questions("Door Handle Type")
            ' Handle Set Component Part and Hinge Component Part each go to a single filter.
            ' Hardware Component Part is shared by the locking hardware filter and the window
            ' operating hardware filter.
            Dim qHandleSetComponentPart As Question = qgComponents.Questions("Handle Set Component Part")
            Dim qHingeComponentPart As Question = qgComponents.Questions("Hinge Component Part")
            Dim qHardwareComponentPart As Question = qgComponents.Questions("Hardware Component Part")
            ' Individual Part is passed to the handle set, strike, hinge, locking and window
            ' operating hardware filters.
            Dim qIndividualPart As Question = qgComponents.Questions("Individual Part")
            Dim qStrikeType As Question = qgComponents.Questions("Strike Type")
            Dim qDoorHeight As Question = qgComponents.Questions("Door Height")
            ' The doubled quote makes the looked-up name start with 54 and an inch mark. This
            ' question goes only to the door locking hardware filter.
            Dim qLockHeight As Question = qgComponents.Questions("54"" Lock Height")
            Dim qBackset As Question = qgComponents.Questions("Backset")
            Dim qWindowWidth As Question = qgComponents.Questions("Window Width")
            ' Quantity is passed to the stain, handle set, weatherstrip, strike, hinge, locking,
            ' window operating hardware, wood part and misc hardware filters.
            Dim qQuantity As Question = qgComponents.Questions("Quantity")
            Dim qProfileNumber As Question = qgComponents.Questions("Profile Number")
            ' Active Panel goes only to the door handle set filter.
            Dim qActivePanel As Question = qgComponents.Questions("Active Panel")
            Dim qDoorEscutcheonPlate As Question = qgComponents.Questions("Door Escutcheon Plate")
            Dim qHardwareColor As Question = qgComponents.Questions("Hardware Color")
            Dim qADAUniversalDesignApproved As Question = qgComponents.Questions("ADA Universal Design Approved")
            Dim qKeyedAlike As Question = qgComponents.Questions("Keyed Alike")
            Dim qUnitOfMeasure As Question = qgComponents.Questions("Unit Of Measure")
            Dim qBoxQuantity As Question = qgComponents.Questions("Box Quantity")
            Dim qLocation As Question = qgComponents.Questions("Location")
            ' This is the Component Parts group's Model, not the Unit group's. It goes to the
            ' window operating hardware filter and the screen filter.
            Dim qModel As Question = qgComponents.Questions("Model")
            Dim qComponentPartLength As Question = qgComponents.Questions("Component Part Length")
            Dim qDefaultLength As Question = qgComponents.Questions("Default Length")
            Dim qMaximumLength As Question = qgComponents.Questions("MaximumLength")
            ' Species goes to the wood part filter and is also the driving question for the custom
            ' species approval call.
            Dim qSpecies As Question = qgComponents.Questions("Species")
            Dim qFingerjoints As Question = qgComponents.Questions("Fingerjoints")
            Dim qForRadiusGeometricUnit As Question = qgComponents.Questions("For Radius/Geometric Unit")
            Dim qUnitShape As Question = qgComponents.Questions("Unit Shape")
            Dim qRadiusGeometricDescription As Question = qgComponents.Questions("Radius/Geometric Description")
            ' Component Profile goes to the weatherstrip, wood part and custom wood part profile
            ' approval filters. The obsolete helper goes only to the weatherstrip filter.
            Dim qComponentProfile As Question = qgComponents.Questions("Component Profile")
            Dim qComponentProfileObsoleteHelper As Question = qgComponents.Questions("Component Profile - Obsolete Helper")
            Dim qWhichSidePreFinished As Question = qgComponents.Questions("Which Side Prefinished")
            Dim qSashType As Question = qgComponents.Questions("Sash Type")
            ' qWhichPiece is rebound from the Unit group to the Component Parts group here. The
            ' aluminum and vinyl extrusion blocks rebind it again to their own groups.
            ' FilterWhichPiece near the end of this method therefore acts on whichever group's
            ' question was assigned last, not always on the Unit group's.
            qWhichPiece = qgComponents.Questions("Which Piece")
            qComponentSeries = qgComponents.Questions("Component Series")
            Dim qNotchForCasing As Question = qgComponents.Questions("Notch For Casing")
            Dim qNotchForBackband As Question = qgComponents.Questions("Notch For Backband")
            Dim qUsedForExtendedHorns As Question = qgComponents.Questions("Used For Extended Horns?")
            Dim qMiteredEnds As Question = qgComponents.Questions("Mitered Ends")
            Dim qTypeOfUnit As Question = qgComponents.Questions("Type Of Unit (Bottom Angle)")
            Dim qMiterBottomForNosing As Question = qgComponents.Questions("Miter Bottom For Nosing")
            Dim qMiterBottomForSill As Question = qgComponents.Questions("Miter Bottom For Sill")
            Dim qTopMiter As Question = qgComponents.Questions("Top Miter")
            Dim qExtensionJambFaceDimension As Question = qgComponents.Questions("Extension Jamb Face Dimension")
            Dim qPlaneDownToThisFaceDimension As Question = qgComponents.Questions("Plane Down To This Face Dimension")
            Dim qKerfJamb As Question = qgComponents.Questions("Kerf Jamb")
            Dim qTapeApplied As Question = qgComponents.Questions("Tape Applied")
            Dim qIncludeBeadHolder As Question = qgComponents.Questions("Include Bead Holder")
            Dim qCopedEnds As Question = qgComponents.Questions("Coped Ends")
            Dim qGlazingBead As Question = qgComponents.Questions("Glazing Bead")
            Dim qBackbandApplied As Question = qgComponents.Questions("Backband Applied")
            Dim qBackbevelCasing As Question = qgComponents.Questions("Backbevel Casing")
            ' Type Of Unit and Type Of Unit (Bottom Angle) are two different questions, and the
            ' wood part filter receives both.
            Dim qTypeOfUnit1 As Question = qgComponents.Questions("Type Of Unit")
            ' Unit Hinging is passed to both the wood part filter and the screen filter.
            Dim qUnitHinging As Question = qgComponents.Questions("Unit Hinging")
            Dim qSashHinging As Question = qgComponents.Questions("Sash Hinging")
            Dim qPrepForOperator As Question = qgComponents.Questions("Prep For Operator")
            Dim qPrepForHardware As Question = qgComponents.Questions("Prep For Hardware")
            Dim qLockHandleLocation As Question = qgComponents.Questions("Lock Handle Location")
            Dim qPre106Prep As Question = qgComponents.Questions("Pre-106 Prep")
            Dim qScreenPrep As Question = qgComponents.Questions("Screen Prep")
            Dim qForLockSide As Question = qgComponents.Questions("For Lock Side")
            Dim qNumberOfLocks As Question = qgComponents.Questions("Number Of Locks")
            Dim qEndOrCenterStop As Question = qgComponents.Questions("End Or Center Stop")
            Dim qStopLocation As Question = qgComponents.Questions("Stop Location")
            Dim qProfileWidth As Question = qgComponents.Questions("Profile Width")
            Dim qProfileThickness As Question = qgComponents.Questions("Profile Thickness")
            Dim qStockPart As Question = qgComponents.Questions("Stock Part?")
            Dim qNotchNosingEnds As Question = qgComponents.Questions("Notch Nosing Ends")
            Dim qNotchLength As Question = qgComponents.Questions("Notch Length")
            Dim qRetractableScreenCover As Question = qgComponents.Questions("Retractable Screen Cover")
            ' Include Wood Parts goes to the screen filter, right after the series and product
            ' questions.
            Dim qIncludeWoodParts As Question = qgComponents.Questions("Include Wood Parts")
            Dim qSpringScreen As Question = qgComponents.Questions("Spring Screen")
            Dim qPlungerPinLocation As Question = qgComponents.Questions("Plunger/Pin Location")
            Dim qHandleLocation As Question = qgComponents.Questions("Handle Location")
            Dim qCrossBarLocation As Question = qgComponents.Questions("Cross Bar Location")
            Dim qLeftSideOSVTopPlungerLocation As Question = qgComponents.Questions("Left Side OSV - Top Plunger Location")
            Dim qLeftSideOSVBottomPlungerLocation As Question = qgComponents.Questions("Left Side OSV - Bottom Plunger Location")
            Dim qRightSideOSVTopPlungerLocation As Question = qgComponents.Questions("Right Side OSV - Top Plunger Location")
            Dim qRightSideOSVBottomPlungerLocation As Question = qgComponents.Questions("Right Side OSV - Bottom Plunger Location")
            Dim qScreenPinLocationLeftOSV As Question = qgComponents.Questions("Screen Pin Location-Left OSV")
            Dim qScreenPinLocationRightOSV As Question = qgComponents.Questions("Screen Pin Location-Right OSV")
            Dim qSpecialHandleLocation As Question = qgComponents.Questions("Special Handle Location")
            Dim qSpecialCrossBarLocation As Question = qgComponents.Questions("Special Cross Bar Location")
            Dim qScreenOperationHinging As Question = qgComponents.Questions("Screen Operation/Hinging")
            ' This Number Of Panels Wide is a Component Parts question for the screen filter. It
            ' is separate from the windowset value held in intNumFillerPanels.
            Dim qNumberOfPanelsWide As Question = qgComponents.Questions("Number Of Panels Wide")
            Dim qScreen711 As Question = qgComponents.Questions("Screen #711")
            ' Screws comes from the Additional Items group and is the first question in the
            ' additional items filter's argument list.
            Dim qScrews As Question = qgAdditionalItems.Questions("Screws")
            ' qPanelThickness is rebound to the Component Parts group's question. The door handle
            ' set and hinge filters below receive that question, and so does the wood part hiding
            ' step near the end of this method. When this block does not run, those later steps
            ' act on the Unit group's Panel Thickness.
            qPanelThickness = qgComponents.Questions("Panel Thickness")
            Dim qAdditionalitem1 As Question = qgAdditionalItems.Questions("Additional Item 1")
            Dim qAddItem1PartNumber As Question = qgAdditionalItems.Questions("Additional Item 1 Part Number")
            Dim qAddItem1Qty As Question = qgAdditionalItems.Questions("Additional Item 1 Quantity")
            Dim qAdditionalitem2 As Question = qgAdditionalItems.Questions("Additional Item 2")
            Dim qAddItem2PartNumber As Question = qgAdditionalItems.Questions("Additional Item 2 Part Number")
            Dim qAddItem2Qty As Question = qgAdditionalItems.Questions("Additional Item 2 Quantity")
            Dim qAdditionalitem3 As Question = qgAdditionalItems.Questions("Additional Item 3")
            Dim qAddItem3PartNumber As Question = qgAdditionalItems.Questions("Additional Item 3 Part Number")
            Dim qAddItem3Qty As Question = qgAdditionalItems.Questions("Additional Item 3 Quantity")
            Dim qAdditionalitem4 As Question = qgAdditionalItems.Questions("Additional Item 4")
            Dim qAddItem4PartNumber As Question = qgAdditionalItems.Questions("Additional Item 4 Part Number")
            Dim qAddItem4Qty As Question = qgAdditionalItems.Questions("Additional Item 4 Quantity")
            Dim qAdditionalitem5 As Question = qgAdditionalItems.Questions("Additional Item 5")
            Dim qAddItem5PartNumber As Question = qgAdditionalItems.Questions("Additional Item 5 Part Number")
            Dim qAddItem5Qty As Question = qgAdditionalItems.Questions("Additional Item 5 Quantity")
            ' The wood part radius/geometric approval set goes to FilterWoodPartRadiusApproval
            ' near the end of this block.
            Dim qWoodPartRadGeoApproval As Question = qgComponents.Questions("WoodPart Radius/Geo Approval")
            Dim qWoodPartRadGeoApprovedBy As Question = qgComponents.Questions("WoodPart Radius/Geo Approved By")
            Dim qWoodPartRadGeoApprovedByComments As Question = qgComponents.Questions("WoodPart Radius/Geo Approved By Comments")
            Dim qWoodPartRadGeoListAddOn As Question = qgComponents.Questions("WoodPart Radius/Geo List Add-On")
            Dim qWoodPartRadGeoLeadTime As Question = qgComponents.Questions("WoodPart Radius/Geo Lead Time (Days)")
            ' Custom WoodPart Species is passed to the wood part filter itself. The species
            ' approval call below is driven by the Species question instead.
            Dim qCustomWoodPartSpecies As Question = qgComponents.Questions("Custom WoodPart Species")
            Dim qCustomWoodPartSpeciesApproval As Question = qgComponents.Questions("Custom WoodPart Species Approval")
            Dim qCustomWoodPartSpeciesApprovedBy As Question = qgComponents.Questions("Custom WoodPart Species Approved By")
            Dim qCustomWoodPartSpeciesApprovalComments As Question = qgComponents.Questions("Custom WoodPart Species Approval Comments")
            Dim qCustomWoodPartSpeciesVendor As Question = qgComponents.Questions("Custom WoodPart Species Vendor")
            Dim qCustomWoodPartSpeciesQuoteFromVendor As Question = qgComponents.Questions("Custom WoodPart Species Quote# from Vendor")
            Dim qCustomWoodPartSpeciesListAddOn As Question = qgComponents.Questions("Custom WoodPart Species List Add-On")
            Dim qCustomWoodPartSpeciesShippingSetupListAddOn As Question = qgComponents.Questions("Custom WoodPart Species Shipping/Setup List Add-On")
            Dim qCustomSpeciesMilenixVendorQuoteLeadTime As Question = qgComponents.Questions("Custom Species Milenix Vendor Quote Lead Time (Days)")
            ' Custom WoodPart Profile and its description are passed only to the profile approval
            ' call, together with Component Profile.
            Dim qCustomWoodPartProfile As Question = qgComponents.Questions("Custom WoodPart Profile")
            Dim qCustomWoodPartProfileDescription As Question = qgComponents.Questions("Custom WoodPart Profile Description")
            Dim qCustomWoodPartProfileApproval As Question = qgComponents.Questions("Custom WoodPart Profile Approval")
            Dim qCustomWoodPartProfileApprovedBy As Question = qgComponents.Questions("Custom WoodPart Profile Approved By")
            Dim qCustomWoodPartProfileApprovalComments As Question = qgComponents.Questions("Custom WoodPart Profile Approval Comments")
            Dim qCustomWoodPartProfileVendor As Question = qgComponents.Questions("Custom WoodPart Profile Vendor")
            Dim qCustomWoodPartProfileQuoteFromVendor As Question = qgComponents.Questions("Custom WoodPart Profile Quote# from Vendor")
            Dim qCustomWoodPartProfileListAddOn As Question = qgComponents.Questions("Custom WoodPart Profile List Add-On")
            Dim qCustomWoodPartProfileShippingSetupListAddOn As Question = qgComponents.Questions("Custom WoodPart Profile Shipping/Setup List Add-On")
            Dim qCustomProfileLeadTime As Question = qgComponents.Questions("Custom Profile Lead Time (Days)")
            ' The whole custom color set goes to the stain filter, which is the only call in this
            ' block that receives it.
            Dim qCustomColor As Question = qgComponents.Questions("Custom Color")
            Dim qCustomColorApproval As Question = qgComponents.Questions("Custom Color Approval")
            Dim qCustomColorApprovedBy As Question = qgComponents.Questions("Custom Color Approved By")
            Dim qCustomColorApprovalComments As Question = qgComponents.Questions("Custom Color Approval Comments")
            Dim qCustomColorVendor As Question = qgComponents.Questions("Custom Color Vendor")
            Dim qCustomColorQuoteFromVendor As Question = qgComponents.Questions("Custom Color Quote# from Vendor")
            Dim qCustomMilenixColorCode As Question = qgComponents.Questions("Custom Milenix Color Code")
            Dim qCustomColorListAddOn As Question = qgComponents.Questions("Custom Color List Add-On")
            Dim qCustomColorShippingSetupListAddOn As Question = qgComponents.Questions("Custom Color Shipping/Setup List Add-On")
            Dim qCustomColorVendorQuoteLeadTime As Question = qgComponents.Questions("Custom Color Vendor Quote Lead Time (Days)")
            ' The custom wood insert set and the insert bead set each end with a profile number
            ' question. Both are filtered with the source window rather than the top window.
            Dim qCustomWoodInsert As Question = qgComponents.Questions("Custom Wood Insert")
            Dim qCustomWoodInsertApproval As Question = qgComponents.Questions("Custom Wood Insert Approval")
            Dim qCustomWoodInsertApprovedBy As Question = qgComponents.Questions("Custom Wood Insert Approved By")
            Dim qCustomWoodInsertApprovalComments As Question = qgComponents.Questions("Custom Wood Insert Approval Comments")
            Dim qCustomWoodInsertVendor As Question = qgComponents.Questions("Custom Wood Insert Vendor")
            Dim qCustomWoodInsertQuoteFromVendor As Question = qgComponents.Questions("Custom Wood Insert Quote# from Vendor")
            Dim qCustomWoodInsertListAddOn As Question = qgComponents.Questions("Custom Wood Insert List Add-On")
            Dim qCustomWoodInsertShippingSetupListAddOn As Question = qgComponents.Questions("Custom Wood Insert Shipping/Setup List Add-On")
            Dim qCustomWoodInsertMilenixVendorQuoteLeadTime As Question = qgComponents.Questions("Cust Wood Insert Milenix Vendor Quote Lead Time Days")
            Dim qCustomWoodInsertProfileNumber As Question = qgComponents.Questions("Custom Wood Insert Profile#")
            Dim qCustomInsertBead As Question = qgComponents.Questions("Custom Insert Bead")
            Dim qCustomInsertBeadApproval As Question = qgComponents.Questions("Custom Insert Bead Approval")
            Dim qCustomInsertBeadApprovedBy As Question = qgComponents.Questions("Custom Insert Bead Approved By")
            Dim qCustomInsertBeadApprovalComments As Question = qgComponents.Questions("Custom Insert Bead Approval Comments")
            Dim qCustomInsertBeadVendor As Question = qgComponents.Questions("Custom Insert Bead Vendor")
            Dim qCustomInsertBeadQuoteFromVendor As Question = qgComponents.Questions("Custom Insert Bead Quote# from Vendor")
            Dim qCustomInsertBeadListAddOn As Question = qgComponents.Questions("Custom Insert Bead List Add-On")
            Dim qCustomInsertBeadShippingSetupListAddOn As Question = qgComponents.Questions("Custom Insert Bead Shipping/Setup List Add-On")
            Dim qCustomInsertBeadMilenixVendorQuoteLeadTime As Question = qgComponents.Questions("Cust Insert Bead Milenix Vendor Quote Lead Time Days")
            Dim qCustomInsertBeadProfileNumber As Question = qgComponents.Questions("Custom Insert Bead Profile#")
            Dim qKeyedAlikeApproval As Question = qgComponents.Questions("Keyed Alike Approval")
            Dim qKeyedAlikeApprovedBy As Question = qgComponents.Questions("Keyed Alike Approved By")
            Dim qKeyedAlikeApprovalComments As Question = qgComponents.Questions("Keyed Alike Approval Comments")
            ' The panel insert questions go to FilterStandAloneComponentPartsPanelInsert, together
            ' with the custom shape description.
            Dim qPanelInsertMaterial As Question = qgComponents.Questions("Panel Insert Material")
            Dim qMetalPanelInsertProfile As Question = qgComponents.Questions("Metal Panel Insert Profile")
            Dim qWoodPanelInsertProfile As Question = qgComponents.Questions("Wood Panel Insert Profile")
            Dim qPanelInsertConstruction As Question = qgComponents.Questions("Panel Insert Construction")
            Dim qInsertBeadProfile As Question = qgComponents.Questions("Insert Bead Profile")

            ' Many of these calls receive the same question objects, such as qColor, qPartNumber,
            ' qQuantity and qUnitOperation. Whatever a later call sets on a shared question is
            ' what remains, so reordering these calls can change what the user sees.
            FilterStandAloneComponentParts(WindowObject, qComponentSeries, qComponentProduct, qPartCategory, qWidth, qColor, qFinishType, qLength, qSpecifyPartLength, qClipType, qType, qSize)
            ' The screws filter receives the same Length question as the first filter. It is also
            ' the first call in this sequence to receive Part Number and Base Part Number.
            FilterStandAloneComponentPartsScrews(WindowObject, qComponentSeries, qComponentProduct, qDiameter, qLength, qHeadDriveType, qHeadShape, qThreadType, qMaterial, qScrewColor, qPartNumber, qBasePartNumber)
            ' The quantity filter and the silicone filter after it share Unit Of Measure and Box
            ' Quantity.
            FilterStandAloneComponentPartsQuantity(WindowObject, qUnitOfMeasure, qBoxQuantity)
            FilterStandAloneComponentPartsSilicone(WindowObject, qComponentSeries, qComponentProduct, qType, qPartNumber, qColor, qUnitOfMeasure, qBoxQuantity)
            FilterStandAloneComponentPartsSealants(WindowObject, qComponentSeries, qComponentProduct, qType, qSize, qColor, qPartNumber)
            FilterStandAloneComponentPartsCoilStock(WindowObject, qComponentSeries, qComponentProduct, qWidth, qSize, qFinishType, qColor, qPartNumber, qSpecifyPartLength)
            FilterStandAloneComponentPartsStain(WindowObject, qFinishType, qColor, qSize, qCustomColor, qCustomColorApproval, qCustomColorApprovedBy, qCustomColorApprovalComments, qCustomColorVendor, qCustomColorQuoteFromVendor, qCustomMilenixColorCode, qCustomColorListAddOn, qCustomColorShippingSetupListAddOn, qCustomColorVendorQuoteLeadTime, qPartNumber, qBasePartNumber, qProfileNumber, qPartDescription, qPartLeadTime, qQuantity)
            FilterStandAloneComponentPartsDoorHandleSets(WindowObject, qComponentSeries, qHandleSetComponentPart, qIndividualPart, qHardwareType, qUnitOperation, qActivePanel, qPanelThickness, qPanelHinging, qDoorEscutcheonPlate, qDoorHandleType, qColor, qMaterial, qADAUniversalDesignApproved, qQuantity, qPartNumber, qBasePartNumber, qProfileNumber, qPartDescription, qPartLeadTime, qKeyedAlike)
            ' Keyed Alike approval is filtered right after the handle set filter, which receives
            ' the Keyed Alike question.
            Filter_KeyedAlikeApproval(WindowObject, qKeyedAlikeApproval, qKeyedAlikeApprovedBy, qKeyedAlikeApprovalComments)
            ' ADA Universal Design Approved is first passed by the handle set filter. The
            ' weatherstrip, strike, hinge, locking, window hardware and misc filters receive it
            ' again.
            FilterStandAloneComponentPartsWindowDoorWeatherstrip(WindowObject, qComponentSeries, qComponentProduct, qPartAttachedTo, qColor, qComponentProfile, qComponentProfileObsoleteHelper, qMaterial, qADAUniversalDesignApproved, qQuantity, qSize, qSpecifyPartLength, qPartNumber, qBasePartNumber, qProfileNumber, qComponentPartUnitOfMeasure, qPartDescription, qPartLeadTime)
            ' Unit Operation is shared by the handle set, strike, hinge and locking hardware
            ' filters.
            FilterStandAloneComponentPartsDoorStrikes(WindowObject, qComponentSeries, qUnitOperation, qStrikeType, qIndividualPart, qColor, qMaterial, qADAUniversalDesignApproved, qQuantity, qPartNumber, qBasePartNumber, qProfileNumber, qPartDescription, qPartLeadTime)
            FilterStandAloneComponentPartsDoorHinges(WindowObject, qComponentSeries, qUnitOperation, qHardwareType, qHingeComponentPart, qIndividualPart, qPanelHinging, qPanelThickness, qHingeType, qColor, qMaterial, qADAUniversalDesignApproved, qQuantity, qPartNumber, qBasePartNumber, qProfileNumber, qPartDescription, qPartLeadTime)
            FilterStandAloneComponentPartsDoorLockingHardware(WindowObject, qComponentSeries, qUnitOperation, qHardwareComponentPart, qDoorHardware, qIndividualPart, qDoorHeight, qLockHeight, qBackset, qColor, qMaterial, qADAUniversalDesignApproved, qQuantity, qPartNumber, qBasePartNumber, qProfileNumber, qPartDescription, qPartLeadTime)
            FilterStandAloneComponentPartsWindowOperatingHardware(WindowObject, qComponentSeries, qComponentProduct, qModel, qPartAttachedTo, qHardwareType, qHardwareComponentPart, qWindowWidth, qSashHinging, qColor, qIndividualPart, qMaterial, qADAUniversalDesignApproved, qQuantity, qPartNumber, qBasePartNumber, qProfileNumber, qPartDescription, qPartLeadTime)
            FilterStandAloneComponentPartsAdditional(WindowObject, qScrews, qAdditionalitem1, qAddItem1PartNumber, qAddItem1Qty, qAdditionalitem2, qAddItem2PartNumber, qAddItem2Qty, qAdditionalitem3, qAddItem3PartNumber, qAddItem3Qty, qAdditionalitem4, qAddItem4PartNumber, qAddItem4Qty, qAdditionalitem5, qAddItem5PartNumber, qAddItem5Qty)
            ' The wood part filter receives qWhichPiece, which was rebound to this block's
            ' Component Parts question above.
            FilterStandAloneComponentPartsWoodPart(WindowObject, qComponentSeries, qComponentProduct, qPartCategory, qLocation, qComponentProfile, qDefaultLength, qComponentPartLength, qMaximumLength, qExtensionJambFaceDimension, qPlaneDownToThisFaceDimension, qWhichPiece, qProfileWidth, qProfileThickness, qSashType, qTypeOfUnit1, qTypeOfUnit, qUnitHinging, qPrepForOperator, qPrepForHardware, qLockHandleLocation, qPre106Prep, qKerfJamb, qTapeApplied, qCopedEnds, qGlazingBead, qMiteredEnds, qMiterBottomForNosing, qMiterBottomForSill, qIncludeBeadHolder, qSpecies, qBackbandApplied, qBackbevelCasing, qFingerjoints, qScreenPrep, qForLockSide, qNumberOfLocks, qEndOrCenterStop, qStopLocation, qForRadiusGeometricUnit, qUnitShape, qRadiusGeometricDescription, qCustomWoodPartSpecies, qFinishType, qColor, qWhichSidePreFinished, qQuantity, qNotchNosingEnds, qNotchLength, qRetractableScreenCover)
            FilterStandAloneComponentPartsScreen(WindowObject, qComponentSeries, qComponentProduct, qIncludeWoodParts, qModel, qUnitHinging, qSpringScreen, qPlungerPinLocation, qHandleLocation, qCrossBarLocation, qLeftSideOSVTopPlungerLocation, qLeftSideOSVBottomPlungerLocation, qRightSideOSVTopPlungerLocation, qRightSideOSVBottomPlungerLocation, qScreenPinLocationLeftOSV, qScreenPinLocationRightOSV, qSpecialHandleLocation, qScreen711, qSpecialCrossBarLocation, qNumberOfPanelsWide, qScreenOperationHinging)
            FilterStandAloneComponentPartsGlass(WindowObject, qMinDPRating, qCustomShapeDescription)
            FilterStandAloneComponentPartsPanelInsert(WindowObject, qCustomShapeDescription, qPanelInsertMaterial, qPanelInsertConstruction, qWoodPanelInsertProfile, qMetalPanelInsertProfile, qInsertBeadProfile)
            FilterCustomWoodInsert(SourceWindow, qCustomWoodInsert, qCustomWoodInsertApproval, qCustomWoodInsertApprovedBy, qCustomWoodInsertApprovalComments, qCustomWoodInsertVendor, qCustomWoodInsertQuoteFromVendor, qCustomWoodInsertListAddOn, qCustomWoodInsertShippingSetupListAddOn, qCustomWoodInsertMilenixVendorQuoteLeadTime, qCustomWoodInsertProfileNumber)
            FilterCustomInsertBead(SourceWindow, qCustomInsertBead, qCustomInsertBeadApproval, qCustomInsertBeadApprovedBy, qCustomInsertBeadApprovalComments, qCustomInsertBeadVendor, qCustomInsertBeadQuoteFromVendor, qCustomInsertBeadListAddOn, qCustomInsertBeadShippingSetupListAddOn, qCustomInsertBeadMilenixVendorQuoteLeadTime, qCustomInsertBeadProfileNumber)
            ' The misc hardware filter runs after all the other hardware filters, so its settings
            ' on the shared part questions come last among them.
            FilterStandAloneComponentPartsMiscHardware(WindowObject, qColor, qPartNumber, qBasePartNumber, qProfileNumber, qPartDescription, qPartLeadTime, qQuantity, qADAUniversalDesignApproved, qHardwareType)
            FilterStandAloneComponentPartsComplementaryItems(WindowObject, qgCompItems)
            FilterWoodPartRadiusApproval(WindowObject, qWoodPartRadGeoApproval, qWoodPartRadGeoApprovedBy, qWoodPartRadGeoApprovedByComments, qWoodPartRadGeoListAddOn, qWoodPartRadGeoLeadTime)
            FilterCustomWoodPartSpeciesApproval(WindowObject, qSpecies, qCustomWoodPartSpeciesApproval, qCustomWoodPartSpeciesApprovedBy, qCustomWoodPartSpeciesApprovalComments, qCustomWoodPartSpeciesVendor, qCustomWoodPartSpeciesQuoteFromVendor, qCustomWoodPartSpeciesListAddOn, qCustomWoodPartSpeciesShippingSetupListAddOn, qCustomSpeciesMilenixVendorQuoteLeadTime)
            FilterCustomWoodPartProfileApproval(WindowObject, qComponentProfile, qCustomWoodPartProfile, qCustomWoodPartProfileDescription, qCustomWoodPartProfileApproval, qCustomWoodPartProfileApprovedBy, qCustomWoodPartProfileApprovalComments, qCustomWoodPartProfileVendor, qCustomWoodPartProfileQuoteFromVendor, qCustomWoodPartProfileListAddOn, qCustomWoodPartProfileShippingSetupListAddOn, qCustomProfileLeadTime)
        End If
        ' Aluminum extrusions hide the whole Unit group first, then re-show only the notes
        ' questions. Apart from that, their questions come from the Extrusion Component Parts
        ' group.
        If CC_IsStandAloneComponentPartsAluminumExtrusion(WindowObject) Then
            'Hide all questions in the unit question group
            qgUnit.HideAllQuestions()

            'filter the additional notes question
            Dim qAdditionalUnitNotes As Question = qgUnit.Questions("Additional Unit Notes")
            ' As in the other stand-alone block, Unit Notes Approval is looked up again here,
            ' after the Unit group has already been hidden.
            Dim qUnitNotesApproval1 As Question = qgUnit.Questions("Unit Notes Approval")
            If Not qAdditionalUnitNotes Is Nothing Then
                qAdditionalUnitNotes.Visible = True
                Dim strAdditionalUnitNotes As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Additional Unit Notes")
                Dim strUnitNotesApproved As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Unit Notes Approved By")
                If strAdditionalUnitNotes = "Yes" Then
                    qUnitNotesApproval1.Visible = True
                    qUnitNotesAddOn.Visible = True
                    Dim UnitNotesApproval As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Unit Notes Approval")
                    If UnitNotesApproval = "Yes" Then
                        qUnitNotesApprovedBy.Visible = True
                        qUnitNotesApprovalComments.Visible = True
                        qUnitNotesVendor.Visible = True
                        qUnitNotesQuoteFromVendor.Visible = True
                        qUnitNotesMilenixVendorQuoteLeadTime.Visible = True
                    End If
                End If
            End If

            ' ValidateUnitNotes runs right after the notes visibility is set, and it runs again
            ' near the end of the method for every window.
            ValidateUnitNotes(WindowObject, qgUnit)

            'question group
            Dim qgExtrusions As QuestionGroup = WindowObject.QuestionGroups("Extrusion Component Parts")
            Dim qgAdditionalItems As QuestionGroup = WindowObject.QuestionGroups("Additional Items")

            'declare Extrusion Component Part Questions
            Dim qFinishType As Question = qgExtrusions.Questions("Finish Type")
            Dim qColor As Question = qgExtrusions.Questions("Color")
            Dim qCustomColor As Question = qgExtrusions.Questions("Custom Color")
            Dim qRadius As Question = qgExtrusions.Questions("Radius")
            Dim qRadiusDescription As Question = qgExtrusions.Questions("Radius Description")
            ' The entry type and entry questions go to the aluminum extrusion filter. The entry
            ' question also goes to the profile approval filter.
            Dim qComponentProfileEntryType As Question = qgExtrusions.Questions("Component Profile Entry Type")
            Dim qComponentProfileEntry As Question = qgExtrusions.Questions("Component Profile Entry")
            Dim qComponentProfileDescription As Question = qgExtrusions.Questions("Component Profile Description")
            Dim qComponentProfile As Question = qgExtrusions.Questions("Component Profile")
            Dim qComponentPartLength As Question = qgExtrusions.Questions("Component Part Length")
            Dim qLength As Question = qgExtrusions.Questions("Length")
            ' Cut Length, Length, Default Length and MaximumLength all go to the aluminum
            ' extrusion filter.
            Dim qCutLength As Question = qgExtrusions.Questions("Cut Length")
            Dim qDefaultLength As Question = qgExtrusions.Questions("Default Length")
            Dim qMaximumLength As Question = qgExtrusions.Questions("MaximumLength")
            Dim qSashType As Question = qgExtrusions.Questions("Sash Type")
            Dim qNotchForCasing As Question = qgExtrusions.Questions("Notch For Casing")
            Dim qNotchForBackband As Question = qgExtrusions.Questions("Notch For Backband")
            Dim qUsedForExtendedHorns As Question = qgExtrusions.Questions("Used For Extended Horns?")
            Dim qStockPart As Question = qgExtrusions.Questions("Stock Part?")
            qWhichPiece = qgExtrusions.Questions("Which Piece")
            Dim qTopMiter As Question = qgExtrusions.Questions("Top Miter")
            Dim qTypeOfUnit As Question = qgExtrusions.Questions("Type Of Unit (Bottom Angle)")
            ' Fab For Holes appears only in the aluminum extrusion filter's argument list.
            Dim qFabForHoles As Question = qgExtrusions.Questions("Fab For Holes")
            Dim qMiterBottomForSill As Question = qgExtrusions.Questions("Miter Bottom For Sill")
            Dim qMiterBottomForNosing As Question = qgExtrusions.Questions("Miter Bottom For Nosing")
            Dim qMiteredEnds As Question = qgExtrusions.Questions("Mitered Ends")
            Dim qPrepForHardware As Question = qgExtrusions.Questions("Prep for Hardware")
            Dim qLockHandleLocation As Question = qgExtrusions.Questions("Lock Handle Location")
            Dim qPartDescription As Question = qgExtrusions.Questions("Part Description")
            Dim qTapeApplied As Question = qgExtrusions.Questions("Tape Applied")
            Dim qQuantity As Question = qgExtrusions.Questions("Quantity")

            'declare additional items questions
            Dim qAdditionalitem1 As Question = qgAdditionalItems.Questions("Additional Item 1")
            Dim qAddItem1PartNumber As Question = qgAdditionalItems.Questions("Additional Item 1 Part Number")
            Dim qAddItem1Qty As Question = qgAdditionalItems.Questions("Additional Item 1 Quantity")
            Dim qAdditionalitem2 As Question = qgAdditionalItems.Questions("Additional Item 2")
            Dim qAddItem2PartNumber As Question = qgAdditionalItems.Questions("Additional Item 2 Part Number")
            Dim qAddItem2Qty As Question = qgAdditionalItems.Questions("Additional Item 2 Quantity")
            Dim qAdditionalitem3 As Question = qgAdditionalItems.Questions("Additional Item 3")
            Dim qAddItem3PartNumber As Question = qgAdditionalItems.Questions("Additional Item 3 Part Number")
            Dim qAddItem3Qty As Question = qgAdditionalItems.Questions("Additional Item 3 Quantity")
            Dim qAdditionalitem4 As Question = qgAdditionalItems.Questions("Additional Item 4")
            Dim qAddItem4PartNumber As Question = qgAdditionalItems.Questions("Additional Item 4 Part Number")
            Dim qAddItem4Qty As Question = qgAdditionalItems.Questions("Additional Item 4 Quantity")
            Dim qAdditionalitem5 As Question = qgAdditionalItems.Questions("Additional Item 5")
            Dim qAddItem5PartNumber As Question = qgAdditionalItems.Questions("Additional Item 5 Part Number")
            Dim qAddItem5Qty As Question = qgAdditionalItems.Questions("Additional Item 5 Quantity")

            'declare Custom Extrusion part questions
            Dim qcustomColorApproval As Question = qgExtrusions.Questions("Custom Color Approval")
            Dim qcustomColorApprovedBy As Question = qgExtrusions.Questions("Custom Color Approved By")
            Dim qcustomColorApprovalComments As Question = qgExtrusions.Questions("Custom Color Approval Comments")
            Dim qcustomColorVendor As Question = qgExtrusions.Questions("Custom Color Vendor")
            Dim qcustomColorQuoteFromVendor As Question = qgExtrusions.Questions("Custom Color Quote# from Vendor")
            Dim qcustomColorMilenixColorCode As Question = qgExtrusions.Questions("Custom Milenix Color Code")
            Dim qcustomColorListAddOn As Question = qgExtrusions.Questions("Custom Color List Add-On")
            Dim qcustomColorShippingSetupListAddOn As Question = qgExtrusions.Questions("Custom Color Shipping/Setup List Add-On")
            Dim qcustomColorVendorQuoteLeadTime As Question = qgExtrusions.Questions("Custom Color Vendor Quote Lead Time (Days)")
            ' The five profile approval questions go to
            ' FilterAluminumExtrusionComponentProfileApproval after the main extrusion filter has
            ' run.
            Dim qComponentProfilePartApproval As Question = qgExtrusions.Questions("Component Profile Part Approval")
            Dim qComponentProfilePartApprovedBy As Question = qgExtrusions.Questions("Component Profile Part Approved By")
            Dim qComponentProfilePartApprovalComments As Question = qgExtrusions.Questions("Component Profile Part Approval Comments")
            Dim qComponentProfilePartListPrice As Question = qgExtrusions.Questions("Component Profile Part List Price")
            Dim qComponentProfilePartLeadTime As Question = qgExtrusions.Questions("Component Profile Part Lead Time (Days)")
            ' The radius approval set is filtered last in this block, after the profile approval
            ' call.
            Dim qAluminumExtrusionRadiusApproval As Question = qgExtrusions.Questions("Aluminum Extrusion Radius Approval")
            Dim qAluminumExtrusionRadiusApprovedBy As Question = qgExtrusions.Questions("Aluminum Extrusion Radius Approved By")
            Dim qAluminumExtrusionRadiusApprovalComments As Question = qgExtrusions.Questions("Aluminum Extrusion Radius Approval Comments")
            Dim qAluminumExtrusionRadiusListAddOn As Question = qgExtrusions.Questions("Aluminum Extrusion Radius List Add-On")
            Dim qAluminumExtrusionRadiusLeadTime As Question = qgExtrusions.Questions("Aluminum Extrusion Radius Lead Time (Days)")

            'call filter functions
            FilterStandAloneComponentPartsAluminumExtrusion(WindowObject, qComponentProfileEntryType, qComponentProfileEntry, qComponentProfileDescription, qComponentProfile, qDefaultLength, qLength, qCutLength, qMaximumLength, qSashType, qWhichPiece, qNotchForCasing, qNotchForBackband, qUsedForExtendedHorns, qFinishType, qColor, qCustomColor, qcustomColorApproval, qcustomColorApprovedBy, qcustomColorApprovalComments, qcustomColorVendor, qcustomColorQuoteFromVendor, qcustomColorMilenixColorCode, qcustomColorListAddOn, qcustomColorShippingSetupListAddOn, qcustomColorVendorQuoteLeadTime, qRadius, qRadiusDescription, qTopMiter, qTypeOfUnit, qFabForHoles, qMiterBottomForSill, qMiterBottomForNosing, qMiteredEnds, qPrepForHardware, qLockHandleLocation, qPartDescription, qTapeApplied, qQuantity)
            FilterAluminumExtrusionComponentProfileApproval(WindowObject, qComponentProfileEntry, qComponentProfilePartApproval, qComponentProfilePartApprovedBy, qComponentProfilePartApprovalComments, qComponentProfilePartListPrice, qComponentProfilePartLeadTime)
            FilterAluminumExtrusionRadiusApproval(WindowObject, qAluminumExtrusionRadiusApproval, qAluminumExtrusionRadiusApprovedBy, qAluminumExtrusionRadiusApprovalComments, qAluminumExtrusionRadiusListAddOn, qAluminumExtrusionRadiusLeadTime)

        End If

        ' Vinyl extrusions follow the same pattern as aluminum ones, using the Vinyl Extrusion
        ' Component Parts group.
        If CC_IsStandAloneComponentPartsVinylExtrusion(WindowObject) Then
            'Hide all questions in the unit question group
            qgUnit.HideAllQuestions()

            'filter the additional notes question
            Dim qAdditionalUnitNotes As Question = qgUnit.Questions("Additional Unit Notes")
            Dim qUnitNotesApproval1 As Question = qgUnit.Questions("Unit Notes Approval")
            If Not qAdditionalUnitNotes Is Nothing Then
                qAdditionalUnitNotes.Visible = True
                Dim strAdditionalUnitNotes As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Additional Unit Notes")
                Dim strUnitNotesApproved As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Unit Notes Approved By")
                If strAdditionalUnitNotes = "Yes" Then
                    qUnitNotesApproval1.Visible = True
                    qUnitNotesAddOn.Visible = True
                    Dim UnitNotesApproval As String = GetQuestionCurrentBackEndValue(WindowObject, "Unit", "Unit Notes Approval")
                    If UnitNotesApproval = "Yes" Then
                        qUnitNotesApprovedBy.Visible = True
                        qUnitNotesApprovalComments.Visible = True
                        qUnitNotesVendor.Visible = True
                        qUnitNotesQuoteFromVendor.Visible = True
                        qUnitNotesMilenixVendorQuoteLeadTime.Visible = True
                    End If
                End If
            End If

            ValidateUnitNotes(WindowObject, qgUnit)

            'question group
            Dim qgVinylExtrusions As QuestionGroup = WindowObject.QuestionGroups("Vinyl Extrusion Component Parts")
            Dim qgAdditionalItems As QuestionGroup = WindowObject.QuestionGroups("Additional Items")

            'declare Fabricated Component Question
            Dim qComponentProfileEntryType As Question = qgVinylExtrusions.Questions("Component Profile Entry Type")
            Dim qComponentProfileEntry As Question = qgVinylExtrusions.Questions("Component Profile Entry")
            Dim qComponentProfileDescription As Question = qgVinylExtrusions.Questions("Component Profile Description")
            Dim qComponentProfile As Question = qgVinylExtrusions.Questions("Component Profile")
            ' Part Number and Vinyl Extrusion Color appear in the vinyl filter's argument list but
            ' not in the aluminum one.
            Dim qPartNumber As Question = qgVinylExtrusions.Questions("Part Number")
            Dim qVinylExtrusionColor As Question = qgVinylExtrusions.Questions("Vinyl Extrusion Color")
            Dim qFinishType As Question = qgVinylExtrusions.Questions("Finish Type")
            Dim qColor As Question = qgVinylExtrusions.Questions("Color")
            Dim qLength As Question = qgVinylExtrusions.Questions("Length")
            Dim qCutLength As Question = qgVinylExtrusions.Questions("Cut Length")
            qWhichPiece = qgVinylExtrusions.Questions("Which Piece")
            Dim qNotched As Question = qgVinylExtrusions.Questions("Notched")
            Dim qQuantity As Question = qgVinylExtrusions.Questions("Quantity")
            Dim qSashType As Question = qgVinylExtrusions.Questions("Sash Type")
            Dim qTypeOfUnit As Question = qgVinylExtrusions.Questions("Type of Unit")
            Dim qCustomColor As Question = qgVinylExtrusions.Questions("Custom Color")
            Dim qCustomColorApproval As Question = qgVinylExtrusions.Questions("Custom Color Approval")
            Dim qCustomColorApprovedBy As Question = qgVinylExtrusions.Questions("Custom Color Approved By")
            Dim qCustomColorApprovalComments As Question = qgVinylExtrusions.Questions("Custom Color Approval Comments")
            Dim qCustomColorVendor As Question = qgVinylExtrusions.Questions("Custom Color Vendor")
            Dim qCustomColorQuoteFromVendor As Question = qgVinylExtrusions.Questions("Custom Color Quote# from Vendor")
            Dim qCustomMilenixColorCode As Question = qgVinylExtrusions.Questions("Custom Milenix Color Code")
            Dim qCustomColorListAddOn As Question = qgVinylExtrusions.Questions("Custom Color List Add-On")
            Dim qCustomColorShippingSetupListAddOn As Question = qgVinylExtrusions.Questions("Custom Color Shipping/Setup List Add-On")
            Dim qCustomColorVendorQuoteLeadTime As Question = qgVinylExtrusions.Questions("Custom Color Vendor Quote Lead Time (Days)")

            'declare additional items questions
            Dim qAdditionalitem1 As Question = qgAdditionalItems.Questions("Additional Item 1")
            Dim qAddItem1PartNumber As Question = qgAdditionalItems.Questions("Additional Item 1 Part Number")
            Dim qAddItem1Qty As Question = qgAdditionalItems.Questions("Additional Item 1 Quantity")
            Dim qAdditionalitem2 As Question = qgAdditionalItems.Questions("Additional Item 2")
            Dim qAddItem2PartNumber As Question = qgAdditionalItems.Questions("Additional Item 2 Part Number")
            Dim qAddItem2Qty As Question = qgAdditionalItems.Questions("Additional Item 2 Quantity")
            Dim qAdditionalitem3 As Question = qgAdditionalItems.Questions("Additional Item 3")
            Dim qAddItem3PartNumber As Question = qgAdditionalItems.Questions("Additional Item 3 Part Number")
            Dim qAddItem3Qty As Question = qgAdditionalItems.Questions("Additional Item 3 Quantity")
            Dim qAdditionalitem4 As Question = qgAdditionalItems.Questions("Additional Item 4")
            Dim qAddItem4PartNumber As Question = qgAdditionalItems.Questions("Additional Item 4 Part Number")
            Dim qAddItem4Qty As Question = qgAdditionalItems.Questions("Additional Item 4 Quantity")
            Dim qAdditionalitem5 As Question = qgAdditionalItems.Questions("Additional Item 5")
            Dim qAddItem5PartNumber As Question = qgAdditionalItems.Questions("Additional Item 5 Part Number")
            Dim qAddItem5Qty As Question = qgAdditionalItems.Questions("Additional Item 5 Quantity")

            'declare Custom Extrusion part question
            Dim qComponentProfilePartApproval As Question = qgVinylExtrusions.Questions("Component Profile Part Approval")
            Dim qComponentProfilePartApprovedBy As Question = qgVinylExtrusions.Questions("Component Profile Part Approved By")
            Dim qComponentProfilePartApprovalComments As Question = qgVinylExtrusions.Questions("Component Profile Part Approval Comments")
            Dim qComponentProfilePartListPrice As Question = qgVinylExtrusions.Questions("Component Profile Part List Price")
            Dim qComponentProfilePartLeadTime As Question = qgVinylExtrusions.Questions("Component Profile Part Lead Time (Days)")
            'call filter function
            FilterStandAloneComponentPartsVinylExtrusion(WindowObject, qComponentProfileEntryType, qComponentProfileEntry, qComponentProfileDescription, qComponentProfile, qPartNumber, qVinylExtrusionColor, qFinishType, qColor, qCustomColor, qCustomColorApproval, qCustomColorApprovedBy, qCustomColorApprovalComments, qCustomColorVendor, qCustomColorQuoteFromVendor, qCustomMilenixColorCode, qCustomColorListAddOn, qCustomColorShippingSetupListAddOn, qCustomColorVendorQuoteLeadTime, qLength, qCutLength, qWhichPiece, qNotched, qSashType, qTypeOfUnit, qQuantity)
            ' This call acts only when the entry type is Enter Profile. If the looked-up ID prefix
            ' matches the entry and an approval number exists, nothing is shown. Otherwise
            ' internal users get the approval questions, and other users see an existing approval
            ' read-only. An ID with a dash at position 6 compares its first four characters with
            ' the entry, and one with a dash at position 7 compares its first five. All five
            ' approval questions are revalidated whatever the entry type, provided none is
            ' missing.
            FilterVinylExtrusionComponentProfileApproval(WindowObject, qComponentProfileEntry, qComponentProfilePartApproval, qComponentProfilePartApprovedBy, qComponentProfilePartApprovalComments, qComponentProfilePartListPrice, qComponentProfilePartLeadTime)
        End If

        'lock unit with inswing/outswing selected in the cap window
        LockInswingOutswing(SourceWindow)

        'compute one tuple sash
        ComputeNumberOfTracks(WindowObject, qTotalNumOfTracks)
        ' After the total, the continuous, LH and RH track counts are computed, each into its own
        ' question.
        ComputeNumberOfContinuousTracks(WindowObject, qNumOfContTracks)
        ComputeNumberOfLHTracks(WindowObject, qNumOfLHTracks)
        ComputeNumberOfRHTracks(WindowObject, qNumOfRHTracks)

        'Compute UDF1(Single Panel Location)
        GetPanelLocations(WindowObject)
        'Compute UDF13(Single Panel Function)
        GetPanelFunction(WindowObject)

        ' The PTAC group is optional. Windows without it skip PTAC filtering entirely.
        Dim qGPTAC As QuestionGroup = WindowObject.QuestionGroups("PTAC")
        If Not qGPTAC Is Nothing Then
            ' The PTAC questions all go in one call to FilterPTACLouver, and the argument order
            ' there differs from their declaration order here.
            Dim qPTACLouver As Question = qGPTAC.Questions("PTAC Louver")
            Dim qShipPTACloose As Question = qGPTAC.Questions("Ship PTAC Loose")
            Dim qPTACLouverApproval As Question = qGPTAC.Questions("PTAC Louver Approval")
            Dim qPTACLouverApprovalComments As Question = qGPTAC.Questions("PTAC Louver Approval Comments")
            ' The six lettered dimension questions are passed to FilterPTACLouver as a run, A
            ' through F.
            Dim qADimension As Question = qGPTAC.Questions("A Dimension")
            Dim qBDimension As Question = qGPTAC.Questions("B Dimension")
            Dim qCDimension As Question = qGPTAC.Questions("C Dimension")
            Dim qDDimension As Question = qGPTAC.Questions("D Dimension")
            Dim qEDimension As Question = qGPTAC.Questions("E Dimension")
            Dim qFDimension As Question = qGPTAC.Questions("F Dimension")
            Dim qPTACUnitType As Question = qGPTAC.Questions("PTAC Unit Type")

            Dim qUnitModel As Question = qGPTAC.Questions("Unit Model #")

            Dim qDrainOptions As Question = qGPTAC.Questions("Drain Options")
            Dim qOtherBlankOffInfo As Question = qGPTAC.Questions("Other Blank-Off Info")
            Dim qAdditionalPTACRequirements As Question = qGPTAC.Questions("Additional PTAC Requirements")
            Dim qAdditionalDrainInfo As Question = qGPTAC.Questions("Additional Drain Info")

            ' The list add-on question is the last argument to FilterPTACLouver.
            Dim qPTACListPrice As Question = qGPTAC.Questions("PTAC Unit List Add-On")

            'Filter PTAC Louver
            FilterPTACLouver(WindowObject, qPTACLouver, qOtherBlankOffInfo, qShipPTACloose, qPTACLouverApproval, qPTACLouverApprovalComments, qADimension, qBDimension, qCDimension, qDDimension, qEDimension, qFDimension, qPTACUnitType, qUnitModel, qDrainOptions, qAdditionalDrainInfo, qAdditionalPTACRequirements, qPTACListPrice)
        End If


        'determine the source window on the product type (component parts, component parts from the unit,
        blnIsComponentParts = CC_IsComponentParts(WindowObject)
        blnIsFieldService = CC_IsFieldService(WindowObject)

        'Declare Unit Group Question Object
        Dim qForWhichMullGroup As Question = qgUnit.Questions("For Which Mull Group")
        ' Both service filters are called by class and function name through
        ' RunPKLibraryClassFunction, with their arguments in an object array. A renamed function
        ' or a changed parameter list would not be caught when this code compiles.
        Dim qForWhichUnit As Question = qgUnit.Questions("For Which Unit")

        'filter the type of component part question
        FilterComponentPartType(WindowObject, qCompPartType)

        'for field service
        If blnIsComponentParts Then LibraryObject.RunPKLibraryClassFunction(1011, "WindowQuestionFiltering_Service", "FilterServiceMullGroup", New Object() {WindowObject, qForWhichMullGroup})

        'for field service
        If blnIsComponentParts Then LibraryObject.RunPKLibraryClassFunction(1011, "WindowQuestionFiltering_Service", "FilterServiceUnit", New Object() {WindowObject, qForWhichUnit})

        ' The component part filters run only when RunComponentPartFilteringForWindow allows them
        ' for this window.
        If RunComponentPartFilteringForWindow(WindowObject) Then
            ' These calls use the Unit group's component part questions declared at the top. Which
            ' Piece is the exception and may have been rebound.
            FilterComponentPart(WindowObject, qComponentPart)
            FilterComponentPartSubUnit(WindowObject, qComponentPartSubUnit)
            FilterComponentPartCompleteKit(WindowObject, qCompleteKit)
            ' qWhichPiece may by now be the Component Parts or an extrusion group's question,
            ' because the stand-alone blocks rebound it.
            FilterWhichPiece(WindowObject, qWhichPiece)
            ' Weatherstrip and part color were already filtered with the lineal-bulk questions
            ' above. This second pass is the one whose result stands for component part windows.
            FilterTypeOfWeatherstrip(WindowObject, qTypeOfWeatherstrip)
            FilterPartColor(WindowObject, qPartColor)
            FilterComponentPartKitQty(WindowObject, qKitQty)
            FilterOtherComponentQuestion(WindowObject, qOtherComponentPartNumber, qOtherComponentDescription, qOtherComponentTypeOfPart, qExteriorFinishandColor, qInteriorFinishandColor, qComponentSpecies, qComponentFingerJoints, qComponentLength, qAdditionalInformation)
            FilterOtherComponentApproval(WindowObject, qOtherComponentApproval, qOtherComponentApprovedBy, qOtherComponentApprovalComments, qOtherComponentListAddOn, qOtherComponentShippingSetuplistAddOn, qOtherComponentMilenixVendorQuoteLeadTime)
        End If

        ' qPanelThickness here is the Component Parts question if the stand-alone block above
        ' rebound it; otherwise it is the Unit group question. Both hides run after all the
        ' stand-alone filters, so they override anything those filters showed.
        If CC_IsStandAloneComponentPartsWoodPart(WindowObject) Then
            If Not qPanelThickness Is Nothing Then qPanelThickness.Visible = False
            If Not qHinging Is Nothing Then qHinging.Visible = False
        End If

        'filter custom unit notes based on type of unit
        ValidateUnitNotes(WindowObject, qgUnit)

        'Look for other Milenix Item
        blnIsOtherMilenixItem = CC_IsOtherMilenixItem(SourceWindow)

        'look for other shape
        blnIsOtherShape = CC_IsOtherShape(SourceWindow)

        'look for other milenix part
        blnIsOtherMilenixPart = CC_IsOtherMilenixPart(SourceWindow)

        'look for custom unit
        blnIsCustomUnit = CC_IsCustomUnit(SourceWindow)

        'look for special order item
        blnIsSpecialOrderItem = CC_IsSpecialOrderItem(SourceWindow)

        ' Other-item and other-shape windows start from an empty Unit group and show only the few
        ' questions below. An other-shape window also meets the custom-unit block further down.
        ' That block hides the Unit group again and reapplies its own rules, so for other shapes
        ' the later block decides what remains visible in the Unit group.
        If blnIsOtherMilenixItem Or blnIsOtherShape Then

            ' Everything in the Unit group is hidden first. Only Unit Type, Frame Type and Model
            ' can come back below, and only for other shapes.
            qgUnit.HideAllQuestions()
            'check if user is on Dev server
            Dim blnIsUserOnDev As Boolean = CC_IsUserOnDevServer(SourceWindow)
            'check if user is on test server
            Dim blnIsUserOnTest As Boolean = CC_IsUserOnTestServer(SourceWindow)

            ' Frame Type and Model here are the same Unit group questions as qFrameType and
            ' qSeriesOfUnit at the top, looked up again by name.
            Dim qUnitType As Question = qgUnit.Questions("Unit Type")
            Dim qItemFrameType As Question = qgUnit.Questions("Frame Type")
            Dim qModel As Question = qgUnit.Questions("Model")

            If blnIsOtherShape Then
                ' Here Unit Type needs the dev server. The custom-unit block later accepts dev or
                ' test, and for other shapes that later rule is the one that stands.
                If blnIsUserOnDev Then
                    If Not qUnitType Is Nothing Then qUnitType.Visible = True
                End If
                If Not qItemFrameType Is Nothing Then qItemFrameType.Visible = True
                ' Model is shown only for the exact series literal with no product configuration.
                If strProductSeries = "Ultra Series" And SourceWindow.ProductConfiguration = ProductConfigurations.None Then
                    If Not qModel Is Nothing Then qModel.Visible = True
                End If
            End If

            ' The Item group is optional. Without it, only the Unit group steps above apply.
            Dim qgItemGroup As QuestionGroup = WindowObject.QuestionGroups("Item")
            If Not qgItemGroup Is Nothing Then
                Dim qUnitOfMeasure As Question = qgItemGroup.Questions("Unit Of Measure")
                Dim qItemWidth As Question = qgItemGroup.Questions("Item Width")
                Dim qItemHeight As Question = qgItemGroup.Questions("Item Height")
                Dim qItemDescription As Question = qgItemGroup.Questions("Item Description")
                Dim qItemLeadTime As Question = qgItemGroup.Questions("Item Lead Time (Days)")
                Dim qItemPrice As Question = qgItemGroup.Questions("Item Price")

                ' The item unit of measure is shown for other items, never for other shapes.
                If Not blnIsOtherShape Then
                    If Not qUnitOfMeasure Is Nothing Then qUnitOfMeasure.Visible = True
                End If
                ' Item Description is always shown when present. Item Lead Time is shown only to
                ' internal users.
                If Not qItemDescription Is Nothing Then qItemDescription.Visible = True
                If blnIsInternal Then
                    If Not qItemLeadTime Is Nothing Then qItemLeadTime.Visible = True
                End If
                If Not qItemPrice Is Nothing Then
                    ' The price stays hidden only when the window is both CC_IsVistaLuxeAL and an
                    ' other item.
                    If Not (CC_IsVistaLuxeAL(SourceWindow) And CC_IsOtherMilenixItem(SourceWindow)) Then
                        qItemPrice.Visible = True
                    End If
                End If
                ' The unit of measure is read from the source window's Item group, while the
                ' questions shown or hidden come from the top window's group.
                Dim strItemUnitOfMeasure As String = GetQuestionCurrentBackEndValue(SourceWindow, "Item", "Unit Of Measure")
                If Not qItemWidth Is Nothing And Not qItemHeight Is Nothing Then
                    ' There are three outcomes. A set unit of measure other than "Not Applicable"
                    ' shows width and height for non-shapes. "Not Applicable", or an other shape,
                    ' hides them. An empty unit of measure on a non-shape matches neither branch,
                    ' and width and height keep their current visibility.
                    If Not strItemUnitOfMeasure = "Not Applicable" And strItemUnitOfMeasure <> "" And Not blnIsOtherShape Then
                        qItemWidth.Visible = True
                        qItemHeight.Visible = True
                    ElseIf strItemUnitOfMeasure = "Not Applicable" Or CC_IsOtherShape(WindowObject) Then
                        qItemWidth.Visible = False
                        qItemHeight.Visible = False
                    End If
                End If
            End If

        End If

        ' Other parts rebuild the Unit group from scratch and work mainly in the Part group. The
        ' vendor and part lookups below can fill and lock several answers.
        If blnIsOtherMilenixPart Then
            'hide all questions
            qgUnit.HideAllQuestions()
            'check if the user is using part number
            Dim blnIsByPartNumber As Boolean = CC_IsByPartNumber(SourceWindow)
            'check if the user is on Dev server
            Dim blnIsUserOnDev As Boolean = CC_IsUserOnDevServer(SourceWindow)
            'declare willCalculate
            Dim blnWillCalculate As Boolean = False
            ' The Part group is optional. Without it, other parts only get the Unit group hidden.
            Dim qgPart As QuestionGroup = WindowObject.QuestionGroups("Part")
            If Not qgPart Is Nothing Then
                'grad part questions
                Dim qTypeOfPartNumber As Question = qgPart.Questions("Type Of Part Number")
                Dim qVendorNumber As Question = qgPart.Questions("Vendor Number")
                Dim qVendorName As Question = qgPart.Questions("Vendor Name")
                Dim qVendorPartNumber As Question = qgPart.Questions("Vendor Part Number")
                Dim qPartNumber As Question = qgPart.Questions("Part Number")
                Dim qMatchedToMilenixPartNumber As Question = qgPart.Questions("Matched To Milenix Part Number")
                ' Description, unit of measure and lead time can be filled and locked by the
                ' by-part-number lookup below. The lead time for ordinary part numbers comes from
                ' a separate lookup.
                Dim qPartDescription As Question = qgPart.Questions("Part Description")
                Dim qPartUnitOfMeasure As Question = qgPart.Questions("Part Unit Of Measure")
                Dim qPartLeadTime As Question = qgPart.Questions("Part Lead Time (Days)")
                ' Price, resell and group ID are filled from the part lookup's fields 2, 4 and 5.
                Dim qPartPrice As Question = qgPart.Questions("Part Price")
                Dim qPartResell As Question = qgPart.Questions("Part Resell")
                Dim qPartGroupID As Question = qgPart.Questions("Part GroupID")
                Dim qQuantity As Question = qgPart.Questions("Quantity")
                'custom other milenix part question
                Dim qPartApproval As Question = qgPart.Questions("Part Approval")
                Dim qPartApprovedBy As Question = qgPart.Questions("Part Approved By")
                Dim qPartApprovalComments As Question = qgPart.Questions("Part Approval Comments")
                ' CustomSpecialOrderPart is the placeholder for "no match found". The vendor and
                ' part steps below compare against this exact text, so it must not change in one
                ' place only.
                Dim strVendorNumber As String = "CustomSpecialOrderPart"
                Dim strVendorName As String = "CustomSpecialOrderPart"
                Dim strMilenixMatchedPartNumber As String = "CustomSpecialOrderPart"
                Dim strVendorLookup As String = ""
                'ensure other part questions are visible
                If Not qTypeOfPartNumber Is Nothing Then
                    qTypeOfPartNumber.Visible = True
                    'Get the type of part number answer to see if the vendor name and number questions should be visible
                    Dim strTypeOfPartNumber As String = qTypeOfPartNumber.CurrentStringValue.ToString
                    If strTypeOfPartNumber <> "" Then
                        ' Only the exact answer Vendor Part Number turns on the vendor path. It
                        ' shows Vendor Name here and, through blnWillCalculate, Vendor Number
                        ' below.
                        If strTypeOfPartNumber = "Vendor Part Number" Then
                            blnWillCalculate = True
                            If Not qVendorName Is Nothing Then qVendorName.Visible = True
                        End If
                    End If
                End If
                If Not qVendorPartNumber Is Nothing Then qVendorPartNumber.Visible = True
                If Not qPartNumber Is Nothing Then qPartNumber.Visible = True
                If Not qPartDescription Is Nothing Then qPartDescription.Visible = True
                If Not qPartUnitOfMeasure Is Nothing Then
                    ' Part Unit Of Measure is shown only when the part is entered by part number.
                    If blnIsByPartNumber Then qPartUnitOfMeasure.Visible = True
                End If
                If blnIsInternal Then
                    If Not qPartLeadTime Is Nothing Then qPartLeadTime.Visible = True
                End If
                If blnWillCalculate Then
                    qVendorNumber.Visible = True
                    ' The placeholder is cleared here so that, when no lookup below fills it, the
                    ' by-part-number step writes an empty vendor number rather than the
                    ' placeholder.
                    strVendorNumber = ""
                    Dim strEnteredVendorNumber As String = qVendorNumber.CurrentStringValue.ToString
                    ' An empty vendor number skips the name lookup but leaves blnWillCalculate
                    ' True, so the vendor part number step below still runs.
                    If strEnteredVendorNumber <> "" Then
                        'Grap and set the vendor name question
                        Dim blnDoNotValidate As Boolean = False
                        Dim blnMatchFound As Object = False
                        strVendorLookup = "Vendor Name"
                        Dim strNewVendorName As String
                        ' The vendor name is looked up from the typed vendor number. When found,
                        ' it is written and locked with an application lock, so the user cannot
                        ' type a name that disagrees with the number.
                        strNewVendorName = PKOtherPartByVendorNameFromNumber(SourceWindow, strEnteredVendorNumber)
                        ' For example, a lookup returning UNKNOWN writes the placeholder into
                        ' Vendor Name and locks it. An empty result changes nothing on Vendor
                        ' Name.
                        strVendorName = strNewVendorName
                        If strNewVendorName <> "" Then
                            strVendorName = strNewVendorName
                            blnDoNotValidate = True
                            'set vendorname, its milenix matched number and see if we can set will ignore validation flag true
                            If strVendorName <> "" And strVendorName <> "UNKNOWN" Then
                                qVendorName.CurrentStringValue = strVendorName
                                qVendorName.Locked = True
                                qVendorName.CommonLocked = CommonLock.Application
                                blnWillCalculate = True
                            ElseIf strVendorName = "UNKNOWN" Then
                                qVendorName.CurrentStringValue = "CustomSpecialOrderPart"
                                qVendorName.Locked = True
                                qVendorName.CommonLocked = CommonLock.Application
                                blnWillCalculate = True
                            Else
                                qVendorName.Locked = False
                                qVendorName.CommonLocked = CommonLock.Default
                                blnMatchFound = True
                            End If
                        Else
                            'a special order part or unkown or current number has changed
                        End If
                    End If
                End If
                'ignore the rest of the code if the validation was issued
                If blnWillCalculate Then
                    'handle the QVendorPartNumber to see if we can calculate the next set of data
                    If Not qVendorPartNumber Is Nothing Then
                        ' This extra visibility test comes before the vendor part number lookup.
                        If Not qVendorPartNumber.CurrentStringValue Is Nothing Then
                            If qVendorPartNumber.Visible = True Then  'normally we can use visible since its invisible by default,  here it is opposite
                                ' The vendor part number drives one lookup whose fields are used
                                ' three times: field 0 for Vendor Number and Vendor Name, and
                                ' field 1 for Part Number.
                                Dim strNewVendorPartNumber As String = qVendorPartNumber.CurrentStringValue.ToString
                                If strNewVendorPartNumber <> "" Then
                                    Dim blnDoNotValidate As Object = False
                                    ' PKOtherPartData's vendor counterpart also returns
                                    ' pipe-separated fields. At least two fields (UBound > 0) are
                                    ' required before any is used. Field 1 becomes the locked Part
                                    ' Number.
                                    Dim strResults() As String = Split(PKOtherPartVendorData(SourceWindow, strNewVendorPartNumber), "|")
                                    If UBound(strResults) > 0 Then
                                        strMilenixMatchedPartNumber = Trim(strResults(0))
                                        ' A lookup answering CustomSpecialOrderPart or nothing
                                        ' leaves Vendor Number editable and marks the part as
                                        ' needing approval. A real value is written and locked
                                        ' with an application lock.
                                        If strMilenixMatchedPartNumber <> "CustomSpecialOrderPart" And strMilenixMatchedPartNumber <> "" Then
                                            qVendorNumber.CurrentStringValue = strMilenixMatchedPartNumber
                                            qVendorNumber.Locked = True
                                            qVendorNumber.CommonLocked = CommonLock.Application
                                            blnWillCalculate = True
                                        Else
                                            'its either a special order or unknown part so lock it out
                                            qVendorNumber.Locked = False
                                            qVendorNumber.CommonLocked = CommonLock.Default
                                            blnDoNotValidate = True
                                        End If
                                    End If

                                    'let us get when you lookup by Milenix Part Number (but its a vendor number)
                                    If UBound(strResults) > 0 Then
                                        ' Field 0 is read again, this time as the vendor name, so
                                        ' Vendor Number and Vendor Name receive the same text when
                                        ' both are accepted.
                                        strVendorName = Trim(strResults(0))
                                        ' Vendor names containing "Special" or "Custom", in any
                                        ' position, are treated like the placeholder and left
                                        ' editable.
                                        If strVendorName <> "CustomSpecialOrderPart" And strVendorName <> "" And Not strVendorName.Contains("Special") And Not strVendorName.Contains("Custom") Then
                                            qVendorName.CurrentStringValue = strVendorName
                                            qVendorName.Locked = True
                                            qVendorName.CommonLocked = CommonLock.Application
                                            blnWillCalculate = True
                                        Else
                                            'its either a special order or unkown part so lock it out
                                            qVendorName.Locked = False
                                            qVendorName.CommonLocked = CommonLock.Default
                                            blnDoNotValidate = True
                                        End If
                                    End If

                                    'this code does the part number thingy
                                    Dim strNewVendorName As String = qVendorName.CurrentStringValue.ToString
                                    If strNewVendorName <> "" Then
                                        Dim blnIgnoreValidation As Object = False
                                        strVendorLookup = strNewVendorName
                                        Dim strVendorPartNumber As String = PKOtherPartByVendorNumberFromName(SourceWindow, strNewVendorName)
                                        strMilenixMatchedPartNumber = strVendorPartNumber
                                        If strVendorPartNumber <> "" Then strVendorName = strVendorPartNumber
                                    End If

                                    If UBound(strResults) > 0 Then
                                        ' For example, a result whose field 1 is P100 writes and
                                        ' locks P100 as Part Number. The by-part-number step below
                                        ' then writes the same P100 again.
                                        strVendorNumber = Trim(strResults(1))
                                        ' Field 1 is written to Part Number and locked only when
                                        ' it is a real value. This is the value the by-part-number
                                        ' step below reads back when it runs the part data lookup.
                                        If strVendorNumber <> "CustomSpecialOrderPart" And strVendorNumber <> "" Then
                                            qPartNumber.CurrentStringValue = strVendorNumber
                                            qPartNumber.Locked = True
                                            qPartNumber.CommonLocked = CommonLock.Application
                                            blnWillCalculate = True
                                        Else
                                            'its either a special order or unkown part so lock it out
                                            qPartNumber.Locked = False
                                            qPartNumber.CommonLocked = CommonLock.Default
                                            blnDoNotValidate = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If blnIsByPartNumber Then
                    If Not qPartNumber Is Nothing AndAlso Not qPartNumber.CurrentStringValue Is Nothing Then
                        If blnWillCalculate Then
                            ' When the vendor steps ran, Part Number is overwritten with the
                            ' vendor number they produced. It is locked only when that value is
                            ' one of the placeholders.
                            qPartNumber.CurrentStringValue = strVendorNumber
                            ' Only the placeholder values UNKNOWN and CustomSpecialOrderPart are
                            ' locked here. A real number keeps whatever lock the vendor step gave
                            ' it.
                            If strVendorNumber = "UNKNOWN" Or strVendorNumber = "CustomSpecialOrderPart" Then
                                qPartNumber.Locked = True
                                qPartNumber.CommonLocked = CommonLock.Application
                            End If
                        Else
                            ' When the vendor steps did not run, the vendor part number is hidden,
                            ' because the part is being entered by our own part number.
                            If Not qVendorPartNumber Is Nothing Then qVendorPartNumber.Visible = False
                        End If
                        If qPartNumber.Visible Then
                            'get part number value
                            Dim strPartNumber As String = qPartNumber.CurrentStringValue.ToString
                            If strPartNumber <> "" Then
                                ' blnDoNotValidate collects every reason the part needs approval.
                                ' These include an unresolved description, unit of measure, price
                                ' or lead time, an obsolete item master row, or a match against a
                                ' configurable profile or hardware list. Once True it stays True,
                                ' and at the end it shows the Part Approval questions to internal
                                ' users.
                                Dim blnDoNotValidate As Object = False
                                ' PKOtherPartData returns pipe-separated fields read by position.
                                ' Field 0 is the description, 1 the unit of measure, 2 the price,
                                ' 3 the lead time, 4 the resell flag and 5 the group ID. For
                                ' example, "Desc|EA|12.50|10|True|G1" gives UBound 5, so every
                                ' step below runs. A result with no pipe gives UBound 0, and none
                                ' of the field steps run.
                                Dim strResults() As String = Split(PKOtherPartData(SourceWindow, strPartNumber), "|")
                                ' CC_UseComponentPricingFromCost chooses the price source for the
                                ' price step: cost-based when True, field 2 of the lookup when
                                ' False.
                                Dim blnUseComponentPricing As Boolean = CC_UseComponentPricingFromCost(SourceWindow)
                                ' Both values are Single. The adjusted price equals the cost
                                ' price, or stays 0 when component pricing is off or there is no
                                ' parent common object.
                                Dim decComponentPartAdjustedPrice As Single = 0
                                Dim decComponentPartPriceFromCost As Single = 0
                                If blnUseComponentPricing Then
                                    If Not SourceWindow.ParentCommon Is Nothing Then
                                        ' The cost-based price needs the parent common object.
                                        ' Without it the price stays 0, and the price step below
                                        ' writes no price.
                                        decComponentPartPriceFromCost = CustomValue("ReturnStandAloneComponentPartsPriceFromCost", SourceWindow.ParentCommon, SourceWindow)
                                    End If
                                    decComponentPartAdjustedPrice = decComponentPartPriceFromCost
                                End If
                                If UBound(strResults) > 0 Then
                                    Dim tmp4 As String = Trim(strResults(0))
                                    ' Both spellings "Unknown" and "Uknown" are rejected, as are
                                    ' both the spaced and the joined placeholder forms. A rejected
                                    ' description is left editable and marks the part for
                                    ' approval.
                                    If tmp4.Contains("Unknown") = False And tmp4.Contains("Uknown") = False And tmp4 <> "" And tmp4 <> "Custom Special Order Part" And tmp4 <> "CustomSpecialOrderPart" Then
                                        qPartDescription.CurrentStringValue = tmp4
                                        qPartDescription.Locked = True
                                        qPartDescription.CommonLocked = CommonLock.Application
                                    Else
                                        qPartDescription.Locked = False
                                        qPartDescription.CommonLocked = CommonLock.Default
                                        blnDoNotValidate = True
                                    End If
                                End If

                                If UBound(strResults) > 1 Then
                                    Dim tmp5 As String = Trim(strResults(1))
                                    ' The unit of measure is written only while blnDoNotValidate
                                    ' is still False. An unresolved description above therefore
                                    ' also leaves the unit of measure unlocked and editable, even
                                    ' when field 1 holds a usable value.
                                    If tmp5 <> "UNKNOWN" And tmp5 <> "" And blnDoNotValidate = False Then
                                        qPartUnitOfMeasure.CurrentStringValue = tmp5
                                        qPartUnitOfMeasure.Locked = True
                                        qPartUnitOfMeasure.CommonLocked = CommonLock.Application
                                    Else
                                        qPartUnitOfMeasure.Locked = False
                                        qPartUnitOfMeasure.CommonLocked = CommonLock.Default
                                        blnDoNotValidate = True
                                    End If
                                End If

                                If UBound(strResults) > 0 Then
                                    ' This obsolete check runs only when the result has at least
                                    ' two fields. A single row with any non-empty ObsoleteDate is
                                    ' enough to require approval.
                                    Dim objFields As DataTable = BOM_GetFieldsFromItemMasters(LibraryObject, WindowObject.QuestionGroups("Part").Questions("Part Number").CurrentStringValue, {"ObsoleteDate"})
                                    If Not objFields Is Nothing Then
                                        For Each objRow As DataRow In objFields.Rows
                                            If Not objRow Is Nothing Then
                                                If Not objRow("ObsoleteDate") Is Nothing Then
                                                    If objRow("ObsoleteDate").ToString.Length > 0 Then
                                                        blnDoNotValidate = True
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                If UBound(strResults) > 2 Then
                                    Dim tmp6 As String = Trim(strResults(2))
                                    ' With component pricing, the price comes from cost rather
                                    ' than from field 2. It is written only when that cost price
                                    ' is above zero. Field 2 then serves only to reject "UNKNOWN".
                                    ' A cost price of 12.5 is written as "$12.5" with no fixed
                                    ' decimals.
                                    If blnUseComponentPricing Then
                                        If tmp6 <> "UNKNOWN" And decComponentPartAdjustedPrice > 0 And strPartNumber <> "CustomSpecialOrderPart" Then
                                            qPartPrice.CurrentStringValue = "$" & decComponentPartAdjustedPrice
                                            qPartPrice.Locked = True
                                            qPartPrice.CommonLocked = CommonLock.Application
                                        End If
                                    ElseIf Not blnUseComponentPricing Then
                                        ' Without component pricing, field 2 is copied after a
                                        ' "$". Only the exact texts "UNKNOWN" and "0" are skipped,
                                        ' so "0.00" becomes "$0.00". The price is locked in this
                                        ' branch whether or not a value was written.
                                        If tmp6 <> "UNKNOWN" And tmp6 <> "0" And strPartNumber <> "CustomSpecialOrderPart" Then
                                            qPartPrice.CurrentStringValue = "$" & tmp6
                                        End If
                                        qPartPrice.Locked = True
                                        qPartPrice.CommonLocked = CommonLock.Application
                                    Else
                                        qPartPrice.Locked = False
                                        qPartPrice.CommonLocked = CommonLock.Default
                                        blnDoNotValidate = True
                                    End If
                                End If

                                ' A lead time from field 3 is used only for the UNKNOWN and
                                ' CustomSpecialOrderPart placeholder part numbers. Any other part
                                ' number takes its lead time from
                                ' GetMilenixPartNumberLeadtimeValue, where 0 means none was found
                                ' and the question is left editable.
                                If strPartNumber = "UNKNOWN" Or strPartNumber = "CustomSpecialOrderPart" Then
                                    If UBound(strResults) > 3 Then
                                        Dim tmp7 As String = Trim(strResults(3))
                                        If tmp7 <> "UNKNOWN" And tmp7 <> "0" Then
                                            ' Field 3 is assigned to a numeric answer through an
                                            ' implicit conversion, so it must be numeric text
                                            ' unless it is "UNKNOWN" or "0". For example, "10"
                                            ' gives a lead time of 10.
                                            qPartLeadTime.CurrentFloatValue = tmp7
                                            qPartLeadTime.Locked = True
                                            qPartLeadTime.CommonLocked = CommonLock.Application
                                        Else
                                            qPartLeadTime.Locked = False
                                            qPartLeadTime.CommonLocked = CommonLock.Default
                                            blnDoNotValidate = True
                                        End If
                                    End If
                                Else
                                    Dim intLeadtime As Integer = 0
                                    intLeadtime = GetMilenixPartNumberLeadtimeValue(WindowObject)
                                    If intLeadtime <> 0 Then
                                        qPartLeadTime.CurrentFloatValue = intLeadtime
                                        qPartLeadTime.Locked = True
                                        qPartLeadTime.CommonLocked = CommonLock.Application
                                    Else
                                        qPartLeadTime.Locked = False
                                        qPartLeadTime.CommonLocked = CommonLock.Default
                                        blnDoNotValidate = True
                                    End If
                                End If

                                If UBound(strResults) > 4 Then
                                    Dim tmp9 As String = Trim(strResults(4))
                                    ' Any value other than the exact text "False" answers Resell
                                    ' with Yes. That includes an empty field and "false" in lower
                                    ' case.
                                    If tmp9 <> "False" Then
                                        qPartResell.SetCurrentAnswer("Yes")
                                    Else
                                        qPartResell.SetCurrentAnswer("No")
                                    End If
                                End If

                                If UBound(strResults) >= 5 Then
                                    ' The group ID is copied as returned and, unlike the fields
                                    ' above, is not locked.
                                    qPartGroupID.CurrentStringValue = Trim(strResults(5))
                                End If

                                If strPartNumber <> "" And strPartNumber <> "UNKNOWN" Then
                                    ' The profile is looked up for every part number that is
                                    ' neither empty nor UNKNOWN. CustomSpecialOrderPart also
                                    ' passes this test.
                                    Dim strPartProfile As String = PKProfileByPartNumber(WindowObject, strPartNumber)
                                    'flag to avoid flooding, bug 5777
                                    Dim strTrimmedPartnumber As String = strPartNumber
                                    'duplicating some code base bug 5913 and 5777, clipping parts
                                    strTrimmedPartnumber = Replace(strTrimmedPartnumber, "*", "")
                                    'end code dup
                                    If Not strPartProfile Like "*BHD*" And Not strPartProfile Like "*BFM*" Then
                                        ' Profiles containing BHD or BFM anywhere never enter this
                                        ' branch. They skip the Component Parts and Extrusion
                                        ' searches but still reach the vinyl search and the
                                        ' hardware lists below.
                                        If Not blnDoNotValidate Then
                                            If Not WindowObject.QuestionGroups("Component Parts") Is Nothing Then
                                                If Not WindowObject.QuestionGroups("Component Parts").Questions("Component Profile") Is Nothing Then
                                                    ' For example, part number AB*12 becomes AB12 and
                                                    ' matches an answer named Frame (AB12). The
                                                    ' profile's first four characters in parentheses
                                                    ' match as well.
                                                    For Each objItemProfile As Answer In WindowObject.QuestionGroups("Component Parts").Questions("Component Profile").Answers
                                                        'attempt to match
                                                        If objItemProfile.DisplayName.Contains("(" & strTrimmedPartnumber & ")") Or objItemProfile.DisplayName.Contains("(" & Mid(strPartProfile, 1, 4) & ")") Then
                                                            blnDoNotValidate = True
                                                            ' The GoTo only leaves the For Each on the first
                                                            ' match. Each search is skipped entirely once an
                                                            ' earlier one has set blnDoNotValidate.
                                                            GoTo OTHER_MILENIX_PARTS_EXTRUSION_ENDANDCENTER_STOP_MATCHING
                                                        End If
                                                    Next
                                                End If
                                            End If
OTHER_MILENIX_PARTS_EXTRUSION_ENDANDCENTER_STOP_MATCHING:
                                        End If

                                        If Not blnDoNotValidate Then
                                            If Not WindowObject.QuestionGroups("Extrusion Component Parts") Is Nothing Then
                                                If Not WindowObject.QuestionGroups("Extrusion Component Parts").Questions("Component Profile") Is Nothing Then
                                                    ' The extrusion search uses plain containment
                                                    ' without parentheses. It tries the trimmed part
                                                    ' number and the profile's first four and first five
                                                    ' characters.
                                                    For Each objItemProfile As Answer In WindowObject.QuestionGroups("Extrusion Component Parts").Questions("Component Profile").Answers
                                                        'attempt to match
                                                        If objItemProfile.DisplayName.Contains(strTrimmedPartnumber) Or objItemProfile.DisplayName.Contains(Mid(strPartProfile, 1, 4)) Or objItemProfile.DisplayName.Contains(Mid(strPartProfile, 1, 5)) Then
                                                            blnDoNotValidate = True
                                                            GoTo OTHER_MILENIX_PARTS_EXTRUSION_MATCHING
                                                        End If
                                                    Next
                                                End If
                                            End If
OTHER_MILENIX_PARTS_EXTRUSION_MATCHING:
                                        End If

                                        If Not blnDoNotValidate Then
                                            If Not WindowObject.QuestionGroups("Component Parts") Is Nothing Then
                                                If Not WindowObject.QuestionGroups("Component Parts").Questions("Component Profile") Is Nothing Then
                                                    For Each objItemProfile As Answer In WindowObject.QuestionGroups("Component Parts").Questions("Component Profile").Answers
                                                        ' This last Component Parts search needs an exact
                                                        ' display name: the trimmed part number or the first
                                                        ' five profile characters. It catches answers whose
                                                        ' names carry no parentheses.
                                                        If objItemProfile.DisplayName = strTrimmedPartnumber Or objItemProfile.DisplayName = Mid(strPartProfile, 1, 5) Then
                                                            blnDoNotValidate = True
                                                            GoTo OTHER_MILENIX_PARTS_MATCHING
                                                        End If
                                                    Next
                                                End If
                                            End If
OTHER_MILENIX_PARTS_MATCHING:
                                        End If
                                    End If

                                    If Not blnDoNotValidate Then
                                        If Not WindowObject.QuestionGroups("Vinyl Extrusion Component Parts") Is Nothing Then
                                            If Not WindowObject.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile") Is Nothing Then
                                                ' The vinyl search runs for every profile, BHD and
                                                ' BFM ones included, and uses the same three
                                                ' containment tests as the extrusion search.
                                                For Each objItemProfile As Answer In WindowObject.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile").Answers
                                                    'attempt to match
                                                    If objItemProfile.DisplayName.Contains(strTrimmedPartnumber) Or objItemProfile.DisplayName.Contains(Mid(strPartProfile, 1, 4)) Or objItemProfile.DisplayName.Contains(Mid(strPartProfile, 1, 5)) Then
                                                        blnDoNotValidate = True
                                                        GoTo OTHER_MILENIX_PARTS_VINYL_EXTRUSION_MATCHING
                                                    End If
                                                Next
                                            End If
                                        End If
OTHER_MILENIX_PARTS_VINYL_EXTRUSION_MATCHING:
                                    End If

                                    ' The hardware lists are asked one at a time, by class and
                                    ' function name, with the window and the untrimmed part
                                    ' number. Each list is asked only if no earlier list or
                                    ' profile search found the part. A non-empty return counts as
                                    ' found.
                                    If Not blnDoNotValidate Then
                                        ' The array is the argument list passed in order to each
                                        ' named function, so its order must match those functions'
                                        ' parameters.
                                        Dim objTmpParameters(1) As Object
                                        objTmpParameters(0) = WindowObject
                                        objTmpParameters(1) = strPartNumber
                                        Dim strNewValue As String = ""

                                        ' Window hardware is asked first, then door handle sets,
                                        ' door hardware, hinges, strikes and paint/stain. The
                                        ' first non-empty answer ends the chain.
                                        strNewValue = WindowObject.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "ByPartNumberVSWindowHardware", objTmpParameters)
                                        If strNewValue <> "" Then blnDoNotValidate = True

                                        If Not blnDoNotValidate Then
                                            strNewValue = WindowObject.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "ByPartNumberVSDoorHandleSets", objTmpParameters)
                                            If strNewValue <> "" Then blnDoNotValidate = True
                                        End If

                                        If Not blnDoNotValidate Then
                                            strNewValue = WindowObject.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "ByPartNumberVSDoorHardware", objTmpParameters)
                                            If strNewValue <> "" Then blnDoNotValidate = True
                                        End If

                                        If Not blnDoNotValidate Then
                                            strNewValue = WindowObject.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "ByPartNumberVSDoorHinges", objTmpParameters)
                                            If strNewValue <> "" Then blnDoNotValidate = True
                                        End If

                                        If Not blnDoNotValidate Then
                                            strNewValue = WindowObject.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "ByPartNumberVSDoorStrikes", objTmpParameters)
                                            If strNewValue <> "" Then blnDoNotValidate = True
                                        End If

                                        If Not blnDoNotValidate Then
                                            strNewValue = WindowObject.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "ByPartNumberVSPaintStain", objTmpParameters)
                                            If strNewValue <> "" Then blnDoNotValidate = True
                                        End If
                                    End If

                                    If blnDoNotValidate Then
                                        ' Only internal users see the approval questions. For
                                        ' others, a part needing approval shows no approval
                                        ' question here.
                                        If CC_IsInternal(SourceWindow) Then
                                            qPartApproval.Visible = True

                                            'get part approval
                                            Dim strPartApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Part", "Part Approval")
                                            'lookup a company admin user and default part approval userid
                                            If Not qPartApprovedBy Is Nothing Then
                                                ' Only an approval of Yes acts on Part Approved By
                                                ' here. It is shown, locked and stamped only when
                                                ' empty, so an existing approver is kept.
                                                Dim strPartApprovalBy As String = qPartApprovedBy.CurrentStringValue
                                                'should we validate
                                                If strPartApproval = "Yes" Then
                                                    qPartApprovedBy.Visible = True
                                                    qPartApprovedBy.Locked = True
                                                    qPartApprovedBy.CommonLocked = CommonLock.Application
                                                    'lookup and set the approver if it is not already set
                                                    If strPartApprovalBy = "" Then
                                                        qPartApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                                                    End If

                                                    qPartApprovalComments.Visible = True
                                                    qPartApprovalComments.Locked = False
                                                    qPartApprovalComments.CommonLocked = CommonLock.Default
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Price and quantity are shown for every other-part window that has a Part group,
                ' whatever the lookups above found.
                If Not qPartPrice Is Nothing Then qPartPrice.Visible = True
                If Not qQuantity Is Nothing Then qQuantity.Visible = True
            End If
        End If

        ' Special order items show only the Part group's basic questions. Vendor questions appear
        ' only when Purchase is exactly "Yes".
        If blnIsSpecialOrderItem Then
            qgUnit.HideAllQuestions()
            Dim qgSpecialOrderPart As QuestionGroup = WindowObject.QuestionGroups("Part")
            If Not qgSpecialOrderPart Is Nothing Then
                Dim qSpecialQuantity As Question = qgSpecialOrderPart.Questions("Quantity")
                ' Purchase decides whether the vendor questions appear. The other basic Part
                ' questions are shown whatever it holds.
                Dim qSpecialPurchase As Question = qgSpecialOrderPart.Questions("Purchase")
                Dim qSpecialVendorNumber As Question = qgSpecialOrderPart.Questions("Vendor Number")
                Dim qSpecialVendorName As Question = qgSpecialOrderPart.Questions("Vendor Name")
                Dim qSpecialVendorPartNumber As Question = qgSpecialOrderPart.Questions("Vendor Part Number")
                Dim qSpecialPartDescription As Question = qgSpecialOrderPart.Questions("Part Description")
                Dim qSpecialPartUnitOfMeasure As Question = qgSpecialOrderPart.Questions("Part Unit of Measure")
                Dim qSpecialPartLeadTime As Question = qgSpecialOrderPart.Questions("Part Lead Time (Days)")
                Dim qSPecialPartPrice As Question = qgSpecialOrderPart.Questions("Part Price")

                ' Quantity, Purchase, description, unit of measure, lead time and price are shown
                ' for every special order item that has a Part group.
                If Not qSpecialQuantity Is Nothing Then qSpecialQuantity.Visible = True
                If Not qSpecialPurchase Is Nothing Then qSpecialPurchase.Visible = True
                If Not qSpecialPartDescription Is Nothing Then qSpecialPartDescription.Visible = True
                If Not qSpecialPartUnitOfMeasure Is Nothing Then qSpecialPartUnitOfMeasure.Visible = True
                If Not qSpecialPartLeadTime Is Nothing Then qSpecialPartLeadTime.Visible = True
                If Not qSPecialPartPrice Is Nothing Then qSPecialPartPrice.Visible = True
                'checks if answer Is "yes" to display vendor questions
                Dim strPurchasedCommonOnly As String = GetQuestionCurrentBackEndValue(WindowObject, "Part", "Purchase")
                If strPurchasedCommonOnly = "Yes" Then
                    If Not qSpecialVendorNumber Is Nothing Then qSpecialVendorNumber.Visible = True
                    If Not qSpecialVendorName Is Nothing Then qSpecialVendorName.Visible = True
                    If Not qSpecialVendorPartNumber Is Nothing Then qSpecialVendorPartNumber.Visible = True
                    ' This variable holds the typed vendor number despite its name, and the lookup
                    ' turns it into a vendor name.
                    Dim strNewVendorName As String = qSpecialVendorNumber.CurrentStringValue.ToString
                    ' The typed vendor number is used to look up the vendor name. A found name is
                    ' written and locked with an application lock; otherwise the name is left as
                    ' it was.
                    Dim VendorName As String = PKOtherPartByVendorNameFromNumber(SourceWindow, strNewVendorName)
                    'grab the vendor number from the vendor name when visible and the type of part number selected in Vendor Number is part number
                    If VendorName <> "" Then
                        If VendorName <> "" And VendorName <> "UNKNOWN" Then
                            qSpecialVendorName.CurrentStringValue = VendorName
                            qSpecialVendorName.Locked = True
                            qSpecialVendorName.CommonLocked = CommonLock.Application
                        ElseIf VendorName = "UNKNOWN" Then
                            qSpecialVendorName.CurrentStringValue = "CustomSpecialOrderPart"
                            qSpecialVendorName.Locked = True
                            qSpecialVendorName.CommonLocked = CommonLock.Application
                        Else
                            qSpecialVendorName.Locked = False
                            qSpecialVendorName.CommonLocked = CommonLock.Default
                        End If
                    Else
                        'a special order part or unkown or current number has changed
                    End If
                End If


            End If


        End If

        'custom unit or other shape item information
        If blnIsCustomUnit Or blnIsOtherShape Then
            qgUnit.HideAllQuestions()
            'check if user is on Dev server
            Dim blnIsUserOnDev As Boolean = CC_IsUserOnDevServer(SourceWindow)
            'check if user is on test server
            Dim blnIsUserOnTest As Boolean = CC_IsUserOnTestServer(SourceWindow)

            Dim qUnitType As Question = qgUnit.Questions("Unit Type")
            Dim qItemFrameType As Question = qgUnit.Questions("Frame Type")
            Dim qModel As Question = qgUnit.Questions("Model")

            If blnIsOtherShape Then
                ' Unit Type is shown here on a dev or test server. Because this block hides the
                ' group again, this is the rule that stands for other shapes.
                If (blnIsUserOnDev Or blnIsUserOnTest) AndAlso Not qUnitType Is Nothing Then qUnitType.Visible = True
                If Not qItemFrameType Is Nothing Then qItemFrameType.Visible = True
                If strProductSeries = "Ultra Series" And SourceWindow.ProductConfiguration = ProductConfigurations.None Then
                    If Not qModel Is Nothing Then qModel.Visible = True
                End If
            End If

            ' The Item Information group is optional. Without it, custom units get only the Unit
            ' group steps above.
            Dim qgItemInformation As QuestionGroup = WindowObject.QuestionGroups("Item Information")
            If Not qgItemInformation Is Nothing Then
                Dim qProduct As Question = qgItemInformation.Questions("Product")
                Dim qOverallShape As Question = qgItemInformation.Questions("Overall Shape")
                Dim qOtherShapeDescription As Question = qgItemInformation.Questions("Other Shape Description")
                Dim qUnitOfMeasure As Question = qgItemInformation.Questions("Unit of Measure")
                Dim qCustomUnitWidth As Question = qgItemInformation.Questions("Custom Unit Width")
                Dim qCustomUnitHeight As Question = qgItemInformation.Questions("Custom Unit Height")
                Dim qCustomUnitLeadTime As Question = qgItemInformation.Questions("Custom Unit Lead Time (Days)")
                Dim qCustomUnitPrice As Question = qgItemInformation.Questions("Custom Unit Price")
                Dim qNumberOfPiecesOfGlass As Question = qgItemInformation.Questions("Number of Pieces of Glass Required")

                ' Product is shown for custom units only. Overall Shape is shown for other shapes
                ' only.
                If Not qProduct Is Nothing AndAlso Not blnIsOtherShape Then qProduct.Visible = True
                If Not qOverallShape Is Nothing Then
                    If blnIsOtherShape Then qOverallShape.Visible = True
                End If
                'show the shape description for other shapes
                Dim strOverallShape As String = GetQuestionCurrentBackEndValue(SourceWindow, "Item Information", "Overall Shape")
                ' The shape description appears only when Overall Shape's back-end value is
                ' exactly "Other".
                If Not qOtherShapeDescription Is Nothing AndAlso strOverallShape = "Other" Then qOtherShapeDescription.Visible = True
                ' Unit of Measure is hidden for other shapes by testing CC_IsOtherShape on the top
                ' window, not with the flag read from the source window.
                If Not qUnitOfMeasure Is Nothing AndAlso Not CC_IsOtherShape(WindowObject) Then qUnitOfMeasure.Visible = True
                ' Lead time is shown only to internal users. Price and glass pieces are shown for
                ' every window that reaches this point with the group present.
                If blnIsInternal AndAlso Not qCustomUnitLeadTime Is Nothing Then qCustomUnitLeadTime.Visible = True
                If Not qCustomUnitPrice Is Nothing Then qCustomUnitPrice.Visible = True
                'show the size questions unless the unit of measure does not apply
                Dim strUnitOfMeasure As String = GetQuestionCurrentBackEndValue(SourceWindow, "Item Information", "Unit of Measure")
                If Not qCustomUnitWidth Is Nothing AndAlso Not qCustomUnitHeight Is Nothing Then
                    ' As with items above: a set unit of measure other than "Not Applicable" shows
                    ' the size questions, and "Not Applicable" hides them. An empty unit of
                    ' measure leaves them as they were.
                    If Not strUnitOfMeasure = "Not Applicable" And strUnitOfMeasure <> "" Then
                        qCustomUnitWidth.Visible = True
                        qCustomUnitHeight.Visible = True
                    ElseIf strUnitOfMeasure = "Not Applicable" Then
                        qCustomUnitWidth.Visible = False
                        qCustomUnitHeight.Visible = False
                    End If
                End If
                If Not qNumberOfPiecesOfGlass Is Nothing Then qNumberOfPiecesOfGlass.Visible = True
            End If
        End If

        'show the glass pieces question for a custom panel style with glass
        If GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style") = "Custom Panel Style w/ Glass" And blnIsInternal Then
            ' This check runs for every window. It reads Panel Style from the source window's Unit
            ' group and needs an internal user, whichever block above ran.
            Dim qgItemInformation As QuestionGroup = WindowObject.QuestionGroups("Item Information")
            If Not qgItemInformation Is Nothing Then
                Dim qNumberOfPiecesOfGlass As Question = qgItemInformation.Questions("Number of Pieces of Glass Required")
                If Not qNumberOfPiecesOfGlass Is Nothing Then
                    qNumberOfPiecesOfGlass.Visible = True
                    ' Hiding the 0 answer leaves zero out of the visible glass-piece choices for a
                    ' custom panel style with glass.
                    If Not qNumberOfPiecesOfGlass.Answers("0") Is Nothing Then qNumberOfPiecesOfGlass.Answers("0").Visible = False
                End If
            End If
        End If

        'test items
        If CC_IsTestItem(WindowObject) Then
            ' Test items keep nothing from the Unit group and show only their own test group's
            ' questions.
            qgUnit.HideAllQuestions()
            ' Wood and extrusion test parts are exclusive. The extrusion branch runs only when the
            ' wood part check is False.
            If CC_IsTestWoodPart(WindowObject) Then
                ' The test group is optional. Without it, a test wood part only gets the Unit
                ' group hidden.
                Dim qgTestWoodParts As QuestionGroup = WindowObject.QuestionGroups("Test Wood Parts")
                If Not qgTestWoodParts Is Nothing Then
                    Dim qTestProfileNumber As Question = qgTestWoodParts.Questions("Profile Number")
                    Dim qTestPartType As Question = qgTestWoodParts.Questions("Part Type")
                    Dim qTestManufacturingProcess As Question = qgTestWoodParts.Questions("Manufacturing Process")
                    Dim qTestPartLength As Question = qgTestWoodParts.Questions("Part Length")
                    Dim qTestProfileWidth As Question = qgTestWoodParts.Questions("Profile Width")
                    Dim qTestProfileThickness As Question = qgTestWoodParts.Questions("Profile Thickness")
                    Dim qTestSpecies As Question = qgTestWoodParts.Questions("Species")
                    Dim qTestCustomSpecies As Question = qgTestWoodParts.Questions("Custom Species")

                    If Not qTestProfileNumber Is Nothing Then qTestProfileNumber.Visible = True
                    If Not qTestPartType Is Nothing Then qTestPartType.Visible = True
                    If Not qTestManufacturingProcess Is Nothing Then qTestManufacturingProcess.Visible = True
                    If Not qTestPartLength Is Nothing Then qTestPartLength.Visible = True
                    If Not qTestProfileWidth Is Nothing Then qTestProfileWidth.Visible = True
                    If Not qTestProfileThickness Is Nothing Then qTestProfileThickness.Visible = True
                    If Not qTestSpecies Is Nothing Then
                        qTestSpecies.Visible = True
                        Dim strTestSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Test Wood Parts", "Species")
                        ' Custom Species appears only when Species is exactly "Custom".
                        If strTestSpecies = "Custom" AndAlso Not qTestCustomSpecies Is Nothing Then qTestCustomSpecies.Visible = True
                    End If

                    'look up the profile width from the profile number
                    If Not qTestProfileNumber Is Nothing Then
                        ' The profile number is read again through the group rather than through
                        ' qTestProfileNumber. Both refer to the same question.
                        Dim strProfileNumber As String = qgTestWoodParts.Questions("Profile Number").CurrentStringValue
                        Dim strProfileWidth As String = ""
                        ' Single quotes in the profile number are doubled so the value stays
                        ' inside the SQL string literal. The query runs even for an empty profile
                        ' number, but its result is then ignored.
                        Dim strSQL As String = "SELECT Attr3 FROM Attributes WHERE GroupID = 247 AND Attr1 = '" & Replace(strProfileNumber, "'", "''") & "'"
                        Dim dtAttributes As DataTable = Nothing
                        FillAttributeDataset(strSQL, dtAttributes)
                        ' If several rows match, the last row's value is used.
                        For Each objRow As DataRow In dtAttributes.Rows
                            If Not objRow Is Nothing Then strProfileWidth = CStr(objRow("Attr3"))
                        Next
                        If strProfileNumber <> "" Then
                            ' A numeric width is written and locked. An empty width or "VARIES"
                            ' unlocks the field for manual entry. Any other text leaves the lock
                            ' state as it was.
                            If IsNumeric(strProfileWidth) Then
                                ' For example, an Attr3 text of 3.5 passes IsNumeric, and CSng
                                ' turns it into 3.5, which is written and locked.
                                qTestProfileWidth.CurrentFloatValue = CSng(strProfileWidth)
                                qTestProfileWidth.Locked = True
                                qTestProfileWidth.CommonLocked = CommonLock.Application
                            ElseIf strProfileWidth = "" Or strProfileWidth = "VARIES" Then
                                qTestProfileWidth.Locked = False
                                qTestProfileWidth.CommonLocked = CommonLock.Default
                            End If
                        End If
                    End If

                    'look up the profile thickness from the profile number
                    If Not qTestProfileThickness Is Nothing Then
                        Dim strProfileNumber As String = qgTestWoodParts.Questions("Profile Number").CurrentStringValue
                        Dim strProfileThickness As String = ""
                        ' Thickness runs the same query as width but reads column Attr2 instead of
                        ' Attr3.
                        Dim strSQL As String = "SELECT Attr2 FROM Attributes WHERE GroupID = 247 AND Attr1 = '" & Replace(strProfileNumber, "'", "''") & "'"
                        Dim dtAttributes As DataTable = Nothing
                        FillAttributeDataset(strSQL, dtAttributes)
                        For Each objRow As DataRow In dtAttributes.Rows
                            If Not objRow Is Nothing Then strProfileThickness = CStr(objRow("Attr2"))
                        Next
                        If strProfileNumber <> "" Then
                            ' Thickness differs from width. A numeric value is written and locked,
                            ' but an empty value or "VARIES" hides the question rather than
                            ' unlocking it. An empty profile number also hides it.
                            If IsNumeric(strProfileThickness) Then
                                ' For example, an Attr2 text of 0.75 becomes 0.75 and is locked,
                                ' while VARIES hides the question instead.
                                qTestProfileThickness.CurrentFloatValue = CSng(strProfileThickness)
                                qTestProfileThickness.Locked = True
                                qTestProfileThickness.CommonLocked = CommonLock.Application
                            ElseIf strProfileThickness = "" Or strProfileThickness = "VARIES" Then
                                qTestProfileThickness.Visible = False
                            End If
                        ElseIf qTestProfileThickness.Visible Then
                            qTestProfileThickness.Visible = False
                        End If
                    End If
                End If
            ElseIf CC_IsTestExtrusionPart(WindowObject) Then
                ' Extrusion test parts show four questions, and only the color answers are
                ' filtered.
                Dim qgTestExtrusionParts As QuestionGroup = WindowObject.QuestionGroups("Test Extrusion Parts")
                If Not qgTestExtrusionParts Is Nothing Then
                    Dim qTestProfileNumber As Question = qgTestExtrusionParts.Questions("Profile Number")
                    Dim qTestPartLength As Question = qgTestExtrusionParts.Questions("Part Length")
                    Dim qTestFinishType As Question = qgTestExtrusionParts.Questions("Finish Type")
                    Dim qTestColor As Question = qgTestExtrusionParts.Questions("Color")

                    If Not qTestProfileNumber Is Nothing Then qTestProfileNumber.Visible = True
                    If Not qTestPartLength Is Nothing Then qTestPartLength.Visible = True
                    If Not qTestFinishType Is Nothing Then qTestFinishType.Visible = True
                    If Not qTestColor Is Nothing Then qTestColor.Visible = True

                    'show the colors that are available for the finish type
                    Dim strTestFinishType As String = GetQuestionCurrentBackEndValue(WindowObject, "Test Extrusion Parts", "Finish Type")
                    ' Colors start hidden and are re-shown only when the lookup reports the color
                    ' as available for the chosen finish type. Undecided is never re-shown by this
                    ' lookup.
                    qTestColor.HideAllAnswers()
                    For Each objColorAnswer As Answer In qTestColor.Answers
                        ' For each color, the lookup is keyed by the finish type and the color's
                        ' back-end name. Only the exact text True re-shows the color.
                        Dim strColorAvailable As String = CommonConstants.PK_LookupAttribute(WindowObject, "10", strTestFinishType, objColorAnswer.BackendName, "-")
                        If strColorAvailable = "True" And objColorAnswer.BackendName <> "Undecided" Then
                            objColorAnswer.Visible = True
                        ElseIf strTestFinishType.Contains("70%") And objColorAnswer.BackendName = "Primed" Then
                            objColorAnswer.Visible = True
                        End If
                        ' This check runs after the show rules, so Steel Gray is hidden for
                        ' unauthorized users even when the lookup allows it.
                        If Not CC_IsSteelGrayAuthorized(SourceWindow) And objColorAnswer.BackendName = "Steel Gray" Then
                            objColorAnswer.Visible = False
                        End If
                    Next
                End If
            End If
        End If

        'filter the help questions
        SetQuickCodesHelper(WindowObject, qQuickCodesHelper)
    End Sub


End Class
