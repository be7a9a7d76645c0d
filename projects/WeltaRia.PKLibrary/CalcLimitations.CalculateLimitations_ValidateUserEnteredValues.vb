Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Imports WeltaRia
Imports WeltaRia.PKLibrary.Common

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region " Calculate Limitations - Validate User Entered Values "
    ''' <summary>
    ''' Runs every user-entered value check for the configuration in one pass. Each call passes
    ''' a question group name and a question name as text. The region headings are layout only;
    ''' the group string in each call is what is passed, so several regions pass Unit, Internal
    ''' Use or Component Parts although their heading names another group.
    ''' </summary>
    Private Sub CalculateLimitations_ValidateUserEnteredValues(ByVal common As VSACommon)
        ' Only the colon check at the end reads this flag. It is set to False again just
        ' before that loop, so checks added in between cannot leave it True by mistake.
        Dim bFound As Boolean = False

#Region " Custom Note, Quote Number, Profile Number & Lead Time Limitations "

        ' Free Text Questions (Window, Wrapping, & Mull Group)
        ValidateFreeTextQuestions(common)

        'IMR 503306-Limitation 24 - Display Unit Add-On
        ValidateCustomAddonPriceWindow(common, "Unit", "Display Unit Add-On")

#Region " Unit Group "

        ' Unit Group Notes
        ValidateCustomNoteWindow(common, "Unit", "Unit Notes")

        ' Unit Group Notes Add'l Cost Impact, & Leadtime
        ValidateCustomAddonPriceWindow(common, "Unit", "Unit Notes Add-on")
        ' Lead time question names are spelled differently from group to group (Lead Time
        ' (Days), LeadTime Days, LeadTime(Days), or no unit at all). Each string is passed as
        ' written, so copy it from its own question, not from a neighbouring call.
        ValidateCustomLeadtime(common, "Unit", "Unit Notes Milenix Vendor Quote Lead Time (Days)")

        ' Exterior Detailed Architect Sticking 
        ValidateCustomNoteWindow(common, "Unit", "Custom Ext Sticking Architect Detail Desc")
        ValidateCustomAddonPriceWindow(common, "Unit", "Custom Ext Sticking Architect Detail List Add-on")
        ValidateCustomLeadtime(common, "Unit", "Cust Ext Stick Archit Detail Ship/Set List Add-on")

        ' Exterior Glazing Beads 
        ValidateCustomNoteWindow(common, "Unit", "Custom Glazing Bead Architect Detail Desc")
        ValidateCustomAddonPriceWindow(common, "Unit", "Custom Glazing Bead Architect Detail List Add-on")
        ValidateCustomLeadtime(common, "Unit", "Cust Glaz Bead Archit Detail Ship/Set List Add-on")

        ' Interior Stops
        ValidateCustomNoteWindow(common, "Unit", "Custom Int Stops Architectural Detail Desc")
        ValidateCustomAddonPriceWindow(common, "Unit", "Cust Interior Stops Architect Detail List Add-on")
        ValidateCustomLeadtime(common, "Unit", "Cust Int Stop Architect Detail Ship/Set List Addon")

        ' Mull Facade
        ValidateCustomNoteWindow(common, "Unit", "Custom Int Mull Architectural Detail Description")
        ValidateCustomAddonPriceWindow(common, "Unit", "Cust Interior Mull Architect Detail List Add-on")
        ValidateCustomLeadtime(common, "Unit", "Cust Int Mull Architect Detail Ship/Set List Addon")

        ' Astragal Facade
        ValidateCustomNoteWindow(common, "Unit", "Custom Astragal Architectural Detail Description")
        ValidateCustomAddonPriceWindow(common, "Unit", "Cust Astragal Architect Detail List Add-on")
        ValidateCustomLeadtime(common, "Unit", "Cust Astragal Architect Detail Ship/Set List Addon")

#End Region ' " Unit Group "

#Region " Internal Use Group "

        ' Internal Use Group Notes
        ValidateCustomNoteWindow(common, "Internal Use", "Manufacturing Notes")
        ValidateCustomNoteWindow(common, "Internal Use", "Purchasing Notes")

        ' Order Change Description & Administrative Charge
        ValidateCustomNoteWindow(common, "Internal Use", "Order Change Description")
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Order Change Administrative Charge")

        ' Internal cost quotes
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Milenix Glass Cost")
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Milenix Drawings Cost")
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Milenix Wood Parts Cost")
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Milenix Metal Cost")
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Milenix Prefinish Cost")
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Milenix Purchased Parts Cost")
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Milenix Other Cost")

