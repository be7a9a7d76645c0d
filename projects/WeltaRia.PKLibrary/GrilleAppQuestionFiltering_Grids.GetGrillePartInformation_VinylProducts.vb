' Works out one attribute of a grille bar part (part number, class, type, profile, length,
' description or color) for a window, from the window's question answers and attribute lookup
' tables. The single method first decides between a vinyl path and a Forgent/Glastra path. The
' vinyl path resolves the profile and length through attribute groups 214 and 215. The
' Forgent/Glastra path picks wood or aluminum profiles from a fixed bar-size table. Both paths
' fill the same local variables, and a final switch on FunctionName returns just the requested
' one.
Imports System.Data.Odbc
Imports ZALDETIA.Data
Imports WeltaRia

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits Global.WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns "-" for any FunctionName not matched at the end. Most values start as "-" and the
    ''' length as "0", so an unresolved lookup yields those placeholders rather than an empty
    ''' string.
    ''' </summary>
    Public Function GetGrillePartInformation_VinylProducts(ByVal oWindow As WeltaRia.Window, ByVal FunctionName As String, ByVal BarType As String, ByVal strBarSize As String) As String
        Dim strPartDescription As String = "-"
        Dim strPartNumber As String = "-"
        Dim strPartProfile As String = "-"
        Dim strPartLength As String = "0"
        Dim strBarDescription As String = "-"
        Dim strLookupAttr1 As String = "-"
        Dim strLookupAttr2 As String = "-"
        Dim strLookupAttr3 As String = "-"
        Dim strProductType As String = oWindow.ProductType.ToString()

        Dim strColorFinishReal As String = ""
        Dim strColorFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
        Dim strFrameExteriorColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color
        Dim strPDLFinishSelection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
        Dim strInteriorSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
        Dim strInteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True, "")
        Dim strInteriorBarProfile As String = "-"
        Dim strBaseColorSelection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Base Color", True, "")
        Dim strExteriorSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Film Sash Color", True, "")

        Dim bCCIsForgent As Boolean = CSSharedFunctions.CC_IsForgent(oWindow)
        Dim strPartClass As String = ""
        Dim strPartType As String = ""
        Dim strGrilleOverallThickness As String = CSSharedFunctions.CustomString("CalculateGlassOverallThickness", CType(oWindow.ParentCommon, VSACommon), oWindow)
        Dim strSashLiteOption As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        Dim oPDLInterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Interior", True)
        Dim oPDLExterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True)
        Dim strFramePDLExterior As String = oPDLExterior.Color
        Dim strPDLFinishSelectionDesc As String = ""
        ' Models containing "Glastra/Wood" describe the interior PDL color by its ColorFinish
        ' text; every other model uses its plain Color.
        If strSashLiteOption.Contains("Glastra/Wood") Then
            strPDLFinishSelectionDesc = oPDLInterior.ColorFinish
        Else
            strPDLFinishSelectionDesc = oPDLInterior.Color
        End If

        Dim strBaseColor As String = oPDLExterior.BaseColor

        ' The vinyl path runs only when the window is not Forgent and the model is not exactly
        ' "Complementary Forgent - Glastra"; either condition sends control to the aluminum/wood
        ' branch below.
        If Not bCCIsForgent And Not strSashLiteOption = "Complementary Forgent - Glastra" Then

            strLookupAttr1 = "VinylPDL"
            strLookupAttr2 = strBarSize

            ' The bar profile question is read only when a grille app exists; otherwise
            ' strInteriorBarProfile stays "-".
            If Not IsNothing(oWindow.Grilleapp) Then
                Dim oGrilleApp As AGrilleApp = oWindow.Grilleapp
                strInteriorBarProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGrilleApp.Questions("Interior Bar Profile"), True, "")
            End If

            ' The "Low Profile" key applies only to interior bars, so exterior bars always look up
            ' with a third key of "-".
            If strInteriorBarProfile = "Low Profile" And BarType = "Interior" Then
                strLookupAttr3 = strInteriorBarProfile
            End If

            ' Group 214 maps ("VinylPDL", bar size, profile key) to a part profile.
            strPartProfile = oWindow.LookupAttribute("214", strLookupAttr1, strLookupAttr2, strLookupAttr3)

            ' Group 215 rows keyed by the profile carry the bar length in Attr2. Single quotes are
            ' doubled so a profile containing an apostrophe stays inside the SQL literal. With an
            ' empty profile, the length stays "0".
            If Not strPartProfile = "" Then
                'GOT THE PROFILES AND PART NUMBER - GET ALL OTHER ATTRIBUTES
                Dim strSQL As String
                strSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE " & _
                "GroupID = 215 AND Attr1 = '" & strPartProfile.Replace("'", "''") & "'"
                strPartLength = DataLookupAttr(strSQL, "Attr2")
            End If

            ' Both bar types start from the exterior color. Only interior bars may switch to the
            ' laminate color below.
            strColorFinishReal = strColorFinish

            If BarType = "Interior" Then

                strPartClass = "Vinyl Extrusion"

                ' "No Interior Laminate" also contains "Interior Laminate", so it enters this
                ' block. It then falls back to the exterior color at the inner check. For example,
                ' finish "Interior Laminate" with interior color "White Ash Laminate" yields
                ' "White". Finish "No Interior Laminate" yields strColorFinish.
                If strPDLFinishSelection.Contains("Interior Laminate") Then
                    strColorFinishReal = strInteriorColor
                    If strInteriorColor = "White Ash Laminate" Then
                        strColorFinishReal = "White"
                    End If
                    If strPDLFinishSelection = "No Interior Laminate" Then
                        strColorFinishReal = strColorFinish
                    End If
                End If

            ElseIf BarType = "Exterior" Then
                strPartClass = "Vinyl Extrusion"
            End If

            ' The group 215 part number is looked up only for a "Part Number" request; for other
            ' requests strPartNumber keeps "-".
            If FunctionName = "Part Number" Then

                Select Case BarType

                    Case "Exterior"
                        'Vinyl Exterior:
                        strLookupAttr1 = strPartProfile
                        strLookupAttr2 = strPartLength
                        ' Exterior bars key on the raw exterior color, ignoring the laminate
                        ' override computed above.
                        strLookupAttr3 = strColorFinish

                        strPartNumber = oWindow.LookupAttribute("215", strLookupAttr1, strLookupAttr2, strLookupAttr3)

                    Case "Interior"
                        'Vinyl Interior:
                        strLookupAttr1 = strPartProfile
                        strLookupAttr2 = strPartLength
                        strLookupAttr3 = strColorFinishReal

                        strPartNumber = oWindow.LookupAttribute("215", strLookupAttr1, strLookupAttr2, strLookupAttr3)

                End Select

            End If

        Else

            ' Any PDL color containing "Silver" collapses to plain "Silver", so later color text
            ' and comparisons use one form.
            If strPDLFinishSelectionDesc.Contains("Silver") Then
                strPDLFinishSelectionDesc = "Silver"
            End If
            If strFramePDLExterior.Contains("Silver") Then
                strFramePDLExterior = "Silver"
            End If

            '************************************** START GLASTRA CHECK 
            Dim bGlastraOrPine As Boolean = False
            Dim strBeadSelection As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True, "")
            ' Glastra-or-pine holds for Casement, Awning or SashSet products with a "Pine" glazing
            ' bead. It also holds for a "Glastra/Wood" model with no bead answer at all.
            If ((strProductType.Contains("Casement") Or strProductType.Contains("Awning") Or strProductType.Contains("SashSet")) AndAlso strBeadSelection = "Pine") Or (strSashLiteOption.Contains("Glastra/Wood") And strBeadSelection = "") Then
                bGlastraOrPine = True
            End If
            If bGlastraOrPine Then
                'STILL GOT GLASTRA OR PINE
                If BarType = "Interior" Then
                    ' Interior bars in the glastra-or-pine case are wood parts with numeric
                    ' profiles. Exterior bars there use the same aluminum MW profiles as the other
                    ' branch.
                    strPartClass = "Wood Part"
                    ' Bar size is accepted with or without a trailing inch mark, so "7/8" and 7/8"
                    ' both match. A size outside the three listed leaves the profile as "-".
                    If strBarSize = "7/8""" Or strBarSize = "7/8" Then
                        strPartProfile = "5887"
                    ElseIf strBarSize = "2 1/4""" Or strBarSize = "2 1/4" Then
                        strPartProfile = "5890"
                    ElseIf strBarSize = "1 1/8""" Or strBarSize = "1 1/8" Then
                        strPartProfile = "5900"
                    End If
                ElseIf BarType = "Exterior" Then
                    strPartClass = "Aluminum Extrusion"
                    strPartType = "PDL Bar"
                    If strBarSize = "7/8""" Or strBarSize = "7/8" Then
                        strPartProfile = "MW036"
                    ElseIf strBarSize = "2 1/4""" Or strBarSize = "2 1/4" Then
                        strPartProfile = "MW035"
                    ElseIf strBarSize = "1 1/8""" Or strBarSize = "1 1/8" Then
                        strPartProfile = "MW132"
                    End If
                End If
            Else
                ' Without glastra or pine, interior and exterior bars both map to aluminum PDL
                ' bars with the same size-to-profile table.
                If BarType = "Interior" Then
                    strPartClass = "Aluminum Extrusion"
                    strPartType = "PDL Bar"
                    If strBarSize = "7/8""" Or strBarSize = "7/8" Then
                        strPartProfile = "MW036"
                    ElseIf strBarSize = "2 1/4""" Or strBarSize = "2 1/4" Then
                        strPartProfile = "MW035"
                    ElseIf strBarSize = "1 1/8""" Or strBarSize = "1 1/8" Then
                        strPartProfile = "MW132"
                    End If
                ElseIf BarType = "Exterior" Then
                    strPartClass = "Aluminum Extrusion"
                    strPartType = "PDL Bar"
                    If strBarSize = "7/8""" Or strBarSize = "7/8" Then
                        strPartProfile = "MW036"
                    ElseIf strBarSize = "2 1/4""" Or strBarSize = "2 1/4" Then
                        strPartProfile = "MW035"
                    ElseIf strBarSize = "1 1/8""" Or strBarSize = "1 1/8" Then
                        strPartProfile = "MW132"
                    End If
                End If
            End If


            ' Glastra-or-pine interior bars take the interior PDL description. Exterior bars take
            ' the normalized frame PDL exterior color whether or not it matches the base color or
            ' the product is DirectSet.
            If bGlastraOrPine Then
                If BarType = "Interior" Then
                    strColorFinishReal = strPDLFinishSelectionDesc
                ElseIf BarType = "Exterior" Then
                    If strProductType = "DirectSet" Then
                        If Not strBaseColor = strFramePDLExterior Then
                            strColorFinishReal = strFramePDLExterior
                        Else
                            strColorFinishReal = strFramePDLExterior
                        End If

                    Else
                        If Not strBaseColor = strFramePDLExterior Then
                            strColorFinishReal = strFramePDLExterior
                        Else
                            strColorFinishReal = strFramePDLExterior
                        End If
                    End If
                End If
            Else
                If BarType = "Exterior" Then
                    If strProductType = "DirectSet" Then
                        If Not strBaseColor = strFramePDLExterior Then
                            strColorFinishReal = strFramePDLExterior
                        Else
                            strColorFinishReal = strFramePDLExterior
                        End If

                    Else
                        If Not strBaseColor = strFramePDLExterior Then
                            strColorFinishReal = strFramePDLExterior
                        Else
                            strColorFinishReal = strFramePDLExterior
                        End If
                    End If

                ElseIf BarType = "Interior" Then

                    ' Interior bars default to the interior PDL description, but a bead answer
                    ' containing "Glastra" overrides it below.
                    If Not strBaseColor = strPDLFinishSelectionDesc Then
                        strColorFinishReal = strPDLFinishSelectionDesc
                    Else
                        strColorFinishReal = strPDLFinishSelectionDesc
                    End If

                    If strBeadSelection.Contains("Glastra") Then
                        ' The four listed Glastra beads drop the " Glastra" suffix, so "Sahara
                        ' Glastra" becomes "Sahara". Any other bead containing "Glastra" is used
                        ' unchanged as the color.
                        Select Case strBeadSelection
                            Case "Cloud Glastra"
                                strBeadSelection = "Cloud"
                            Case "Sahara Glastra"
                                strBeadSelection = "Sahara"
                            Case "Midnight Glastra"
                                strBeadSelection = "Midnight"
                            Case "Bronze Glastra"
                                strBeadSelection = "Bronze"
                        End Select

                        strColorFinishReal = strBeadSelection

                    End If
                End If

            End If

            ' strPartNumber still holds its "-" start value here, so it is replaced by the
            ' profile. This branch's part number is therefore the profile, for example "MW036" for
            ' a 7/8 exterior bar.
            If Not strPartNumber = "" Then
                strPartNumber = strPartProfile
            End If
            ' strPartLength still holds "0" here, so this branch always reports a length of 96,
            ' stored as the text "96".
            If Not strPartLength = "" Then
                strPartLength = 96
            End If
        End If


        ' Everything above is computed regardless of the request; this switch only chooses which
        ' result to return.
        Select Case FunctionName
            Case "Part Number"
                strPartDescription = strPartNumber
            Case "Part Class"
                strPartDescription = strPartClass
            Case "Part Type"
                strPartDescription = strPartType
            Case "Profile"
                strPartDescription = strPartProfile
            Case "Part Length"
                strPartDescription = strPartLength
            Case "Part Description"
                ' For example, an interior 7/8 bar colored White gives "Interior 7/8 Bar White".
                ' An unresolved color leaves an empty trailing part.
                strBarDescription = BarType & " " & strBarSize & " Bar " & strColorFinishReal
                strPartDescription = strBarDescription
            Case "Color/Finish"
                strPartDescription = strColorFinishReal

            Case "Exterior Coating Color"
                ' These answers are read only for this request and do not depend on the bar branch
                ' taken above.
                Dim strExterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating", True, "")
                Dim strExteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Color", True, "")
                ' When exterior coating is not "Yes", the result stays "-". A coating with no
                ' color answer falls back to the divided lite bar coating color.
                If strExterior = "Yes" Then
                    If strExteriorColor = "" Then
                        strExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color", True, "")
                    End If
                    strPartDescription = strExteriorColor
                End If

            Case "Hinging"
                Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                Dim strHingingDisplayValue As String = strHinging
                ' The single-letter hinging codes L, R, S and V become words; any other answer is
                ' returned as entered.
                Select Case strHingingDisplayValue
                    Case "L"
                        strHingingDisplayValue = "Left"
                    Case "R"
                        strHingingDisplayValue = "Right"
                    Case "S"
                        strHingingDisplayValue = "Stationary"
                    Case "V"
                        strHingingDisplayValue = "Venting"
                End Select
                strPartDescription = strHingingDisplayValue
        End Select


        Return strPartDescription

    End Function
End Class
