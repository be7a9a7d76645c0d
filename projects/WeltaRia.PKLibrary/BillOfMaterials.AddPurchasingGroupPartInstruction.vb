' Adds derived instructions to parts of a multilevel bill of materials, mostly aluminum
' extrusions. These are a purchasing group, a delivery sequence code, an anodized price and cost,
' and a part length. The purchasing group is chosen from cut-to-length, radius, profile and
' screen-channel rules. The delivery sequence comes from the window's position and the part's
' orientation, and the part length is snapped to vendor stock lengths or looked up. Each routine
' reads the part's named instructions and writes results back, either through the AddNew helpers
' or by adding or editing instructions directly.
Imports TormeVex
Imports WeltaRia.Data


Partial Public Class BillOfMaterials
    Inherits WeltaRia.PKLibrary.GeneratedScript_BillOfMaterials
#Region "Instruction Constants"
    ''' <summary>
    ''' Chooses a purchasing group for an aluminum extrusion part and records it on both the part
    ''' and the assembly; parts of any other Part Class get nothing. The group starts as Standard
    ''' and becomes Cut To Length when that instruction says so. Otherwise it is decided by radius
    ''' data, then by a BUAPP profile, then by the retractable screen channel rule.
    ''' </summary>
    Private Sub AddPurchasingGroupPartInstruction(ByVal Common As WeltaRia.VSACommon, _
                                                  ByVal oWindow As WeltaRia.AWindow, _
                                                  ByVal oAssembly As TormeVex.MultilevelBom, _
                                                  ByVal oPart As TormeVex.MultilevelBomPart)


        Dim bResult As Boolean
        Dim bSingleSliding As Boolean
        Dim bDoubleSliding As Boolean
        Dim bTripleSliding As Boolean
        Dim bQuadSliding As Boolean
        Dim bVistaLuxeCollection As Boolean
        Dim bSpecialSliding As Boolean
        Dim Profile As String
        Dim FinishType As String
        Dim PartClass As String
        Dim PartType As String


        ' These four values drive every branch below and are compared as exact text, so any
        ' difference in case or spacing falls through to the defaults.
        Profile = GetInstructionValues(oPart.Instructions("Profile"))
        PartType = GetInstructionValues(oPart.Instructions("Part Type"))
        FinishType = GetInstructionValues(oPart.Instructions("Finish Type"))
        PartClass = GetInstructionValues(oPart.Instructions("Part Class"))


        ' Both answers are read as back-end values from the window and feed only the screen
        ' channel test.
        Dim strProductType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", _
                                                                      "Screen", True)

        Dim model As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", _
                                                             "Model", True)

        ' Any one of the four sliding checks counts, but bResult also needs the named series: a
        ' double slider in that series gives True, the same slider in another series gives False.
        bSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oWindow)
        bDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oWindow)
        bTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oWindow)
        bQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oWindow)
        bVistaLuxeCollection = (oWindow.SeriesName.ToString = "VistaLuxe Collection")
        bSpecialSliding = bSingleSliding Or bDoubleSliding Or bTripleSliding Or bQuadSliding
        bResult = bVistaLuxeCollection And bSpecialSliding

        Dim bModified As Boolean = False
        ' bModified needs the #916 model or the series match, plus a retractable screen and a
        ' Screen Channel part; model #916 with a Screen Channel but no retractable screen stays
        ' False.
        If (((model = "#916") Or (bResult = True)) _
        And strProductType = "Retractable Screen" And PartType = "Screen Channel") Then
            bModified = True
        End If

        Dim PurchasingGroup As String

        Select Case PartClass
            Case "Aluminum Extrusion"
                PurchasingGroup = "Standard"

                Dim CutToLength As String

                CutToLength = GetInstructionValues(oPart.Instructions("Cut To Length"))

                ' Only the exact text True selects Cut To Length; any other value, including
                ' empty, goes on to the radius and profile checks.
                If CutToLength = "True" Then
                    PurchasingGroup = "Cut To Length"
                Else
                    'If radius instruction present then default to bend radius purchasing group

                    If Not oPart.Instructions.Item("Radius") Is Nothing _
                    AndAlso Not oPart.Instructions.Item("Cut Length") Is Nothing Then
                        'If radius instruction present then default to bend radius purchasing group

                        Select Case FinishType
                            ' Anodized parts with a radius skip every lookup and keep this group,
                            ' because it is set before the empty check below.
                            Case "Anodized"

                                PurchasingGroup = "Bend Before Paint"
                            Case Else

                                ' For other finishes the radius value is parsed into radius/length
                                ' pairs and the smallest positive radius is found. Lookups keyed
                                ' on the profile are then tried in order: multi-radius,
                                ' half-to-full, then the plain profile.
                                Dim strDimSeries As String = "34"
                                Dim sError As WeltaRia.Data.PricingReturnCodes = Nothing
                                Dim oRadiusInstruction As TormeVex.MultilevelBomInstruction
                                oRadiusInstruction = oPart.Instructions.Item("Radius")
                                ' The cut length serves as the segment length only when the radius
                                ' value is a single number.
                                Dim strLength As String = CStr(GetInstructionValues_Numeric(oPart.Instructions("Cut Length")))

                                Dim sMinRadius As Single = 0
                                Dim lstRadii As List(Of Single())
                                lstRadii = New List(Of Single())
                                ' A plain number is one radius spanning the whole cut length, e.g.
                                ' Radius 6 with Cut Length 40 gives the pair {6, 40}.
                                If IsNumeric(oRadiusInstruction.Value) Then
                                    lstRadii.Add({CSng(oRadiusInstruction.Value), CSng(strLength)})
                                Else
                                    Dim astrTokens As String()

                                    ' Otherwise parentheses and double quotes are stripped and the
                                    ' value is split into comma-separated radius@length entries;
                                    ' (3@20),(5@40) gives {3,20} and {5,40}. Entries without
                                    ' exactly two numeric parts are dropped silently, so a
                                    ' malformed value can leave the list empty.
                                    For Each vRB As String In Split(Replace(Replace(Replace(oRadiusInstruction.Value, "(", ""), ")", ""), """", ""), ",")
                                        astrTokens = Split(vRB, "@")
                                        If astrTokens.Length = 2 AndAlso IsNumeric(astrTokens(0)) AndAlso IsNumeric(astrTokens(1)) Then
                                            lstRadii.Add({CSng(astrTokens(0)), CSng(astrTokens(1))})
                                        End If
                                    Next
                                End If

                                Dim iRadiiCount As Integer = 0
                                Dim bRadiiContainsHalfOrFull As Boolean = False
                                Dim fRadius As Single
                                Dim fLength As Single
                                ' Zero and negative radii are ignored, so they neither count
                                ' toward iRadiiCount nor set the minimum.
                                For Each aRadius() As Single In lstRadii
                                    fRadius = aRadius(0)
                                    If fRadius > 0 Then
                                        'fRadius is Blank If Radius is not bent enough for a dimension on the radius.

                                        If fRadius < sMinRadius Or sMinRadius = 0 Then
                                            'no min radius has been found or this is the a smaller radius than current min
                                            sMinRadius = fRadius
                                        End If

                                        iRadiiCount += 1

                                        ' Pi times the radius is the arc of a half circle, and a
                                        ' segment reaching 90 percent of it sets the flag. Radius
                                        ' 4 gives about 12.57 with a threshold near 11.31, so a
                                        ' length of 12 qualifies.
                                        fLength = CSng(Math.PI * fRadius)
                                        If aRadius(1) >= fLength * 0.9 Then
                                            'the length is at least half the development of a full half pipe
                                            bRadiiContainsHalfOrFull = True
                                        End If
                                    End If
                                Next

                                ' If no positive radius was parsed, sMinRadius stays 0 and the
                                ' group remains Standard, which the empty check below does not
                                ' replace.
                                If sMinRadius > 0 Then

                                    ' Cleared so that each later lookup runs only while no earlier
                                    ' one has found a group; if all of them return empty, the
                                    ' Radius default applies.
                                    PurchasingGroup = ""
                                    ' The multi-radius table is tried only when at least two
                                    ' positive radii were found.
                                    If iRadiiCount > 1 Then
                                        'if the piece has more than one radius on it, look up multiradius purchasing group, otherwise skip to original PurchasingGroup
                                        'First look up in a MultiRadius Attribute Category
                                        PurchasingGroup = DataAccess.LookupDimAttr(Profile + "-MultiRadius", strDimSeries, _
                                                                                    sMinRadius, 0, sError)
                                    End If

                                    If bRadiiContainsHalfOrFull And PurchasingGroup = "" Then
                                        'if there is a radius less than it's half or full radius, and a radius attribute
                                        'for the purchasing group for a half or full radius (BU3511-HalfToFull)
                                        'use it instead
                                        PurchasingGroup = DataAccess.LookupDimAttr(Profile + "-HalfToFull", strDimSeries, _
                                                                                    sMinRadius, 0, sError)
                                    End If

                                    If PurchasingGroup = "" Then
                                        'if no multiradius or halftofull purchasing group, use the original

                                        'Check to see if the Profile has a radius dependent purchasing group
                                        PurchasingGroup = DataAccess.LookupDimAttr(Profile, strDimSeries, _
                                                                                    sMinRadius, 0, sError)
                                    End If
                                End If

                        End Select

                        ' Reached from both finish cases; only an empty result from the lookups is
                        ' replaced by Radius.
                        If PurchasingGroup = "" Then
                            'The Profile Must not have a purchasing group by the radius.

                            PurchasingGroup = "Radius"
                        End If

                    ElseIf Profile = "BUAPP" Then
                        'BUAPP channel. (334 profile extrusion)

                        PurchasingGroup = "Panels"

                    ElseIf bModified = True Then

                        ' With no radius pair, a profile other than BUAPP and bModified false, the
                        ' group stays Standard.
                        PurchasingGroup = "Retractable Screens"


                    End If

                End If

                ' The same group value is written to the part and to the assembly.
                AddNewPartInstruction(oPart, "Purchasing Group", PurchasingGroup)
                AddNewAssembyInstruction(oAssembly, "Purchasing Group", PurchasingGroup)
        End Select

    End Sub


    ''' <summary>
    ''' Builds a Delivery Sequence for parts whose template marks them Cut To Length. It starts from
    ''' the window's 1-based position among its parent's windows, adds 10 when the part already has
    ''' a positive Delivery Sequence, and appends a code for orientation and part type. The result
    ''' is written with AddNewPartInstruction.
    ''' </summary>
    Private Sub AddDeliverySequencePartInstructionToAluminumExtrusionParts(ByVal common As WeltaRia.VSACommon, _
                                                               ByVal oWindow As WeltaRia.AWindow, _
                                                               ByVal oPart As TormeVex.MultilevelBomPart, _
                                                               ByVal oTemplateInstructions As MultilevelBomInstructionList)



        Dim CutToLength As String = GetInstructionValues(oTemplateInstructions("Cut To Length"))
        ' CBool raises an error on non-empty text that is neither a Boolean nor a number, so only
        ' empty text safely skips the routine.
        If CutToLength <> "" AndAlso CBool(CutToLength) Then
            Dim WindowIndex As Integer = 0
            Dim DeliverySequence As Single
            Dim DeliverySequenceString As String
            Dim PartOrientation As String
            Dim Head As String
            Dim tmpWindow As WeltaRia.AWindow

            ' Counts windows up to and including this one; if the window is not in its parent's
            ' list, the index ends at the list's count.
            For Each tmpWindow In oWindow.ParentCommon.Windows
                WindowIndex += 1
                If tmpWindow Is oWindow Then
                    Exit For
                End If
            Next

            ' The existing Delivery Sequence only decides whether 10 is added; its value is not
            ' otherwise reused.
            DeliverySequence = GetInstructionValues_Numeric(oPart.Instructions("Delivery Sequence"))

            If DeliverySequence > 0 Then
                WindowIndex += 10
            End If

            ' Codes are appended as text, not added. Window 2 with a positive existing sequence
            ' gives 12, and a Left orientation on a part that is not Stucco Nosing then gives
            ' 12120.
            DeliverySequenceString = CStr(WindowIndex)

            Head = GetInstructionValues(oPart.Instructions("Part Type"))
            PartOrientation = GetInstructionValues(oPart.Instructions("Part Orientation"))

            ' Head parts take 150 for Head Track, 160 for Stucco Nosing and 110 otherwise. Side
            ' parts take 120 or 130, or 170 or 180 for Stucco Nosing. Sill takes 140 whatever the
            ' type, and any other orientation, including empty, takes 190.
            Select Case PartOrientation
                Case "Head"
                    If Head <> "Head Track" And Head <> "Stucco Nosing" Then
                        DeliverySequenceString = DeliverySequenceString + CStr(110)
                    Else
                        If Head <> "Stucco Nosing" Then
                            DeliverySequenceString = DeliverySequenceString + CStr(150)
                        Else
                            DeliverySequenceString = DeliverySequenceString + CStr(160)
                        End If
                    End If
                Case "Left", "LeftSide"
                    If Head <> "Stucco Nosing" Then
                        DeliverySequenceString = DeliverySequenceString + CStr(120)
                    Else
                        DeliverySequenceString = DeliverySequenceString + CStr(170)
                    End If
                Case "Right", "RightSide"
                    If Head <> "Stucco Nosing" Then
                        DeliverySequenceString = DeliverySequenceString + CStr(130)
                    Else
                        DeliverySequenceString = DeliverySequenceString + CStr(180)
                    End If

                Case "Sill"
                    DeliverySequenceString = DeliverySequenceString + CStr(140)
                Case Else
                    DeliverySequenceString = DeliverySequenceString + CStr(190)
            End Select

            AddNewPartInstruction(oPart, "Delivery Sequence", DeliverySequenceString)
        End If

    End Sub

    ''' <summary>
    ''' Prices an anodized part from its rounded cut length, dividing by 12 and scaling by two
    ''' multipliers looked up by the part's color and profile. The same amount is added as both
    ''' Price and Cost instructions, and it stays 0 when either multiplier is not numeric.
    ''' </summary>
    Private Sub AddPriceInstructionForAnodizedExtrusions(ByVal oWindow As WeltaRia.AWindow, _
                                                        ByVal oPart As TormeVex.MultilevelBomPart, _
                                                        ByVal oTemplateInstructions As MultilevelBomInstructionList)

        Dim oPriceInstruction As TormeVex.MultilevelBomInstruction
        Dim oCostInstruction As TormeVex.MultilevelBomInstruction
        Dim CutLengthRounded As Single
        Dim ExposureToAnodize As String
        Dim FinishType As String
        Dim dblFootMultiplier As String
        Dim PriceMultiplier As String
        Dim dblPrice As Single = 0

        ' All five instructions must exist, the finish must be exactly Anodized and the rounded
        ' cut length must be numeric; otherwise nothing is added.
        If Not oPart.Instructions("Finish Type") Is Nothing And Not oPart.Instructions("Color") Is Nothing _
            AndAlso oPart.Instructions("Finish Type").Value = "Anodized" _
            AndAlso Not oPart.Instructions("Cut Length (Rounded)") Is Nothing And Not oPart.Instructions("Profile") Is Nothing _
            AndAlso IsNumeric(oPart.Instructions("Cut Length (Rounded)").Value) Then

            CutLengthRounded = CSng(oPart.Instructions("Cut Length (Rounded)").Value)
            ExposureToAnodize = oPart.Instructions("Color").Value
            PriceMultiplier = CommonConstants.PK_LookupAttribute(oWindow, "277", ExposureToAnodize, "-", "-")

            FinishType = oPart.Instructions("Profile").Value
            ' This multiplier is looked up by the part's profile; when the lookup returns empty,
            ' the template's Anodized Exposure value is used instead.
            dblFootMultiplier = CommonConstants.PK_LookupAttribute(oWindow, "277", FinishType, "-", "-")
            If dblFootMultiplier = "" Then
                dblFootMultiplier = GetInstructionValues(oTemplateInstructions("Anodized Exposure"))
            End If

            If IsNumeric(PriceMultiplier) And IsNumeric(dblFootMultiplier) Then
                ' A profile multiplier of 2, a rounded cut length of 36 and a color multiplier of
                ' 1.5 give 2 × 36 / 12 × 1.5 = 9, rounded to two decimals.
                dblPrice = CSng(dblFootMultiplier) * CutLengthRounded / 12 * CSng(PriceMultiplier)
                dblPrice = Math.Round(dblPrice, 2)
            End If


            oPriceInstruction = New TormeVex.MultilevelBomInstruction("Price", CStr(dblPrice))
            oPart.Instructions.Add(oPriceInstruction)

            oCostInstruction = New TormeVex.MultilevelBomInstruction("Cost", CStr(dblPrice))
            oPart.Instructions.Add(oCostInstruction)
        End If
    End Sub


    ''' <summary>
    ''' Sets a part's length. Special-order parts take the shortest vendor stock length that fits
    ''' the cut, or copy the rounded cut length when a cut-to-length vendor is named. Other parts
    ''' have their Length looked up through LookupIMValue_PartList.
    ''' </summary>
    Private Sub AddPartLengthAluminumExtrusions(ByVal oWindow As WeltaRia.AWindow, _
                                                ByVal oPart As TormeVex.MultilevelBomPart, _
                                                ByVal oExtrusionTemplateInstructions As MultilevelBomInstructionList)

        Dim bCutToLengthInstructionPresent As Boolean = False

        If Not oExtrusionTemplateInstructions("Cut To Length Vendor") Is Nothing Then
            ' A Cut To Length Vendor instruction counts only when its value is non-empty.
            bCutToLengthInstructionPresent = oExtrusionTemplateInstructions("Cut To Length Vendor").Value.Length > 0
        End If

        Dim bDescIsPDL As Boolean
        If oPart.Description.Contains("PDL") Then
            bDescIsPDL = True
        End If

        Dim bIsBUThreeOhEightt As Boolean
        If GetInstructionValues(oPart.Instructions("Profile")) = "BU612" Then
            bIsBUThreeOhEightt = True
        End If

        Dim dCutLength As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
        Dim dPartLength As Single = GetInstructionValues_Numeric(oPart.Instructions("Part Length"))
        ' If the Cut Length (Rounded) Instruction Exists Default the Cut Length to the Cut Length (Rounded)
        If Not oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing Then
            ' From here on, the rounded cut length, when present, replaces the raw cut length in
            ' every comparison.
            dCutLength = GetInstructionValues_Numeric(oPart.Instructions.Item("Cut Length (Rounded)"))
        End If

        If oPart.SpecialOrder = True Then

            ' Vendor stock lengths are used only when the template lists them and no cut-to-length
            ' vendor is named; any other special-order part goes to the Else branch.
            If Not oExtrusionTemplateInstructions("Vendor Available Length(s)") Is Nothing And Not bCutToLengthInstructionPresent Then
                oPart.Instructions.Add(oExtrusionTemplateInstructions("Vendor Available Length(s)"))

                If Not oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing _
                AndAlso IsNumeric(oPart.Instructions.Item("Cut Length (Rounded)").Value) Then

                    ' Lengths are separated by semicolons, a leading # is dropped and non-numeric
                    ' tokens are skipped. The smallest length at least equal to the cut length
                    ' plus the decrement wins, so #96;144;192 with a cut length of 100 picks 144.
                    Dim arrAvailableLengths As System.Array = Split(oExtrusionTemplateInstructions("Vendor Available Length(s)").Value, ";")
                    Dim sAvailableLength As Single
                    Dim strLengthToken As String
                    Dim strLengthVal As String
                    Dim dLengthDecrement As Single
                    Dim dNewCutLength As Single = 999

                    For Each strLengthVal In arrAvailableLengths
                        strLengthToken = strLengthVal
                        If strLengthVal.StartsWith("#") Then
                            strLengthToken = strLengthVal.Replace("#", "")
                        End If
                        If IsNumeric(strLengthToken) Then
                            sAvailableLength = CSng(strLengthToken)
                            dLengthDecrement = 0.0!
                            ' Parts carrying this instruction need 7 more in stock length, so the
                            ' same cut length of 100 would need at least 107.
                            If Not oPart.Instructions.Item("1144W - Door Sash Metal Parts List") Is Nothing Then
                                dLengthDecrement = 7.0!
                            End If
                            If sAvailableLength >= dCutLength + dLengthDecrement And sAvailableLength < dNewCutLength Then
                                dNewCutLength = sAvailableLength
                            End If
                        End If
                    Next
                    ' 999 marks that no listed length fitted; the part then keeps its cut length
                    ' plus the decrement.
                    If dNewCutLength = 999 Then
                        dNewCutLength = dCutLength + dLengthDecrement
                    End If

                    ' bug # 691
                    If oPart.Instructions.Item("Part Length") Is Nothing Then
                        Dim b1144W As Boolean = True
                    ElseIf Not oPart.Instructions.Item("Part Length") Is Nothing Then
                        If IsNumeric(oPart.Instructions.Item("Part Length").Value) Then
                            ' Part Length is rewritten only when it is numeric and differs from
                            ' the chosen length. Its fractional form is then regenerated from the
                            ' same number, followed by a double-quote mark.
                            If CType(oPart.Instructions.Item("Part Length").Value, Single) <> dNewCutLength Then
                                oPart.Instructions.Item("Part Length").Value = CStr(dNewCutLength)
                                If Not oPart.Instructions.Item("Part Length (Fractional Inches)") Is Nothing Then
                                    oPart.Instructions.Item("Part Length (Fractional Inches)").Value = TormeVex.GeneralMath.ConvertDecimalToFraction(dNewCutLength) + """"
                                End If
                            End If
                        End If
                    End If

                End If

            Else
                If Not oPart.Instructions("Part Length") Is Nothing Then  ' None /***is used to cover the extrusions that do not have the template assigned yet.
                    ' bug # 410
                    If bCutToLengthInstructionPresent = True AndAlso Not oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing Then
                        ' With a cut-to-length vendor, the rounded cut length is copied as text
                        ' into Part Length. The fractional cut length is copied as well, but only
                        ' when both fractional instructions exist.
                        oPart.Instructions("Part Length").Value = oPart.Instructions.Item("Cut Length (Rounded)").Value
                        If Not oPart.Instructions("Cut Length (Fractional Inches)") Is Nothing And Not oPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                            oPart.Instructions("Part Length (Fractional Inches)").Value = oPart.Instructions("Cut Length (Fractional Inches)").Value
                        End If
                    End If
                End If
            End If

        ElseIf oPart.SpecialOrder = False Then
            Dim oPartList As TormeVex.MultilevelBomPartList
            oPartList = New TormeVex.MultilevelBomPartList
            oPartList.Add(oPart)
            ' The part is wrapped in a new one-part list to reuse the list-based Length lookup;
            ' DirectCast raises an error if the window's parent is not a VSACommon.
            LookupIMValue_PartList(DirectCast(oWindow.ParentCommon, WeltaRia.VSACommon), oPartList, "Length")

        End If

    End Sub
#End Region


End Class