#End Region ' " Internal Use Group "

#Region " Other Component Part Group "

        ' Custom Panel Style Description
        ValidateCustomNoteWindow(common, "Unit", "Custom Panel Style")

        ' Custom Panel Style CostImpact/Leadtime
        ValidateCustomAddonPriceWindow(common, "Unit", "Custom Panel Style List Add-on")
        ' The shipping/setup add-on is a separate question from the list add-on and gets its
        ' own call; removing one leaves that field unchecked.
        ValidateCustomAddonPriceWindow(common, "Unit", "Custom Panel Style Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Unit", "Custom Pnl Style Milenix Vendor Quote LeadTime Days")

        ' Custom Panel Style Vendor Quote Number
        ValidateQuoteNumberWindow(common, "Unit", "Custom Panel Style Quote# from Vendor")

        ' Other Component Description
        ValidateCustomNoteWindow(common, "Unit", "Other Component Description (Required)")

        ' Other Component CostImpact/Leadtime
        ValidateCustomAddonPriceWindow(common, "Unit", "Other Component List Add-on")
        ValidateCustomAddonPriceWindow(common, "Unit", "Other Component Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Unit", "Other Component Milenix Vendor Quote LeadTime(Days)")

#End Region ' " Other Component Part Group "

#Region " Component Parts Group "

        ' Radius/Geometric Description, Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Component Parts", "Radius/Geometric Description")
        ValidateCustomAddonPriceWindow(common, "Component Parts", "WoodPart Radius/Geo List Add-on")
        ValidateCustomLeadtime(common, "Component Parts", "WoodPart Radius/Geo LeadTime(Days)")

        ' Custom WoodPart Species & Cost Impact
        ValidateCustomNoteWindow(common, "Component Parts", "Custom WoodPart Species")
        ValidateCustomAddonPriceWindow(common, "Component Parts", "Custom WoodPart Species List Add-on")
        ValidateCustomAddonPriceWindow(common, "Component Parts", "Custom WoodPart Species Shipping/Setup List Add-on")

        ' Custom WoodPart Profile Number, Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Component Parts", "Custom WoodPart Profile")
        ' The vendor quote number goes through the quote number check, not the profile number
        ' check, even within the profile block.
        ValidateQuoteNumberWindow(common, "Component Parts", "Custom WoodPart Profile Quote# from Vendor")
        ValidateCustomAddonPriceWindow(common, "Component Parts", "Custom WoodPart Profile List Add-on")
        ValidateCustomLeadtime(common, "Component Parts", "Custom Profile Lead Time (Days)")

#End Region ' " Component Parts Group "

#Region " Extrusion Component Parts Group "

        ' Aluminum Extrusion - Custom Panel Part Description & CostImpact
        ValidateCustomNoteWindow(common, "Extrusion Component Parts", "Component Profile Description")
        ValidateCustomAddonPriceWindow(common, "Extrusion Component Parts", "Component Profile Part List Price")
        ValidateCustomLeadtime(common, "Extrusion Component Parts", "Component Profile Part Lead Time (Days)")

        ' Aluminum Extrusion Custom Finish - Description, Cost impact and Leadtime
        ValidateCustomNoteWindow(common, "Extrusion Component Parts", "Custom Color")
        ValidateCustomAddonPriceWindow(common, "Extrusion Component Parts", "Custom Color List Add-on")
        ValidateCustomLeadtime(common, "Extrusion Component Parts", "Custom Color Vender Quote LeadTime Days")

        ' Aluminum Extrusion Custom Radius- Description, Cost impact and Leadtime
        ValidateCustomNoteWindow(common, "Extrusion Component Parts", "Radius Description")
        ValidateCustomAddonPriceWindow(common, "Extrusion Component Parts", "Aluminum Extrusion Radius List Add-on")
        ValidateCustomLeadtime(common, "Extrusion Component Parts", "Aluminum Extrusion Radius Lead Time(Days)")

#End Region ' " Extrusion Component Parts Group "

