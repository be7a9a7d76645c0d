' Labels the questions of a quote by adding a scope or unit hint to the display name of each named
' question, such as per unit, in US dollars or in inches. AppendQADisplayNames walks every window
' in oCommon and looks up each question by group and name with FindQuestion. It hands each result
' to AppendQuestionDisplayName with one hint, making one call per hint. Inside each window it also
' visits the Glass sub-units that CommonConstants.FindSubUnits returns and, when there is one, the
' window's grille app. After all windows it visits the parent wrapping of the first window only.
' The hint strings are locals, so the only state shared between calls is the quote objects handed
' in through oCommon.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Question Display Name"
    ''' <summary>
    ''' Adds a unit or scope hint to the display name of each listed quote question. It covers every
    ''' window, each window's glass sub-units, the window's grille app when there is one, and the
    ''' wrapping of the first window. Nothing here checks whether a hint is already present, so
    ''' running this a second time passes the same hints again.
    ''' </summary>
    Public Shared Sub AppendQADisplayNames(ByVal oCommon As VSACommon)

        ' Scope hint for notes and per-unit charges. The glass sub-unit, grille and wrapping
        ' questions also use this one.
        Dim sPer As String = "(Applied to Each Selected Unit)"

        Dim sPerGlass As String = "(Applied to Each Selected Glass)"

        Dim sPerWrap As String = "(Applied to Each Selected Wrapping)"

        Dim sPerPattern As String = "(Applied to Each Selected Pattern)"

        ' Paired with sPer for add-ons and costs. Plain prices and the order change charges take
        ' it alone.
        Dim sUS As String = "(in US Dollars)"

        ' Used only for the two cut length questions.
        Dim sInches As String = "(in Inches)"

        ' iWindow walks the top-level windows, and oWindow is reused for each glass sub-unit
        ' inside that loop.
        Dim iWindow, oWindow As AWindow
        ' oCommon must not be Nothing, because reading .Windows through this block would then
        ' throw before any question is labelled. The block only shortens the loop header; the
        ' wrapping code further down names oCommon.Windows directly.
        With oCommon
            ' Windows are handled one at a time, in collection order, and every question line
            ' below runs once per window: with three windows, each FindQuestion call here is made
            ' three times. With an empty Windows collection the body never runs, and only the
            ' wrapping check after the loop is reached.
            For Each iWindow In .Windows
                ' Item and part prices take only the dollar hint.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Item", "Item Price"), sUS)
                ' Vinyl and plain extrusion parts are separate groups, so each needs its own
                ' lookup.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Vinyl Extrusion Component Parts", "Cut Length"), sInches)
                ' Both groups use the same question name "Cut Length", so only the group argument
                ' keeps these two lookups apart. Each one gets the inches hint on its own, so a
                ' window that has both questions labels both.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Extrusion Component Parts", "Cut Length"), sInches)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Part", "Part Price"), sUS)
                ' Notes take only the per-unit hint, while the notes add-on below takes both
                ' hints.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Additional Unit Notes"), sPer)
                ' Unit Notes and Additional Unit Notes above are separate questions, so each needs
                ' its own call even though both take the same hint. Whatever FindQuestion returns,
                ' including a miss, is passed straight on, because this method makes no check of
                ' its own.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Unit Notes"), sPer)
                ' Where a question takes both hints, the dollar hint is always passed first and
                ' the per-unit hint second, each with its own lookup. Keep that order when adding
                ' a question so every label reads the same way.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Unit Notes Add-on"), sUS)
                ' The question is looked up a second time rather than reusing the first result.
                ' For one window, the pair makes two lookups and two AppendQuestionDisplayName
                ' calls, dollar hint then per-unit hint. With four windows that becomes eight of
                ' each, and adding a third hint would mean another full lookup with the same group
                ' and name.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Unit Notes Add-on"), sPer)
                ' The custom panel style follows the option-then-add-ons layout. The option takes
                ' only sPer, and its list add-on and shipping/setup add-on on the next lines take
                ' sUS and then sPer.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Panel Style"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Panel Style List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Panel Style List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Panel Style Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Panel Style Shipping/Setup List Add-on"), sPer)
                ' From here to the astragal entries, only the architectural detail add-ons are
                ' labelled. No option question for these details is passed in this group, so any
                ' such question keeps its display name unchanged.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Exterior Sticking Architectural Detail List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Exterior Sticking Architectural Detail List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Exterior Sticking Architectural Detail Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Exterior Sticking Architectural Detail Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Glazing Bead Architect Detail List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Glazing Bead Architect Detail List Add-on"), sPer)
                ' Question names are passed exactly as written, including the shortened forms and
                ' the mixed "Add-on", "Add-On" and "Addon" spellings. Tidying them changes the
                ' name asked for, and so which question, if any, gets the hint.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Glaz Bead Archit Detail Ship/Set List Add-on"), sUS)
                ' This call pairs with the line above and must use the identical shortened name.
                ' If the two strings drift apart, only one of the two hints reaches the question
                ' that was meant.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Glaz Bead Archit Detail Ship/Set List Add-on"), sPer)
                ' Interior stops and interior mulls each have a list add-on and a Ship/Set add-on,
                ' and each of the four takes both hints, which makes eight calls in all. In each
                ' pair the list add-on name is longer than the Ship/Set name.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Interior Stops Architect Detail List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Interior Stops Architect Detail List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Int Stop Architect Detail Ship/Set List Addon"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Int Stop Architect Detail Ship/Set List Addon"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Interior Mull Architect Detail List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Interior Mull Architect Detail List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Int Mull Architect Detail Ship/Set List Addon"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Int Mull Architect Detail Ship/Set List Addon"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Astragal Architectural Detail List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Custom Astragal Architectural Detail List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Astragal Architect Detail Ship/Set List Addon"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Unit", "Cust Astragal Architect Detail Ship/Set List Addon"), sPer)

                ' Each custom hardware option follows one pattern. The option itself takes the
                ' per-unit hint, while its list add-on and its shipping/setup add-on take both
                ' hints.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Prep"), sPer)
                ' In this group the list add-ons are spelled "List Add-On" with a capital O, while
                ' the shipping/setup add-ons end in "Add-on". Copying one suffix onto the other
                ' changes the name that is asked for.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Prep List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Prep List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Prep Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Prep Shipping/Setup List Add-on"), sPer)
                ' Every hardware option, this one included, takes five calls: one for the option
                ' and two each for its list add-on and its shipping/setup add-on. Check that count
                ' when adding or removing an option.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Door Handle Type"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Door Handle Type List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Door Handle Type List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Door Handle Type Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Door Handle Type Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Bore"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Bore List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Bore List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Bore Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Bore Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Deadlock Bore"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Deadlock Bore List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Deadlock Bore List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Deadlock Bore Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Deadlock Bore Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Edge Bore"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Edge Bore List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Edge Bore List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Edge Bore Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Edge Bore Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Mortise"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Mortise List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Mortise List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Mortise Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Mortise Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Strike"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Strike List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Strike List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Strike Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Strike Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hardware Color"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hardware Color List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hardware Color List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hardware Color Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hardware Color Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Sash Lift Handle Color"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Sash Lift Handle Color List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Sash Lift Handle Color List Add-On"), sPer)
                ' Unlike every other hardware option, this shipping/setup name is shortened to
                ' "Ship/Setup List Add", so both calls of the pair must keep that exact text.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Sash Lift Handle Color Ship/Setup List Add"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Sash Lift Handle Color Ship/Setup List Add"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinges"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinges List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinges List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinges Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinges Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinge Color"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinge Color List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinge Color List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinge Color Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Hinge Color Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Screen Mesh"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Screen Mesh List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Screen Mesh List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Screen Mesh Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Screen Mesh Shipping/Setup List Add-on"), sPer)
                ' "Gls" appears in all five of this option's names and must stay the same in each
                ' of them for the five calls to reach one option's questions.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Combo Gls Type"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Combo Gls Type List Add-On"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Combo Gls Type List Add-On"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Combo Gls Type Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Hardware-Accessories", "Custom Combo Gls Type Shipping/Setup List Add-on"), sPer)

                ' In this group only the add-ons and the no-preservative price are labelled, not
                ' the custom option questions themselves, and each of them takes both hints.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Species List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Species List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Species Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Species Shipping/Setup List Add-on"), sPer)
                ' Every custom item in this group, from species to interior color, takes four
                ' calls: its list add-on and its shipping/setup add-on, each with both hints.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Screen Color List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Screen Color List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Screen Color Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Screen Color Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Unit Color List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Unit Color List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Unit Color Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Unit Color Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Exterior Color List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Exterior Color List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Exterior Color Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Exterior Color Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Interior Color List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Interior Color List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Interior Color Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "Custom Interior Color Shipping/Setup List Add-on"), sPer)
                ' This is the only question in the group labelled that is not an add-on. Unlike
                ' the Item and Part prices, it takes the per-unit hint as well as the dollar hint.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "No Preservative List Price"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Species-Finish-Color", "No Preservative List Price"), sPer)

                ' Takes the dollar hint alone, as do the VistaLuxe price and the administrative
                ' charge below.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Order Change Charge"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "VistaLuxe Collection AL Price"), sUS)
                ' The size limitation and custom unit add-ons go back to the pairing of dollar
                ' hint and then per-unit hint.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Size Limitation List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Size Limitation List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Custom Unit List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Custom Unit List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Custom Unit Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Custom Unit Shipping/Setup List Add-on"), sPer)
                ' The notes and drawing number questions from here on take only the per-unit hint.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Note to Manufacturing"), sPer)
                ' Note to Manufacturing and Manufacturing Notes are distinct questions, as are
                ' Note to Purchasing and Purchasing Notes further down, so each needs its own
                ' call.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Manufacturing Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Fabbing Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Welding Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Sub-Assembly Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Mulling Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Glazing Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Lite Division Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Final Assembly Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Wood Parts Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Accessories Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Paint Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Hardware Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Specials Notes"), sPer)
                ' Shipping Notes is a notes question and takes only sPer, unlike the
                ' shipping/setup add-ons, which are charges and take both hints.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Shipping Notes"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Note to Purchasing"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Purchasing Notes"), sPer)
                ' The "#" is part of the question name here, as it is in Glass Drawing# on the
                ' sub-units below.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Unit Drawing#"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Order Change Administrative Charge"), sUS)
                ' Each cost question from here to the end of the group takes both hints, dollar
                ' first. These costs are read on the window, while the glass quoted costs are read
                ' on each sub-unit in the loop below.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Glass Cost"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Glass Cost"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Drawings Cost"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Drawings Cost"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Wood Parts Cost"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Wood Parts Cost"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Metal Cost"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Metal Cost"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Prefinish Cost"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Prefinish Cost"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Purchased Parts Cost"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Purchased Parts Cost"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Other Cost"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Internal Use", "Milenix Other Cost"), sPer)

                ' These Glass group questions are read on the window, so they are labelled once
                ' per window. The per-glass costs are read on the sub-units in the loop below.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glass Spacer"), sPer)
                ' The spacer and glazing bead options follow the same layout as the hardware
                ' options: the option takes sPer, and its list and shipping/setup add-ons each
                ' take both hints.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glass Spacer List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glass Spacer List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glass Spacer Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glass Spacer Shipping/Setup List Add-on"), sPer)
                ' This question is found in the Glass group, so it is a separate lookup from the
                ' glazing bead architectural detail add-ons in the Unit group, even though the
                ' names share a prefix.
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glazing Bead"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glazing Bead List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glazing Bead List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glazing Bead Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(iWindow, "Glass", "Custom Glazing Bead Shipping/Setup List Add-on"), sPer)

                ' Glass sub-units are handled inside the window loop, so each window's own glass
                ' gets its hints. The Glass group questions above are read on the window itself,
                ' not on these sub-units.
                For Each oWindow In CommonConstants.FindSubUnits(iWindow, "Glass")
                    ' This question is read from the sub-unit's Internal Use group, not its Glass
                    ' group, and takes only the per-unit hint.
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Glass Drawing#"), sPer)
                    ' These lookups run on oWindow, the current sub-unit, not on iWindow. A window
                    ' with three glass sub-units runs this line three times, once for each
                    ' sub-unit's own question.
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Glass", "Milenix Quoted Cost"), sUS)
                    ' The per-unit call repeats the lookup on the same sub-unit. Passing iWindow
                    ' here instead would look on the window's Glass group and leave this
                    ' sub-unit's question with the dollar hint only.
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Glass", "Milenix Quoted Cost"), sPer)
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Glass", "Milenix Quoted Shipping/Crating/Setup Cost"), sUS)
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Glass", "Milenix Quoted Shipping/Crating/Setup Cost"), sPer)
                    ' The custom glass type costs use the same dollar-then-per-unit order as the
                    ' quoted costs above, and each takes its own pair of lookups on the sub-unit.
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Glass", "Custom Glass Type Quoted Cost"), sUS)
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Glass", "Custom Glass Type Quoted Cost"), sPer)
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Glass", "Custom Glass Type Quoted Shipping/Setup Cost"), sUS)
                    AppendQuestionDisplayName(FindQuestion(oWindow, "Glass", "Custom Glass Type Quoted Shipping/Setup Cost"), sPer)
                Next

                ' A window may have no grille app. Its questions are looked up without a group
                ' name, using the two-argument form of FindQuestion.
                Dim oGrilleApp As AGrilleApp = iWindow.Grilleapp
                ' When Grilleapp is Nothing, the four grille calls are skipped and the loop moves
                ' on to the next window. The glass sub-units above are labelled in either case.
                If oGrilleApp IsNot Nothing Then
                    ' Both grille add-ons take the dollar hint and then the per-unit hint, in the
                    ' same order as on the window.
                    AppendQuestionDisplayName(FindQuestion(oGrilleApp, "Custom Bar Size List Add-on"), sUS)
                    AppendQuestionDisplayName(FindQuestion(oGrilleApp, "Custom Bar Size List Add-on"), sPer)
                    ' The bar profile add-on is spelled "List Add-On" with a capital O, unlike the
                    ' bar size add-on above, and each call passes its name as written.
                    AppendQuestionDisplayName(FindQuestion(oGrilleApp, "Custom Bar Profile - Interior List Add-On"), sUS)
                    AppendQuestionDisplayName(FindQuestion(oGrilleApp, "Custom Bar Profile - Interior List Add-On"), sPer)
                End If

            Next

            ' The wrapping questions run once, after the window loop, and are read only from the
            ' parent wrapping of the first window. The check below skips them when the quote has
            ' no windows or that wrapping is Nothing.
            Dim oWrap As AVSAWrapping = If(oCommon.Windows.Count > 0, oCommon.Windows(0).ParentWrapping, Nothing)
            ' Windows(0) is the only source of wrapping questions. With five windows, the window
            ' loop runs five times but this block runs once, so a later window with a different
            ' parent wrapping does not have that wrapping labelled by this method.
            If oWrap IsNot Nothing Then
                ' Only the dollar hint here, unlike the trim add-ons below, which also get the
                ' per-unit hint.
                AppendQuestionDisplayName(FindQuestion(oWrap, "Miscellaneous", "Mull Group Notes Add-on"), sUS)
                ' Every trim add-on takes both hints. Back band and species wood sill have no
                ' shipping/setup entry here.
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Exterior Casing List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Exterior Casing List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Exterior Casing Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Exterior Casing Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Back Band List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Back Band List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Sill Nosing List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Sill Nosing List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Sill Nosing Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Sill Nosing Shipping/Setup List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Interior Casing List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Interior Casing List Add-on"), sPer)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Interior Casing Shipping/Setup List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Interior Casing Shipping/Setup List Add-on"), sPer)
                ' Species wood sill is the last question labelled. The Sub returns no value, and
                ' its only effects come through the AppendQuestionDisplayName calls it makes.
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Species Wood Sill List Add-on"), sUS)
                AppendQuestionDisplayName(FindQuestion(oWrap, "Casing-Jambs-Trim", "Custom Species Wood Sill List Add-on"), sPer)
            End If


        End With
    End Sub

#End Region



End Class
