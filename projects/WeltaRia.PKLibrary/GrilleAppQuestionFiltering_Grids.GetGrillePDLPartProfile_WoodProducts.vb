' Picks the part code that the PDL uses to price a wood product's grille bars, working from the
' window's answered order questions. A single function reads the model, glass, panel, finish and
' bar-profile answers through GetQuestionCurrentBackEndValue and derives a bar material and
' profile from them. It then walks nested Select Case tables keyed by series, grille type, bar
' location, bar size, and material or profile. One series takes a separate, shorter path keyed on
' glass type, glass thickness and detail package. Anything that no table matches comes back as the
' text "Custom", and a filled-in custom interior profile is returned as typed.
Imports PK3.ZALDETIA.SharedModule.Shared
Imports PK3.ZALDETIA.SharedModule.GrilleControl.GrilleSharedLibrary
Imports PK3.ZALDETIA.SharedModule.GrilleControl.GrilleSharedFunctions
Imports PK3.ZALDETIA.SharedModule.GrilleControl.GrilleSharedFunctions.PartListLookupFunctions
Imports PK3.ZALDETIA.SharedModule.GrilleControl.GrilleSharedClasses
Imports PK3.ZALDETIA.SharedModule.GrilleControl.GrilleAppConstants

Imports WeltaRia.PKLibrary.CabinetVizControl

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits WeltaRia.VSAPKLibrary