#Region " Vinyl Extrusion Component Parts Group "

        ' Custom Vinyl Extrusion Panel Part Description & CostImpact
        ValidateCustomNoteWindow(common, "Vinyl Extrusion Component Parts", "Component Profile Description")
        ' Same question names as the Extrusion Component Parts calls above; only the group
        ' string differs between the two sets.
        ValidateCustomAddonPriceWindow(common, "Vinyl Extrusion Component Parts", "Component Profile Part List Price")
        ValidateCustomLeadtime(common, "Vinyl Extrusion Component Parts", "Component Profile Part Lead Time (Days)")

        ' Vinyl Trapper Panel Surface Custom Finish - Description, Cost impact and Leadtime
        ValidateCustomNoteWindow(common, "Component Parts", "Custom Color")
        ' These pass Component Parts, not the Vinyl Extrusion group, and reuse the Custom
        ' Color question names also passed under Extrusion Component Parts, so the group
        ' string is the only difference between the two calls.
        ValidateCustomAddonPriceWindow(common, "Component Parts", "Custom Color List Add-on")
        ValidateCustomLeadtime(common, "Component Parts", "Custom Color Vender Quote LeadTime Days")

        ' Custom Wood Insert Description & Profile Numbers- CostImpact
        ValidateCustomNoteWindow(common, "Component Parts", "Custom Wood Insert")
        ValidateCustomAddonPriceWindow(common, "Component Parts", "Custom Wood Insert List Add-on")
        ValidateCustomAddonPriceWindow(common, "Component Parts", "Custom Wood Insert Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Component Parts", "Cust Wood Insert Milenix Vendor Quote Lead Time Days")
        ' Profile numbers have their own check, separate from the note, price and lead time
        ' checks for the same item.
        ValidateCustomProfileNumberWindow(common, "Component Parts", "Custom Wood Insert Profile#")

        ' Custom Insert/Bead Description & Profile Numbers- CostImpact
        ValidateCustomNoteWindow(common, "Component Parts", "Custom Insert Bead")
        ValidateCustomAddonPriceWindow(common, "Component Parts", "Custom Insert Bead List Add-on")
        ValidateCustomAddonPriceWindow(common, "Component Parts", "Custom Insert Bead Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Component Parts", "Cust Insert Bead Milenix Vendor Quote Lead Time Days")
        ValidateCustomProfileNumberWindow(common, "Component Parts", "Custom Insert Bead Profile#")

#End Region ' " Vinyl Extrusion Component Parts Group "

#Region " Pricing Info Group "

        ' Block Code Limitation Cost Add
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Size Limitation List Add-on")
        'IMR 503308-Limitation 118 - Custom Unit Surcharge List Add-on
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Custom Unit List Add-on")
        ' The Pricing Info items pass the Internal Use group, the same group as the internal
        ' cost quotes above.
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Custom Unit Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Internal Use", "Custom Unit Milenix Vendor Quote Lead Time (Days)")
        'IMR 503309-Limitation 141 - Copper Unit List Add-on
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Copper Unit List Add-on")
        ValidateCustomAddonPriceWindow(common, "Internal Use", "Copper Unit Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Internal Use", "Copper Unit Milenix Vendor Quote Lead Time (Days)")

#End Region ' " Pricing Info Group "

