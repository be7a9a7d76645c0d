' Builds one multilevel bill of materials for the accessory parts of a bow or bay unit and appends
' it to the common object's MultiLevelBOM collection. VinylAddBowBayParts first reads the answers
' it needs from the first window, its parent wrapping and the first window set. It then runs
' independent sections, and each one creates a part, attaches named instructions and adds the part
' to a shared list. The sections cover the head and seat board with side extension jambs, the
' insulated platform, support brackets, cable support and, for casement bow, casement bay or
' double-hung bay units, the vertical and horizontal covers. Cover parts get their profile, length
' addend, stock length and ID from attribute lookups, and their part Value counts the stock
' lengths the cuts consume. The list is handed to the output only in the final step, after every
' section has run.
Option Explicit On
Imports System.Windows.Forms
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.VSAWindowClassLibrary
Imports TormeVex


Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary


#Region "Vinyl"
    ''' <summary>
    ''' All configuration is read from common.Windows(0) and the objects reached from it, so the
    ''' first window must exist and stand for the whole unit. Only the nosing cap loops over every
    ''' window in common.Windows.
    ''' </summary>
    Private Sub VinylAddBowBayParts(ByVal common As AVSACommon)

        'Get Color
        Dim sColor As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Color")
        ' Interior finish and color matter only when the finish is "Interior Laminate". That
        ' finish adds laminate instructions and changes the color key used to look up IDs for the
        ' return cover and the center mull cover.
        Dim sInteriorFinish As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Finish")
        Dim sInteriorColor As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Color")
        ' A coating color other than empty or "None" replaces the support bracket description
        ' further down.
        Dim sExtCoatingColor As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Coating Color")
        ' These extension jamb answers feed both the head and seat board and the side extension
        ' jambs, so changing how one is read affects both parts.
        Dim sExtJambHeadSeatSpecies As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species")
        Dim sExtJambHeadSeatFinish As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish")
        Dim sExtJambHeadSeatColor As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Color")
        Dim sCustomExtJambHeadSeatColor As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Custom Ext. Jamb & Head and/or Seat Board Color")

        ' These three flags choose the support bracket rules and gate the whole cover section. A
        ' unit that matches none of them gets no covers at all.
        Dim IsCasementBow As Boolean = CC_IsCasementBow(common.Windows.Item(0))
        Dim IsCasementBay As Boolean = CC_IsCasementBay(common.Windows.Item(0))
        Dim IsDoubleHungBay As Boolean = CC_IsDoubleHungBay(common.Windows.Item(0))

        Dim sModel As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Model")

        ' Color key for the ID lookup of the return cover and the center mull cover. It starts as
        ' the exterior color and becomes "exterior/interior", for example "White/Tan", once a
        ' laminate interior is found. The value is never reset, so the center mull cover reuses
        ' whatever the return cover section left.
        Dim sOrdTypeVal As String = sColor
        ' The series name is the key for the profile and length lookups on every cover part.
        Dim sSeriesNum As String = common.Windows(0).SeriesName.ToString

        ' These trim answers are read from the parent wrapping rather than the window. Each
        ' section below runs only on an exact text match such as "Yes", so any other spelling or
        ' an empty answer skips the part.
        Dim sReplacementPrep As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Replacement Prep")
        Dim sInsulatedPlatform As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Insulated Platform")
        Dim sCableSupport As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Cable Support")
        Dim sSupportBrackets As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Support Brackets")
        Dim sHeadandSeatBoard As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Head and Seat Board")


        ' These working variables are shared by every cover section. Each section overwrites the
        ' profile, length addend and stock length left by the previous one before it uses them.
        Dim sSQL As String = ""
        Dim sWinType As String = "0"
        Dim sReturnCoverProfile As String = ""
        Dim sReturnCoverColor As String = ""
        Dim sReturnCoverLength As String = ""
        Dim multiLevelPartsList As MultilevelBom = Nothing

        'set casement bow switch for cutting addional casement returns and mull cover
        Dim dimAngleOfDeflection As Dimension
        Dim sBowAngleOfDeflection As String = ""
        ' The backend name of the chosen angle, for example "30", "45" or "90", sets the bracket
        ' size. It also decides whether return covers and exterior mull covers are cut or a 90
        ' degree corner post is cut instead. With no current answer the string stays empty and
        ' matches none of those branches.
        dimAngleOfDeflection = common.Windows(0).ParentCommon.WindowSets(0).Dimensions("Angle Of Deflection")
        If dimAngleOfDeflection.CurrentAnswer IsNot Nothing Then
            sBowAngleOfDeflection = dimAngleOfDeflection.CurrentAnswer.BackendName
        End If

        ' Set when the head and seat board finds no stock size; only then are side extension jambs
        ' added.
        Dim bHeadAndSeatBoardSpecialOrder As Boolean = False

        ' Every part built below goes into this one list, which is added to common.MultiLevelBOM
        ' in the last step.
        multiLevelPartsList = New MultilevelBom("Bow/Bay Accessories", 1)

        'head and seat board and side extension jamb
        If Not sHeadandSeatBoard = "No Head Board, No Seat Board" And Not sHeadandSeatBoard = "Walk Out" And Not sHeadandSeatBoard = "" Then
            'Head and Seat Board
            Dim multilevelHeadSeatBoard As MultilevelBomPart
            ' A head and seat board is built for any answer except the two excluded choices or an
            ' empty answer. Its ID starts as the placeholder "HeadSeatBoard" and keeps that value
            ' unless a stock size is chosen below.
            multilevelHeadSeatBoard = New MultilevelBomPart("Head and Seat Board", 1)
            multilevelHeadSeatBoard.Description = "Head and Seat Board " & sExtJambHeadSeatSpecies
            multiLevelPartsList.Parts.Add(multilevelHeadSeatBoard)

            AddNewPartInstruction(multilevelHeadSeatBoard, multiLevelPartsList, "Quantity", 1)
            AddNewPartInstruction(multilevelHeadSeatBoard, multiLevelPartsList, "Species", sExtJambHeadSeatSpecies)
            AddNewPartInstruction(multilevelHeadSeatBoard, multiLevelPartsList, "Finish", sExtJambHeadSeatFinish)

            ' Color is recorded only for a stained finish, both here and on the extension jambs.
            If sExtJambHeadSeatFinish = "Stained" Then
                AddNewPartInstruction(multilevelHeadSeatBoard, multiLevelPartsList, "Color", sExtJambHeadSeatColor)
            End If

            'part code
            multilevelHeadSeatBoard.ID = "HeadSeatBoard"


            ' Holds "Yes" or "No" as text because it is written directly into the Stock Part
            ' instruction of both the board and the jambs.
            Dim bStockPart As String = "No"
            'Determine stock part by species and width and projection
            Dim bCreatePart As Boolean = False
            Dim dProjection As Single = 0
            Dim dFrameWidth As Single = 0

            ' Only unpainted Pine or Oak can be stock. Any other species, or a finish containing
            ' "Painted", leaves bCreatePart false, so the board becomes a special order.
            If (sExtJambHeadSeatSpecies = "Pine" Or sExtJambHeadSeatSpecies = "Oak") And sExtJambHeadSeatFinish.Contains("Painted") = False Then
                ' Width comes from the wrapping question group and projection from the first
                ' window set. A missing group, question or dimension leaves that value at 0, which
                ' passes every size limit below.
                If Not common.WrappingQuestionGroups("Overall Dimensions") Is Nothing Then
                    If Not common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width") Is Nothing Then
                        dFrameWidth = common.WrappingQuestionGroups("Overall Dimensions").Questions("Overall Frame Width").CurrentFloatValue
                    End If
                End If
                If Not common.WindowSets(0).Dimensions("Projection") Is Nothing Then
                    dProjection = common.WindowSets(0).Dimensions("Projection").Value
                End If
                ' A board fits stock only when projection is at most 27.875 and width is at most
                ' 119.875. Any larger size leaves the board a special order.
                If dProjection <= 27.875 And dFrameWidth <= 119.875 Then
                    'Create a stock part.
                    bCreatePart = True
                End If
            End If
            'set part code
            If bCreatePart Then
                ' The sizes are tested from smallest to largest, so the first one that fits wins.
                ' With projection 20 and width 90, the first test fails because 20 exceeds 17.875,
                ' and the second ID is taken. With projection 20 and width 110, the third ID is
                ' taken. Because bCreatePart already guarantees the third test, this path always
                ' sets a stock ID.
                If dProjection <= 17.875 And dFrameWidth <= 95.875 Then
                    multilevelHeadSeatBoard.ID = "630010"
                    bStockPart = "Yes"
                ElseIf dProjection <= 27.875 And dFrameWidth <= 95.875 Then
                    multilevelHeadSeatBoard.ID = "630020"
                    bStockPart = "Yes"
                ElseIf dProjection <= 27.875 And dFrameWidth <= 119.875 Then
                    multilevelHeadSeatBoard.ID = "630030"
                    bStockPart = "Yes"
                End If
                ' Stock boards are ordered as two pieces, so both the Quantity instruction and the
                ' part Value are raised to 2.
                If Not multilevelHeadSeatBoard.Instructions.Item("Quantity") Is Nothing Then
                    multilevelHeadSeatBoard.Instructions.Item("Quantity").Value = 2
                End If

                multilevelHeadSeatBoard.Value = 2
            End If
            ' This is added after the ID decision so the instruction carries the final stock
            ' result.
            AddNewPartInstruction(multilevelHeadSeatBoard, multiLevelPartsList, "Stock Part", bStockPart)

            ' If the ID is still the placeholder, no stock size was chosen. The board is then
            ' flagged as a special order and gets a purchase note whose text depends on whether it
            ' is painted and on its species.
            If multilevelHeadSeatBoard.ID = "HeadSeatBoard" Then
                multilevelHeadSeatBoard.SpecialOrder = True
                bHeadAndSeatBoardSpecialOrder = True
                If sExtJambHeadSeatFinish.Contains("Painted") Then
                    AddNewPartInstruction(multilevelHeadSeatBoard, multiLevelPartsList, "Purchased from Bradedor", "Painted Head & Seat Board")
                Else
                    If Not sExtJambHeadSeatSpecies = "Pine" And Not sExtJambHeadSeatSpecies = "Oak" Then
                        AddNewPartInstruction(multilevelHeadSeatBoard, multiLevelPartsList, "Purchased from Bradedor", (sExtJambHeadSeatSpecies & "Head & Seat Board"))
                    Else
                        AddNewPartInstruction(multilevelHeadSeatBoard, multiLevelPartsList, "Purchased from Bradedor", "Head & Seat Board")
                    End If
                End If
            End If

            Dim instHead As New MultilevelBomInstruction("Part Type", "Head and Seat Board")
            multilevelHeadSeatBoard.Instructions.Add(instHead)

            ' Side extension jambs are needed only with a special-order board, so a stock board
            ' gets none.
            If bHeadAndSeatBoardSpecialOrder Then
                'Side Extension Jamb
                Dim clExtensionJamb As MultilevelBomPart
                clExtensionJamb = New MultilevelBomPart("ExtensionJamb", 2)
                clExtensionJamb.Description = "Extension Jamb Sides " & sExtJambHeadSeatSpecies
                ' The jambs are always a special order because they are made from the same
                ' material as the special-order board.
                clExtensionJamb.SpecialOrder = True
                multiLevelPartsList.Parts.Add(clExtensionJamb)

                Dim dCutLength As Single
                Dim dWidthCalculation As Single
                Dim dJambDepth As Single
                Dim sJambDepth As String
                Dim sWidthCalculationFraction As String
                Dim sSpecialOrderText As String

                ' Jamb length is the first window's height plus 2, so a height of 60 gives 62. The
                ' same number is written as both the cut length and the part length.
                dCutLength = common.Windows(0).Height + 2
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Cut Length", dCutLength)
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Part Length", dCutLength)
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Quantity", 2)


                sJambDepth = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
                ' The jamb depth answer is converted from a fraction string to a number. Width is
                ' that number plus 1.28125, so a depth of "4 1/2" gives 5.78125. That sum is then
                ' rounded to a sixteenth under the library's WithinFivePercent rule.
                dJambDepth = CommonConstants.Frac2Num(sJambDepth)
                dWidthCalculation = dJambDepth + 1.28125
                dWidthCalculation = GeneralMath.Round(dWidthCalculation, 0.0625, GeneralMath.RoundDirection.WithinFivePercent)
                ' The rounded width is also written as a fraction to the nearest sixty-fourth,
                ' followed by an inch mark, which is Chr(34), the double quote.
                sWidthCalculationFraction = GeneralMath.ConvertDecimalToFraction(dWidthCalculation, 0.015625) & Chr(34)

                AddBomPartInstruction(clExtensionJamb, multiLevelPartsList, "Jamb Extension Width", dWidthCalculation)
                AddBomPartInstruction(clExtensionJamb, multiLevelPartsList, "Jamb Extension Width (Fractional Inches)", sWidthCalculationFraction)

                ' Board thickness is fixed at three quarters of an inch, in both decimal and
                ' fractional form.
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Board Thickness", 0.75)
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Board Thickness (Fractional Inches)", "3/4" & Chr(34))
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Species", sExtJambHeadSeatSpecies)
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Finish", sExtJambHeadSeatFinish)

                If sExtJambHeadSeatFinish = "Stained" Then
                    AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Color", sExtJambHeadSeatColor)
                End If

                ' Reuses the board's stock flag, which is always "No" on this path because the
                ' jambs exist only for a special-order board.
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Stock Part", bStockPart)

                'used to add side extension jamb to purchased parts list
                sSpecialOrderText = ""
                ' The purchase note starts from the finish or the species and always ends with the
                ' matching-material suffix added below.
                If sExtJambHeadSeatFinish.Contains("Painted") Then
                    sSpecialOrderText = "Painted Side Extension Jambs"
                Else
                    If Not sExtJambHeadSeatSpecies = "Pine" And Not sExtJambHeadSeatSpecies = "Oak" Then
                        sSpecialOrderText = (sExtJambHeadSeatSpecies & "Side Extension Jambs")
                    Else
                        sSpecialOrderText = (sExtJambHeadSeatSpecies & "Side Extension Jambs")
                    End If
                End If
                sSpecialOrderText = sSpecialOrderText & " - Mfg w/Matching Stock Head/Seat Board Material"

                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Purchased from Bradedor", sSpecialOrderText)

                'multilevel instructions
                'part type "Extension Jamb"
                AddNewPartInstruction(clExtensionJamb, multiLevelPartsList, "Part Type", "Extension Jamb")
            End If
        End If

        '-------------Insulated Platform-----------------
        If sInsulatedPlatform = "Yes" Then
            Dim clInsulatedPlatform As MultilevelBomPart
            Dim instInsulatedPlatform As MultilevelBomInstruction
            ' The insulated platform is a single special-order part with a fixed ID; nothing about
            ' it depends on the unit size.
            clInsulatedPlatform = New MultilevelBomPart("Insulated Platform", 1)
            clInsulatedPlatform.Description = "Insulated Platform"
            AddNewPartInstruction(clInsulatedPlatform, multiLevelPartsList, "Quantity", 1)

            clInsulatedPlatform.ID = "InsulatedPlatform"
            clInsulatedPlatform.SpecialOrder = True
            AddNewPartInstruction(clInsulatedPlatform, multiLevelPartsList, "Purchased from Bradedor", ("Insulated Platform"))
            multiLevelPartsList.Parts.Add(clInsulatedPlatform)

            instInsulatedPlatform = New MultilevelBomInstruction("Part Type", "Insulated Platform")
            clInsulatedPlatform.Instructions.Add(instInsulatedPlatform)

        End If


        '-------------Support Bracket-----------------
        If sSupportBrackets = "Yes" Then
            'bracket qty = 2
            Dim dSupportBracketQty As Single
            Dim dOverallFrameWidth As Single
            Dim dimOverallFrameWidth As Dimension
            ' Brackets start at two. A double-hung bay, or a casement bay wider than 110, raises
            ' this base to three. Width here comes from the first window set's dimension, not from
            ' the wrapping question used for the head board.
            dSupportBracketQty = 2
            dimOverallFrameWidth = common.Windows(0).ParentCommon.WindowSets(0).Dimensions("Overall Frame Width")
            dOverallFrameWidth = 0
            If Not dimOverallFrameWidth Is Nothing Then
                dOverallFrameWidth = dimOverallFrameWidth.Value
            End If
            'Issue # 2421: Stock size bracket alert msg
            If IsDoubleHungBay Then
                dSupportBracketQty = 3
            End If
            If IsCasementBay And dOverallFrameWidth > 110 Then
                dSupportBracketQty = 3
            End If
            Dim sBracketType As String
            Dim sBracketPartNumber As String
            ' Copy of the base count that the angle rules below may overwrite. If the angle
            ' matches none of the listed values, the base count and the "Small" type remain.
            Dim dSupportBracketQtyDouble As Single = dSupportBracketQty
            sBracketType = "Small"
            ' Double-hung bays always use three brackets at 30 or 45 degrees, and only the size
            ' changes at the width cutoff. At 30 degrees, a width of 90 is below 93.25 and stays
            ' Small, while a width of 100 becomes Medium.
            If IsDoubleHungBay = True Then
                'Issue #2421 Undersized bracket alert msg
                If sBowAngleOfDeflection = "30" Then
                    'Less than 93.25" Total Frame opening width = Small.
                    If dOverallFrameWidth < 93.25 Then
                        dSupportBracketQtyDouble = 3.0
                        sBracketType = "Small"
                    Else
                        dSupportBracketQtyDouble = 3.0
                        sBracketType = "Medium"
                    End If
                ElseIf sBowAngleOfDeflection = "45" Then
                    'Slgi 161758 - Medium bracket qty 3
                    If dOverallFrameWidth < 90.6875 Then
                        dSupportBracketQtyDouble = 3.0
                        sBracketType = "Medium"
                    Else
                        dSupportBracketQtyDouble = 3.0
                        sBracketType = "Large"
                    End If
                End If
            ElseIf IsCasementBay Then
                ' Casement bays at 30 or 45 degrees use two brackets below the width cutoff and
                ' three at or above it, and 90 degrees always uses two Large brackets. These rules
                ' override the base count. A casement bay 112 wide starts with a base of three,
                ' but at 30 degrees 112 is below 117.25, so the count drops back to two.
                If sBowAngleOfDeflection = "30" Then
                    If dOverallFrameWidth < 117.25 Then
                        dSupportBracketQtyDouble = 2.0
                        sBracketType = "Medium"
                    Else
                        dSupportBracketQtyDouble = 3.0
                        sBracketType = "Medium"
                    End If
                ElseIf sBowAngleOfDeflection = "45" Then
                    If dOverallFrameWidth < 111.125 Then
                        dSupportBracketQtyDouble = 2.0
                        sBracketType = "Large"
                    Else
                        dSupportBracketQtyDouble = 3.0
                        sBracketType = "Large"
                    End If
                ElseIf sBowAngleOfDeflection = "90" Then
                    dSupportBracketQtyDouble = 2.0
                    sBracketType = "Large"
                End If
            End If

            'Issue # 2121
            dSupportBracketQty = dSupportBracketQtyDouble

            'assign type to part code
            sBracketPartNumber = "2016231"
            ' The part number defaults to the Small one and is replaced when the type is Medium or
            ' Large.
            If sBracketType = "Medium" Then sBracketPartNumber = "2015751"
            If sBracketType = "Large" Then sBracketPartNumber = "2015101"

            Dim clSupportBrackets As MultilevelBomPart
            Dim instSupportBrackets As MultilevelBomInstruction
            ' The final count becomes both the part quantity and the Quantity instruction.
            clSupportBrackets = New MultilevelBomPart("Support Brackets", dSupportBracketQty)
            clSupportBrackets.Description = "Support Brackets " & sBracketType & " " & sColor
            ' With a real coating color, the description names only that color and drops the
            ' bracket size. The size is still recorded in the Bracket Size instruction.
            If sExtCoatingColor <> "" And sExtCoatingColor <> "None" Then clSupportBrackets.Description = "Support Brackets " & sExtCoatingColor
            AddNewPartInstruction(clSupportBrackets, multiLevelPartsList, "Quantity", dSupportBracketQty)
            clSupportBrackets.ID = "SupportBracket"
            clSupportBrackets.SpecialOrder = True
            AddNewPartInstruction(clSupportBrackets, multiLevelPartsList, "Purchased from Bradedor", ("Support Bracket"))
            multiLevelPartsList.Parts.Add(clSupportBrackets)

            instSupportBrackets = New MultilevelBomInstruction("Part Type", "Support Bracket")
            clSupportBrackets.Instructions.Add(instSupportBrackets)

            AddNewPartInstruction(clSupportBrackets, multiLevelPartsList, "Bracket Size", sBracketType)
            AddNewPartInstruction(clSupportBrackets, multiLevelPartsList, "Bracket Part Number", sBracketPartNumber)

        End If


        If sCableSupport = "Yes" Then
            '-------------Cable Support-----------------
            Dim clCableSupport As MultilevelBomPart
            Dim instCableSupport As MultilevelBomInstruction
            ' The cable support has a fixed profile and ID and is not marked as a special order,
            ' unlike the platform and the brackets.
            clCableSupport = New MultilevelBomPart("Cable Support", 1)
            clCableSupport.Description = "Cable Support"
            AddNewPartInstruction(clCableSupport, multiLevelPartsList, "Quantity", 1)
            AddNewPartInstruction(clCableSupport, multiLevelPartsList, "Profile", "V0552")
            clCableSupport.ID = "500070"
            multiLevelPartsList.Parts.Add(clCableSupport)

            instCableSupport = New MultilevelBomInstruction("Part Type", "Cable Support")
            clCableSupport.Instructions.Add(instCableSupport)

        End If

        'vertical and horizontal return cover
        If IsCasementBow = True Or IsCasementBay = True Or IsDoubleHungBay Then

            'return cover
            If Not sBowAngleOfDeflection = "90" Then
                ' Return covers are skipped at 90 degrees, where corner posts are cut instead.
                Dim clBowBayRetCov As New MultilevelBomPart("ReturnCover", 2)
                clBowBayRetCov.Description = "Return Cover Vertical " & sColor
                ' The profile comes from attribute group "214" and a length addend from "213",
                ' both keyed by series and part name. The cut length is the window height plus
                ' that addend and is written only when the addend is numeric.
                sReturnCoverProfile = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", sSeriesNum, "ReturnCover", "CasementBow/Bay")
                sReturnCoverLength = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", sSeriesNum, "ReturnCover", "CasementBow/Bay")
                If IsNumeric(sReturnCoverLength) Then
                    Dim dCutLength As Single = common.Windows(0).Height + CSng(sReturnCoverLength)
                    AddNewPartInstruction(clBowBayRetCov, multiLevelPartsList, "Cut Length", dCutLength)
                End If
                AddNewPartInstruction(clBowBayRetCov, multiLevelPartsList, "Profile", sReturnCoverProfile)
                AddNewPartInstruction(clBowBayRetCov, multiLevelPartsList, "Quantity", 2)
                AddNewPartInstruction(clBowBayRetCov, multiLevelPartsList, "Color", sColor)
                If sInteriorFinish = "Interior Laminate" Then
                    AddNewPartInstruction(clBowBayRetCov, multiLevelPartsList, "Interior Laminate", sInteriorColor)
                    AddBomPartInstruction(clBowBayRetCov, multiLevelPartsList, "Interior Color", sInteriorColor)
                    sOrdTypeVal = sColor & "/" & sInteriorColor
                End If
                ' Apostrophes in the profile are doubled so the profile fits inside the SQL string
                ' literal. Attr2 of the matching row becomes the stock Part Length and is also
                ' passed as a key to the ID lookup.
                sSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(sReturnCoverProfile, "'", "''") & "'"
                sWinType = DataLookupAttr(sSQL, "Attr2")
                AddNewPartInstruction(clBowBayRetCov, multiLevelPartsList, "Part Length", sWinType)
                ' The ID lookup uses sOrdTypeVal, so a laminate unit is looked up by the combined
                ' exterior/interior color.
                clBowBayRetCov.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", sReturnCoverProfile, sWinType, sOrdTypeVal)
                multiLevelPartsList.Parts.Add(clBowBayRetCov)
                ' The part Value is the number of stock lengths used: the cut length divided by
                ' the stock length, times the piece count. A cut of 62 with a stock length of 144
                ' gives about 0.4306, and times 2 that is about 0.861. If either value is not
                ' numeric, Value keeps what it already had.
                If IsNumeric(clBowBayRetCov.Instructions.Item("Part Length").Value) And IsNumeric(clBowBayRetCov.Instructions.Item("Cut Length").Value) Then
                    Dim Dblcutlength As Single = CSng(clBowBayRetCov.Instructions.Item("Cut Length").Value)
                    Dim Dblpartlength As Single = CSng(clBowBayRetCov.Instructions.Item("Part Length").Value)
                    Dim Dblcalc As Single = Dblcutlength / Dblpartlength
                    clBowBayRetCov.Value = CDbl(CStr(Dblcalc)) * 2
                End If


                Dim instclCoverType = New MultilevelBomInstruction("Part Type", "Return Cover")
                clBowBayRetCov.Instructions.Add(instclCoverType)

                'If Interior Finish type is Interior Laminate, Profile is 1302 and Color is White
                'then the part is Beige instead of White.
                'SLGI#140131
                If (sInteriorFinish = "Interior Laminate" And sReturnCoverProfile = "1302" And sColor = "White") Then
                    If clBowBayRetCov.Description.Contains("White") Then
                        clBowBayRetCov.Description = clBowBayRetCov.Description.Replace("White", "Beige")
                    End If
                    'SLGI#140811- If the color is White, override the BOM color to Beige
                    If Not clBowBayRetCov.Instructions.Item("Color") Is Nothing Then
                        clBowBayRetCov.Instructions.Item("Color").Value = "Beige"
                    End If
                End If
            End If

            'If there are more than two mulls add an interior mull cover center
            If common.Mulls.Count > 2 Then
                Dim clBowBayProfMullCover As New MultilevelBomPart("InteriorMullCoverCenter", 1)
                clBowBayProfMullCover.Description = "Interior Mull Cover Center Vertical " & sColor
                sReturnCoverProfile = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", sSeriesNum, "InteriorMullCoverCenter", "CasementBow/Bay")
                sReturnCoverLength = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", sSeriesNum, "InteriorMullCoverCenter", "CasementBow/Bay")
                If IsNumeric(sReturnCoverLength) Then
                    Dim dCutLength As Single = common.Windows(0).Height + CSng(sReturnCoverLength)
                    AddNewPartInstruction(clBowBayProfMullCover, multiLevelPartsList, "Cut Length", dCutLength)
                End If
                AddNewPartInstruction(clBowBayProfMullCover, multiLevelPartsList, "Profile", sReturnCoverProfile)
                AddNewPartInstruction(clBowBayProfMullCover, multiLevelPartsList, "Quantity", 2)
                AddNewPartInstruction(clBowBayProfMullCover, multiLevelPartsList, "Color", sColor)
                If sInteriorFinish = "Interior Laminate" Then
                    AddNewPartInstruction(clBowBayProfMullCover, multiLevelPartsList, "Interior Laminate", sInteriorColor)
                    AddNewPartInstruction(clBowBayProfMullCover, multiLevelPartsList, "Interior Color", sInteriorColor)
                    sOrdTypeVal = sColor & "/" & sInteriorColor
                End If
                sSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(sReturnCoverProfile, "'", "''") & "'"
                sWinType = DataLookupAttr(sSQL, "Attr2")
                AddNewPartInstruction(clBowBayProfMullCover, multiLevelPartsList, "Part Length", sWinType)
                clBowBayProfMullCover.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", sReturnCoverProfile, sWinType, sOrdTypeVal)
                multiLevelPartsList.Parts.Add(clBowBayProfMullCover)

                If IsNumeric(clBowBayProfMullCover.Instructions.Item("Part Length").Value) And IsNumeric(clBowBayProfMullCover.Instructions.Item("Cut Length").Value) Then
                    Dim Dblcutlength As Single = CSng(clBowBayProfMullCover.Instructions.Item("Cut Length").Value)
                    Dim Dblpartlength As Single = CSng(clBowBayProfMullCover.Instructions.Item("Part Length").Value)
                    Dim Dblcalc As Single = Dblcutlength / Dblpartlength
                    clBowBayProfMullCover.Value = CDbl(CStr(Dblcalc)) * 2
                End If

                Dim instclCoverType = New MultilevelBomInstruction("Part Type", "Mull Cover")
                clBowBayProfMullCover.Instructions.Add(instclCoverType)
            End If


            'add interior mull cover
            Dim clBowBayMullCover As New MultilevelBomPart("InteriorMullCover", 2)
            clBowBayMullCover.Description = "Interior Mull Cover Vertical " & sColor
            sReturnCoverProfile = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", sSeriesNum, "InteriorMullCover", "CasementBow/Bay")
            sReturnCoverLength = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", sSeriesNum, "InteriorMullCover", "CasementBow/Bay")
            If IsNumeric(sReturnCoverLength) Then
                Dim dCutLength As Single = common.Windows(0).Height + CSng(sReturnCoverLength)
                AddNewPartInstruction(clBowBayMullCover, multiLevelPartsList, "Cut Length", dCutLength)
            End If
            AddNewPartInstruction(clBowBayMullCover, multiLevelPartsList, "Profile", sReturnCoverProfile)
            AddNewPartInstruction(clBowBayMullCover, multiLevelPartsList, "Quantity", 2)
            AddNewPartInstruction(clBowBayMullCover, multiLevelPartsList, "Color", sColor)
            sSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(sReturnCoverProfile, "'", "''") & "'"
            sWinType = DataLookupAttr(sSQL, "Attr2")
            AddNewPartInstruction(clBowBayMullCover, multiLevelPartsList, "Part Length", sWinType)
            clBowBayMullCover.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", sReturnCoverProfile, sWinType, sColor)
            multiLevelPartsList.Parts.Add(clBowBayMullCover)
            If IsNumeric(clBowBayMullCover.Instructions.Item("Part Length").Value) And IsNumeric(clBowBayMullCover.Instructions.Item("Cut Length").Value) Then
                Dim Dblcutlength As Single = CSng(clBowBayMullCover.Instructions.Item("Cut Length").Value)
                Dim Dblpartlength As Single = CSng(clBowBayMullCover.Instructions.Item("Part Length").Value)
                Dim Dblcalc As Single = Dblcutlength / Dblpartlength
                clBowBayMullCover.Value = CDbl(CStr(Dblcalc)) * 2
            End If

            Dim instBowMullCover = New MultilevelBomInstruction("Part Type", "Mull Cover")
            clBowBayMullCover.Instructions.Add(instBowMullCover)


            'add exterior mull cover
            If Not sBowAngleOfDeflection = "90" Then
                ' Exterior mull covers are skipped at 90 degrees. Their Quantity and stock-length
                ' multiplier equal the number of mulls rather than a fixed 2, so three mulls give
                ' three pieces.
                Dim clBowBayMullCover1 As New MultilevelBomPart("ExteriorMullCover", 2)
                clBowBayMullCover1.Description = "Exterior Mull Cover Vertical " & sColor
                sReturnCoverProfile = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", sSeriesNum, "ExteriorMullCover", "CasementBow/Bay")
                sReturnCoverLength = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", sSeriesNum, "ExteriorMullCover", "CasementBow/Bay")
                If IsNumeric(sReturnCoverLength) Then
                    Dim dCutLength As Single = common.Windows(0).Height + CSng(sReturnCoverLength)
                    AddNewPartInstruction(clBowBayMullCover1, multiLevelPartsList, "Cut Length", dCutLength)
                End If
                AddNewPartInstruction(clBowBayMullCover1, multiLevelPartsList, "Profile", sReturnCoverProfile)
                AddNewPartInstruction(clBowBayMullCover1, multiLevelPartsList, "Quantity", common.Mulls.Count)
                AddNewPartInstruction(clBowBayMullCover1, multiLevelPartsList, "Color", sColor)
                sSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(sReturnCoverProfile, "'", "''") & "'"
                sWinType = DataLookupAttr(sSQL, "Attr2")
                AddNewPartInstruction(clBowBayMullCover1, multiLevelPartsList, "Part Length", sWinType)
                clBowBayMullCover1.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", sReturnCoverProfile, sWinType, sColor)
                multiLevelPartsList.Parts.Add(clBowBayMullCover1)
                If IsNumeric(clBowBayMullCover1.Instructions.Item("Part Length").Value) And IsNumeric(clBowBayMullCover1.Instructions.Item("Cut Length").Value) Then
                    Dim Dblcutlength As Single = CSng(clBowBayMullCover1.Instructions.Item("Cut Length").Value)
                    Dim Dblpartlength As Single = CSng(clBowBayMullCover1.Instructions.Item("Part Length").Value)
                    Dim Dblcalc As Single = Dblcutlength / Dblpartlength
                    clBowBayMullCover1.Value = CDbl(CStr(Dblcalc)) * common.Mulls.Count
                End If

                Dim instBowMullCover1 = New MultilevelBomInstruction("Part Type", "Mull Cover")
                clBowBayMullCover1.Instructions.Add(instBowMullCover1)
            End If


            'add 90 exterior corner post
            If sBowAngleOfDeflection = "90" Then
                ' At 90 degrees, three corner posts take the place of the return covers and
                ' exterior mull covers.
                Dim cl90DegreeCornerPost As New MultilevelBomPart("90DegreeCornerPost", 3)
                cl90DegreeCornerPost.Description = "Exterior Corner Post 90 Degree " & sColor
                sReturnCoverProfile = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", sSeriesNum, "90DegreeCornerPost", "CasementBow/Bay")
                sReturnCoverLength = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", sSeriesNum, "90DegreeCornerPost", "CasementBow/Bay")
                If IsNumeric(sReturnCoverLength) Then
                    Dim dCutLength As Single = common.Windows(0).Height + CSng(sReturnCoverLength)
                    AddNewPartInstruction(cl90DegreeCornerPost, multiLevelPartsList, "Cut Length", dCutLength)
                End If
                AddNewPartInstruction(cl90DegreeCornerPost, multiLevelPartsList, "Profile", sReturnCoverProfile)
                AddNewPartInstruction(cl90DegreeCornerPost, multiLevelPartsList, "Quantity", 3)
                AddNewPartInstruction(cl90DegreeCornerPost, multiLevelPartsList, "Color", sColor)
                sSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(sReturnCoverProfile, "'", "''") & "'"
                sWinType = DataLookupAttr(sSQL, "Attr2")
                AddNewPartInstruction(cl90DegreeCornerPost, multiLevelPartsList, "Part Length", sWinType)
                cl90DegreeCornerPost.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", sReturnCoverProfile, sWinType, sColor)
                multiLevelPartsList.Parts.Add(cl90DegreeCornerPost)

                If IsNumeric(cl90DegreeCornerPost.Instructions.Item("Part Length").Value) And IsNumeric(cl90DegreeCornerPost.Instructions.Item("Cut Length").Value) Then
                    Dim Dblcutlength As Single = CSng(cl90DegreeCornerPost.Instructions.Item("Cut Length").Value)
                    Dim Dblpartlength As Single = CSng(cl90DegreeCornerPost.Instructions.Item("Part Length").Value)
                    Dim Dblcalc As Single = Dblcutlength / Dblpartlength
                    'The calculation can return an infinity value which can not be converted to a number, so the value is left unchanged
                    If CStr(Dblcalc) <> "Infinity" Then
                        cl90DegreeCornerPost.Value = CDbl(CStr(Dblcalc)) * 3
                    End If
                End If

                Dim instBow90DegreeCornerPost = New MultilevelBomInstruction("Part Type", "Corner Post")
                cl90DegreeCornerPost.Instructions.Add(instBow90DegreeCornerPost)

            End If

            'add jamb cover
            Dim clBowBayJambCover As New MultilevelBomPart("JambCover", 2)
            ' Jamb covers are cut for every matching unit at any angle, in the same way as the
            ' interior mull cover.
            clBowBayJambCover.Description = "Jamb Cover Vertical " & sColor
            sReturnCoverProfile = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", sSeriesNum, "JambCover", "CasementBow/Bay")
            sReturnCoverLength = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", sSeriesNum, "JambCover", "CasementBow/Bay")
            If IsNumeric(sReturnCoverLength) Then
                Dim dCutLength As Single = common.Windows(0).Height + CSng(sReturnCoverLength)
                AddNewPartInstruction(clBowBayJambCover, multiLevelPartsList, "Cut Length", dCutLength)
            End If
            AddNewPartInstruction(clBowBayJambCover, multiLevelPartsList, "Profile", sReturnCoverProfile)
            AddNewPartInstruction(clBowBayJambCover, multiLevelPartsList, "Quantity", 2)
            AddNewPartInstruction(clBowBayJambCover, multiLevelPartsList, "Color", sColor)
            sSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(sReturnCoverProfile, "'", "''") & "'"
            sWinType = DataLookupAttr(sSQL, "Attr2")
            AddNewPartInstruction(clBowBayJambCover, multiLevelPartsList, "Part Length", sWinType)
            clBowBayJambCover.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", sReturnCoverProfile, sWinType, sColor)
            multiLevelPartsList.Parts.Add(clBowBayJambCover)
            If IsNumeric(clBowBayJambCover.Instructions.Item("Part Length").Value) And IsNumeric(clBowBayJambCover.Instructions.Item("Cut Length").Value) Then
                Dim Dblcutlength As Single = CSng(clBowBayJambCover.Instructions.Item("Cut Length").Value)
                Dim Dblpartlength As Single = CSng(clBowBayJambCover.Instructions.Item("Part Length").Value)
                Dim Dblcalc As Single = Dblcutlength / Dblpartlength
                clBowBayJambCover.Value = CDbl(CStr(Dblcalc)) * 2
            End If

            Dim instBowBayJambCover = New MultilevelBomInstruction("Part Type", "Jamb Cover")
            clBowBayJambCover.Instructions.Add(instBowBayJambCover)
            ' Nosing caps are added only for bay units, so a casement bow gets none.
            If IsCasementBay Or IsDoubleHungBay Then

                'add nosing cap
                Dim clBowBayNosingCap As New MultilevelBomPart("NosingCap", 2)
                clBowBayNosingCap.Description = "Nosing Cap Horizontal " & sColor
                sReturnCoverProfile = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", sSeriesNum, "NosingCap", "CasementBow/Bay")
                Dim dNosingCapLength As Single
                dNosingCapLength = 0
                ' The horizontal nosing cap spans the summed width of all windows, for example 24
                ' + 48 + 24 = 96, plus the length addend from the lookup.
                For Each winWin As Window In common.Windows
                    dNosingCapLength += winWin.Width
                Next
                sReturnCoverLength = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", sSeriesNum, "NosingCap", "CasementBow/Bay")
                If IsNumeric(sReturnCoverLength) Then
                    Dim dCutLength As Single = dNosingCapLength + CSng(sReturnCoverLength)
                    AddNewPartInstruction(clBowBayNosingCap, multiLevelPartsList, "Cut Length", dCutLength)
                End If
                AddNewPartInstruction(clBowBayNosingCap, multiLevelPartsList, "Profile", sReturnCoverProfile)
                AddNewPartInstruction(clBowBayNosingCap, multiLevelPartsList, "Quantity", 2)
                AddNewPartInstruction(clBowBayNosingCap, multiLevelPartsList, "Color", sColor)
                sSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(sReturnCoverProfile, "'", "''") & "'"
                sWinType = DataLookupAttr(sSQL, "Attr2")
                AddNewPartInstruction(clBowBayNosingCap, multiLevelPartsList, "Part Length", sWinType)
                clBowBayNosingCap.ID = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", sReturnCoverProfile, sWinType, sColor)
                multiLevelPartsList.Parts.Add(clBowBayNosingCap)

                If IsNumeric(clBowBayNosingCap.Instructions.Item("Part Length").Value) And IsNumeric(clBowBayNosingCap.Instructions.Item("Cut Length").Value) Then
                    Dim Dblcutlength As Single = CSng(clBowBayNosingCap.Instructions.Item("Cut Length").Value)
                    Dim Dblpartlength As Single = CSng(clBowBayNosingCap.Instructions.Item("Part Length").Value)
                    Dim Dblcalc As Single = Dblcutlength / Dblpartlength
                    clBowBayNosingCap.Value = CDbl(CStr(Dblcalc)) * 2
                End If
                Dim instBowBayNosingCap = New MultilevelBomInstruction("Part Type", "Nosing Cap")
                instBowBayNosingCap.Value = "Nosing Cap"
                clBowBayNosingCap.Instructions.Add(instBowBayNosingCap)
            End If
        End If
        ' The list is appended even when no section added a part, so the output can hold an
        ' accessory entry with no parts.
        common.MultiLevelBOM.Add(multiLevelPartsList)
    End Sub
#End Region

End Class