#Region " End User Declarations "
#Region " Function Supporting 'Either Standard or Custom Grilles '- Return The Relevant PDL Part "


    'Function to return name of part(s) for orderquestions in the PDL
    Public Function GetGrillePDLPartProfile_WoodProducts(ByVal oWindow As WeltaRia.Window, ByVal strBarLocation As String, ByVal strBarSize As String, ByVal strGrilleType As String) As String
        'This Function impacts the pricing of standard Wood Grilles/grids/bars - it returns the Part used in the PDL 

        Dim strBarMaterial As String
        ' strFabPrice holds the unit's Model answer, not a price; the value "Craftsman" forces
        ' wood bars and enables the Craftsman-only part codes further down.
        Dim strFabPrice As String

        'these values are used to determine bar width
        Dim strExteriorBarProfile As String = ""
        ' Both detail-package values start from the same package answer and only split when that
        ' answer is "Specify". In the first series branch, the strExterior... value drives
        ' exterior bars and this one drives interior bars.
        Dim StrInteriorDetailPackageSelection As String = ""
        Dim strGlassType As String = ""
        Dim strExteriorStickingProfile As String
        Dim strExteriorStickingArchitecturalDetailSelection As String
        Dim strPanelThickness As String
        Dim strGlassThickness As String
        ' Because the result starts as "Custom", every path that matches no table entry returns
        ' "Custom" rather than an empty string.
        Dim interiorDividedLiteStyleValue As String = "Custom"

        'Default to extruded
        strBarMaterial = "Extruded"

        strFabPrice = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        strPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness")
        ' Glass type is read from the first sub-unit, so oWindow needs at least one entry in
        ' SubUnits before this call; the other three answers come from the window itself.
        strGlassType = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Glass Type")
        strGlassThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness")

        ' The grille app's own exterior profile answer is used first. Only when it is blank is the
        ' panel sticking answer mapped to a profile name. If sticking is none of the three listed
        ' values, the profile stays empty, which the wood exterior tables treat the same as
        ' Beveled.
        strExteriorBarProfile = GetQuestionCurrentBackEndValue(oWindow.Grilleapp, "Bar Profile - Exterior")
        'Updated With Case# 7086
        If strExteriorBarProfile = "" Then
            strExteriorStickingProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Sticking")
            ' Sticking names are turned into the profile names the wood exterior tables test. For
            ' example, "Square Sticking" becomes "Square (S4S)", which later picks 5878 for a 5/8
            ' wood exterior bar.
            Select Case strExteriorStickingProfile
                Case "Beveled Sticking"
                    strExteriorBarProfile = "Beveled"
                Case "Ovolo Sticking"
                    strExteriorBarProfile = "Ovolo"
                Case "Square Sticking"
                    strExteriorBarProfile = "Square (S4S)"
            End Select
        End If
        ' Wood is set here, before the series split, so it holds in the else branch; the first
        ' series branch never reads the material at all.
        If strFabPrice = "Craftsman" Then
            strBarMaterial = "Wood"
        End If

        strExteriorStickingArchitecturalDetailSelection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package")
        StrInteriorDetailPackageSelection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package")
        ' "Specify" means separate exterior and interior detail questions were answered. Otherwise
        ' the single package answer applies to both sides.
        If strExteriorStickingArchitecturalDetailSelection = "Specify" Then
            strExteriorStickingArchitecturalDetailSelection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Exterior Sticking Architectural Detail")
            StrInteriorDetailPackageSelection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Interior Stops Architectural Detail")
        End If

        ' This series bypasses the material, finish and grille-type logic entirely. Its result
        ' depends only on bar location, the two detail-package values and a glass-derived
        ' multiplier, so strGrilleType and strBarSize have no effect on it.
        If oWindow.SeriesName = "Vivante Windows and Doors" Then
            Dim multiplier As String = 0
            ' multiplier is a label that is compared as text below and is never used in
            ' arithmetic. Since Case Else also yields ".8x", only the four glass types in the
            ' second list change it; for example, "Lami34" gives "1.147".
            Select Case strGlassType
                Case Is = "Lami20", "Lami21", "Lami22", "Lami23", "Lami24", "Lami25", "Lami27", "Lami28", "Lami42", "Lami47", "Lami60", "Lami61", "Lami62", "Lami63", "Lami64", "Lami65", "Lami66", "Lami69"
                    multiplier = ".8x"
                Case Is = "Lami34", "Lami44", "Lami67", "Lami70"
                    multiplier = "1.147"
                Case Else
                    multiplier = ".8x"
            End Select
            ' Triple glazing is checked after the glass type and overrides it, so a triple-glazed
            ' Lami34 unit ends with "1.398", not "1.147".
            If strGlassThickness = "Triple Glazed" Then
                multiplier = "1.398"
            End If

            ' Any bar location other than Exterior or Interior matches nothing here and returns
            ' "Custom".
            Select Case strBarLocation
                Case "Exterior"
                    ' Exterior bars only react to the two named packages and ignore the
                    ' multiplier. Any other exterior package leaves "Custom".
                    If strExteriorStickingArchitecturalDetailSelection = "Traditional" Then
                        interiorDividedLiteStyleValue = "7300"
                    ElseIf strExteriorStickingArchitecturalDetailSelection = "Cosmopolitan" Then
                        interiorDividedLiteStyleValue = "7303"
                    End If
                Case "Interior"
                    ' A Traditional interior package picks 7302, 7301 or 7300 by multiplier. Every
                    ' other package, including an empty one, uses 7305, 7304 or 7303. Worked case:
                    ' a triple-glazed unit with a non-Traditional interior package has multiplier
                    ' "1.398" and so returns 7303.
                    If StrInteriorDetailPackageSelection = "Traditional" Then
                        Select Case multiplier
                            Case Is = ".8x"
                                interiorDividedLiteStyleValue = "7302"
                            Case Is = "1.147"
                                interiorDividedLiteStyleValue = "7301"
                            Case Is = "1.398"
                                interiorDividedLiteStyleValue = "7300"
                        End Select
                    Else
                        Select Case multiplier
                            Case Is = ".8x"
                                interiorDividedLiteStyleValue = "7305"
                            Case Is = "1.147"
                                interiorDividedLiteStyleValue = "7304"
                            Case Is = "1.398"
                                interiorDividedLiteStyleValue = "7303"
                        End Select
                    End If
            End Select
        Else
            ' All other series derive the bar material from the exterior finish answers and the
            ' PDL material, then choose a part by grille type, location, size, and material or
            ' profile.
            Dim strEXTColor As String
            Dim strEXTFinishType As String
            Dim strEXTBarPaintFinish As String
            Dim strBarMaterialExt As String
            Dim strWoodExteriorBar As String
            ' These four finish answers come from the window's Species-Finish-Color questions,
            ' while the wood exterior bar answer comes from the grille app.
            strEXTColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish")
            strEXTFinishType = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type")
            strEXTBarPaintFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Finish")
            strBarMaterialExt = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Bar Material")
            strWoodExteriorBar = GetQuestionCurrentBackEndValue(oWindow.Grilleapp, "Wood Exterior Bar")

            ' Wood is chosen when the sash finish or finish type is one of the clear or
            ' stain-with-sealer finishes, or is Unfinished. An Unfinished sash finish counts only
            ' when the wood exterior bar answer is not "No". In every case, the bar finish must
            ' not be one of the two listed paint finishes and the exterior bar material must not
            ' be Aluminum. VB's And and Or evaluate every operand, so all answers are compared
            ' even once the outcome is settled.
            If ((strEXTColor = "Unfinished" And strWoodExteriorBar <> "No") Or strEXTColor = "Double Coat Clear" Or strEXTColor = "Stain with Double Coat Sealer" Or strEXTFinishType = "Unfinished" Or strEXTFinishType = "Double Coat Clear" Or strEXTFinishType = "Stain with Double Coat Sealer") And _
           Not (strEXTBarPaintFinish = "K-Kron2" Or strEXTBarPaintFinish = "Primed Latex") And (strBarMaterialExt <> "Aluminum") Then
                strBarMaterial = "Wood"
            ElseIf strBarMaterialExt = "Wood" Then
                strBarMaterial = "Wood"
            End If
            ' This check runs whatever the result above and can only switch to Wood, or from
            ' Extruded to PVC when the PDL material is PVC. Nothing in this method sets the
            ' material back to Extruded, so a Craftsman model or an earlier Wood result always
            ' stands.
            Dim Material As Object = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior").DW_Material
            ' Any PDL material that is not Aluminum, Metal or something containing PVC makes the
            ' bar Wood. Only the exact text "PVC" turns Extruded into PVC; a material such as
            ' "Clad PVC" contains PVC but is not equal to it, so Extruded stays.
            If Material <> "Aluminum" And Material <> "Metal" And Not Material.contains("PVC") Then
                strBarMaterial = "Wood"
            ElseIf Material = "PVC" And strBarMaterial = "Extruded" Then
                strBarMaterial = "PVC"
            End If

            ' The interior profile defaults to Beveled only when there is no grille app. When
            ' there is one, its Bar Profile - Interior answer replaces the default, and a value
            ' outside the listed profiles falls to Case Else and gives "Custom" in the interior
            ' tables.
            Dim strBeveled As String = "Beveled"
            If Not oWindow.Grilleapp Is Nothing Then
                'Check for bevel spacers when quoted
                strBeveled = GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Interior"))
            End If

            ' Only interior bars are renamed, because the 1 1/8 wood exterior branch still tests
            ' strBeveled for "Square (S4S)" to pick 5871. The renamed value produces distinct
            ' codes only at 1 1/8 (5873) and 1 3/8 (5872); at the other sizes it gives the same
            ' code as Square (S4S).
            If strFabPrice = "Craftsman" And strBeveled = "Square (S4S)" And strBarLocation = "Interior" Then
                strBeveled = "Square (Craftsman)"
            End If


            ' Grille types other than the three cases below leave the result at "Custom".
            Select Case strGrilleType
                    Case "Performance Divided Lites"
                        Select Case strBarLocation
                            Case "Exterior"
                                'Window Component Exterior Bars
                                Select Case strBarSize
                                    ' Exterior bars are keyed by size and then by material; sizes
                                    ' outside these seven strings give "Custom".
                                    Case "5/8"
                                        Select Case strBarMaterial
                                            Case "Extruded"
                                                interiorDividedLiteStyleValue = "B8807"
                                                ' The series override runs after the base code is
                                                ' set, so for that series the B88xx override
                                                ' replaces B8807. PVC bars get a series override
                                                ' only in the size cases that contain an override
                                                ' line.
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8819"
                                            Case "Wood"
                                                ' Wood exterior bars are keyed on the exterior
                                                ' profile, not on the interior strBeveled value, and
                                                ' a profile outside these values leaves "Custom".
                                                Select Case strExteriorBarProfile
                                                    Case "", "Beveled" 'if null, set to beveled...null values get populated when user changes the options
                                                        interiorDividedLiteStyleValue = "5851"
                                                    Case "Ovolo"
                                                        interiorDividedLiteStyleValue = "5847"
                                                    Case "Square (S4S)"
                                                        interiorDividedLiteStyleValue = "5878"
                                                End Select
                                            Case "PVC"
                                                interiorDividedLiteStyleValue = "5851-PVC"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8812"
                                        End Select

                                    ' The 7/8 and 1 1/8 PVC cases carry no series override, so
                                    ' they return 5850-PVC and 5852-PVC for every series.
                                    Case "7/8"
                                        Select Case strBarMaterial
                                            Case "Extruded"
                                                interiorDividedLiteStyleValue = "B8803"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8809"
                                            Case "PVC"
                                                interiorDividedLiteStyleValue = "5850-PVC"
                                            Case "Wood"
                                                Select Case strExteriorBarProfile
                                                    Case "", "Beveled" 'if null, set to beveled...null values get populated when user changes the options
                                                        interiorDividedLiteStyleValue = "5850"
                                                    Case "Ovolo"
                                                        interiorDividedLiteStyleValue = "5854"
                                                    Case "Square (S4S)"
                                                        interiorDividedLiteStyleValue = "5879"
                                                End Select
                                        End Select


                                    Case "1 1/8"
                                        Select Case strBarMaterial
                                            Case "Extruded"
                                                interiorDividedLiteStyleValue = "B8804"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8810"
                                            Case "PVC"
                                                interiorDividedLiteStyleValue = "5852-PVC"
                                            Case "Wood"
                                                ' At 1 1/8 wood, a Craftsman model checks the
                                                ' interior profile first. Square (S4S) gives 5871.
                                                ' Ovolo gives 5869 unless the panel thickness text
                                                ' is exactly 2 1/4 followed by an inch mark, in
                                                ' which case it gives 5874. Other models, or
                                                ' Craftsman with another interior profile, fall back
                                                ' to the exterior profile table.
                                                If strFabPrice = "Craftsman" And strBeveled = "Square (S4S)" Then
                                                    interiorDividedLiteStyleValue = "5871"
                                                ElseIf strFabPrice = "Craftsman" And strBeveled = "Ovolo" And strPanelThickness <> "2 1/4""" Then
                                                    interiorDividedLiteStyleValue = "5869"
                                                ElseIf strFabPrice = "Craftsman" And strBeveled = "Ovolo" Then
                                                    interiorDividedLiteStyleValue = "5874"
                                                Else
                                                    Select Case strExteriorBarProfile
                                                        Case "", "Beveled" 'if null, set to beveled...null values get populated when user changes the options
                                                            interiorDividedLiteStyleValue = "5852"
                                                        Case "Ovolo"
                                                            interiorDividedLiteStyleValue = "5856"
                                                        Case "Square (S4S)"
                                                            interiorDividedLiteStyleValue = "5880"
                                                    End Select
                                                End If

                                        End Select

                                    Case "1 3/8"
                                        Select Case strBarMaterial
                                            Case "Extruded"
                                                interiorDividedLiteStyleValue = "B8816"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8820"
                                            Case "Wood"
                                                Select Case strExteriorBarProfile
                                                    Case "", "Beveled" 'if null, set to beveled...null values get populated when user changes the options
                                                        interiorDividedLiteStyleValue = "5846"
                                                    Case "Ovolo"
                                                        interiorDividedLiteStyleValue = "5848"
                                                    Case "Square (S4S)"
                                                        interiorDividedLiteStyleValue = "5893"
                                                End Select
                                            ' For the overridden series, PVC and extruded bars at
                                            ' 1 3/8 share B8820, as they share B8822 at 2 1/4 and
                                            ' B8823 at 4 1/2. At 5/8 and 1 3/4 the PVC override
                                            ' differs from the extruded one.
                                            Case "PVC"
                                                interiorDividedLiteStyleValue = "5846-PVC"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8820"
                                        End Select

                                    Case "1 3/4"
                                        Select Case strBarMaterial
                                            Case "Extruded"
                                                interiorDividedLiteStyleValue = "B8805"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8818"
                                            Case "Wood"
                                                Select Case strExteriorBarProfile
                                                    Case "", "Beveled" 'if null, set to beveled...null values get populated when user changes the options
                                                        interiorDividedLiteStyleValue = "5853"
                                                    Case "Ovolo"
                                                        interiorDividedLiteStyleValue = "5855"
                                                    Case "Square (S4S)"
                                                        interiorDividedLiteStyleValue = "5881"
                                                End Select
                                            Case "PVC"
                                                interiorDividedLiteStyleValue = "5853-PVC"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8813"
                                        End Select

                                    Case "2 1/4"
                                        Select Case strBarMaterial
                                            Case "Extruded"
                                                interiorDividedLiteStyleValue = "B8806"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8822"
                                            Case "Wood"
                                                Select Case strExteriorBarProfile
                                                    Case "", "Beveled" 'if null, set to beveled...null values get populated when user changes the options
                                                        interiorDividedLiteStyleValue = "5866"
                                                    Case "Ovolo"
                                                        interiorDividedLiteStyleValue = "5867"
                                                    Case "Square (S4S)"
                                                        interiorDividedLiteStyleValue = "5882"
                                                End Select
                                            Case "PVC"
                                                interiorDividedLiteStyleValue = "5866-PVC"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8822"
                                        End Select
                                    Case "4 1/2"
                                        Select Case strBarMaterial
                                            Case "Extruded"
                                                interiorDividedLiteStyleValue = "B8808"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8823"
                                            Case "Wood"
                                                Select Case strExteriorBarProfile
                                                    Case "", "Beveled" 'if null, set to beveled...null values get populated when user changes the options
                                                        interiorDividedLiteStyleValue = "5884"
                                                    Case "Ovolo"
                                                        interiorDividedLiteStyleValue = "5885"
                                                    Case "Square (S4S)"
                                                        interiorDividedLiteStyleValue = "5886"
                                                End Select
                                            Case "PVC"
                                                interiorDividedLiteStyleValue = "5883-PVC"
                                                If oWindow.SeriesName = "VistaLuxe Collection" Then interiorDividedLiteStyleValue = "B8823"
                                        End Select


                                End Select

                            Case "Interior"
                                'Window Component Interior Bars

                                If strBeveled = "Custom" Then
                                    ' A Custom interior profile first looks for a typed profile.
                                    ' If the custom profile question is visible and non-empty, the
                                    ' function returns at once, preferring the custom profile
                                    ' number question when that one is also visible and non-empty.
                                    ' This early Return skips the size tables, so the result is
                                    ' the typed text rather than a table code.
                                    Dim bar As WeltaRia.Question = oWindow.Grilleapp.Questions("Custom Bar Profile - Interior")
                                    Dim customBar As WeltaRia.Question = oWindow.Grilleapp.Questions("Custom Bar Profile# - Interior")
                                    ' AndAlso short-circuits, so Visible and CurrentStringValue
                                    ' are never read on a question the collection did not return.
                                    If Not bar Is Nothing AndAlso bar.Visible = True AndAlso bar.CurrentStringValue.Length > 0 Then
                                        If Not customBar Is Nothing AndAlso customBar.Visible = True AndAlso customBar.CurrentStringValue.Length > 0 Then
                                            Return customBar.CurrentStringValue
                                        Else
                                            Return bar.CurrentStringValue
                                        End If
                                    End If
                                End If

                                ' When no typed custom profile is available, "Custom" falls
                                ' through to these tables and yields 9999 at every size. Profiles
                                ' the tables do not list give the text "Custom" instead.
                                Select Case strBarSize
                                    Case "5/8"
                                        Select Case strBeveled
                                            Case "Beveled"
                                                interiorDividedLiteStyleValue = "5851"
                                            Case "Ovolo"
                                                interiorDividedLiteStyleValue = "5847"
                                            Case "Square (S4S)"
                                                interiorDividedLiteStyleValue = "5878"
                                            Case "Square (Craftsman)"
                                                interiorDividedLiteStyleValue = "5878"
                                            Case "Custom"
                                                interiorDividedLiteStyleValue = "9999"
                                            Case Else
                                                interiorDividedLiteStyleValue = "Custom"
                                        End Select

                                    Case "7/8"
                                        Select Case strBeveled
                                            Case "Beveled"
                                                interiorDividedLiteStyleValue = "5850"
                                            Case "Ovolo"
                                                interiorDividedLiteStyleValue = "5854"
                                            Case "Square (S4S)"
                                                interiorDividedLiteStyleValue = "5879"
                                            Case "Square (Craftsman)"
                                                interiorDividedLiteStyleValue = "5879"
                                            ' Triangular is listed only at 7/8, giving 5000; at
                                            ' any other size it falls to Case Else and returns
                                            ' "Custom".
                                            Case "Triangular"
                                                interiorDividedLiteStyleValue = "5000"
                                            Case "Custom"
                                                interiorDividedLiteStyleValue = "9999"
                                            Case Else
                                                interiorDividedLiteStyleValue = "Custom"
                                        End Select



                                    Case "1 1/8"
                                        Select Case strBeveled
                                            Case "Beveled"
                                                interiorDividedLiteStyleValue = "5852"
                                            Case "Ovolo"
                                                interiorDividedLiteStyleValue = "5856"
                                            Case "Square (S4S)"
                                                interiorDividedLiteStyleValue = "5880"
                                            Case "Square (Craftsman)"
                                                ' Worked case: a Craftsman model with Square (S4S)
                                                ' interior bars was renamed to Square (Craftsman)
                                                ' earlier, so a 1 1/8 interior bar returns 5873
                                                ' instead of 5880.
                                                interiorDividedLiteStyleValue = "5873"
                                            Case "Custom"
                                                interiorDividedLiteStyleValue = "9999"
                                            Case Else
                                                interiorDividedLiteStyleValue = "Custom"
                                        End Select

                                    Case "1 3/8"
                                        Select Case strBeveled
                                            Case "Beveled"
                                                interiorDividedLiteStyleValue = "5846"
                                            Case "Ovolo"
                                                interiorDividedLiteStyleValue = "5848"
                                            Case "Square (S4S)"
                                                interiorDividedLiteStyleValue = "5893"
                                            Case "Square (Craftsman)"
                                                interiorDividedLiteStyleValue = "5872"
                                            Case "Custom"
                                                interiorDividedLiteStyleValue = "9999"
                                            Case Else
                                                interiorDividedLiteStyleValue = "Custom"
                                        End Select

                                    Case "1 3/4"
                                        Select Case strBeveled
                                            Case "Beveled"
                                                interiorDividedLiteStyleValue = "5853"
                                            Case "Ovolo"
                                                interiorDividedLiteStyleValue = "5855"
                                            Case "Square (S4S)"
                                                interiorDividedLiteStyleValue = "5881"
                                            Case "Square (Craftsman)"
                                                interiorDividedLiteStyleValue = "5881"
                                            Case "Custom"
                                                interiorDividedLiteStyleValue = "9999"
                                            Case Else
                                                interiorDividedLiteStyleValue = "Custom"
                                        End Select

                                    Case "2 1/4"
                                        Select Case strBeveled
                                            Case "Beveled"
                                                interiorDividedLiteStyleValue = "5866"
                                            Case "Ovolo"
                                                interiorDividedLiteStyleValue = "5867"
                                            Case "Square (S4S)"
                                                interiorDividedLiteStyleValue = "5882"
                                            Case "Square (Craftsman)"
                                                interiorDividedLiteStyleValue = "5882"
                                            Case "Custom"
                                                interiorDividedLiteStyleValue = "9999"
                                            Case Else
                                                interiorDividedLiteStyleValue = "Custom"
                                        End Select

                                    Case "4 1/2"
                                        Select Case strBeveled
                                            Case "Beveled"
                                                interiorDividedLiteStyleValue = "5884"
                                            Case "Ovolo"
                                                interiorDividedLiteStyleValue = "5885"
                                            Case "Square (S4S)"
                                                interiorDividedLiteStyleValue = "5886"
                                            Case "Square (Craftsman)"
                                                interiorDividedLiteStyleValue = "5886"
                                            Case "Custom"
                                                interiorDividedLiteStyleValue = "9999"
                                            Case Else
                                                interiorDividedLiteStyleValue = "Custom"
                                        End Select

                                End Select
                        End Select
                    ' Wood removable grilles are only priced at 7/8 and 1 1/8, and only for
                    ' Beveled or Ovolo interior profiles; every other size or profile returns
                    ' "Custom". The codes match the Beveled and Ovolo interior PDL codes of the
                    ' same size, for example 5852 for a Beveled 1 1/8 bar.
                    Case "Wood Removable"
                        Dim slidingDoorCheck As Boolean = CC_IsSlidingDoor(oWindow)

                        Select Case strBarSize
                            Case "7/8"
                                Select Case strBeveled
                                    Case "Beveled"
                                        If slidingDoorCheck = False Then
                                            interiorDividedLiteStyleValue = "5850"
                                        Else
                                            interiorDividedLiteStyleValue = "5850"
                                        End If
                                    Case "Ovolo"
                                        If slidingDoorCheck = False Then
                                            interiorDividedLiteStyleValue = "5854"
                                        Else
                                            interiorDividedLiteStyleValue = "5854"
                                        End If
                                    Case Else
                                        interiorDividedLiteStyleValue = "Custom"
                                End Select


                            Case "1 1/8"
                                Select Case strBeveled
                                    Case "Beveled"
                                        If slidingDoorCheck = False Then
                                            interiorDividedLiteStyleValue = "5852"
                                        Else
                                            interiorDividedLiteStyleValue = "5852"
                                        End If
                                    Case "Ovolo"
                                        If slidingDoorCheck = False Then
                                            interiorDividedLiteStyleValue = "5856"
                                        Else
                                            interiorDividedLiteStyleValue = "5856"
                                        End If
                                    Case Else
                                        interiorDividedLiteStyleValue = "Custom"
                                End Select
                        End Select

                    ' True divided lites have no PDL part in this function, so they return
                    ' "Custom" regardless of size, location or material.
                    Case "True Divided Lites"
                        interiorDividedLiteStyleValue = "Custom"

                End Select
        End If


        ' The result is a table part code or "Custom"; only the custom-profile early Return yields
        ' typed text. "Custom" therefore marks that no table entry matched the answers.
        Return interiorDividedLiteStyleValue
    End Function

#End Region


#End Region

End Class