#Region " Glass Group "

        ' 1. Custom Spacer Material - Description, Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Glass", "Custom Glass Spacer")
        ValidateCustomAddonPriceWindow(common, "Glass", "Custom Glass Spacer List Add-On")
        ValidateCustomAddonPriceWindow(common, "Glass", "Custom Glass Spacer Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Glass", "Custom Gls Spacer Milenix Vendor Quote LeadTime Days")

        ' 2. Custom Glazing Bead - Description, Cost Impact, Leadtime & Profile Number
        ValidateCustomNoteWindow(common, "Glass", "Custom Glazing Bead")
        ValidateCustomAddonPriceWindow(common, "Glass", "Custom Glazing Bead List Add-on")
        ValidateCustomAddonPriceWindow(common, "Glass", "Custom Glazing Bead Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Glass", "Cust Glazing Bead Milenix Vendor Quote LeadTime Days")
        ValidateCustomProfileNumberWindow(common, "Glass", "Custom Glazing Bead Profile#")

        ' 3. Custom Pattern and Cost Impact
        ValidateCustomNoteSubUnit(common, "Glass", "Custom Glass Pattern", SubUnitTypes.GlassConfig.ToString)
        ' GlassConfig.ToString yields the enum member name as text, so renaming that enum
        ' member changes the string every sub-unit check here receives.
        ValidateCustomNoteSubUnit(common, "Glass", "Art Glass Color / Pattern", SubUnitTypes.GlassConfig.ToString)
        ' Quoted cost, quoted list and quoted shipping/crating/setup are three separate price
        ' questions on the glass sub-unit, each checked on its own.
        ValidateCustomAddonPriceSubUnit(common, "Glass", "Milenix Quoted Cost", SubUnitTypes.GlassConfig.ToString)
        ValidateCustomAddonPriceSubUnit(common, "Glass", "Milenix Quoted List", SubUnitTypes.GlassConfig.ToString)
        ValidateCustomAddonPriceSubUnit(common, "Glass", "Milenix Quoted Shipping/Crating/Setup Cost", SubUnitTypes.GlassConfig.ToString)
        ValidateCustomLeadtimeSubUnit(common, "Glass", "Milenix Vendor Quote Lead Time (Days)", SubUnitTypes.GlassConfig.ToString)

        ' 4. Custom Glass Type, Cost Impact & Leadtime
        ValidateCustomNoteSubUnit(common, "Glass", "Custom Glass Type", SubUnitTypes.GlassConfig.ToString)
        ValidateCustomAddonPriceSubUnit(common, "Glass", "Custom Glass Type Quoted Cost", SubUnitTypes.GlassConfig.ToString)
        ValidateCustomAddonPriceSubUnit(common, "Glass", "Custom Glass Type List Add-on", SubUnitTypes.GlassConfig.ToString)
        ValidateCustomAddonPriceSubUnit(common, "Glass", "Custom Glass Type Quoted Shipping/Setup Cost", SubUnitTypes.GlassConfig.ToString)
        ValidateCustomLeadtimeSubUnit(common, "Glass", "Custom Gls Type Milenix Vendor Quote Lead Time(Days)", SubUnitTypes.GlassConfig.ToString)

        ' 5. Ship Glass Loose - CostImpact
        ValidateCustomAddonPriceSubUnit(common, "Glass", "Ship Glass Loose List Add-on", SubUnitTypes.GlassConfig.ToString)
        ' The glass object checks take only a question name, with no group argument, unlike
        ' the window, wrapping and sub-unit checks.
        ValidateCustomAddonPriceGlassObject(common, "Additional Special Grid Pattern List")
        'IMR 503314-Limitation 72 LT 91 - Special Pattern Milenix Vendor Quote Lead Time Days
        ValidateCustomLeadtimeGlassObject(common, "Special Pattern Milenix Vendor Quote Lead Time Days")
#End Region ' " Glass Group "

        'IMR 503311-Limitation 36 Custom Bar Size List Add-on
        ValidateCustomAddonPriceGrilleApp(common, "Custom Bar Size List Add-on")
        'IMR 503312-Limitation 37 Custom Bar Size Leadtime
        ValidateCustomLeadtimeGrilleApp(common, "Custom Bar Size Leadtime")
        'IMR 503313-Limitation 70 LT 89 - Custom Bar Profile#
        ValidateCustomProfileNumberGrilleApp(common, "Custom Bar Profile# - Interior")

