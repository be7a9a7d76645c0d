' Works out one lead-time routing instruction for a bill-of-materials assembly at a given work
' center and attaches it to that assembly, along with a few companion instructions. The value
' passes through up to three stages in order: a series-driven table that runs only for vinyl
' units, a work-center table that runs for every unit, and a second work-center table plus
' mull-group paint-shop adjustments that run only for non-vinyl units. A later stage that matches
' the work center overwrites what an earlier stage set, so the order of the stages decides the
' final number. Side effects include purchased lead times on screen parts, a purchasing offset
' instruction, paint-shop lead-time instructions and a purchased glass lead time.
#Region "Imports"

Imports System
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary

Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports SubMullFunctions
Imports PricingFunctions

#End Region

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Add Lead Time Routing Instructions To Assemblies"

    ''' <summary>
    ''' Builds an instruction named after the work center and fills its value from the window's
    ''' options and the assembly's own instructions. It adds that instruction to oAssembly only when
    ''' no instruction of that name is already there. Series, paint-shop answers and display answers
    ''' come from the first window in Common, while product checks use oWindow, so the two can
    ''' differ when Common holds several windows.
    ''' </summary>
    Public Sub AddLeadTimeRoutingInstructionsToAssemblies(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal strWorkCenterName As String)
        'Assemblies Lead Time NOT Based On Base Lead Time
        Dim strAssemblyName As String = oAssembly.Name
        ' The name doubles as the lookup key for the duplicate check at the end, so repeated calls
        ' with the same work center on the same assembly leave a single instruction. An empty work
        ' center name gives a name ending in a trailing space.
        Dim strNewName As String = "Leadtime " & strWorkCenterName
        Dim strNewValue As Integer = 0
        ' The instruction starts with the text "0". Each later stage only assigns to Value or adds
        ' to it, so a work center that no case matches ends with 0 and is still added.
        Dim oNewLeadTimeInstruction As MultilevelBomInstruction = New MultilevelBomInstruction(strNewName, CStr(strNewValue))
        ' Series is taken from the first window in Common, not from oWindow, so every assembly of
        ' a multi-window order is timed with that first window's series. Common.Windows must hold
        ' at least one window.
        Dim strSeriesName As String = Common.Windows(0).SeriesName.ToString
        ' Impact and vinyl flags are read once here and reused. The vinyl flag chooses between the
        ' series table and the non-vinyl table, and the impact flag chooses the second series
        ' branch and adds a day to swing door astragals.
        Dim bolIsImpact As Boolean = CC_IsImpact(oWindow)
        Dim bolIsVinyl As Boolean = CC_IsVinyl(oWindow)
        Dim intNumberofPanelsWide As Single = 0
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then intNumberofPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        'Standard Lead Time for ALL Entry Unit Types
        Dim intStandardLeadTime As Integer = 2
        'Set the Lead Times for Assemblies NOT Based on Base Lead Time

        If bolIsVinyl Then
            ' Base lead time of 4 days, raised to 8 just below by the divided-lites grille option.
            ' It is read only by the sash master and door work centers of the third series branch.
            Dim intBaseLeadTime As Integer = 4
            If strSeriesName <> "Forgent Series" Then
                ' The grille check is skipped for the series named on the line above. Example: a
                ' unit of the other series in the third branch with a divided-lites grille gets 8
                ' at its sash master and door centers, while a unit of the excluded series gets 4
                ' there.
                If CSSharedFunctions.GetGrilleAppBackEndValue(oWindow.Grilleapp) = "Performance Divided Lites" Then intBaseLeadTime += 4
            End If
            ' Each series branch below sets one value for all of its listed final and sub assembly
            ' work centers. This first branch gives 2 + 2 = 4 days, and a work center it does not
            ' list keeps the starting 0 for the next stage to replace or keep.
            If strSeriesName = "Latitude Series" Then
                Select Case strWorkCenterName
                    Case "Manawa Csmt Final Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Hung Final Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Patio Final Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Csmt Sub Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Hung Sub Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Patio Sub Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Specials Final Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                End Select
            ElseIf strSeriesName = "Windquest Series" And bolIsImpact Then
                ' Reached only when the series matches and the unit is impact. Every listed center
                ' here gets 3 + 2 = 5, while a non-impact unit of this series falls to the last
                ' branch and gets 4 at the same centers.
                Select Case strWorkCenterName
                    Case "Manawa Csmt Final Asmy"
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                    Case "Manawa Hung Final Asmy"
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                    Case "Manawa Patio Final Asmy"
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                    Case "Manawa Csmt Sub Asmy"
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                    Case "Manawa Hung Sub Asmy"
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                    Case "Manawa Patio Sub Asmy"
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                    Case "Manawa Specials Final Asmy"
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                End Select
            ElseIf strSeriesName = "Teutonic Series" Or strSeriesName = "Forgent Series" Then
                ' This branch uses its own work center names, which do not overlap the final and
                ' sub assembly names of the other branches. A casement final assembly center, for
                ' example, gets nothing here and keeps 0 unless the next stage sets it.
                Select Case strWorkCenterName
                    Case "Manawa 4500 Final Assembly"       'Cabinet final
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                    Case "Manawa 4500 Sub Assembly"         'Loose Sashes
                        oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                    Case "Manawa Sash Master"
                        oNewLeadTimeInstruction.Value = intBaseLeadTime
                    Case "Manawa Frame Master", "Manawa Window Master", "Manawa Final Assembly", "Manawa Windows"
                        ' The interior frame finish comes from the species-finish-color
                        ' description. A finish containing Stain, Paint or Double Coat Clear gives
                        ' 2 + 2 = 4; otherwise the triple sliding window check decides between 2 +
                        ' 5 = 7 and 4.
                        Dim strSpeciesFinishColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
                        If strSpeciesFinishColor.Contains("Stain") Or strSpeciesFinishColor.Contains("Paint") Or strSpeciesFinishColor.Contains("Double Coat Clear") Then
                            oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                        Else
                            If CC_IsForgentTripleSlidingWindow(oWindow) = True Then
                                oNewLeadTimeInstruction.Value = 5 + intStandardLeadTime
                            Else
                                oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                            End If
                        End If
                    ' Frame and sash assembly get only the standard 2 days, while door centers
                    ' take the base lead time. With a divided-lites grille, a door center is
                    ' therefore 8 and a frame assembly is still 2.
                    Case "Manawa Frame Assembly", "Manawa Sash Assembly"
                        oNewLeadTimeInstruction.Value = intStandardLeadTime
                    Case "Manawa Door Assembly", "Manawa Door Master", "Manawa Doors"
                        oNewLeadTimeInstruction.Value = intBaseLeadTime
                End Select
            Else
                ' Fallback for every vinyl series not named above, including non-impact units of
                ' the second branch. Each listed center gets 4, the same as in the first branch.
                Select Case strWorkCenterName
                    Case "Manawa Csmt Final Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Hung Final Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Patio Final Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Csmt Sub Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Hung Sub Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Patio Sub Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    Case "Manawa Specials Final Asmy"
                        oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                End Select
            End If
        End If
        ' Runs for every unit, vinyl or not, and overwrites the series value above for any work
        ' center it matches. For a non-vinyl unit, the non-vinyl table further down can overwrite
        ' it again when it lists the same center, as happens for the display center.
        Select Case strWorkCenterName
            Case "Manawa Loose Sub Assemblies"
                oNewLeadTimeInstruction.Value = 4 + intStandardLeadTime
                ' Loose sub assemblies default to 4 + 2 = 6 days. They switch to the assembly's
                ' own item lead time only when that instruction exists, is numeric and is above
                ' zero. Example: "9" gives 9, while "0", "-1" or non-numeric text keeps 6.
                If Not oAssembly.Instructions("Item Lead Time (Days)") Is Nothing Then
                    If IsNumeric(oAssembly.Instructions("Item Lead Time (Days)").Value) Then
                        If CDbl(oAssembly.Instructions("Item Lead Time (Days)").Value) > 0 Then oNewLeadTimeInstruction.Value = oAssembly.Instructions("Item Lead Time (Days)").Value
                    End If
                End If
            ' Special order units get a flat 1 + 2 = 3 days, with no option checks.
            Case "Manawa Special Order Unit"
                oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
            ' Specials start from 1 + 2 = 3, and the product flags read from oWindow below adjust
            ' that value.
            Case "Manawa Specials", "Manawa Specials 2"
                oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
                Dim isRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
                Dim isGeometric As Boolean = CC_IsGeometric(oWindow)
                Dim strGrilleAppValue As String = GetGrilleAppBackEndValue(oWindow.Grilleapp)
                Dim isCasementBow As Boolean = CC_IsCasementBow(oWindow)
                Dim isCasementBay As Boolean = CC_IsCasementBay(oWindow)
                Dim isDoubleHungBay As Boolean = CC_IsDoubleHungBay(oWindow)
                Dim strWindowProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
                Dim strThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
                Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                Dim isSpecialProduct As Boolean = False
                ' A radius head, geometric, casement bow, casement bay or double hung bay makes
                ' the unit a special product. Only non-special units reach the sash and mull rules
                ' further down.
                If isRadiusHead Or isGeometric Or isCasementBay Or isCasementBow Or isDoubleHungBay Then
                    isSpecialProduct = True
                End If
                If isSpecialProduct = True Then
                    If isRadiusHead Then
                        ' Radius and geometric add on top of 3, so a unit that is both gets 3 + 5
                        ' + 2 = 10.
                        oNewLeadTimeInstruction.Value += 5
                    End If
                    If isGeometric Then
                        oNewLeadTimeInstruction.Value += 2
                    End If
                    'If Casement
                    If isCasementBow = True Or isCasementBay = True Or isDoubleHungBay = True Then
                        ' Bay and bow units are set back to 3 even if radius or geometric added
                        ' days above, because this assignment comes after the additions. For
                        ' example, a radius casement bow ends at 3, not 8.
                        oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
                    End If
                Else
                    ' Sash assemblies are recognised by a name containing Sash, and mull
                    ' assemblies by a name starting with Mull. Because of the ElseIf, a name
                    ' matching both is handled only as sash.
                    If strAssemblyName.Contains("Sash") Then
                        If strSeriesName = "Latitude Series" And (strWindowProductName = "Casement" Or strWindowProductName = "Awnings") Then
                            ' Only a triple-glazed casement or awning of the first series whose
                            ' hinging answer is not S drops to 0 + 2 = 2. Every other sash keeps
                            ' 3.
                            If strThickness = "Triple Glazed" And strHinging <> "S" Then
                                oNewLeadTimeInstruction.Value = 0 + intStandardLeadTime
                            End If
                        End If
                    ElseIf oAssembly.Name.StartsWith("Mull") Then
                        ' Mull assemblies need both the mull width instruction and the first
                        ' series. Widths of 1 1/2, 3 or 6 inches, compared as exact text including
                        ' the inch mark, drop to 2, and any other width keeps 3.
                        If Not oAssembly.Instructions("Mull Width (Fractional Inches)") Is Nothing And strSeriesName = "Latitude Series" Then
                            Dim strMullWidth As String = oAssembly.Instructions("Mull Width (Fractional Inches)").Value
                            If strMullWidth = "1 1/2""" Or strMullWidth = "3""" Or strMullWidth = "6""" Then
                                oNewLeadTimeInstruction.Value = 0 + intStandardLeadTime
                            End If
                        End If
                    End If
                End If
            Case "Manawa Specials - PDL"
                ' Divided-lite specials get a flat 2 + 2 = 4 days.
                oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
            Case "Manawa Paint Shop"
                ' All four paint-shop answers are read from the first window in Common, not from
                ' oWindow. Each one defaults to an empty string when the question has no answer.
                Dim strExteriorCoating As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating", True, "")
                Dim strExtensionJambFinishInterior As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish", True, "")
                Dim strExtensionJambHeadAndSeatBoardFinish As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", True, "")
                Dim strPaintColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Internal Use", "Paint Shop-Color", True, "")
                ' VB gives And priority over Or, so the test is exterior coating "Yes", or a
                ' non-empty paint color other than None; either gives 5 days. Otherwise, a
                ' finished extension jamb or head/seat board (anything but empty, Unfinished or
                ' Primed) gives 3. When neither applies, the value stays at the starting 0.
                If strExteriorCoating = "Yes" Or strPaintColor.Length > 0 And strPaintColor <> "None" Then
                    oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                ElseIf (strExtensionJambFinishInterior <> "" And strExtensionJambFinishInterior <> "Unfinished" And strExtensionJambFinishInterior <> "Primed") Or (strExtensionJambHeadAndSeatBoardFinish <> "" And strExtensionJambHeadAndSeatBoardFinish <> "Unfinished" And strExtensionJambHeadAndSeatBoardFinish <> "Primed") Then
                    oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
                End If
                ' Any numeric paint-shop color lead time replaces the computed value, including 0.
                ' Unlike the loose sub assembly rule, there is no greater-than-zero test, so an
                ' instruction of "0" takes a coated unit from 5 to 0.
                If Not oAssembly.Instructions("Paint Shop-Color Lead Time (Days)") Is Nothing Then
                    If IsNumeric(oAssembly.Instructions("Paint Shop-Color Lead Time (Days)").Value) Then
                        oNewLeadTimeInstruction.Value = oAssembly.Instructions("Paint Shop-Color Lead Time (Days)").Value
                    End If
                End If
            Case "Manawa Screen"
                ' Screens default to 2 days. They take the vendor quote lead time only when it is
                ' numeric and greater than 2: a quote of 10 gives 10, while a quote of 2 or 1.5
                ' keeps 2.
                oNewLeadTimeInstruction.Value = 0 + intStandardLeadTime
                'Find LeadTime For Jeld-Wen Mesh Orders
                If Not oAssembly.Instructions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days") Is Nothing Then
                    If IsNumeric(oAssembly.Instructions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days").Value) Then
                        If CDbl(oAssembly.Instructions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days").Value) > 2 Then oNewLeadTimeInstruction.Value = CDbl(oAssembly.Instructions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days").Value)
                    End If
                End If
            Case ("Bradedor Purchasing")
                ' The purchasing value is the screen lead time plus one day, and the offset
                ' instruction copies that value. For example, a screen lead time of 6 gives 7 for
                ' both.
                Dim intScreenLeadTimeValue As Integer = CSSharedFunctions.GetScreenLeadtimeValue(oWindow)
                oNewLeadTimeInstruction.Value = intScreenLeadTimeValue + 1
                'Also create a Leadtime Instruction with the additional day for use on the graphic shipping ticket
                Dim oBradedorOffsetLeadTimeInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Leadtime Bradedor Purchasing With Offset", oNewLeadTimeInstruction.Value)
                ' This instruction is added before the final check, so it is attached even when
                ' the main "Leadtime Bradedor Purchasing" instruction is held back for a non-vinyl
                ' Screen assembly at the end.
                oAssembly.Instructions.Add(oBradedorOffsetLeadTimeInstruction)
                'Add a Purchased Leadtime to the Screen Frame Parts so it will show up on the "Time To Start Materials" Report
                For Each oPart As MultilevelBomPart In oAssembly.Parts
                    ' Parts that already carry a Purchased Leadtime are left untouched. Each other
                    ' part gets the bare screen lead time without the extra day, so in the example
                    ' above it gets 6.
                    If oPart.Instructions("Purchased Leadtime") Is Nothing Then
                        Dim oLeadTimeInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Purchased Leadtime", CStr(intScreenLeadTimeValue))
                        oPart.Instructions.Add(oLeadTimeInstruction)
                    End If
                Next
            Case "Manawa Glass", "Manawa Glass 2"
                'Create a Purchased Glass Lead Time For Glass Parts
                Dim intGlassLeadTimeValue As Integer = 2
                ' Glass centers look up the window matching this glass assembly. Only when one is
                ' found is the value replaced by the scheduled glass lead time; otherwise it stays
                ' at the starting 0, since no earlier stage sets these centers.
                Dim oGlassAssembly As AWindow = GetMatchingGlassforGlassAssembly(oWindow, oAssembly)
                If Not oGlassAssembly Is Nothing Then
                    intGlassLeadTimeValue = GetGlassLeadtimeValue(oWindow, oGlassAssembly, "ScheduleLeadtime")
                    ' Concatenating with empty strings stores the lead time as text, so 5 becomes
                    ' "5".
                    oNewLeadTimeInstruction.Value = "" & intGlassLeadTimeValue & ""
                End If
            Case "Manawa Loose", "Manawa Loose 2"
                ' Loose items and both accessory centers end at 2 + 2 = 4 days.
                oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
            Case "Manawa Accessories"
                oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
            Case "Manawa Accessories 2"
                Dim strSpeciesFinishColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
                If strSpeciesFinishColor.Contains("Stain") Or strSpeciesFinishColor.Contains("Paint") Or strSpeciesFinishColor.Contains("Double Coat Clear") Then
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Else
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                End If
            Case "Manawa Displays"
                oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                ' Display centers read the Display Unit answer from the first window's parent
                ' wrapping. "Display Unit Only" drops the value to 2, "Wall Display" raises it to
                ' 6, and any other answer keeps 4.
                Dim strDisplayOptions As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "")
                If strDisplayOptions = "Display Unit Only" Then
                    oNewLeadTimeInstruction.Value = 0 + intStandardLeadTime
                ElseIf strDisplayOptions = "Wall Display" Then
                    oNewLeadTimeInstruction.Value = 4 + intStandardLeadTime
                End If
            Case "Manawa Cut Parts"
                oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
                ' Cut parts get 3 days, or 5 for the two series named in the third vinyl branch.
                If strSeriesName = "Teutonic Series" Or strSeriesName = "Forgent Series" Then
                    oNewLeadTimeInstruction.Value = 3 + intStandardLeadTime
                End If
            Case "Bradedor Displays"
                oNewLeadTimeInstruction.Value = 5 + intStandardLeadTime
                ' This center defaults to 5 + 2 = 7. "Display Unit Only" gives 2, and a wall or
                ' tabletop display gives 14.
                Dim strDisplayOptions As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "")
                If strDisplayOptions = "Display Unit Only" Then
                    oNewLeadTimeInstruction.Value = 0 + intStandardLeadTime
                ElseIf strDisplayOptions = "Wall Display" Or strDisplayOptions = "Tabletop Display" Then
                    oNewLeadTimeInstruction.Value = 12 + intStandardLeadTime
                End If
                'Modification to temporarily turn of the display module lead time function on the Prod coniguration until the displays go into production
                If CC_IsUserOnDevServer(oWindow) = False Then
                    oNewLeadTimeInstruction.Value = 0 + intStandardLeadTime
                End If
            ' An empty work center does nothing here and matches no case in any table, so its
            ' instruction keeps 0.
            Case ""
                'No Work Center Assigned
        End Select
        'Assemblies New Lead Time Based On Base Lead Time
        If bolIsVinyl = False Then
            ' Door hardware is read once for the multi-slide and sliding patio cases, where Dual
            ' Point hardware adds a day.
            Dim strHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
            Dim strWindowProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
            ' Non-vinyl work center table, where most centers get a flat 2 + 2 = 4 days. It runs
            ' after the shared table, so any center it lists ends with the value set here.
            Select Case strWorkCenterName
                Case "Bradedor Master Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Folding Door Master Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Sliding Door Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Swing Door Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Radius Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Direct Sets Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor MultiSlide Door Master Assembly"			'New Work Center
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Door Transom Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Sliding Patio Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Double Hung Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Casement Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Casement Loose Sash Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Casement Ultra Single Box Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Casement Loose Sash Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Casement Ultra Single Box Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor KKRON Prep"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor VistaLuxe Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor VistaLuxe Window Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor VistaLuxe Door Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Double Hung Combos"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Specialties Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor VistaLuxe AL Master" 'These are the NK basic
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Displays"
                    ' For a non-vinyl unit this resets the display center to 7, which drops the
                    ' server check made in the shared table. "Display Unit Only" gives 2, "Wall
                    ' Display" gives 14, and any other answer, including tabletop, stays at 7.
                    oNewLeadTimeInstruction.Value = 5 + intStandardLeadTime
                    'Find lead time depending on the display module selection
                    Dim strDisplayOptions As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "")
                    If strDisplayOptions = "Display Unit Only" Then
                        oNewLeadTimeInstruction.Value = 0 + intStandardLeadTime
                    ElseIf strDisplayOptions = "Wall Display" Then
                        oNewLeadTimeInstruction.Value = 12 + intStandardLeadTime

                    End If
                Case "Bradedor Glass"
                    Dim intGlassLeadTimeValue As Integer = 2
                    Dim oGlassAssembly As AWindow = GetMatchingGlassforGlassAssembly(oWindow, oAssembly)
                    ' When a matching glass window is found, the value is set to the text "0";
                    ' otherwise it keeps its earlier value.
                    If Not oGlassAssembly Is Nothing Then
                        intGlassLeadTimeValue = 0
                        oNewLeadTimeInstruction.Value = "" & intGlassLeadTimeValue & ""
                    End If
                Case "Bradedor Extrusions"
                    ' Extrusions get 2 + 5 = 7 days, or 2 + 9 = 11 when the assembly's exterior
                    ' finish type instruction is exactly Anodized.
                    oNewLeadTimeInstruction.Value = intStandardLeadTime + 5
                    If Not oAssembly.Instructions("Exterior Finish Type") Is Nothing Then
                        If oAssembly.Instructions("Exterior Finish Type").Value = "Anodized" Then
                            oNewLeadTimeInstruction.Value = intStandardLeadTime + 9
                        End If
                    End If
                Case "Bradedor Direct Sets", "Bradedor Radius and Direct Set Assembly", "Bradedor Radius and Direct Set Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    'Adding This Code Because Direct Sets are Now Part of OMs New Corner Unit Product So We Need to Check Why They are Going By Themselves
                    'Also If Corner Units Are Its Own Order Need To Add Additional Time Because Bradedor Gave OM Extra Time To Build
                    Dim bolHaveMultiPart As Boolean = False
                    ' This applies outside the corner-unit configuration, and only to assemblies
                    ' that are not at the common level. The first other window in Common whose
                    ' unit production line contains the tested line name adds 4 days once, giving
                    ' 8. Exit For stops any further additions.
                    If Not oWindow.ProductConfiguration = ProductConfigurations.AWSWWoodWindow Then
                        If Not CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly) Then
                            For Each oWindowCheck As AWindow In Common.Windows
                                If Not oWindow Is oWindowCheck Then
                                    Dim strProductionLine As String = GetProductionLine_Units_Wood(oWindowCheck, "Unit")
                                    If strProductionLine.Contains("VistaLuxe") Then
                                        oNewLeadTimeInstruction.Value += 4
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    ElseIf (strWorkCenterName = "Bradedor Radius and Direct Set Master" Or strWorkCenterName = "Bradedor Radius and Direct Set Assembly") And oWindow.ProductConfiguration = ProductConfigurations.AWSWWoodWindow Then
                        ' In the AWSW configuration only the two Radius and Direct Set work
                        ' centers get 4 + 3 = 7. Plain "Bradedor Direct Sets" stays at 4.
                        oNewLeadTimeInstruction.Value += 3
                    End If
                    ' An other-shape unit is fixed at 15 days, discarding the 4, 7 or 8 worked out
                    ' above. The mull-group stage below can still add to it.
                    If CC_IsOtherShape(oWindow) = True Then oNewLeadTimeInstruction.Value = 15
                Case "Bradedor Radius Door Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Radius Door Assembly", "Bradedor Radius Door Sub Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor PDL", "Bradedor Master PDL"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Wood Grilles"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Folding Door Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor MultiSlide Door"		'New Work Center
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                    ' Dual Point hardware raises the multi-slide door from 4 to 5.
                    If strHardware.Contains("Dual Point") Then
                        oNewLeadTimeInstruction.Value += 1
                    End If
                Case "Bradedor Double Hung Master", "Bradedor Casement Master", "Bradedor Double Hung Loose Sash Master", "Bradedor Sliding Window Master"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Double Hung Assembly", "Bradedor Casement Assembly", "Bradedor KKRON Prep", "Bradedor Double Hung Sash Assembly", "Bradedor Double Hung Loose Sash", "Bradedor Sliding Window Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor French Casement Master", "Bradedor French Casement Assembly", "Bradedor Push Out Casement Master", "Bradedor Push Out Casement Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor VistaLuxe Assembly", "Bradedor VistaLuxe Door Assembly", "Bradedor VistaLuxe Window Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Sliding Patio Assembly"
                    oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
                    ' Sliding patio assembly builds 1 + 2 = 3, then adds 1 to reach 4, and Dual
                    ' Point hardware makes it 5.
                    oNewLeadTimeInstruction.Value += 1
                    If strHardware.Contains("Dual Point") Then
                        oNewLeadTimeInstruction.Value += 1
                    End If
                Case "Bradedor Swing Door Assembly", "Bradedor Door Transom Assembly"
                    oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                Case "Bradedor Swing Door Sills"
                    oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
                    ' Pivot doors raise swing door sills from 3 to 6.
                    If CC_IsPivotDoor(oWindow) Then
                        oNewLeadTimeInstruction.Value = 4 + intStandardLeadTime
                    End If
                Case "Bradedor VistaLuxe Door Sills"
                    oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
                    'Only add the time for exterior doors that use the door sills
                    For Each oWindowCheck As AWindow In Common.Windows
                        If CC_IsExteriorDoor(oWindowCheck) Then
                            oNewLeadTimeInstruction.Value = 2 + intStandardLeadTime
                            Exit For
                        End If
                    Next
                Case "Bradedor Swing Door Astragals"
                    oNewLeadTimeInstruction.Value = 1 + intStandardLeadTime
                    ' Impact units raise astragals from 3 to 4.
                    If bolIsImpact Then oNewLeadTimeInstruction.Value += 1
                Case "Bradedor Screen"
                    ' Value is the screen lead time plus one. Each part without a Purchased
                    ' Leadtime gets Value - 1, which is the bare screen lead time again: a lead
                    ' time of 5 gives a Value of 6 and part instructions of "5".
                    oNewLeadTimeInstruction.Value = CSSharedFunctions.GetScreenLeadtimeValue(oWindow) + 1
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        If oPart.Instructions("Purchased Leadtime") Is Nothing Then
                            Dim oLeadTimeInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Purchased Leadtime", CStr(oNewLeadTimeInstruction.Value - 1))
                            oPart.Instructions.Add(oLeadTimeInstruction)
                        End If
                    Next
                Case "Bradedor Components Packaging" 'These are the NK basic
                    ' These centers use fixed numbers rather than the standard lead time variable:
                    ' components packaging 3, accessories 1, both listed assembly centers 10, and
                    ' glass 0.
                    oNewLeadTimeInstruction.Value = 2 + 1
                Case "Bradedor Accessories" 'These are the NK basic
                    oNewLeadTimeInstruction.Value = 0 + 1
                Case "Fort Collins Master" 'These are the NK basic
                    oNewLeadTimeInstruction.Value = 9 + 1
                Case "Fort Collins Assembly" 'These are the NK basic
                    oNewLeadTimeInstruction.Value = 9 + 1
                Case "Bradedor VistaLuxe Glass"
                    oNewLeadTimeInstruction.Value = 0 + 0
                Case "Bradedor Displays"
                    oNewLeadTimeInstruction.Value = 2 + 1
            End Select

            'Vistaluxe Paint Shop Process Conditions
            Dim bolIsVistaLuxe As Boolean = False
            Dim bolHasSwingDoors As Boolean = False
            Dim bolHasSlidingDoors As Boolean = False
            Dim bolHasRadius As Boolean = False
            Dim bolHasGeometrics As Boolean = False
            Dim bolHasCasements As Boolean = False
            Dim bolHasDoubleHungs As Boolean = False
            Dim bolHasMullOnly As Boolean = False
            Dim bolIsVistaLuxeWoodCoreOption As Boolean = False
            Dim bolIsCorner As Boolean = False
            Dim bolIsTransom As Boolean = False
            ' These two flags describe oWindow, not the group, and are reused inside the loop. A
            ' radius or geometric oWindow therefore keeps the casement and double hung flags false
            ' for the whole group.
            Dim bolIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
            Dim bolIsGeometric As Boolean = CC_IsGeometric(oWindow)

            ' The mull group is taken from the first window in Common. The paint-shop adjustments
            ' apply only when that group holds more than one window, so a single unit skips this
            ' whole stage.
            Dim smgCurrentMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
            If smgCurrentMullGroup.WIDs.Count > 1 Then

                For Each oWindowCheck As AWindow In smgCurrentMullGroup.WIDs
                    Dim strWorkCenterOverideFrame As String = ""

                    ' The frame work center override from the transom attribute table lets a
                    ' window count as casement, double hung or door transom by its routed work
                    ' center, even when the product checks say otherwise.
                    strWorkCenterOverideFrame = GetTransomWorkCenterFromAttributeTable(oWindowCheck, "Frame")

                    ' Each window sets one of two flags. Exterior or commercial doors count as
                    ' swing doors, and every other window marks the group as having mull-only
                    ' units, so a group of doors and windows has both flags set.
                    If CC_IsExteriorDoor(oWindowCheck) Or CC_IsCommercialDoor(oWindowCheck) Then bolHasSwingDoors = True Else bolHasMullOnly = True
                    If CC_IsSlidingDoor(oWindowCheck) Then bolHasSlidingDoors = True
                    If CC_IsRadiusHead(oWindowCheck) Then bolHasRadius = True
                    If CC_IsGeometric(oWindowCheck) Then bolHasGeometrics = True
                    If CC_IsVistaLuxeWoodCore(oWindowCheck) Then bolIsVistaLuxeWoodCoreOption = True
                    If (CC_IsCasementProduct(oWindowCheck) Or CC_IsCasementTransomPicture(oWindowCheck) Or strWorkCenterOverideFrame = "Casement Assembly") _
                    And Not bolIsRadiusHead And Not bolIsGeometric Then bolHasCasements = True
                    If (CC_IsDoubleHungProduct(oWindowCheck) Or strWorkCenterOverideFrame = "Double Hung Assembly" Or strWorkCenterOverideFrame = "Sliding Window Assembly") _
                    And Not bolIsRadiusHead And Not bolIsGeometric Then bolHasDoubleHungs = True
                    If CC_IsVistaLuxe(oWindowCheck) Then bolIsVistaLuxe = True
                    ' Both corner checks look at oWindow rather than the window in the loop, so
                    ' they give the same answer on every pass. They take effect only because the
                    ' loop runs, which needs a group of more than one window.
                    If oWindow.ProductConfiguration = ProductConfigurations.AWSWWoodWindow Then bolIsCorner = True
                    If strWorkCenterOverideFrame = "Swing Door Transom Assembly" Then bolIsTransom = True
                    Dim strProd As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                    If strProd = "Direct Set Corner Units" Then bolIsCorner = True
                Next
                ' Only the first matching condition in this chain applies, so the order sets
                ' precedence. A swing door group whose oWindow is radius or geometric takes this
                ' branch even if a wood core option is present. Each branch adds days only for the
                ' work centers it lists, and for those it also adds a 2-day "Leadtime Bradedor Paint
                ' Shop" instruction.
                If bolHasSwingDoors = True And (bolIsRadiusHead = True Or bolIsGeometric = True) Then
                    ' Swing door centers keep their value here, and radius and direct set centers
                    ' gain 2, so 4 becomes 6.
                    Select Case strWorkCenterName
                        Case "Bradedor Swing Door Master", "Bradedor Swing Door Assembly"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor Radius Master", "Bradedor Direct Sets Master", "Bradedor Radius and Direct Set Assembly", "Bradedor Radius and Direct Set Master"
                            oNewLeadTimeInstruction.Value += 2
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf bolHasSlidingDoors = True And (bolIsRadiusHead = True Or bolIsGeometric = True) Then
                    ' Same split as the swing-door branch, but for sliding patio centers: patio
                    ' centers keep their value, and radius and direct set centers gain 2.
                    Select Case strWorkCenterName
                        Case "Bradedor Sliding Patio Master", "Bradedor Sliding Patio Assembly"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor Radius Master", "Bradedor Direct Sets Master", "Bradedor Radius and Direct Set Assembly", "Bradedor Radius and Direct Set Master"
                            oNewLeadTimeInstruction.Value += 2
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf bolHasSlidingDoors = True And bolIsVistaLuxeWoodCoreOption = True Then
                    ' Sliding doors with a wood core option in the group: patio centers +0, radius
                    ' and direct set centers +2. A radius or geometric oWindow never reaches this
                    ' branch, because the branch above takes it first.
                    Select Case strWorkCenterName
                        Case "Bradedor Sliding Patio Master", "Bradedor Sliding Patio Assembly"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor Radius Master", "Bradedor Direct Sets Master", "Bradedor Radius and Direct Set Assembly", "Bradedor Radius and Direct Set Master"
                            oNewLeadTimeInstruction.Value += 2
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf bolHasSlidingDoors = True And bolIsVistaLuxe Then 'This new condition was added with the addition of Direct Sets to the Corner Units Concept
                    ' Sliding doors in a group where any window passes the line check: patio
                    ' centers +0, and the six listed master and assembly centers +4, so 4 becomes
                    ' 8.
                    Select Case strWorkCenterName
                        Case "Bradedor Sliding Patio Master", "Bradedor Sliding Patio Assembly"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor VistaLuxe Master", "Bradedor VistaLuxe Assembly", "Bradedor VistaLuxe Window Master", "Bradedor VistaLuxe Window Assembly", "Bradedor VistaLuxe Door Master", "Bradedor VistaLuxe Door Assembly"
                            oNewLeadTimeInstruction.Value += 4
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)

                    End Select
                ElseIf (bolHasRadius = True Or bolHasGeometrics = True) And bolIsVistaLuxeWoodCoreOption = True Then
                    ' Radius or geometric windows anywhere in the group with a wood core option.
                    ' Any sliding door with that option was taken by an earlier branch, so none
                    ' reaches here. The listed line centers get +0, and radius and direct set
                    ' centers get +4.
                    Select Case strWorkCenterName
                        Case "Bradedor VistaLuxe Master", "Bradedor VistaLuxe Assembly", "Bradedor VistaLuxe Window Master", "Bradedor VistaLuxe Window Assembly", "Bradedor VistaLuxe Door Master", "Bradedor VistaLuxe Door Assembly"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor Radius Master", "Bradedor Direct Sets Master", "Bradedor Radius and Direct Set Assembly", "Bradedor Radius and Direct Set Master"
                            oNewLeadTimeInstruction.Value += 4
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf (bolHasSwingDoors = True Or bolHasSlidingDoors = True) And bolHasCasements = True And Not bolIsVistaLuxeWoodCoreOption = True Then
                    ' Doors plus casements with no wood core option: door and patio centers +0,
                    ' and double hung, casement and door transom centers +1, so 4 becomes 5.
                    Select Case strWorkCenterName
                        Case "Bradedor Swing Door Master", "Bradedor Swing Door Assembly", "Bradedor Sliding Patio Master", "Bradedor Sliding Patio Assembly"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor Double Hung Master", "Bradedor Double Hung Assembly", "Bradedor Casement Master", "Bradedor Casement Assembly", "Bradedor Door Transom Master", "Bradedor Door Transom Assembly"
                            oNewLeadTimeInstruction.Value += 1
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf (bolHasCasements = True Or bolHasDoubleHungs = True) And (bolIsRadiusHead = True Or bolIsGeometric = True) Then
                    Select Case strWorkCenterName
                        Case "Bradedor Radius Master", "Bradedor Direct Sets Master", "Bradedor Radius and Direct Set Assembly", "Bradedor Radius and Direct Set Master"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor Double Hung Master", "Bradedor Double Hung Assembly", "Bradedor Casement Master", "Bradedor Casement Assembly"
                            oNewLeadTimeInstruction.Value += 1
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf bolHasSwingDoors = True And bolIsTransom = True And Not bolIsVistaLuxeWoodCoreOption = True Then
                    ' Swing doors with a frame routed to the door transom center and no wood core
                    ' option. Only the door transom centers change, each gaining 2.
                    Select Case strWorkCenterName
                        Case "Bradedor Door Transom Master", "Bradedor Door Transom Assembly"
                            oNewLeadTimeInstruction.Value += 2
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf bolIsCorner = True And bolIsVistaLuxeWoodCoreOption = True Then
                    ' Corner units with a wood core option: direct set centers +0, and the six
                    ' listed line centers +4.
                    Select Case strWorkCenterName
                        Case "Bradedor Direct Sets Master", "Bradedor Radius and Direct Set Assembly", "Bradedor Radius and Direct Set Master"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor VistaLuxe Master", "Bradedor VistaLuxe Assembly", "Bradedor VistaLuxe Window Master", "Bradedor VistaLuxe Window Assembly", "Bradedor VistaLuxe Door Master", "Bradedor VistaLuxe Door Assembly"
                            oNewLeadTimeInstruction.Value += 4
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf bolIsVistaLuxeWoodCoreOption = True And (bolIsRadiusHead = True Or bolIsGeometric = True Or bolHasRadius = True Or bolHasGeometrics = True) Then
                    ' Wood core option with a radius or geometric oWindow or group member: the
                    ' listed line centers +0, and radius and direct set centers +4.
                    Select Case strWorkCenterName
                        Case "Bradedor VistaLuxe Master", "Bradedor VistaLuxe Assembly", "Bradedor VistaLuxe Window Master", "Bradedor VistaLuxe Window Assembly", "Bradedor VistaLuxe Door Master", "Bradedor VistaLuxe Door Assembly"
                            oNewLeadTimeInstruction.Value += 0
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                        Case "Bradedor Radius Master", "Bradedor Direct Sets Master", "Bradedor Radius and Direct Set Assembly", "Bradedor Radius and Direct Set Master"
                            oNewLeadTimeInstruction.Value += 4
                            'Added For VistaLuxe Paint Shop Process
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                    End Select
                ElseIf bolIsVistaLuxeWoodCoreOption = True And bolHasSwingDoors = True And bolHasMullOnly = True Then
                    ' Last branch, for a wood core option with both swing doors and mull-only
                    ' windows. Door centers stay unchanged and the other listed line centers gain
                    ' 1. Unlike every branch above, it adds no paint shop instruction.
                    Select Case strWorkCenterName
                        Case "Bradedor VistaLuxe Door Master", "Bradedor VistaLuxe Door Assembly"
                            oNewLeadTimeInstruction.Value += 0
                        Case "Bradedor VistaLuxe Master", "Bradedor VistaLuxe Assembly", "Bradedor VistaLuxe Window Master", "Bradedor VistaLuxe Window Assembly"
                            oNewLeadTimeInstruction.Value += 1
                    End Select
                End If
            End If
        End If
        'add the just calculated Leadtime Instruction to the Assembly,
        '   except if it's a screen for a non-vinyl unit, or if an instruction by that name already exists in the BOM.
        If strAssemblyName = "Screen" And oNewLeadTimeInstruction.Name = "Leadtime Bradedor Purchasing" And bolIsVinyl = False Then

        ElseIf oAssembly.Instructions(oNewLeadTimeInstruction.Name) Is Nothing Then
            ' An existing instruction of the same name is kept as it is, so a repeat call does not
            ' update it. The Bradedor Purchasing offset instruction above is still added on each
            ' call.
            oAssembly.Instructions.Add(oNewLeadTimeInstruction)
        End If

        ' Any assembly whose name contains Glass, at any work center, gets a purchased glass lead
        ' time from AddPurchasedGlassLeadTimeInstruction, unless it already has one.
        If oAssembly.Name.Contains("Glass") And oAssembly.Instructions("Purchased Glass Leadtime") Is Nothing Then
            AddPurchasedGlassLeadTimeInstruction(oWindow, oAssembly)
        End If
    End Sub
#End Region

End Class
