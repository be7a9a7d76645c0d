' Cleans the typed answers of one window group's free-text questions in place, so that price
' answers and code answers each take a fixed form. A single shared method walks window sets and
' then windows. For each window it runs a general ValidateFreeText pass, then fetches named
' questions through FindQuestion, by group and question name, and hands each result to
' ValidateAddonPrice or ValidateFreeText_AllUpper. Glass sub-units, the window's grille
' application and each of its glass entries are searched with their own lookups. While walking, it
' gathers the parent wrappings in a local list, and only after the walk does it clean each
' wrapping's text and mull group price questions.
Imports System.Math
Imports WeltaRia
Imports PKSTRUCT3
Imports System.Data.SqlClient
Imports ZALDETIA.DataLayer
Imports ZALDETIA.BusinessLayer
Imports ZALDETIA.PresentationLayer
Imports System.Web.Script.Serialization


Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

#Region "SECTIONS TO UPDATE PRICE"

    ''' <summary>
    ''' Walks every window in every window set of the group and rewrites its free-text price answers
    ''' in place. Add-on prices keep digits and a decimal point only, so "$1,250.00" becomes
    ''' "1250.00". Color and profile codes become uppercase letters and digits only, so "ab-12 c"
    ''' becomes "AB12C". Mull groups are handled once each, after all windows. A group of Nothing
    ''' leaves everything untouched.
    ''' </summary>
    Public Shared Sub FormatQAFreeText(ByVal oAWindowGroup As WeltaRia.AWindowGroup)

        If Not oAWindowGroup Is Nothing Then

            'Load all the wrapping group
            Dim allwrappinggroup As New List(Of AVSAWrapping)

            'Loop through the Windows within a Windowset
            For Each awsCurr As WeltaRia.AWindowset In oAWindowGroup.WindowSets
                ' The work for each window runs in a fixed order: general free text first, then
                ' price questions by group, then code fields, then glass sub-units, and finally
                ' the grille questions. FindQuestion results are passed on without a Nothing check
                ' at this level.
                For Each awinCurr As WeltaRia.AWindow In awsCurr.Windows

                    'Check if allwrappinggroup contains that wrappinggroup
                    If Not allwrappinggroup.Contains(awinCurr.ParentWrapping) Then
                        ' Because of the Contains check, a wrapping shared by many windows enters
                        ' the list once, and the final loop cleans it once rather than once per
                        ' window.
                        allwrappinggroup.Add(awinCurr.ParentWrapping)
                    End If

                    'Validation for Window Level free text
                    ValidateFreeText(awinCurr)

                    'ITEM QUESTIONS
                    ValidateAddonPrice(FindQuestion(awinCurr, "Item", "Item Price"))
                    ' The group and question names are lookup keys, each the name the filters give
                    ' the question. The mixed spellings across neighbouring entries (Add-On,
                    ' Add-on, Addon, Add) and the shortened names are part of those names.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Part", "Part Price"))
                    ' The group key must match exactly. "Item Information" is a different key from
                    ' "Item" above, so the same question name under another group would not be
                    ' found here.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Item Information", "Custom Unit Price"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Display", "Display Unit Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Component Parts", "WoodPart Radius/Geo List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Component Parts", "Custom WoodPart Species List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Component Parts", "Custom WoodPart Species Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Component Parts", "Custom Wood Insert List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Component Parts", "Custom Wood Insert Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Component Parts", "Custom Insert Bead List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Component Parts", "Custom Insert Bead Shipping/Setup List Add-on"))
                    ' "Vinyl Extrusion Component Parts" and "Extrusion Component Parts" on the
                    ' next line are two separate group keys, both distinct from "Component Parts".
                    ValidateAddonPrice(FindQuestion(awinCurr, "Vinyl Extrusion Component Parts", "Component Profile Part List Price"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Extrusion Component Parts", "Aluminum Extrusion Radius List Add-on"))

                    'UNIT QUESTIONS
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Unit Notes Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Custom Panel Style List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Custom Panel Style Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Other Component List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Other Component Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Custom Ext Sticking Architect Detail List Add-on"))
                    ' These abbreviated names are separate keys from the longer "List Add-on"
                    ' names beside them, and they are kept as they stand.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Cust Ext Stick Archit Detail Ship/Set List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Custom Glazing Bead Architect Detail List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Cust Glaz Bead Archit Detail Ship/Set List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Cust Interior Stops Architect Detail List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Cust Int Stop Architect Detail Ship/Set List Addon"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Cust Interior Mull Architect Detail List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Cust Int Mull Architect Detail Ship/Set List Addon"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Custom Astragal Architectural Detail List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Cust Astragal Architect Detail Ship/Set List Addon"))
                    ' The same question names appear under "Component Parts" above. Each group is
                    ' looked up on its own, so both lines are needed.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Custom Wood Insert List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Unit", "Custom Wood Insert Shipping/Setup List Add-on"))
                    ' PTAC sits among the unit questions but is looked up under its own "PTAC"
                    ' group, not "Unit".
                    ValidateAddonPrice(FindQuestion(awinCurr, "PTAC", "PTAC Unit List Add-on"))

                    'HARDWARE GROUP
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Prep List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Prep Shipping/Setup List Add-on"))
                    ' Like the two lines above, every hardware item below comes as a pair, its
                    ' list add-on followed by its shipping/setup add-on. Both answers of each pair
                    ' get the same price cleaning, so a new hardware item needs both lines.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Door Handle Type List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Door Handle Type Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Door Escutcheon Plate List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Door Escutcheon Plate Ship/Setup List Addon"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Bore List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Bore Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Deadlock Bore List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Deadlock Bore Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Edge Bore List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Edge Bore Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Mortise List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Mortise Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Strike List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Strike Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Hardware Color List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Hardware Color Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Sash Lift Handle Color List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Sash Lift Handle Color Ship/Setup List Add"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Hinges List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Hinges Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Hinge Color List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Hinge Color Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Screen Mesh List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Screen Mesh Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Combo Gls Type List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Combo Gls Type Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Window Handle Type List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Window Handle Type Ship/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Window Escutcheon Plate List Add-On"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Hardware-Accessories", "Custom Window Escutcheon Ship/Setup List Addon"))

                    'SPECIES FINISH GROUP
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Species List Add-on"))
                    ' The species, screen, unit, exterior, interior, GIA bar and combination
                    ' colour entries each come as a list add-on and shipping/setup pair, ending
                    ' with three single price questions.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Species Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Screen Color List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Screen Color Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Unit Color List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Unit Color Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Exterior Color List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Exterior Color Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Interior Color List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Interior Color Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom GIA Bar Color List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom GIA Bar Color Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Combination Color List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "Custom Combination Color Shipping/Setup List Add"))
                    ' These questions are named "List Price" rather than "Add-on", but they go
                    ' through the same ValidateAddonPrice cleaning. The name suffix plays no part
                    ' in which cleaner is used.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "No Preservative List Price"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "No Wood Treatment List Price"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Species-Finish-Color", "FSC List Price"))

                    'INTERNAL USE GROUP
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Order Change Charge"))
                    ' The internal use group mixes add-ons, charges and costs. Each goes through
                    ' ValidateAddonPrice, so a cost answer is reduced to the same numeric form as
                    ' a list add-on.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Size Limitation List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Custom Unit List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Custom Unit Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Order Change Administrative Charge"))
                    ' Each Milenix cost category is its own question under "Internal Use". They
                    ' are separate keys from the "Milenix Quoted" questions, which are looked up
                    ' on glass sub-units further down.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Milenix Glass Cost"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Milenix Drawings Cost"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Milenix Wood Parts Cost"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Milenix Metal Cost"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Milenix Prefinish Cost"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Milenix Purchased Parts Cost"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Milenix Other Cost"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Copper Unit List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "Copper Unit Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Internal Use", "VistaLuxe Collection AL Price"))

                    'MILENIX COLOR CODE EXTERIOR & INTERIOR FREETEXT VALIDATION TO ALLOW ONLY ALPHABETS AND NUMBERS AND NO SPACE IN BETWEEN
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "1st Custom Exterior Milenix Color Code"))
                    ' These code answers go to ValidateFreeText_AllUpper, not the price cleaner.
                    ' Each ordinal slot, first to fifth, is a separate question for each side, so
                    ' every slot needs its own line.
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "2nd Custom Exterior Milenix Color Code"))
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "3rd Custom Exterior Milenix Color Code"))
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "4th Custom Exterior Milenix Color Code"))
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "5th Custom Exterior Milenix Color Code"))
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "1st Custom Interior Milenix Color Code"))
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "2nd Custom Interior Milenix Color Code"))
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "3rd Custom Interior Milenix Color Code"))
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "4th Custom Interior Milenix Color Code"))
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Species-Finish-Color", "5th Custom Interior Milenix Color Code"))

                    'VALIDATION TO ALLOW ONLY ALPHABETS AND NUMBERS AND NO SPACE IN BETWEEN FOR PROFILE # FREE TEXT FIELDS
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Component Parts", "Custom Wood Insert Profile#"))
                    ' The profile number questions end in "#" with no space before it, and that
                    ' character is part of the lookup key.
                    ValidateFreeText_AllUpper(FindQuestion(awinCurr, "Component Parts", "Custom Insert Bead Profile#"))

                    'GLASS GROUP
                    ValidateAddonPrice(FindQuestion(awinCurr, "Glass", "Custom Glass Spacer List Add-on"))
                    ' These glass-group questions are read from the window itself. The glass
                    ' questions that follow the loop header below are read from each sub-unit
                    ' instead.
                    ValidateAddonPrice(FindQuestion(awinCurr, "Glass", "Custom Glass Spacer Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Glass", "Custom Glazing Bead List Add-on"))
                    ValidateAddonPrice(FindQuestion(awinCurr, "Glass", "Custom Glazing Bead Shipping/Setup List Add-on"))
                    ' Sub-unit answers live on each sub-unit returned for "Glass", not on the
                    ' parent window. That includes the "Unit" group stile/rail add-ons, which are
                    ' looked up on the sub-unit.
                    For Each subunit As WeltaRia.AWindow In CommonConstants.FindSubUnits(awinCurr, "Glass")
                        ValidateAddonPrice(FindQuestion(subunit, "Unit", "Custom Stile/Rail List Add-on"))
                        ValidateAddonPrice(FindQuestion(subunit, "Unit", "Custom Stile/Rail Shipping/Setup List Add-on"))
                        ' The quoted cost, list and shipping answers are cleaned per sub-unit, so
                        ' a window with several glass sub-units has each one's answers cleaned
                        ' separately.
                        ValidateAddonPrice(FindQuestion(subunit, "Glass", "Milenix Quoted Cost"))
                        ValidateAddonPrice(FindQuestion(subunit, "Glass", "Milenix Quoted List"))
                        ValidateAddonPrice(FindQuestion(subunit, "Glass", "Milenix Quoted Shipping/Crating/Setup Cost"))
                        ValidateAddonPrice(FindQuestion(subunit, "Glass", "Custom Glass Type Quoted Cost"))
                        ValidateAddonPrice(FindQuestion(subunit, "Glass", "Custom Glass Type List Add-on"))
                        ValidateAddonPrice(FindQuestion(subunit, "Glass", "Custom Glass Type Quoted Shipping/Setup Cost"))
                        ValidateAddonPrice(FindQuestion(subunit, "Glass", "Ship Glass Loose List Add-on"))
                    Next subunit

                    'GRILLE GROUP --> Window Level Grille
                    Dim awindowagrille As WeltaRia.AGrilleApp
                    ' Window-level grille questions hang off Grilleapp, which can be Nothing when
                    ' the window has no grille. This lookup takes a question name only, with no
                    ' group.
                    awindowagrille = awinCurr.Grilleapp
                    If Not awindowagrille Is Nothing Then
                        ValidateAddonPrice(FindQuestion(awindowagrille, "Custom Bar Size List Add-on"))
                    End If

                    'GRILLE GROUP --> Unit Level Grille
                    If Not awinCurr.glass Is Nothing Then
                        ' Each glass entry carries its own answer to the grid pattern question, so
                        ' the lookup is repeated for every entry. The lookup takes the glass
                        ' object and a question name only.
                        For Each agl As WeltaRia.Glass In awinCurr.glass
                            ValidateAddonPrice(FindQuestion(agl, "Additional Special Grid Pattern List"))
                        Next
                    End If
                Next
            Next

            'Validation for Wrapping Group Level free text 
            For Each awraCurr As AVSAWrapping In allwrappinggroup
                ' The list can hold Nothing when a window had no ParentWrapping, so that entry is
                ' skipped.
                If Not awraCurr Is Nothing Then
                    ' Wrapping-level general free text is cleaned the same way as the window-level
                    ' text, before the mull group add-on questions.
                    ValidateFreeText(awraCurr)
                    ValidateAddonPrice(FindQuestion(awraCurr, "Miscellaneous", "Mull Group Notes Add-on"))
                    ' The casing, jamb and trim questions are answered once per wrapping rather
                    ' than per window, so they are looked up on awraCurr, after its general free
                    ' text has been cleaned.
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Exterior Casing List Add-on"))
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Exterior Casing Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Back Band List Add-on"))
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Species Wood Sill List Add-on"))
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Sill Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Sill Nosing List Add-on"))
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Sill Nosing Shipping/Setup List Add-on"))
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Interior Casing List Add-on"))
                    ValidateAddonPrice(FindQuestion(awraCurr, "Casing-Jambs-Trim", "Custom Interior Casing Shipping/Setup List Add-on"))
                End If
            Next
        End If

    End Sub

#End Region

End Class