#Region " Species/Finish/Color Group "

        ' No Wood Treatment addon & leadtime.
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "No Wood Treatment List Price")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "No Wood Treatment Quote Lead Time (Days)")

        'FSC List Price
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "FSC List Price")

        ' Custom Ext Jamb Finish- Description & leadtime.
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Extension Jamb Finish")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom Jamb Finish Vendor Quote Lead Time (Days)")

        ' Custom Jamb Color- Description & Leadtime
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Extension Jamb Color")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom Jamb Color Vendor Quote Lead Time (Days)")

        ' Custom Ext Jamb&Head&/or Seat Board Finish- Description & leadtime.
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Ext. Jamb & Head and/or Seat Board Finish")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Cust Jmb/H/S Finish Vendor Quote Lead Time (Days)")

        ' Custom Ext Jamb&Head&/or Seat Board Color- Description & leadtime.
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Ext. Jamb & Head and/or Seat Board Color")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Cust Jmb/H/S Color Vendor Quote Lead Time (Days)")

        ' Custom Int Casing/Access Finish- Description & leadtime.
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Interior Casing/Accessories Finish")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Cust Int Csg Finish Vendor Quote Lead Time (Days)")

        ' Custom Int Casing/Access Color- Description & leadtime.
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Interior Casing/Accessories Color")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Cust Int Csg Color Vendor Quote Lead Time (Days)")

        'IMR 503315-Limitation 104 Custom Species - Description and Cost Impact check 

        'Custom Species Description
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Species")

        'Custom Species Cost Impact & Leadtime
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Species List Add-on")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Species Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom Species Milenix Vendor Quote Lead Time (Days)")

        ' Custom Exterior Coating Color - Description & leadtime 
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Exterior Coating Color")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom Coating Color Vendor Quote Lead Time (Days)")

        'Custom Exterior Color - Description, Cost Impact, & leadtime
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Exterior Color")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Exterior Color List Add-on")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Exterior Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom Exterior Color Vendor Quote LeadTime Days")

        ' Custom Exterior Color Code 1st thru 5th
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "1st Custom Exterior Milenix Color Code")
        ' Each of the five color code slots is its own question and needs its own call; a
        ' sixth slot would need another line.
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "2nd Custom Exterior Milenix Color Code")
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "3rd Custom Exterior Milenix Color Code")
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "4th Custom Exterior Milenix Color Code")
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "5th Custom Exterior Milenix Color Code")

        'IMR 503316-Limitation 92 Custom PTAC Louver Color - Description and Cost Impact check
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom PTAC Louver Color")
        ' The add-on is passed with the PTAC group while its description above is passed with
        ' Species-Finish-Color; the two calls do not share a group.
        ValidateCustomAddonPriceWindow(common, "PTAC", "PTAC Unit List Add-on")

        'IMR 503308-Limitation 119
        'Custom Interior Description
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Interior Color")

        'Custom Interior Cost Impact & Leadtime
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Interior Color List Add-on")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Interior Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom Interior Color Vendor Quote LeadTime Days")

        ' Custom Interior Color Code 1st thru 5th
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "1st Custom Interior Milenix Color Code")
        ' The interior color codes mirror the five exterior slots above and are checked the
        ' same way, one call per slot.
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "2nd Custom Interior Milenix Color Code")
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "3rd Custom Interior Milenix Color Code")
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "4th Custom Interior Milenix Color Code")
        ValidateMilenixColorCodeWindow(common, "Species-Finish-Color", "5th Custom Interior Milenix Color Code")

        'Custom Unit Color , Cost Impact and Leadtime
        'IMR 503311-Limitation 40. 
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Unit Color")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Unit Color List Add-on")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Unit Color Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom Unit Color Vendor Quote Lead Time (Days)")

        ' Custom GIA Bar Color - Description, Cost Impact, & Leadtime
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom GIA Bar Color")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom GIA Bar Color List Add-on")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom GIA Bar Color Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom GIA Bar Color Vendor Quote LeadTime Days")

        'Custom Screen Color Description, Cost Impact and Leadtime
        'IMR 503310-Limitation 88.
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Screen Color")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Screen Color List Add-on")
        ValidateCustomAddonPriceWindow(common, "Species-Finish-Color", "Custom Screen Color Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Species-Finish-Color", "Custom Screen Color Vendor Quote Lead Time (Days)")

        ' Custom Combination Color - Description
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Combination Color")

        ' Custom Euro Hinge Color
        ValidateCustomNoteWindow(common, "Species-Finish-Color", "Custom Euro Hinge Color")

        ' Custom Color Scheme
        ValidateCustomNoteWindow(common, "Display", "Custom Color Scheme")
        ' Both the note and the lead time for Custom Color Scheme pass the Display group, not
        ' Species-Finish-Color.
        ValidateCustomLeadtime(common, "Display", "Custom Color Scheme Vendor Quote LeadTime Days")

#End Region ' " Species/Finish/Color Group "

