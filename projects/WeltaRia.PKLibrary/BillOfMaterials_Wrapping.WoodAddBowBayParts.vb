' Builds the "Bow/Bay Accessories" multilevel BOM for a wood bow or bay unit and appends it to
' common.MultiLevelBOM. It reads species, finish and colour answers from the first window, and
' accessory answers from that window's parent wrapping. From these it adds up to three parts: a
' head and seat board (with a stock/non-stock decision), an insulated platform, and support
' brackets. The brackets' part ID, profile and count depend on the unit type, the angle of
' deflection and the overall frame width. The exterior colour label and finish worked out in the
' middle of the method are shared by the platform and bracket parts. A narrow bow returns early,
' but the BOM is still appended first, so every path through the method adds it exactly once.
Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants
Imports System.Data.OleDb
Imports System.Text.StringBuilder
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Add Parts Wood"
    ''' <summary>
    ''' Adds Wood Sunset Bow Bay Parts parts.
    ''' </summary>
    ''' <param name="common"></param>
    ''' <remarks>All Bow Bay Dimensions must be divided by 2, since Prism measurement is from live corner to live corner</remarks>
    Private Sub WoodAddBowBayParts(ByVal common As AVSACommon)

        Dim wdwOn As AWindow = common.Windows(0)
        Dim IsRP as Boolean = True
        ' Answers are looked up by question group and question name on the first window. The
        ' returned back-end values are later compared as exact strings, so spelling and case must
        ' match the configured answers.
        Dim extColor As String = CommonConstants.GetQuestionCurrentBackEndValue(wdwOn, "Species-Finish-Color", "Exterior Color", True)

        Dim intrFinish As String = CommonConstants.GetQuestionCurrentBackEndValue(wdwOn, "Species-Finish-Color", "Interior Finish", True)
        Dim intrColor As String = CommonConstants.GetQuestionCurrentBackEndValue(wdwOn, "Species-Finish-Color", "Interior Color", True)
        Dim extCoatColor As String = CommonConstants.GetQuestionCurrentBackEndValue(wdwOn, _
                                                                      "Species-Finish-Color", _
                                                                      "Exterior Coating Color", _
                                                                      IsRP)

        ' The three answers read here, jamb/board species, finish and colour, drive the head and
        ' seat board part built further down.
        Dim JamHeadSAppSpecie As String = CommonConstants.GetQuestionCurrentBackEndValue(wdwOn, _
                                                                          "Species-Finish-Color", _
                                                                          "Extension Jamb & Head and/or Seat Board Species", _
                                                                          IsRP)


        Dim JamHeadSAppFinish As String = CommonConstants.GetQuestionCurrentBackEndValue(wdwOn, _
                                                                          "Species-Finish-Color", _
                                                                          "Extension Jamb & Head and/or Seat Board Finish", _
                                                                          IsRP)
        Dim JamHeadSAppColor As String = CommonConstants.GetQuestionCurrentBackEndValue(wdwOn, _
                                                              "Species-Finish-Color", _
                                                              "Extension Jamb & Head and/or Seat Board Color", _
                                                              IsRP)
        Dim JamHeadSAppColorCustom As String = CommonConstants.GetQuestionCurrentBackEndValue(wdwOn, _
                                                              "Species-Finish-Color", _
                                                              "Custom Ext. Jamb & Head and/or Seat Board Color", _
                                                              IsRP)

        Dim unitWindow As WeltaRia.AWindow = common.Windows.Item(0)

        ' The first window is cast to Window so the casement bow, casement bay, double-hung bay
        ' and single-hung bay tests can run on it. These four flags choose the bracket branch; a
        ' unit matching none of them keeps the default bracket ID and an empty profile.
        Dim IsBow As Boolean = CC_IsCasementBow(CType(common.Windows(0), Window))
        Dim IsBay As Boolean = CC_IsCasementBay(CType(common.Windows(0), Window))
        Dim IsDHBay As Boolean = CC_IsDoubleHungBay(CType(common.Windows(0), Window))
        Dim IsSGHBay As Boolean = CC_IsSingleHungBay(CType(common.Windows(0), Window))

        Dim Accessory_Unit As String = CommonConstants.GetQuestionCurrentBackEndValue(unitWindow, _
                                                                       "Unit", _
                                                                       "Model", _
                                                                       True)
        Dim extHngrColor As String = extColor
        'Added 7/21/2015 to grab series name on bow/bay to compare to Ultra and Classic
        Dim SeriesName As String = common.Windows(0).SeriesName.ToString


        ' The accessory answers below come from the parent wrapping of the first window, not from
        ' the window itself. Each is tested against exact strings such as "Yes" or specific
        ' head/seat board choices.
        Dim insPlat As String = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                          "Casing-Jambs-Trim", _
                                                                          "Insulated Platform", _
                                                                          IsRP)
        Dim replacementPrep As String = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                         "Casing-Jambs-Trim", _
                                                                         "Replacement Prep", _
                                                                         IsRP)
        Dim cableSupport As String = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                      "Casing-Jambs-Trim", _
                                                                      "Cable Support", _
                                                                      IsRP)
        Dim supportBrackets As String = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                       "Casing-Jambs-Trim", _
                                                                       "Support Brackets", _
                                                                       IsRP)
        Dim headSeatBoard As String = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                          "Casing-Jambs-Trim", _
                                                                          "Head and Seat Board", _
                                                                          IsRP)
        Dim wrapppingCasingExt As String = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                          "Casing-Jambs-Trim", _
                                                                          "Exterior Casing/Accessories", _
                                                                          IsRP)
        Dim isRPIntr As Boolean = True, isRPExter As Boolean = True, IsRPExterSpFiCo As Boolean
        ' Two species/finish/colour lookups are made for the frame, one interior and one exterior.
        ' The exterior result supplies the colour label, finish and species used on the platform
        ' and bracket parts.
        Dim CSSharedFunctionsIntrSpeFinColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo = _
                                CSSharedFunctions.GetSpeciesFinishColorDescription(CType(common.Windows(0), Window), "Frame", "Interior", isRPIntr)
        Dim CSSharedFunctionsExterSpFiCo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = _
                        CSSharedFunctions.GetSpeciesFinishColorDescription(CType(common.Windows(0), Window), "Frame", "Exterior", isRPIntr)
        ' The exterior colour label starts as the plain Color. For any series other than Ultra
        ' Series, Classic Series and VistaLuxe Collection, it is replaced by the combined
        ' ColorFinish. The nested Ifs amount to "not any of these three".
        Dim extColorQuestion As String = CSSharedFunctionsExterSpFiCo.Color
        If SeriesName <> "Ultra Series" Then
            If SeriesName <> "Classic Series" Then
                If SeriesName <> "VistaLuxe Collection" Then
                    extColorQuestion = CSSharedFunctionsExterSpFiCo.ColorFinish
                End If
            End If
        End If
        Dim extColorFinish As String = CSSharedFunctionsExterSpFiCo.Finish
        Dim extColorCode As String = CSSharedFunctionsExterSpFiCo.ColorCode
        Dim extColorAbbreviation As String = CSSharedFunctionsExterSpFiCo.ColorAbbreviation
        Dim pwdrCoatExtAbbreviation As String = CSSharedFunctionsExterSpFiCo.Color_QA
        Dim CSSharedFunctionsExterSpFiCoSpecies As String = CSSharedFunctionsIntrSpeFinColor.Species
        ' The exterior frame species is written as the "Exterior Species" instruction on both the
        ' insulated platform and the support brackets.
        Dim CSSharedFunctionsExter As String = CSSharedFunctionsExterSpFiCo.Species
        Dim extFinishColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(common.Windows(0), WeltaRia.Window), _
                                                                                          "Frame", "Exterior", True).ColorFinish
        Dim intrFinishColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(common.Windows(0), WeltaRia.Window), _
                                                                                            "Frame", "Interior", True).ColorFinish
        'Accessory part variables
        Dim Profile As String = ""
        Dim discontinuedProfile As String = "0"
        Dim jambExtensionCutLength As Single = 0.0 'Extension jamb will be cut and assembled in the field by a carpenter and only one uncut length will be sent to the homesite.
        Dim jambExtensionFullLength As String = ""
        Dim FoldingProfile As String = ""
        Dim accessoryPartID As String = ""
        Dim extensionJambs As CommonLibrary.MultilevelBom = Nothing
        Dim actionDeflection As String = ""
        ' The angle of deflection is read from the first window set's dimensions. actionDeflection
        ' stays "" when there is no current answer, and the bracket logic compares it to the
        ' strings "30", "45" and "90".
        Dim overallHgt As Dimension = common.Windows(0).ParentCommon.WindowSets(0).Dimensions.Item("Angle Of Deflection")
        If Not (overallHgt.CurrentAnswer Is Nothing) Then
            actionDeflection = overallHgt.CurrentAnswer.BackendName
        End If
        ' Overall frame width comes from the window-set dimension and falls back to 0 when absent.
        ' With 0, a bow takes the narrowest branch and returns without brackets.
        Dim overallFrmWidth As Dimension = common.Windows(0).ParentCommon.WindowSets(0).Dimensions.Item("Overall Frame Width")
        Dim overallFrmWidthValue As Single = 0.0
        If Not (overallFrmWidth Is Nothing) Then
            overallFrmWidthValue = overallFrmWidth.Value
        End If
        Dim overallFrmHgt As Dimension = common.Windows(0).ParentCommon.WindowSets(0).Dimensions.Item("Overall Frame Height")
        Dim overallFrmHgtValue As Single = 0.0
        If Not (overallFrmHgt Is Nothing) Then
            overallFrmHgtValue = overallFrmHgt.Value
        End If
        Dim ForExtensionJamb As Boolean = False 'supports Case S3664

        ' One BOM collects every accessory part for the unit. It is created before any answer is
        ' tested so that each branch, including the early bow return, adds parts to the same
        ' object.
        extensionJambs = New CommonLibrary.MultilevelBom("Bow/Bay Accessories", 1)

        ' A head and seat board part is only built when the answer is present and is neither "No
        ' Head Board, No Seat Board" nor "Walk Out". Any other answer text produces the part.
        If headSeatBoard <> "No Head Board, No Seat Board" And _
           headSeatBoard <> "Walk Out" And _
           headSeatBoard <> "" Then

            Dim extensionJambsPart As New CommonLibrary.MultilevelBomPart("Head and Seat Board", 1)
            extensionJambsPart.Description = "Head and Seat Board " & JamHeadSAppSpecie
            extensionJambs.Parts.Add(extensionJambsPart)
            ' Instructions are attached through AddNewPartInstruction, which takes both the part
            ' and the owning BOM. Quantity 1 here matches the quantity given to the part's
            ' constructor.
            AddNewPartInstruction(extensionJambsPart, extensionJambs, "Quantity", 1)
            AddNewPartInstruction(extensionJambsPart, extensionJambs, "Species", JamHeadSAppSpecie)
            AddNewPartInstruction(extensionJambsPart, extensionJambs, "Finish", JamHeadSAppFinish)
            ' A colour instruction is only written for a "Stained" finish. Painted or other
            ' finishes carry species and finish only.
            If JamHeadSAppFinish = "Stained" Then
                AddNewPartInstruction(extensionJambsPart, extensionJambs, "Color", JamHeadSAppColor)
            End If
            'Added New ID - 4/2/14
            extensionJambsPart.ID = "HeadSeatBoard"
            'Added 1/27/15 so that IB is able to order replacement of RWS Material
            Dim Accessory_ShredAnswer As String = "No"
            ' Stock status defaults to not stock, "No". It only becomes "Yes" when the species,
            ' finish and size tests below all pass.
            Dim HeadSeatBoardStock As Boolean = False
            'Added and modified 3/24/15 so that when colonial board grils are selected (asked only when the width of 119-7/8" or less and 
            ' projection of 28 1/16" or less is reached, the substitution process cannot take place.  Hence, the part number
            ' will be different whenever there is the Colonial grill selected.  If this condition is not set up, IB print out is ok
            ' but vsadata will not put the correct part number in their system, resulting in order failure.
            'Added and modified again 7/21/2015 because the above overuse the Projection range 28 and Overall Frame Width 119 7/8"
            ' to +28 1/8" and +119 7/8" respectively.  Plus the range description had reversed, which added to the confusion that
            'Colonial HS grill is not available in this range.  Now we narrow down the range by reducing the Projection 
            'to 27.875 (precise range of 27 7/8 =0.1250 greater than 27-3/4) while the Overall Frame Width to 119 7/8 (precise range of
            '119 7/8 is 0.0625 greater than 119-13/16"). Now it is in synch with the Bow/Bay Extension Questions, which says:
            'IF(OR(OverallFrameWidth>119.875, Projection>27.875),
            'If the A Type Head/Seat Board is selected, the max board width is 119 7/8" and the max board projection is 27 7/8". If either the board width or projection exceeds these limits, a Type Extension Jambs and headboard/seatboard must be used and 
            'therefore the head/seat board question should be disabled.
            If (JamHeadSAppSpecie = "Pine" Or JamHeadSAppSpecie = "Oak") And Not JamHeadSAppFinish.Contains("Painted") Then
                ' This block is reached only for Pine or Oak whose finish text does not contain
                ' "Painted". Width and projection default to 0, so a missing question or dimension
                ' leaves the values inside the limits and the board is treated as stock.
                Dim HeadSeatBoardOAWdith As Single = 0
                Dim HeadSeatBoardProj As Single = 0
                ' Board width is read from the wrapping's "Overall Dimensions" question, not from
                ' the window-set dimension read earlier. AndAlso ensures the group exists before
                ' its Questions collection is indexed.
                If common.WrappingQuestionGroups("Overall Dimensions") IsNot Nothing AndAlso common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width") IsNot Nothing Then
                    HeadSeatBoardOAWdith = CType(common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width").CurrentFloatValue, Single)
                End If
                ' Projection is taken from the first window set's "Projection" dimension and cast
                ' to Single for comparison with the limit.
                If common.WindowSets(0).Dimensions("Projection") IsNot Nothing Then
                    HeadSeatBoardProj = CType(common.WindowSets(0).Dimensions("Projection").Value, Single)
                End If
                ' Both limits are inclusive. A width of 119.875 with a projection of 27.875 gives
                ' stock "Yes"; a projection of 27.9375 or a width of 119.9375 gives "No".
                If HeadSeatBoardProj <= 27.875 And HeadSeatBoardOAWdith <= 119.875 Then
                    HeadSeatBoardStock = True
                    Accessory_ShredAnswer = "Yes"
                End If
            End If
            ' The stock instruction is written on every head and seat board part, carrying "No"
            ' whenever any test above failed.
            AddNewPartInstruction(extensionJambsPart, extensionJambs, "Stock Part", Accessory_ShredAnswer)


            ' The "Part Type" instruction is built as a MultilevelBomInstruction and appended
            ' directly to the part's Instructions, rather than through AddNewPartInstruction.
            Dim HeadSeatBoardPartType As New CommonLibrary.MultilevelBomInstruction("Part Type", "Head and Seat Board")
            extensionJambsPart.Instructions.Add(HeadSeatBoardPartType)

            If ForExtensionJamb Then
                'Modifed None to "" for case S1052
                'Modified2 None to As above for case S3664 because it was the same as S1052 resulted in approved changes in S1052 did not show up in S3664
                Dim extensionJambsSidesPart As New CommonLibrary.MultilevelBomPart("ExtensionJamb", 2)
                extensionJambsSidesPart.Description = "Extension Jamb Sides " & JamHeadSAppSpecie
                extensionJambsSidesPart.SpecialOrder = True
                extensionJambs.Parts.Add(extensionJambsSidesPart)
                jambExtensionCutLength = (common.Windows(0).Height + 2)
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Cut Length", jambExtensionCutLength)
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Part Length", jambExtensionCutLength)
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Quantity", 2)
                Dim CurrentJambDepth As String = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                                    "Casing-Jambs-Trim", _
                                                                                    "Jamb Depth", IsRP)
                Dim CurrentJambDepthNumber As Single = CommonConstants.Frac2Num(CurrentJambDepth)
                Dim JambExtensionWidth As Single = CurrentJambDepthNumber + 1.28125
                JambExtensionWidth = GeneralMath.Round(JambExtensionWidth, 0.0625, GeneralMath.RoundDirection.Up)
                Dim JambExtensionWidthFrac As String = GeneralMath.ConvertDecimalToFraction(JambExtensionWidth, 0.015625, GeneralMath.RoundDirection.Nearest) & """"
                AddBomPartInstruction(extensionJambsSidesPart, extensionJambs, "Jamb Extension Width", JambExtensionWidth)
                AddBomPartInstruction(extensionJambsSidesPart, extensionJambs, "Jamb Extension Width (Fractional Inches)", JambExtensionWidthFrac)
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Board Thickness", 0.75)
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Board Thickness (Fractional Inches)", "3/4""")
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Species", JamHeadSAppSpecie)
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Finish", JamHeadSAppFinish)
                If JamHeadSAppFinish = "Stained" Then
                    AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Color", JamHeadSAppColor)
                End If
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Stock Part", Accessory_ShredAnswer)
                Dim ExtensionJambParsedonMicrosoft As String = ""
                If JamHeadSAppFinish.Contains("Painted") Then
                    ExtensionJambParsedonMicrosoft = "Painted Side Extension Jambs"
                ElseIf JamHeadSAppSpecie <> "Pine" And JamHeadSAppSpecie <> "Oak" Then
                    ExtensionJambParsedonMicrosoft = JamHeadSAppSpecie & _
                "Side Extension Jambs"
                Else
                    ExtensionJambParsedonMicrosoft = JamHeadSAppSpecie & _
                "Side Extension Jambs"
                End If

                ExtensionJambParsedonMicrosoft = ExtensionJambParsedonMicrosoft & " - Mfg w/Matching Stock Head/Seat Board Material"
                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Purchased from Bradedor", ExtensionJambParsedonMicrosoft)

                AddNewPartInstruction(extensionJambsSidesPart, extensionJambs, "Part Type", "Extension Jamb")
            End If
        End If

        ' Exterior finishes containing "70% Fluoropolymer", or exactly "Anodized" or "Polyester",
        ' are relabelled "K-Kron2" and appended to the colour label. For example, a label "White"
        ' becomes "White K-Kron2". Any other finish passes through unchanged, and both the
        ' platform and the brackets use the result.
        Dim extFinish As String = extColorFinish
        If extFinish.Contains("70% Fluoropolymer") Or extFinish = "Anodized" Or extFinish = "Polyester" Then
            extFinish = "K-Kron2"
            extColorQuestion = extColorQuestion & " " & extFinish
        End If
        'The Bom Displays the insulatedPlatform if is selected.
        'Removed Cut Sheet from Database 01/09/2014 - QuestionID = 2589,2598 (Not asked)Part ID = 5423
        If insPlat = "Yes" Then
            ' The platform is added only when the answer is exactly "Yes". It is flagged
            ' SpecialOrder and given the fixed ID "InsulatedPlatform".
            Dim insulatedPlatform As CommonLibrary.MultilevelBomPart
            insulatedPlatform = New CommonLibrary.MultilevelBomPart("Insulated Platform", 1)
            insulatedPlatform.Description = "Insulated Platform"
            AddNewPartInstruction(insulatedPlatform, extensionJambs, "Quantity", 1)
            'New ID 11/18/2013
            insulatedPlatform.ID = "InsulatedPlatform"
            insulatedPlatform.SpecialOrder = True
            extensionJambs.Parts.Add(insulatedPlatform)
            ' The platform's "Part Type" instruction is created here but appended only after the
            ' class, colour, species, orientation and finish instructions.
            Dim insulatedPlatformPartType As New CommonLibrary.MultilevelBomInstruction("Part Type", "Insulated Platform")
            AddNewPartInstruction(insulatedPlatform, extensionJambs, "Part Class", "Wood Part")
            AddNewPartInstruction(insulatedPlatform, extensionJambs, "Color", extColorQuestion)
            AddNewPartInstruction(insulatedPlatform, extensionJambs, "Exterior Species", CSSharedFunctionsExter)
            AddNewPartInstruction(insulatedPlatform, extensionJambs, "Species Orientation", "Exterior")
            AddNewPartInstruction(insulatedPlatform, extensionJambs, "Finish", extFinish)
            insulatedPlatform.Instructions.Add(insulatedPlatformPartType)
        End If

        If supportBrackets = "Yes" Then

            ' Brackets default to a count of 2 and part ID "2015751" with an empty Profile. A
            ' branch that matches no angle or width case leaves these defaults in place.
            Dim bracketQty As Single = 2
            Dim partID As String = "2015751"
            ' Double-hung and single-hung bays are tested before casement bays. For them the angle
            ' alone picks the ID and profile, and the count always stays 2.
            If IsDHBay Or IsSGHBay Then
                If actionDeflection = "30" Then
                    partID = "2015751"
                    Profile = "2088"
                ElseIf actionDeflection = "45" Then
                    partID = "2015101"
                    Profile = "2090"
                End If
            ElseIf IsBay Then
                'part names as when originally created
                If actionDeflection = "30" Then
                    partID = "2015751"
                    Profile = "2088"
                    If overallFrmWidthValue > 93.5625 Then
                        bracketQty = 3
                    End If
                ElseIf actionDeflection = "45" Then
                    partID = "2015101"
                    Profile = "2090"
                    If overallFrmWidthValue > 87.5625 Then
                        bracketQty = 3
                    End If
                ElseIf actionDeflection = "90" Then
                    partID = "2015101"
                    Profile = "2090"
                    If overallFrmWidthValue > 56.125 Then
                        bracketQty = 3
                    End If
                End If
            ElseIf IsBow Then
                'part numbers as reordered in the bow section in 2003
                If overallFrmWidthValue <= 72.6875 Then
                    ' The BOM must be appended before returning. Without this line, the head and
                    ' seat board and platform parts already built would be dropped for narrow
                    ' bows.
                    common.MultiLevelBOM.Add(extensionJambs)
                    Return 'bow doesn't need the brackets
                ElseIf overallFrmWidthValue > 72.6875 And overallFrmWidthValue <= 80.5625 Then
                    partID = "2014541"
                    Profile = "2082"
                ElseIf overallFrmWidthValue > 80.5625 And overallFrmWidthValue <= 99.6875 Then
                    partID = "2014231"
                    Profile = "2084"
                ElseIf overallFrmWidthValue > 99.6875 And overallFrmWidthValue <= 109.25 Then
                    partID = "2013931"
                    Profile = "2086"
                ElseIf overallFrmWidthValue > 109.25 And overallFrmWidthValue <= 118.125 Then
                    partID = "2015751"
                    Profile = "2088"
                ElseIf overallFrmWidthValue > 118.125 And overallFrmWidthValue <= 141.5625 Then
                    partID = "2015101"
                    Profile = "2090"
                Else
                    partID = "2015101"
                    Profile = "2090"
                    bracketQty = 3
                End If
            End If

            Dim supportBracketsPart As CommonLibrary.MultilevelBomPart
            ' The bracket count is passed both to the part's constructor and as the "Quantity"
            ' instruction, so both carry 2 or 3.
            supportBracketsPart = New CommonLibrary.MultilevelBomPart("Support Brackets", bracketQty)
            ' The description and "Color" instruction use the possibly K-Kron2-suffixed exterior
            ' colour label worked out above.
            supportBracketsPart.Description = "Support Brackets " & extColorQuestion
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Profile", Profile)
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Quantity", bracketQty)
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Part Type", "Support Brackets")
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Part Class", "Wood Part")
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Color", extColorQuestion)
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Exterior Species", CSSharedFunctionsExter)
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Species Orientation", "Exterior")
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Finish", extFinish)
            ' The raw angle back-end value is recorded as given, and is "" when the angle question
            ' had no answer.
            AddNewPartInstruction(supportBracketsPart, extensionJambs, "Angle Of Deflection", actionDeflection)
            ' The ID chosen by the type, angle and width branches is set last, just before the
            ' part joins the accessory BOM.
            supportBracketsPart.ID = partID
            extensionJambs.Parts.Add(supportBracketsPart)

        End If

        ' This is the normal exit. The accessory BOM is appended here whether or not any parts
        ' were added to it, so an empty "Bow/Bay Accessories" BOM can still be added.
        common.MultiLevelBOM.Add(extensionJambs)

    End Sub

#End Region


End Class 'VSAWrapping