#Region " Casing-Jambs-Trim Group "

        ' SILL 

        '1. Custom Sill Species Description, Cost Impact & Leadtime
        ValidateCustomNoteWrapping(common, "Casing-Jambs-Trim", "Custom Species Wood Sill")
        ValidateCustomAddonPriceWrapping(common, "Casing-Jambs-Trim", "Custom Species Wood Sill List Add-On")
        ValidateCustomLeadtimeWrapping(common, "Casing-Jambs-Trim", "Custom Species Wood Sill Milenix Quote Lead Time Days")

        ' Custom Casing/Accessories, Cost Impact & Leadtime
        ValidateCustomNoteWrapping(common, "Casing-Jambs-Trim", "Custom Exterior Casing/Accessories")
        ValidateCustomAddonPriceWrapping(common, "Casing-Jambs-Trim", "Custom Exterior Casing List Add-On")
        ValidateCustomAddonPriceWrapping(common, "Casing-Jambs-Trim", "Custom Exterior Casing Shipping/Setup List Add-on")
        ValidateCustomLeadtimeWrapping(common, "Casing-Jambs-Trim", "Custom Ext Csg Milenix Vendor Quote Lead Time (Days)")

        ' Custom Back Band - Description, Cost Impact & Leadtime
        ValidateCustomNoteWrapping(common, "Casing-Jambs-Trim", "Custom Back Band")
        ValidateCustomAddonPriceWrapping(common, "Casing-Jambs-Trim", "Custom Back Band List Add-On")
        ValidateCustomLeadtimeWrapping(common, "Casing-Jambs-Trim", "Custom Back Band Milenix Vendor Quote LeadTime(Days)")

        ' Custom Sill Nosing - Description, Cost Impact & Leadtime
        ValidateCustomNoteWrapping(common, "Casing-Jambs-Trim", "Custom Sill Nosing")
        ValidateCustomAddonPriceWrapping(common, "Casing-Jambs-Trim", "Custom Sill Nosing Add-On")
        ValidateCustomAddonPriceWrapping(common, "Casing-Jambs-Trim", "Custom Sill Nosing Shipping/Setup List Add-on")
        ValidateCustomLeadtimeWrapping(common, "Casing-Jambs-Trim", "Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)")

        ' Custom Profile Numbers.
        ValidateCustomProfileNumberWrapping(common, "Casing-Jambs-Trim", "Custom Exterior Casing Profile#")
        ValidateCustomProfileNumberWrapping(common, "Casing-Jambs-Trim", "Custom Sill Nosing Profile#")
        ValidateCustomProfileNumberWrapping(common, "Casing-Jambs-Trim", "Custom Back Band Profile#")

        ' Custom Interior Casing/Accessories, Cost Impact & Leadtime
        ValidateCustomNoteWrapping(common, "Casing-Jambs-Trim", "Custom Interior Accessory")
        ' Interior casing is passed with the Casing-Jambs-Trim group through the Wrapping
        ' calls, not with the window-level calls used for most other custom items.
        ValidateCustomAddonPriceWrapping(common, "Casing-Jambs-Trim", "Custom Interior Casing List Add-On")
        ValidateCustomAddonPriceWrapping(common, "Casing-Jambs-Trim", "Custom Interior Casing Shipping/Setup List Add-on")
        ValidateCustomLeadtimeWrapping(common, "Casing-Jambs-Trim", "Custom Int Csg Milenix Vendor Quote Lead Time (Days)")

#End Region ' " Casing-Jambs-Trim Group "

#Region " Miscellaneous Group "

        ' Mull Group Notes, Cost Impact & Leadtime
        ValidateCustomNoteWrapping(common, "Miscellaneous", "Mull Group Notes")
        ' Mull group notes pass the Miscellaneous group through the Wrapping calls, separate
        ' from the Mull Assembly group read for the PG rating below.
        ValidateCustomAddonPriceWrapping(common, "Miscellaneous", "Mull Group Notes Add-On")
        ValidateCustomLeadtimeWrapping(common, "Miscellaneous", "Mull Group Notes Milenix Vendor Quote LeadTime Days")

#End Region ' " Miscellaneous Group "

#Region " Item/Part Information "

        'IMR 503305-02 Custom Unit Price
        ValidateCustomAddonPriceWindow(common, "Item Information", "Custom Unit Price")

        ' Item Description
        ValidateCustomNoteWindow(common, "Item", "Item Description")

        ' Item Description Add'l Cost Impact
        ValidateCustomAddonPriceWindow(common, "Item", "Item Price")

        ' Part Number
        ValidateCustomNoteWindow(common, "Part", "Part Number")

        ' Part Description
        ValidateCustomNoteWindow(common, "Part", "Part Description")

        ' Part Description Add'l Cost Impact
        ValidateCustomAddonPriceWindow(common, "Part", "Part Price")

#End Region ' " Item/Part Information "

#Region " Hardware-Accessories Group "

        ' 1. Custom Prep. Hardware Item - Description
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Prep")

        ' 2. Custom Prep. Vendor - Description
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Prep Vendor")

        ' 3. Vendor Template # for Custom Prep. 
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Prep Vendor Template#")

        ' 4. Custom Prep. Hardware Item - Addon & Leadtime
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Prep List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Prep Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Prep Milenix Vendor Quote Lead Time (Days)")

        ' Custom Door Handle Type Description, Vendor, and Vendor Part Number
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Door Handle Type")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Door Handle Type Vendor")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Door Handle Type Vendor Part#")

        ' Custom Door Handle Type Addon & leadtime
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Door Handle Type List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Door Handle Type Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Door Handle Type Vendor Quote LeadTime Days")

        ' Custom Window Handle Type Description, Vendor, and Vendor Part Number
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Window Handle Type")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Window Handle Type Vendor")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Window Handle Type Vendor Part#")

        ' Custom Window Handle Type Hardware Item - Addon & Leadtime
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Window Handle Type List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Window Handle Type Ship/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Window Handle Type Vendor Quote LeadTime")

        ' Custom Window Escutcheon Plate Description, Vendor, Vendor Part Number
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Window Escutcheon Plate")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Window Escutcheon Plate Vendor")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Window Escutcheon Plate Vendor Part#")

        ' Custom Window Escutcheon Plate Addon & leadtime
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Window Escutcheon Plate List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Window Escutcheon Ship/Setup List Addon")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Window Escutcheon Vendor Quote LeadTime")

        ' Custom Door Escutcheon Plate Description, Vendor, Vendor Part Number
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Door Escutcheon Plate")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Door Escutcheon Plate Vendor")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Door Escutcheon Plate Vendor Part#")

        ' Custom Door Escutcheon Plate Hardware Item -Addon & Leadtime
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Door Escutcheon Plate List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Door Escutcheon Plate Ship/Setup List Addon")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Door Escutcheon Plate Vendor Quote LeadTime")


        ' 9. Custom Hardware Color Description, vendor, vendor part#
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hardware Color")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hardware Color Vendor")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hardware Color Vendor Part#")

        ' Custom Hardware Color Addon & leadtime
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Hardware Color List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Hardware Color Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Hardware Color Vendor Quote LeadTime Days")

        ' 13. Custom Sash Lift Handle Color Description
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Sash Lift Handle Color")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Sash Lift Handle Color List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Sash Lift Handle Color Ship/Setup List Add")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Sash Lift Handle Color Quote LeadTime Days")

        ' 14. Custom Bore Info - Description , Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Bore")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Bore List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Bore Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Bore Milenix Vendor Quote Lead Time (Days)")

        ' 15. Custom Deadlock Bore Info - Description , Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Deadlock Bore")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Deadlock Bore List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Deadlock Bore Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom DL Bore Milenix Vendor Quote Lead Time (Days)")

        ' 16. Custom Edge Bore Info - Description , Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Edge Bore")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Edge Bore Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Edge Bore Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Cust Edge Bore Milenix Vendor Quote Lead Time (Days)")

        ' 17. Custom Mortise Info - Description , Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Mortise")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Mortise Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Mortise Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Mortise Milenix Vendor Quote Lead Time (Days)")

        ' 18. Custom Strike Info - Description , Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Strike")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Strike List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Strike Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Strike Milenix Vendor Quote Lead Time (Days)")

        ' 19. Custom Hinges - Description, Vendor, Vendor Part #
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hinges")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hinges Vendor")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hinges Vendor Part#")

        ' Custom Hinges addon & leadtime
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Hinges List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Hinges Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Hinges Milenix Vendor Quote Lead Time (Days)")

        ' 20. Custom Hinge Prep Info - Description
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hinge Prep")

        ' 21. Custom Hinge Color info- Color Description, vendor and vendor part#
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hinge Color")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hinge Color Vendor")
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Hinge Color Vendor Part#")
        ' 21.2. Custom Hinge Color Add-on Price and Leadtime
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Hinge Color List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Hinge Color Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Hng Color Milenix Vendor Quote LeadTime Days")

        ' 23. Custom Combo Gls Type Info- Description, Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Combo Gls Type")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Combo Gls Type List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Combo Gls Type Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Combo Gls Type Milenix Vendor Lead Time Days")

        ' 28. Custom Screen Mesh Info-Description, Cost Impact & Leadtime
        ValidateCustomNoteWindow(common, "Hardware-Accessories", "Custom Screen Mesh")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Screen Mesh List Add-on")
        ValidateCustomAddonPriceWindow(common, "Hardware-Accessories", "Custom Screen Mesh Shipping/Setup List Add-on")
        ValidateCustomLeadtime(common, "Hardware-Accessories", "Custom Scrn Mesh Milenix Vendor Quote LeadTime Days")

#End Region ' " Hardware-Accessories Group "

#End Region ' " Custom Note, Quote Number, Profile Number & Lead Time Limitations "

#Region " Desired Overall PG Rating "

        ' Limitation: Must specify a Desired Overall PG Rating and select a Desired Overall Performance in the Mull Assembly selection.

        Dim qgMull As WeltaRia.QuestionGroup = common.WrappingQuestionGroups("Mull Assembly")

        ' A configuration may have no Mull Assembly wrapping group; then no PG rating is
        ' required and nothing is added.
        If qgMull IsNot Nothing Then
            ' Looked up by its exact question name. If the group has no such question the
            ' check is skipped rather than failing.
            Dim qPG As Question = qgMull.Questions("Desired Overall PG Rating")

            ' Both conditions must hold. A visible question whose float value is -1 counts as
            ' unspecified and raises the hard limitation; a hidden question never does,
            ' whatever its value. The inner And evaluates both operands, which does no harm
            ' because the AndAlso has already ruled out Nothing.
            If qPG IsNot Nothing AndAlso (qPG.Visible And qPG.CurrentFloatValue = -1) Then
                ' Raised at most once per call, because only the single Mull Assembly group is
                ' inspected, not each window.
                AddWindowLimitation_Hard("Must specify a Desired Overall PG Rating and select a Desired Overall Performance in the Mull Assembly selection so that Milenix may better determine the intent of this mull assembly and expedite the approval.", common)
            End If
        End If
#End Region ' " Desired Overall PG Rating "

#Region " Reason for PO including a Colon Character "
        'IMR 252489 - Service Information: Reason for Parts Only and Field Service Part Description
        bFound = False
        ' Every window is scanned, but one colon anywhere is enough. With no windows the loop
        ' body never runs, bFound stays False and no limitation is added.
        For windowIndex As Integer = 0 To common.Windows.Count - 1
            ' The two service description questions are read from each window's Unit group;
            ' windows without that group are passed over.
            Dim wg As WeltaRia.QuestionGroup = common.Windows(windowIndex).QuestionGroups("Unit")

            If Not wg Is Nothing Then
                ' Check each window for the colon
                Dim questionPartsOnly As Question = wg.Questions("Reason for Parts Only")
                ' Both questions are fetched before either is tested. Either may be Nothing on
                ' a given window, and each is checked on its own.
                Dim questionDescService As Question = wg.Questions("Description of Field Service")

                ' Only the literal colon character is searched for, at any position in the
                ' text, first and last characters included.
                If Not questionPartsOnly Is Nothing AndAlso questionPartsOnly.CurrentStringValue.Contains(":") Then
                    bFound = True
                    ' Exit For leaves the window loop, not just this If, so later windows are
                    ' never examined. That is enough, since the result is one order-wide flag.
                    Exit For
                End If
                ' Reached only when Reason for Parts Only had no colon, so a window with
                ' colons in both fields still counts once.
                If Not questionDescService Is Nothing AndAlso questionDescService.CurrentStringValue.Contains(":") Then
                    bFound = True
                    Exit For
                End If
            End If
        Next

        ' One hard limitation covers the whole order however many windows or fields hold a
        ' colon, so the message cannot say which window to correct.
        If bFound Then
            AddWindowLimitation_Hard("The colon character ':' cannot be used in free text Service Information descriptions.", common)
        End If
#End Region

    End Sub

#End Region ' " Calculate Limitations - Validate User Entered Values "

End Class
