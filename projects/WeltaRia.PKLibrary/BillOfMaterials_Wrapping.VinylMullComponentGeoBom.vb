' Builds the mull hardware bill of materials for the mull group that holds Common.Windows(0), then
' decides whether vinyl drip caps are added. A first pass picks the group's mulls that belong on
' this window's BOM. A second pass gives each picked mull that has a selection and an answer its
' own child BOM of instructions and parts. Counters shared across that pass collect connectors,
' caps, interior-end screws and straps, which are written once at group level after it, while
' screw, shim and plug counts are written and zeroed per mull. The group BOM joins
' Common.MultiLevelBOM only when it holds something, and the drip cap scan always follows, mulls
' or not. Option Strict Off lets instruction values and Single counters be assigned to each other
' without explicit conversion.
Option Strict Off
Option Explicit On


Imports System
Imports System.Collections
Imports System.Math
Imports System.Collections.Generic
Imports TormeVex
Imports ClassLibrary

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Builds the "Mull Components" sub-BOM for the mull group of Common.Windows(0), then adds
    ''' vinyl drip caps if any window in the group needs them. Series and product checks drive every
    ''' part choice. The early exits skip the drip caps as well.
    ''' </summary>
    Sub VinylMullComponentGeoBom(ByVal Common As AVSACommon)
        ' Common.Windows(0) is read before any check, so the caller must pass at least one window.
        ' The group returned here supplies three things: the window list scanned for doors and
        ' drip caps, and the mull list scanned twice below, once to choose the mulls for this BOM
        ' and once to count group connectors.
        Dim CAMullGroup As MullHelpers.SubMullGroup
        CAMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' The three product flags are filled from the first window only after the series check
        ' below, so Teutonic and Forgent orders never reach the product helpers.
        Dim bIsUnit As Boolean = False
        Dim bIsBay As Boolean = False
        Dim bBaySupplied As Boolean = False
        ' Teutonic and Forgent series get no mull parts and no drip caps from here.
        If Common.Windows(0).SeriesName.ToString = "Teutonic Series" Or Common.Windows(0).SeriesName.ToString = "Forgent Series" Then
            Exit Sub
        End If
        Dim sField_ExteriorColor As String
        ' The exterior color answer is used only as text. It ends the cover, clip, plug and cap
        ' descriptions.
        sField_ExteriorColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Color")
        Dim sField_PaintOrClad As String
        ' The coating and its color matter only for the Windquest mullion caps, where the color is
        ' stamped on the caps.
        sField_PaintOrClad = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating")
        Dim sField_PaintOrCladColor As String
        sField_PaintOrCladColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Color")
        ' When the coating is Yes but its color is blank, the frame coating color is used instead.
        If sField_PaintOrClad = "Yes" And sField_PaintOrCladColor = "" Then
            sField_PaintOrCladColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color")
        End If
        Dim sField_SeriesName As String
        ' Every branch below compares this text with literal series names. A series spelled any
        ' other way still gets the mull child BOMs and covers, but none of the series-specific
        ' hardware or group totals.
        sField_SeriesName = Common.Windows(0).SeriesName.ToString
        Dim sField_JambBase As String
        ' The jamb base comes from the wrapping, not the window. Its raw answer text, not a
        ' number, is what the wood and steel reinforcement Select Case blocks match, so only the
        ' exact fraction strings listed there pick a size.
        sField_JambBase = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False)
        Dim dJambBase As Single
        dJambBase = Frac2Num(sField_JambBase)
        Dim sField_ExteriorCasingAccs As String
        ' The casing answer is also read from the wrapping. It is used only to decide whether
        ' Windquest mullion caps can be added.
        sField_ExteriorCasingAccs = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        bIsUnit = CC_IsCasementBow(Common.Windows(0))
        bIsBay = CC_IsCasementBay(Common.Windows(0))
        bBaySupplied = CC_IsDoubleHungBay(Common.Windows(0))
        ' Pocket replacement turns off the Windquest mullion caps. It also stops a 4 9/16" jamb
        ' from taking the 5 13/16" wood reinforcement size.
        Dim bKVWPockReplacement As Boolean = CC_KVWPocketReplacement(Common.Windows(0))
        Dim sField_PerformanceLine As String
        ' The performance answer is used once, to choose the high-performance wood reinforcement
        ' for a 1 1/2" Spread on a 1 3/8" or 2 5/8" jamb.
        sField_PerformanceLine = GetQuestionCurrentBackEndValue(Common.Windows(0), "Performance", "Performance")
        ' Casement bow, casement bay and double-hung bay units leave before any BOM work, drip
        ' caps included.
        If bIsUnit Or bIsBay Or bBaySupplied Then Exit Sub
        Dim CAWID As AWindow
        Dim bCAHasExteriorDoor As Boolean
        bCAHasExteriorDoor = False
        Dim bCAHasSwingingDoorTransom As Boolean
        bCAHasSwingingDoorTransom = False
        ' These door flags cover the whole group. They gate both the mull covers and the drip
        ' caps.
        For Each CAWID In CAMullGroup.WIDs
            If CC_IsExteriorDoor(CAWID) Then
                bCAHasExteriorDoor = True
            End If
            If CC_IsSwingingDoorTransom(CAWID) Then
                bCAHasSwingingDoorTransom = True
            End If
        Next

        'MullCoverInterior
        'MullCoverExterior

        'OffsetMullConnectors
        'MullScrew58
        'MullStrapScrew
        'MullStrap

        'MullScrew114
        'MullScrew2

        'MullShims

        'MullConnectors
        'MullPlugs
        'MullClips

        'SteelMullTiePlateKit

        If CAMullGroup.Mulls.Count > 0 Then
            Dim bom_CAMulls As MultilevelBom
            ' The group BOM collects each mull's child BOM plus the group-level connector, cap,
            ' screw and strap parts. Its Description is copied from its Name.
            bom_CAMulls = New MultilevelBom("Mull Components", 0)
            bom_CAMulls.Description = bom_CAMulls.Name

            ' Screw, shim and plug counters hold one mull's counts and are zeroed once that mull's
            ' parts are written. Connector, cap, interior-end screw and strap counters accumulate
            ' over every mull and are written once after the loop. All are Single, even those
            ' named with an i prefix. Example: with two Windquest 1 1/4" mulls, the second mull's
            ' shims count only its own neighbours, while iStrapConnectors still holds the group
            ' scan made at the first.
            Dim dNumberOfMullScrews114 As Single = 0
            Dim dShimLength As Single = 0
            Dim dMullShims As Single = 0
            Dim dMullWedges As Single = 0
            Dim dNumber_DBLBowComponents As Single = 0
            Dim dNumber_DBLBowTiePlatePiece As Single = 0
            Dim dNumber_DBLBowTiePlatePieceBottom As Single = 0
            Dim dNumber_CladdedMullPair As Single = 0
            Dim iNS4 As Single = 0
            Dim iNS3 As Single = 0
            Dim dNumberOfMullScrews2 As Single = 0
            Dim iNumberOfMullStraps As Single = 0
            Dim iNumberOfMullStrapScrews As Single = 0
            Dim iOffsetStrapConnectors As Single = 0
            Dim iStrapConnectors As Single = 0
            Dim iNumberofMullCoverExplosures As Single = 0
            Dim iLouverMullCover As Single = 0
            Dim iNumberOfStraps As Single = 0
            Dim iSpreadStrapScrews As Single = 0
            Dim iSpreadNS4 As Single = 0
            Dim dSpreadMullScrews114 As Single = 0
            Dim iNumberOfMullScrews2 As Single = 0
            Dim dMullScrewAllowance As Single = 0
            Dim dStartX As Single = 0
            Dim dStartY As Single = 0
            ' With dStartX and dStartY at 0, dX and dY bound the group box used to tell edge ends
            ' from interior ends.
            Dim dX As Single = CustomValue("CalculateSMGMullBoxWidth", Common, Common.Windows(0))
            Dim dY As Single = CustomValue("CalculateSMGMullBoxHeight", Common, Common.Windows(0))

            ' bHasRebar is set when any mull takes structural rebar. Together with the Windquest
            ' check, it is the gate on the group connector, cap and screw parts.
            Dim bHasRebar As Boolean = False
            Dim bHasTiePlate As Boolean = False
            Dim bHasTiePlateKit As Boolean = False
            Dim bHasScreenWood As Boolean = False
            Dim sSelectedMulls As String = ""
            Dim bHasMullCoverGlazingComponents As Boolean = False
            ' Glazing components apply to Windquest only, and are turned off by pocket replacement
            ' or by any casing other than blank or "No Casing".
            If sField_SeriesName = "Windquest Series" Then
                bHasMullCoverGlazingComponents = True
                If bKVWPockReplacement Then bHasMullCoverGlazingComponents = False
                If sField_ExteriorCasingAccs <> "" And sField_ExteriorCasingAccs <> "No Casing" Then
                    bHasMullCoverGlazingComponents = False
                End If
            End If
            Dim dMullClipLength As Single = 0.0
            ' Once bSpreadInked is set, by a field mull or by the group kit, every group-level
            ' part below gets a Field Mull Hardware instruction.
            Dim bNeedsLooseFieldKit As Boolean = True
            Dim bSpreadInked As Boolean = False
            Dim bReinforcedInked As Boolean = False
            Dim bNoHPMullReinforcement As Boolean = True
            Dim bAllMullsDefault As Boolean = True
            Dim bIsFirstWindowInBOMGrp As Boolean = False
            Dim bAllWindowsInGroupAreTallerThan2Wide As Boolean = False
            ' bConnectorsCounted makes the group-wide connector scan run at most once per call,
            ' however many mulls reach it.
            Dim bMullConnectorsFactoryApplied As Boolean = False
            Dim bConnectorsCounted As Boolean = False
            ' The group's window list must be non-empty. Only the first window of the group
            ' collects the group-level loose mulls.
            If CAMullGroup.WIDs(0) Is Common.Windows(0) Then
                bIsFirstWindowInBOMGrp = True
            End If
            Dim iLooseMulls As Integer = 1
            ' The two lists run in parallel: entry k of the place list is the group position of
            ' entry k of the mull list, and the naming step reads them by the same index.
            Dim aryLooseMullPlaceInOrder As New Generic.List(Of Integer)
            Dim aryLooseMulls As New Generic.List(Of Mull)
            Dim bIsLooseMull As Boolean = False
            Dim CAMull As Mull
            ' iLooseMulls is the 1-based position of each mull in the whole group and advances for
            ' skipped mulls too, so the "Mull n" names follow group order. Example: on the first
            ' window, mulls [loose, factory not in Common.Mulls, loose] give positions 1 and 3.
            For Each CAMull In CAMullGroup.Mulls
                ' The first window of the group takes every LooseMull plus the factory mulls
                ' listed in its Common.Mulls. Any other window takes only the mulls listed in its
                ' own Common.Mulls, so group-level loose mulls land on the first window's BOM.
                If bIsFirstWindowInBOMGrp = True Then
                    If CAMull.MullType = MullTypes.LooseMull Then
                        aryLooseMulls.Add(CAMull)
                        aryLooseMullPlaceInOrder.Add(iLooseMulls)
                    ElseIf CAMull.MullType = MullTypes.FactoryMull Then
                        ' Membership is tested by reference with Is, so only the same Mull object
                        ' held in Common.Mulls counts. Exit For stops at the first match, so a
                        ' mull listed twice is still added once.
                        For Each mll As Mull In Common.Mulls
                            If CAMull Is mll Then
                                aryLooseMulls.Add(CAMull)
                                aryLooseMullPlaceInOrder.Add(iLooseMulls)
                                Exit For
                            End If
                        Next
                    End If

                ElseIf bIsFirstWindowInBOMGrp = False Then
                    ' Here any mull type, LooseMull and NoMullSelected included, is taken when the
                    ' window lists it. The checks in the next loop then drop those without a
                    ' selection or answer.
                    For Each mll As Mull In Common.Mulls
                        If CAMull Is mll Then
                            aryLooseMulls.Add(CAMull)
                            aryLooseMullPlaceInOrder.Add(iLooseMulls)
                            Exit For
                        End If
                    Next
                End If
                iLooseMulls += 1
            Next
            'ID loose mulls selected have materials....
            Dim iMarker As Integer = 0
            Dim bMullHasMaterials As Boolean = False
            ' Mulls with no selection, no option or no answer get no sub-BOM. iMarker advances for
            ' every mull, so it stays in step with aryLooseMullPlaceInOrder.
            For Each CAMull In aryLooseMulls
                If CAMull.MullType = MullTypes.NoMullSelected Then
                    'do nothing!
                ElseIf CAMull.SelectedMullOption Is Nothing Then
                ElseIf CAMull.CurrentAnswer Is Nothing Then
                    '   means Mull was disclosed.
                Else
                    'Check to verify that this mull has material options selected
                    'for it.
                    dShimLength += 1
                    ' The second constructor argument is 1 here and 0 for the group BOM.
                    ' dShimLength counts only the mulls that get a child BOM, so it can differ
                    ' from the group position used next.
                    Dim bom_MullShims As New MultilevelBom("Mull " & dShimLength, 1)
                    ' The name built from dShimLength is replaced by the group position taken from
                    ' aryLooseMullPlaceInOrder at iMarker.
                    bom_MullShims.Name = "Mull " & aryLooseMullPlaceInOrder(iMarker)

                    ' The counter returned here is used only to number the Field Mull Wood/Metal
                    ' instruction on a field mull's interior cover.
                    Dim iLooseMull_Counter_For_This_Mull As Integer = BOM_GetLooseMullCounter(CAMullGroup, CAMull)
                    bom_MullShims.Description = bom_MullShims.Name
                    ' The child BOM is attached to the group BOM before anything is added to it.
                    ' Every later part of this mull goes into the child, not the group.
                    bom_CAMulls.Add(bom_MullShims)
                    'Start the populating of Instructions....
                    '               Mull Type
                    Dim sType As String = CType(CAMull.MullType, MullTypes).ToString()
                    ' CurrentAnswer and SelectedMullOption are known to be set here because the
                    ' branches above filtered out Nothing. The answer's display text picks the
                    ' Windquest and Latitude parts. The option's backend name picks the Spread
                    ' Mull cover prefix and, with the display name, the steel reinforcement.
                    Dim sMatName As String = CAMull.CurrentAnswer.DisplayName
                    sSelectedMulls = sMatName
                    Dim sMatBackEndName As String = CAMull.SelectedMullOption.BackendName
                    Dim dLength As Single = 0.0
                    Dim dWidthOfMull As Single = CAMull.Width
                    Dim dHeightOfMull As Single = CAMull.Height
                    ' Any other orientation leaves the length at 0.
                    If CType(CAMull.MullOrientation, MullOrientations).ToString = "Horizontal" Then
                        dLength = dWidthOfMull
                    ElseIf CType(CAMull.MullOrientation, MullOrientations).ToString = "Vertical" Then
                        dLength = dHeightOfMull
                    End If
                    ' CStr turns the Single length into text using the current culture's number
                    ' format.
                    AddNewAssembyInstruction(bom_MullShims, "Mull Length", CStr(dLength))
                    Dim instrType As New MultilevelBomInstruction("Mull Type", CType(CAMull.MullType, MullTypes).ToString())
                    bom_MullShims.Instructions.Add(instrType)
                    Dim instrConnection As New MultilevelBomInstruction("Mull Connection Type", sMatBackEndName)
                    bom_MullShims.Instructions.Add(instrConnection)
                    ' Mull Width is the mull's Value as text. The fractional form below is added
                    ' only when that value is numeric.
                    Dim instrWidth As New MultilevelBomInstruction("Mull Width", CStr(CAMull.Value))
                    bom_MullShims.Instructions.Add(instrWidth)
                    Dim instrOrientation As New MultilevelBomInstruction("Mull Orientation", CType(CAMull.MullOrientation, MullOrientations).ToString)
                    bom_MullShims.Instructions.Add(instrOrientation)
                    Dim instrWidthOption As New MultilevelBomInstruction("Mull Width Option", sMatName)
                    bom_MullShims.Instructions.Add(instrWidthOption)
                    AddNewAssembyInstruction(bom_MullShims, "Mull Visual Indicator", CAMull.VisualIndicator)

                    ' When Value is not numeric this stays empty. The spread cover descriptions
                    ' and part types then begin with a space.
                    Dim sMullWidthForBuild As String = ""
                    ' The width is rounded down to a multiple of 1/64: 1.51 becomes 96/64, that is
                    ' 1 1/2, before the inch mark is appended.
                    If IsNumeric(CAMull.Value) Then
                        Dim instrFractionalWidth As New MultilevelBomInstruction("Mull Width (Fractional Inches)", CStr(CAMull.Value))
                        instrFractionalWidth.Value = GeneralMath.ConvertDecimalToFraction(CAMull.Value, 1 / 64, GeneralMath.RoundDirection.Down) & """"
                        ' A result with nothing before the inch mark is written as 0". A leading
                        ' space is dropped so the value can prefix part descriptions.
                        If instrFractionalWidth.Value.StartsWith("""") Then
                            instrFractionalWidth.Value = "0"""
                        End If
                        If instrFractionalWidth.Value.StartsWith(" ") Then
                            ' Remove(0, 1) drops exactly one character, so only a single leading
                            ' space is removed.
                            instrFractionalWidth.Value = instrFractionalWidth.Value.Remove(0, 1)
                        End If
                        bom_MullShims.Instructions.Add(instrFractionalWidth)
                        sMullWidthForBuild = instrFractionalWidth.Value
                    End If

                    ' A field mull marks its own kit and sets bSpreadInked, which later stamps
                    ' Field Mull Hardware on the group-level parts. Any factory mull processed
                    ' clears bNeedsLooseFieldKit, and the group-level kit instruction is then
                    ' skipped. LooseMull types leave both flags unchanged.
                    If sType = "FieldMull" Then
                        Dim instrLooseFieldMullComponentKit As New MultilevelBomInstruction("Loose Field Mull Kit", "Yes")
                        bom_MullShims.Instructions.Add(instrLooseFieldMullComponentKit)
                        bSpreadInked = True
                    ElseIf sType = "FactoryMull" Then
                        bNeedsLooseFieldKit = False
                    End If
                    ' Covers and all hardware below are added only for field and factory mulls,
                    ' and only when the group has no exterior door or swinging door transom.
                    If CAMull.MullType = MullTypes.FieldMull Or CAMull.MullType = MullTypes.FactoryMull Then
                        If bCAHasExteriorDoor = False And bCAHasSwingingDoorTransom = False Then
                            ' Each cover has quantity 1. MullPartInstructions runs on every part
                            ' before it is added. It gets the common data, the mull, the part, the
                            ' child BOM and the group. Clips, rebar and wood reinforcement also
                            ' pass an extra number (2, 1 and the block count); covers and steel
                            ' reinforcement leave it out.
                            Dim bcas_Interior As New MultilevelBomPart("MullCoverInterior", 1)
                            ' The description joins side, orientation name and exterior color,
                            ' such as Interior Mull Cover Vertical followed by the color.
                            bcas_Interior.Description = "Interior Mull Cover " & CType(CAMull.MullOrientation, MullOrientations).ToString & " " & sField_ExteriorColor
                            MullPartInstructions(Common, CAMull, bcas_Interior, bom_MullShims, CAMullGroup)
                            bom_MullShims.Parts.Add(bcas_Interior)
                            Dim instrWoodMullCover As New MultilevelBomInstruction("Part Type", "Mull Cover Interior " & CType(CAMull.MullOrientation, MullOrientations).ToString)
                            bcas_Interior.Instructions.Add(instrWoodMullCover)
                            ' Spread mull covers carry the fractional mull width in front of the
                            ' description and part type.
                            If sMatBackEndName = "Spread Mull" Then
                                bcas_Interior.Description = sMullWidthForBuild & " Mull Cover Interior " & CType(CAMull.MullOrientation, MullOrientations).ToString & " " & sField_ExteriorColor
                                instrWoodMullCover.Value = sMullWidthForBuild & " " & instrWoodMullCover.Value
                            End If
                            If sType = "FieldMull" Then
                                ' A field mull's interior cover gets a numbered Field Mull
                                ' Wood/Metal instruction. Its exterior cover and all its later
                                ' parts get the plain Field Mull Hardware flag instead.
                                AddNewPartInstruction(bcas_Interior, bom_MullShims, "Field Mull Wood/Metal " & CStr(iLooseMull_Counter_For_This_Mull), "True")
                            End If

                            ' The exterior cover repeats the interior cover's steps, with its own
                            ' description, part type and spread width prefix.
                            Dim bcas_exterior As New MultilevelBomPart("MullCoverExterior", 1)
                            bcas_exterior.Description = "Exterior Mull Cover " & CType(CAMull.MullOrientation, MullOrientations).ToString & " " & sField_ExteriorColor
                            MullPartInstructions(Common, CAMull, bcas_exterior, bom_MullShims, CAMullGroup)
                            bom_MullShims.Parts.Add(bcas_exterior)
                            Dim instrAluminumMullCover As New MultilevelBomInstruction("Part Type", "Mull Cover Exterior " & CType(CAMull.MullOrientation, MullOrientations).ToString)
                            bcas_exterior.Instructions.Add(instrAluminumMullCover)
                            If sMatBackEndName = "Spread Mull" Then
                                bcas_exterior.Description = sMullWidthForBuild & " Mull Cover Exterior " & CType(CAMull.MullOrientation, MullOrientations).ToString & " " & sField_ExteriorColor
                                instrAluminumMullCover.Value = sMullWidthForBuild & " " & instrAluminumMullCover.Value
                            End If
                            If sType = "FieldMull" Then
                                AddNewPartInstruction(bcas_exterior, bom_MullShims, "Field Mull Hardware", "True")
                            End If
                            ' The Windquest 1 1/4" structural choices get clips, rebar, connector
                            ' counts, screws, shims and plugs.
                            If sField_SeriesName = "Windquest Series" And (sMatName = "1 1/4"" Structural Mull Kit" Or sMatName.Contains("1 1/4"" V707 Mull") Or sMatName.Contains("1 1/4"" V707 Kit")) Then
                                'we need to check if all windows are casement or casement bows
                                For AOS As Integer = 0 To Common.Windows.Count - 1
                                    If Common.Windows(AOS).ProductType = ProductTypes.Casement Or Common.Windows(AOS).ProductType = ProductTypes.CasementBow Then
                                        bAllMullsDefault = True
                                    Else
                                        bAllMullsDefault = False
                                    End If
                                Next

                                Dim bcas_MullClips As New MultilevelBomPart("MullClips", 1)
                                bcas_MullClips.Description = "Mull Clips " & CType(CAMull.MullOrientation, MullOrientations).ToString & " " & sField_ExteriorColor
                                MullPartInstructions(Common, CAMull, bcas_MullClips, bom_MullShims, CAMullGroup, 2)
                                bom_MullShims.Parts.Add(bcas_MullClips)
                                Dim instrRebar As New MultilevelBomInstruction("Part Type", "Mull Clip " & CType(CAMull.MullOrientation, MullOrientations).ToString)
                                bcas_MullClips.Instructions.Add(instrRebar)
                                If sType = "FieldMull" Then
                                    AddNewPartInstruction(bcas_MullClips, bom_MullShims, "Field Mull Hardware", "True")
                                End If

                                ' Setting bHasRebar here is what later allows the group connector,
                                ' cap and screw parts to be written for this order.
                                Dim bcas_MullStructuralRebar As New MultilevelBomPart("MullStructuralRebar", 1)
                                bcas_MullStructuralRebar.Description = "Structural Mull Rebar " & CType(CAMull.MullOrientation, MullOrientations).ToString
                                MullPartInstructions(Common, CAMull, bcas_MullStructuralRebar, bom_MullShims, CAMullGroup, 1)
                                bom_MullShims.Parts.Add(bcas_MullStructuralRebar)
                                bHasRebar = True
                                Dim instrRebar114 As New MultilevelBomInstruction("Part Type", "Mull Rebar " & CType(CAMull.MullOrientation, MullOrientations).ToString)
                                bcas_MullStructuralRebar.Instructions.Add(instrRebar114)
                                If sType = "FieldMull" Then
                                    AddNewPartInstruction(bcas_MullStructuralRebar, bom_MullShims, "Field Mull Hardware", "True")
                                End If

                                ' Only the first LooseMull in the group is examined. Within this
                                ' branch CAMull is a field or factory mull, so ConnectorMull stays
                                ' Nothing, and connectors are counted only while no LooseMull has
                                ' been found. bIsLooseMull is not reset per mull, so once set it
                                ' stays set for the rest of the loop.
                                bMullConnectorsFactoryApplied = False
                                Dim ConnectorMull As Mull = Nothing
                                For Each mll As Mull In CAMullGroup.Mulls
                                    If mll.MullType = MullTypes.LooseMull Then
                                        bIsLooseMull = True
                                        If mll Is CAMull Then
                                            ConnectorMull = mll
                                            Exit For
                                        Else
                                            Exit For
                                        End If
                                    End If
                                Next
                                If Not ConnectorMull Is Nothing Then
                                    For Each mll As Mull In Common.Mulls
                                        If mll Is ConnectorMull Then
                                            bMullConnectorsFactoryApplied = True
                                        End If
                                    Next
                                End If

                                Dim bNeedsMullConnectors As Boolean = False
                                If Not ConnectorMull Is Nothing And bIsLooseMull = True Then bNeedsMullConnectors = True
                                If bIsLooseMull = False Then bNeedsMullConnectors = True

                                If bNeedsMullConnectors = True And bConnectorsCounted = False Then
                                    bConnectorsCounted = True
                                    ' Every mull of the group is scanned here, once, at the first
                                    ' mull that reaches this point. The connector, cap and screw
                                    ' counters are emitted only after the mull loop ends. Mulls
                                    ' with no CurrentAnswer are skipped.
                                    For Each loose_mull As Mull In CAMullGroup.Mulls
                                        If loose_mull.CurrentAnswer Is Nothing Then Continue For
                                        ' Each mull's own answer is tested for the offset text, so
                                        ' one group can hold both offset and plain connectors.
                                        Dim mullAnswerValue As String = loose_mull.CurrentAnswer.BackendName


                                        ' A mull end lying on the group box edge (0 or the box
                                        ' width or height) takes one connector, offset when the
                                        ' answer text contains "w/ Offset Connector". An end
                                        ' inside the box takes eight screws and one strap screw
                                        ' instead. The comparisons are exact Single equality, so
                                        ' an end counts as on the edge only when it matches
                                        ' exactly. Example: a horizontal mull from 0 to the box
                                        ' width gives 2 connectors and 2 caps; one from 0 to
                                        ' mid-box gives 1 connector, 1 cap, 8 screws and 1 strap
                                        ' screw.
                                        If CType(loose_mull.MullOrientation, MullOrientations).ToString = "Horizontal" Then
                                            ' dStartX is 0 and is never changed, so the left edge
                                            ' case means StartX is exactly 0.
                                            If loose_mull.StartX = dStartX Then
                                                If mullAnswerValue.Contains("w/ Offset Connector") Then
                                                    iOffsetStrapConnectors += 1
                                                Else

                                                    iStrapConnectors += 1
                                                End If
                                                ' VB names are case-insensitive, so this is the same
                                                ' counter read as iNumberofMullCoverExplosures when
                                                ' the caps are emitted.
                                                iNumberOfMullCoverExplosures += 1
                                            End If
                                            If loose_mull.StartX <> dStartX Then
                                                iNS4 += 8
                                                iNumberOfMullStrapScrews += 1
                                            End If
                                            If loose_mull.EndX = dX Then
                                                If mullAnswerValue.Contains("w/ Offset Connector") Then
                                                    iOffsetStrapConnectors += 1
                                                Else
                                                    iStrapConnectors += 1
                                                End If
                                                iNumberOfMullCoverExplosures += 1
                                            End If
                                            If loose_mull.EndX <> dX Then
                                                iNS4 += 8
                                                iNumberOfMullStrapScrews += 1
                                            End If
                                        ElseIf CType(loose_mull.MullOrientation, MullOrientations).ToString = "Vertical" Then
                                            ' Vertical mulls compare StartY with dStartY, which is
                                            ' 0, and EndY with dY, the box height from
                                            ' CalculateSMGMullBoxHeight.
                                            If loose_mull.StartY = dStartY Then
                                                If mullAnswerValue.Contains("w/ Offset Connector") Then
                                                    iOffsetStrapConnectors += 1
                                                Else
                                                    iStrapConnectors += 1
                                                End If
                                                iNumberOfMullCoverExplosures += 1
                                            End If
                                            If loose_mull.StartY <> dStartY Then
                                                iNS4 += 8
                                                iNumberOfMullStrapScrews += 1
                                            End If
                                            ' The top end of a vertical mull adds a connector but
                                            ' no cap, unlike the other three edge cases.
                                            If loose_mull.EndY = dY Then
                                                If mullAnswerValue.Contains("w/ Offset Connector") Then
                                                    iOffsetStrapConnectors += 1
                                                Else
                                                    iStrapConnectors += 1
                                                End If
                                            End If
                                            If loose_mull.EndY <> dY Then
                                                iNS4 += 8
                                                iNumberOfMullStrapScrews += 1
                                            End If
                                        End If
                                    Next
                                End If

                                dMullScrewAllowance += 0.1
                                ' Only horizontal and vertical mulls count screws. The windows
                                ' above and below a horizontal mull, or left and right of a
                                ' vertical one, each add their own count, so a mull between two
                                ' windows counts both.
                                If CAMull.MullOrientation = MullOrientations.Horizontal Then
                                    For Each CA_TopWindow As AWindow In CAMull.TopWindows
                                        ' The product name from ReturnWindowProductName is matched
                                        ' exactly for Awning and Casement, but by substring for
                                        ' Studio, Transom and Picture. A single window can
                                        ' therefore add to both the screw and the plug totals.
                                        Dim strProdName As String = CustomString("ReturnWindowProductName", Nothing, CA_TopWindow)
                                        If strProdName = "Awning" Or strProdName = "Casement" Then
                                            ' Screws per adjacent window are (side - 12) / 10
                                            ' rounded up, plus 2. The side is the width for
                                            ' horizontal mulls and the height for vertical ones.
                                            ' Example: a window 36 wide gives (36 - 12) / 10 =
                                            ' 2.4, rounded up, then plus 2. Awning and Casement
                                            ' take 2" screws; every other product takes 1-1/4"
                                            ' screws.
                                            dNumberOfMullScrews2 = dNumberOfMullScrews2 + GeneralMath.Round((CA_TopWindow.Width - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        Else
                                            dNumberOfMullScrews114 = dNumberOfMullScrews114 + GeneralMath.Round((CA_TopWindow.Width - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        End If
                                        ' Studio, Transom and Picture windows add the same count
                                        ' again, this time to the mull plugs.
                                        If strProdName.Contains("Studio") Or strProdName.Contains("Transom") Or strProdName.Contains("Picture") Then dNumber_CladdedMullPair = dNumber_CladdedMullPair + GeneralMath.Round((CA_TopWindow.Width - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                    Next
                                    For Each CA_BottomWindow As AWindow In CAMull.BottomWindows
                                        Dim strProdName As String = CustomString("ReturnWindowProductName", Nothing, CA_BottomWindow)
                                        If strProdName = "Awning" Or strProdName = "Casement" Then
                                            dNumberOfMullScrews2 = dNumberOfMullScrews2 + GeneralMath.Round((CA_BottomWindow.Width - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        Else
                                            dNumberOfMullScrews114 = dNumberOfMullScrews114 + GeneralMath.Round((CA_BottomWindow.Width - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        End If
                                        If strProdName.Contains("Studio") Or strProdName.Contains("Transom") Or strProdName.Contains("Picture") Then
                                            dNumber_CladdedMullPair = dNumber_CladdedMullPair + GeneralMath.Round((CA_BottomWindow.Width - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        ElseIf strProdName = "Double Hung" Then
                                            dNumber_CladdedMullPair = dNumber_CladdedMullPair + GeneralMath.Round((CA_BottomWindow.Width - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        End If
                                    Next

                                ElseIf CAMull.MullOrientation = MullOrientations.Vertical Then
                                    ' Vertical mulls measure each neighbour's Height instead of
                                    ' its Width, with the same formula. There is no Double Hung
                                    ' plug case here.
                                    For Each CA_LeftWindow As AWindow In CAMull.LeftWindows
                                        Dim strProdName As String = CustomString("ReturnWindowProductName", Nothing, CA_LeftWindow)
                                        If strProdName = "Awning" Or strProdName = "Casement" Then
                                            dNumberOfMullScrews2 = dNumberOfMullScrews2 + GeneralMath.Round((CA_LeftWindow.Height - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        Else
                                            dNumberOfMullScrews114 = dNumberOfMullScrews114 + GeneralMath.Round((CA_LeftWindow.Height - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        End If
                                        If strProdName.Contains("Studio") Or strProdName.Contains("Transom") Or strProdName.Contains("Picture") Then dNumber_CladdedMullPair = dNumber_CladdedMullPair + GeneralMath.Round((CA_LeftWindow.Height - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                    Next
                                    For Each CA_RightWindow As AWindow In CAMull.RightWindows
                                        Dim strProdName As String = CustomString("ReturnWindowProductName", Nothing, CA_RightWindow)
                                        If strProdName = "Awning" Or strProdName = "Casement" Then
                                            dNumberOfMullScrews2 = dNumberOfMullScrews2 + GeneralMath.Round((CA_RightWindow.Height - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        Else
                                            dNumberOfMullScrews114 = dNumberOfMullScrews114 + GeneralMath.Round((CA_RightWindow.Height - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                        End If
                                        If strProdName.Contains("Studio") Or strProdName.Contains("Transom") Or strProdName.Contains("Picture") Then dNumber_CladdedMullPair = dNumber_CladdedMullPair + GeneralMath.Round((CA_RightWindow.Height - 12) / 10, 1, GeneralMath.RoundDirection.Up) + 2
                                    Next
                                End If

                                ' Shims match the combined screw count, so this must run before
                                ' the screw counters are reset to 0 below. Those resets give each
                                ' mull its own screw, shim and plug counts. The connector and
                                ' strap counters are not reset and carry over between mulls.
                                dMullShims = dNumberOfMullScrews114 + dNumberOfMullScrews2
                                If dMullShims > 0 Then
                                    ' The shim part's quantity and its Quantity instruction both
                                    ' carry the total. A Windquest 1 1/4" mull with no
                                    ' neighbouring windows writes no shims, screws or plugs.
                                    Dim bcas_MullShim As New MultilevelBomPart("MullShims", dMullShims)
                                    bcas_MullShim.Description = "Mull Shims"
                                    ' Each looked-up ID passes the first window, a fixed table
                                    ' key, the series and a part key. The last argument is "-"
                                    ' everywhere except wood reinforcement, which passes the
                                    ' mull's display name.
                                    bcas_MullShim.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "MullShims", "-")
                                    AddNewPartInstruction(bcas_MullShim, bom_MullShims, "Quantity", CStr(dMullShims))
                                    bom_MullShims.Parts.Add(bcas_MullShim)
                                    Dim instrMullShims As New MultilevelBomInstruction("Part Type", "Mull Shim")
                                    bcas_MullShim.Instructions.Add(instrMullShims)
                                    dMullShims = 0
                                    If sType = "FieldMull" Then
                                        AddNewPartInstruction(bcas_MullShim, bom_MullShims, "Field Mull Hardware", "True")
                                    End If
                                End If

                                If dNumber_CladdedMullPair > 0 Then
                                    Dim bcas_MullPlug As New MultilevelBomPart("MullPlugs", dNumber_CladdedMullPair)
                                    bcas_MullPlug.Description = "Mull Plugs " & sField_ExteriorColor
                                    ' Plugs are looked up by their full description, so the
                                    ' exterior color is part of the lookup key. A different color
                                    ' can find a different ID.
                                    bcas_MullPlug.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, bcas_MullPlug.Description, "-")
                                    AddNewPartInstruction(bcas_MullPlug, bom_MullShims, "Quantity", CStr(dNumber_CladdedMullPair))
                                    bom_MullShims.Parts.Add(bcas_MullPlug)
                                    Dim instrMullPlugs As New MultilevelBomInstruction("Part Type", "Mull Plug")
                                    bcas_MullPlug.Instructions.Add(instrMullPlugs)
                                    dNumber_CladdedMullPair = 0
                                    If sType = "FieldMull" Then
                                        AddNewPartInstruction(bcas_MullPlug, bom_MullShims, "Field Mull Hardware", "True")
                                    End If
                                End If

                                ' 1-1/4" screws cover every neighbour that is not Awning or
                                ' Casement. Each screw size is its own part, so a mull bordering
                                ' both kinds writes both.
                                If dNumberOfMullScrews114 > 0 Then
                                    Dim bcasMullScrews114 As New MultilevelBomPart("MullScrew114", dNumberOfMullScrews114)
                                    bcasMullScrews114.Description = "Mull Screw 1-1/4"""
                                    bcasMullScrews114.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "MullScrew114", "-")
                                    AddNewPartInstruction(bcasMullScrews114, bom_MullShims, "Quantity", CStr(dNumberOfMullScrews114))
                                    bom_MullShims.Parts.Add(bcasMullScrews114)
                                    Dim instrMullScrews114 As New MultilevelBomInstruction("Part Type", "Mull Screw")
                                    bcasMullScrews114.Instructions.Add(instrMullScrews114)
                                    dNumberOfMullScrews114 = 0
                                    If sType = "FieldMull" Then
                                        AddNewPartInstruction(bcasMullScrews114, bom_MullShims, "Field Mull Hardware", "True")
                                    End If
                                End If

                                If dNumberOfMullScrews2 > 0 Then
                                    Dim bcasMullScrews2 As New MultilevelBomPart("MullScrew2", dNumberOfMullScrews2)
                                    bcasMullScrews2.Description = "Mull Screw 2"""
                                    bcasMullScrews2.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "MullScrew2", "-")
                                    AddNewPartInstruction(bcasMullScrews2, bom_MullShims, "Quantity", CStr(dNumberOfMullScrews2))
                                    bom_MullShims.Parts.Add(bcasMullScrews2)
                                    Dim instrMullScrews2 As New MultilevelBomInstruction("Part Type", "Mull Screw")
                                    bcasMullScrews2.Instructions.Add(instrMullScrews2)
                                    dNumberOfMullScrews2 = 0
                                    If sType = "FieldMull" Then
                                        AddNewPartInstruction(bcasMullScrews2, bom_MullShims, "Field Mull Hardware", "True")
                                    End If
                                End If
                            End If

                            ' AndAlso skips the name tests for other series. Flush choices add no
                            ' part to this child BOM; they only raise the strap and strap screw
                            ' totals written at group level.
                            If sField_SeriesName = "Windquest Series" AndAlso (sMatName = "Flush - 0""" Or sMatName = "Flush - 0"" Mull Kit") Then
                                bReinforcedInked = True
                                ' Strap screws are four per strap of the running total. Example:
                                ' the first flush mull brings straps to 2 and screws to 8; a
                                ' second brings straps to 4 and screws to 16.
                                iNumberOfStraps += 2
                                iLouverMullCover = iNumberOfStraps * 4
                                If CAMull.MullOrientation = MullOrientations.Horizontal Then
                                    iNS3 += 2
                                Else
                                    iNS3 += 1
                                End If
                            End If

                            ' Latitude choices add straps for Standard Vinyl and 1/2" Reinforced
                            ' Mull, wood reinforcement for the spread sizes, and steel
                            ' reinforcement for reinforced mulls further down.
                            If sField_SeriesName = "Latitude Series" Then
                                If sMatName = "Standard Vinyl" Or sMatName = "1/2"" Reinforced Mull" Then
                                    ' The same running-total rule applies here: two straps for a
                                    ' horizontal mull, one for a vertical.
                                    If CAMull.MullOrientation = MullOrientations.Horizontal Then
                                        iNumberOfStraps += 2
                                    Else
                                        iNumberOfStraps += 1
                                    End If
                                    iLouverMullCover = iNumberOfStraps * 4
                                End If

                                If sMatName = "1 1/2"" Spread" Or sMatName = "3"" Spread" Or sMatName = "6"" Spread" Then
                                    ' A 1 1/2" Spread uses one reinforcement block; 3" and 6" use
                                    ' two. The same count is passed to MullPartInstructions and
                                    ' forced into Quantity below.
                                    Dim dNumBlocks As Single = 1
                                    ' dBuildWidth_Adj becomes the ladder blocks' Part Width. It
                                    ' stays 0 unless one of the cases below sets it.
                                    Dim dBuildWidth_Adj As Single = 0
                                    If sMatName = "3"" Spread" Or sMatName = "6"" Spread" Then
                                        dNumBlocks = 2
                                    End If

                                    Dim bcas_spreadMullBlocks As New MultilevelBomPart("WoodMullReinforcement", dNumBlocks)
                                    Dim acasID_Woodmullreinforcement As String = "WoodMullReinforcement"
                                    Dim std_WoodMullSize As String = ""

                                    ' The jamb base picks the reinforcement size suffix. A jamb
                                    ' base not listed leaves the plain ID, no size and no part
                                    ' width.
                                    Select Case sField_JambBase
                                        Case "1 3/8""", "2 5/8"""
                                            ' Example: a 2 5/8" jamb on a standard line gives the
                                            ' key WoodMullReinforcement258, size 2 5/8" and no
                                            ' part width.
                                            acasID_Woodmullreinforcement += "258"
                                            std_WoodMullSize = "2 5/8"""
                                            ' High performance changes only the 1 1/2" Spread. A
                                            ' 3" or 6" spread on this jamb keeps the plain 2 5/8"
                                            ' size.
                                            If sField_PerformanceLine = "High Performance" And sMatName = "1 1/2"" Spread" Then
                                                acasID_Woodmullreinforcement += "258HP"
                                                std_WoodMullSize = "2 5/8"" HP"
                                                bcas_spreadMullBlocks.ID = "WoodMullReinforcementHP"
                                                dBuildWidth_Adj = 2.375
                                            End If
                                        Case "2""", "3 1/4"""
                                            ' Example: a 2" jamb gives WoodMullReinforcement314
                                            ' and a part width of 3.0625, whatever the spread
                                            ' size.
                                            acasID_Woodmullreinforcement += "314"
                                            std_WoodMullSize = "3 1/4"""
                                            dBuildWidth_Adj = 3.0625
                                        Case "3 5/16""", "4 9/16""", "5 13/16"""
                                            ' Of the three jambs in this case, only 4 9/16"
                                            ' without pocket replacement reaches the 5 13/16"
                                            ' size. A 3 5/16" or 5 13/16" jamb keeps 4 9/16".
                                            acasID_Woodmullreinforcement += "4916"
                                            std_WoodMullSize = "4 9/16"""

                                            ' With a 4 9/16" jamb and no pocket replacement,
                                            ' "4916SP" is appended after "4916" and the size
                                            ' becomes 5 13/16".
                                            If sField_JambBase = "4 9/16""" And bKVWPockReplacement = False Then
                                                acasID_Woodmullreinforcement += "4916SP"
                                                std_WoodMullSize = "5 13/16"""
                                            End If

                                            ' Part width for the ladder blocks is 4.375 for the 4
                                            ' 9/16" size and 5.625 for 5 13/16". It stays 0 when
                                            ' no size matched, and then no Part Width is written.
                                            If std_WoodMullSize = "3 5/16""" Or std_WoodMullSize = "4 9/16""" Then dBuildWidth_Adj = 4.375
                                            If std_WoodMullSize = "5 13/16""" Then dBuildWidth_Adj = 5.625
                                    End Select

                                    bcas_spreadMullBlocks.Description = "Wood Mull Reinforcement " & std_WoodMullSize & " " & CType(CAMull.MullOrientation, MullOrientations).ToString
                                    MullPartInstructions(Common, CAMull, bcas_spreadMullBlocks, bom_MullShims, CAMullGroup, dNumBlocks)
                                    ' This lookup replaces any ID set above, including
                                    ' WoodMullReinforcementHP.
                                    bcas_spreadMullBlocks.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, acasID_Woodmullreinforcement, sMatName)
                                    ' When MullPartInstructions left a numeric Quantity, it is
                                    ' forced to the block count.
                                    If bcas_spreadMullBlocks.Instructions("Quantity") IsNot Nothing Then
                                        If IsNumeric(bcas_spreadMullBlocks.Instructions("Quantity").Value) Then
                                            ' Under Option Strict Off the Single block count is
                                            ' stored into the instruction value without an
                                            ' explicit conversion.
                                            bcas_spreadMullBlocks.Instructions("Quantity").value = dNumBlocks
                                        End If
                                    End If
                                    bom_MullShims.Parts.Add(bcas_spreadMullBlocks)


                                    ' Add Instruction
                                    Dim instrSpreadMullReinforcement As New MultilevelBomInstruction("Part Type", "Wood Mull Reinforcement")
                                    bcas_spreadMullBlocks.Instructions.Add(instrSpreadMullReinforcement)
                                    If sType = "FieldMull" Then
                                        AddNewPartInstruction(bcas_spreadMullBlocks, bom_MullShims, "Field Mull Hardware", "True")
                                    End If

                                    ' The build width takes 1/32 off each side: a mull value of
                                    ' 3.0 gives 2.9375.
                                    Dim dBuildWidth As Single = CAMull.Value - (2 * 0.03125)
                                    ' Build Width is written on the reinforcement part itself,
                                    ' from the mull Value, even when the jamb matched no case.
                                    AddNewPartInstruction(bcas_spreadMullBlocks, bom_MullShims, "Build Width", CStr(dBuildWidth))

                                    If sMatName = "3"" Spread" Or sMatName = "6"" Spread" Then


                                        ' Ladder blocks share the reinforcement's ID. Quantity is
                                        ' one block per 10 of cut length, rounded up. A missing or
                                        ' non-numeric Cut Length gives 0 blocks.
                                        Dim bcas_spreadBlocks As New MultilevelBomPart(bcas_spreadMullBlocks.ID, 1)
                                        ' The description starts with the mull choice, such as 3"
                                        ' Spread Mull Ladder Blocks.
                                        bcas_spreadBlocks.Description = sMatName & " Mull Ladder Blocks"
                                        Dim dCutLength As Single = 0
                                        ' The lower-case instructions and value name the same
                                        ' members used elsewhere, since VB names are
                                        ' case-insensitive. The read value is converted to Single
                                        ' implicitly.
                                        If bcas_spreadMullBlocks.instructions("Cut Length") IsNot Nothing Then
                                            If IsNumeric(bcas_spreadMullBlocks.instructions("Cut Length").value) Then
                                                dCutLength = bcas_spreadMullBlocks.instructions("Cut Length").value
                                            End If
                                        End If
                                        ' A zero cut length still adds the blocks part, with a
                                        ' Quantity of 0.
                                        Dim Quantity As Single = GeneralMath.Round(dCutLength / 10, 1, GeneralMath.RoundDirection.Up)
                                        AddBomPartInstruction(bcas_spreadBlocks, bom_MullShims, "Quantity", CStr(Quantity))

                                        ' Each block is cut to 1.4375 for the 3" spread and 4.4375
                                        ' for the 6" spread. The enclosing test ensures one of the
                                        ' two applies.
                                        Dim dLengthofPiece As Single = 0
                                        If sMatName = "3"" Spread" Then
                                            dLengthofPiece = 1.4375
                                        End If
                                        If sMatName = "6"" Spread" Then
                                            dLengthofPiece = 4.4375
                                        End If
                                        AddNewPartInstruction(bcas_spreadBlocks, bom_MullShims, "Cut Length", CStr(dLengthofPiece))
                                        If dBuildWidth_Adj > 0 Then
                                            AddNewPartInstruction(bcas_spreadBlocks, bom_MullShims, "Part Width", CStr(dBuildWidth_Adj))
                                        End If
                                        If sType = "FieldMull" Then
                                            AddNewPartInstruction(bcas_spreadBlocks, bom_MullShims, "Field Mull Hardware", "True")
                                        End If

                                        ' The stock Part Length is read back from the
                                        ' reinforcement part, so this step depends on
                                        ' MullPartInstructions having written it there. Without a
                                        ' numeric value, the blocks get no Part Length and their
                                        ' Value is not set here.
                                        If bcas_spreadMullBlocks.instructions("Part Length") IsNot Nothing Then
                                            If IsNumeric(bcas_spreadMullBlocks.instructions("Part Length").value) Then
                                                ' The part value is the share of stock used: block
                                                ' length times count, divided by the stock Part
                                                ' Length. Example: 4 blocks of 1.4375 make 5.75,
                                                ' which is then divided by the stock length.
                                                Dim dPartLength As Single = (dLengthofPiece * Quantity) / bcas_spreadMullBlocks.instructions("Part Length").value
                                                ' Value on the blocks part becomes this share of
                                                ' stock, not a count; the count travels in Quantity.
                                                bcas_spreadBlocks.Value = dPartLength
                                                AddNewPartInstruction(bcas_spreadBlocks, bom_MullShims, "Part Length", CStr(bcas_spreadMullBlocks.instructions("Part Length").value))
                                            End If
                                        End If

                                        AddNewPartInstruction(bcas_spreadBlocks, bom_MullShims, "Part Type", "Spread Mull Blocks")
                                        bom_MullShims.Parts.Add(bcas_spreadBlocks)
                                    End If

                                    If CType(CAMull.MullOrientation, MullOrientations).ToString = "Horizontal" Then
                                        iSpreadStrapScrews += 2
                                    Else
                                        iSpreadStrapScrews += 1
                                    End If
                                    If bcas_spreadMullBlocks.Instructions("Cut Length") IsNot Nothing Then
                                        If IsNumeric(bcas_spreadMullBlocks.Instructions("Cut Length").Value) Then
                                            ' Straps are two per 12 of cut length, rounded up. A
                                            ' cut length of 48 gives 48 / 12 * 2 = 8.
                                            Dim dStrapLength As Single = bcas_spreadMullBlocks.Instructions("Cut Length").Value / 12 * 2
                                            dStrapLength = GeneralMath.Round(dStrapLength, 1, GeneralMath.RoundDirection.Up)
                                            iNumberOfMullStraps += dStrapLength
                                        End If
                                    End If
                                    If sMatName = "1 1/2"" Spread" Then
                                        iSpreadNS4 += 2
                                        dSpreadMullScrews114 += 1 * 6
                                    ElseIf sMatName = "3"" Spread" Or sMatName = "6"" Spread" Then
                                        iSpreadNS4 += (1 * 2) * 2
                                        dSpreadMullScrews114 += (1 * 2) * 4
                                        iNumberOfMullScrews2 += 1 * 2 * 2
                                    End If
                                End If

                                Dim bHasFrancisSeriesSlidingDoors As Boolean = False
                                ' Any sliding door in the group moves a 3 5/16" or 4 9/16" jamb to
                                ' the "5" steel ID.
                                For Each Wndw As AWindow In CAMullGroup.WIDs
                                    If CC_IsSlidingDoor(Wndw) Then
                                        bHasFrancisSeriesSlidingDoors = True
                                    End If
                                Next

                                ' This is still inside the Latitude branch. Either the display
                                ' name or the option's backend name selects steel reinforcement.
                                If sMatName = "1/2"" Reinforced Mull" Or sMatBackEndName = "Reinforced Mull" Then
                                    Dim bcas_SteelReinforcement As New MultilevelBomPart("SteelMullReinforcement", 1)
                                    bcas_SteelReinforcement.Description = "Steel Mull Reinforcement " & CType(CAMull.MullOrientation, MullOrientations).ToString
                                    Dim csSteelID As String = "SteelMullReinforcement"

                                    ' A jamb base not listed leaves the plain
                                    ' SteelMullReinforcement key.
                                    Select Case sField_JambBase
                                        Case "1 3/8""", "2 5/8"""
                                            csSteelID += "258"
                                        Case "2""", "3 1/4"""
                                            csSteelID += "314"
                                        Case "3 5/16""", "4 9/16"""
                                            ' Example: a 4 9/16" jamb gives
                                            ' SteelMullReinforcement4916 with no sliding door and
                                            ' SteelMullReinforcement5 with one. A 5 13/16" jamb
                                            ' always gives the 5 key.
                                            If bHasFrancisSeriesSlidingDoors = False Then
                                                csSteelID += "4916"
                                            Else : csSteelID += "5"
                                            End If
                                        Case "5 13/16"""
                                            csSteelID += "5"
                                    End Select

                                    MullPartInstructions(Common, CAMull, bcas_SteelReinforcement, bom_MullShims, CAMullGroup)
                                    ' The lookup runs after MullPartInstructions, so the ID set
                                    ' here is the one the part keeps.
                                    bcas_SteelReinforcement.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, csSteelID, "-")
                                    bom_MullShims.Parts.Add(bcas_SteelReinforcement)

                                    ' Add Instruction
                                    Dim instrRebar As New MultilevelBomInstruction("Part Type", "Steel Mull Reinforcement")
                                    bcas_SteelReinforcement.Instructions.Add(instrRebar)

                                    ' The tie plate kit always goes with steel reinforcement,
                                    ' since the flag is set just above.
                                    bHasTiePlate = True
                                    If sType = "FieldMull" Then
                                        AddNewPartInstruction(bcas_SteelReinforcement, bom_MullShims, "Field Mull Hardware", "True")
                                    End If

                                    If bHasTiePlate = True Then
                                        Dim bcas_SteelMullTiePlateKit As New MultilevelBomPart("SteelMullTiePlateKit", 1)
                                        bcas_SteelMullTiePlateKit.Description = "Steel Mull Tie Plate Kit"
                                        bcas_SteelMullTiePlateKit.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "SteelMullTiePlateKit", "-")
                                        AddNewPartInstruction(bcas_SteelMullTiePlateKit, bom_CAMulls, "Quantity", CStr(1))
                                        bom_MullShims.Parts.Add(bcas_SteelMullTiePlateKit)
                                        Dim instrSteelMullTiePlateKit As New MultilevelBomInstruction("Part Type", "Mull Tie Plate Kit")
                                        bcas_SteelMullTiePlateKit.Instructions.Add(instrSteelMullTiePlateKit)
                                        If sType = "FieldMull" Then
                                            AddNewPartInstruction(bcas_SteelMullTiePlateKit, bom_MullShims, "Field Mull Hardware", "True")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                iMarker += 1
            Next
            ' The group-level kit instruction is added unless a factory mull was processed.
            If bNeedsLooseFieldKit = True Then
                ' Add Instruction
                Dim instrLooseFieldMullComponentKint As New MultilevelBomInstruction("Loose Field Mull Kit", "Yes")
                ' The kit instruction goes on the group BOM itself, not on a child. Setting
                ' bSpreadInked here also stamps Field Mull Hardware on every group part written
                ' below.
                bom_CAMulls.Instructions.Add(instrLooseFieldMullComponentKint)
                bSpreadInked = True
            End If


            ' All group-level parts that follow are written only for Windquest.
            If sField_SeriesName = "Windquest Series" Then
                ' Connectors, caps and connector screws are emitted only when some mull took
                ' structural rebar. The straps below are not gated by this.
                If bHasRebar = True Then
                    ' The group-wide totals are emitted once, tagged "Mull Connectors n" with the
                    ' loose-mull counter of the first mull in aryLooseMulls. When the list is
                    ' empty nothing is emitted, even if counts exist.
                    For Each CAMulls As Mull In aryLooseMulls
                        Dim iLooseMullCounter As Integer = BOM_GetLooseMullCounter(CAMullGroup, CAMulls)
                        If iStrapConnectors > 0 Then
                            ' Plain connectors count the edge ends whose answer lacks the offset
                            ' text. The offset part below counts those that have it.
                            Dim bcas_mullStrapConnectors As New MultilevelBomPart("MullConnectors", iStrapConnectors)
                            bcas_mullStrapConnectors.Description = "Mull Connectors"
                            bcas_mullStrapConnectors.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "MullConnectors", "-")
                            AddNewPartInstruction(bcas_mullStrapConnectors, bom_CAMulls, "Quantity", CStr(iStrapConnectors))
                            bom_CAMulls.Parts.Add(bcas_mullStrapConnectors)
                            Dim instrMullStrapConnectors As New MultilevelBomInstruction("Part Type", "Mull Connector")
                            bcas_mullStrapConnectors.Instructions.Add(instrMullStrapConnectors)
                            Dim instrLooseMullVinylStrapConnectors As New MultilevelBomInstruction("Loose Mull Connectors", "Yes")
                            bcas_mullStrapConnectors.Instructions.Add(instrLooseMullVinylStrapConnectors)
                            Dim instrMullVinylStrapConnectors As New MultilevelBomInstruction("Mull Connectors " & iLooseMullCounter, "Yes")
                            bcas_mullStrapConnectors.Instructions.Add(instrMullVinylStrapConnectors)
                            If bSpreadInked = True Then
                                AddNewPartInstruction(bcas_mullStrapConnectors, bom_CAMulls, "Field Mull Hardware", "True")
                            End If

                        End If

                        If iOffsetStrapConnectors > 0 Then
                            Dim bcas_mullOffsetStrapConnectors As New MultilevelBomPart("OffsetMullConnectors", iOffsetStrapConnectors)
                            bcas_mullOffsetStrapConnectors.Description = "Offset Mull Connectors"
                            ' Unlike the other parts, the lookup key here is the part's own ID,
                            ' read back before it is replaced.
                            bcas_mullOffsetStrapConnectors.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, bcas_mullOffsetStrapConnectors.ID, "-")
                            AddNewPartInstruction(bcas_mullOffsetStrapConnectors, bom_CAMulls, "Quantity", CStr(iOffsetStrapConnectors))
                            bom_CAMulls.Parts.Add(bcas_mullOffsetStrapConnectors)
                            Dim instrMullStrapConnectors As New MultilevelBomInstruction("Part Type", "Mull Connector")
                            bcas_mullOffsetStrapConnectors.Instructions.Add(instrMullStrapConnectors)
                            Dim instrLooseMullStrapConnectors As New MultilevelBomInstruction("Loose Mull Connectors", "Yes")
                            bcas_mullOffsetStrapConnectors.Instructions.Add(instrLooseMullStrapConnectors)
                            Dim instrMullStrapConnectorCounter As New MultilevelBomInstruction("Mull Connectors " & iLooseMullCounter, "Yes")
                            bcas_mullOffsetStrapConnectors.Instructions.Add(instrMullStrapConnectorCounter)
                            If bSpreadInked = True Then
                                AddNewPartInstruction(bcas_mullOffsetStrapConnectors, bom_CAMulls, "Field Mull Hardware", "True")
                            End If
                        End If


                        ' Caps are added only when the group qualifies for glazing components:
                        ' Windquest, no pocket replacement, and no casing or "No Casing".
                        If bHasMullCoverGlazingComponents = True And iNumberofMullCoverExplosures > 0 Then
                            ' Each cap part carries a fixed Cut Length and Part Length along with
                            ' its quantity, and is tagged as a loose mullion cap.
                            Dim bcasMullCaps As New MultilevelBomPart("MullionCaps", iNumberofMullCoverExplosures)
                            bcasMullCaps.Description = "Mullion Caps " & sField_ExteriorColor
                            bcasMullCaps.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, bcasMullCaps.Description, "-")
                            AddNewPartInstruction(bcasMullCaps, bom_CAMulls, "Quantity", CStr(iNumberofMullCoverExplosures))
                            AddNewPartInstruction(bcasMullCaps, bom_CAMulls, "Cut Length", CStr(6))
                            AddNewPartInstruction(bcasMullCaps, bom_CAMulls, "Part Length", CStr(183))
                            ' The coating color is stamped only when the coating is Yes and the
                            ' color is neither None nor blank.
                            If (sField_PaintOrClad = "Yes" And (sField_PaintOrCladColor <> "None")) And (sField_PaintOrCladColor <> "") Then
                                AddNewPartInstruction(bcasMullCaps, bom_CAMulls, "Exterior Coating Color", sField_PaintOrCladColor)
                            End If
                            bom_CAMulls.Parts.Add(bcasMullCaps)
                            Dim instrMotecMullCover As New MultilevelBomInstruction("Part Type", "Mullion Cap")

                            bcasMullCaps.Instructions.Add(instrMotecMullCover)
                            Dim instrLooseMulllionCaps As New MultilevelBomInstruction("Loose Mullion Cap", "Yes")
                            bcasMullCaps.Instructions.Add(instrLooseMulllionCaps)
                            Dim instrMulllionCapCounters As New MultilevelBomInstruction("Mull Connectors " & iLooseMullCounter, "Yes")
                            bcasMullCaps.Instructions.Add(instrMulllionCapCounters)
                            If bSpreadInked = True Then
                                AddNewPartInstruction(bcasMullCaps, bom_CAMulls, "Field Mull Hardware", "True")
                            End If
                        End If

                        ' The interior-end count is emitted as a second MullConnectors part, next
                        ' to the edge connectors.
                        If iNumberOfMullStrapScrews > 0 Then
                            ' This part uses the same MullConnectors key, description and Part
                            ' Type as the edge connectors, so the two parts differ only in
                            ' quantity.
                            Dim bcasMullScrews2 As New MultilevelBomPart("MullConnectors", iNumberOfMullStrapScrews)
                            bcasMullScrews2.Description = "Mull Connectors"
                            bcasMullScrews2.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "MullConnectors", "-")
                            AddNewPartInstruction(bcasMullScrews2, bom_CAMulls, "Quantity", CStr(iNumberOfMullStrapScrews))
                            bom_CAMulls.Parts.Add(bcasMullScrews2)

                            Dim instrMullWinquestConnectors As New MultilevelBomInstruction("Part Type", "Mull Connector")
                            bcasMullScrews2.Instructions.Add(instrMullWinquestConnectors)
                            Dim instrLooseMullStrapConnectors As New MultilevelBomInstruction("Loose Mull Connectors", "Yes")
                            bcasMullScrews2.Instructions.Add(instrLooseMullStrapConnectors)
                            Dim instrMullConnectorCounters As New MultilevelBomInstruction("Mull Connectors " & iLooseMullCounter, "Yes")
                            bcasMullScrews2.Instructions.Add(instrMullConnectorCounters)
                            If bSpreadInked = True Then
                                AddNewPartInstruction(bcasMullScrews2, bom_CAMulls, "Field Mull Hardware", "True")
                            End If
                        End If


                        ' The quantity is eight per interior end, summed over the group. Part Type
                        ' is added through AddNewPartInstruction, not as a direct instruction.
                        If iNS4 > 0 Then
                            Dim bcasMullScrews58 As New MultilevelBomPart("MullScrew58", iNS4)
                            bcasMullScrews58.Description = "Mull Screw 5/8"""
                            bcasMullScrews58.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "MullScrew58", "-")
                            AddNewPartInstruction(bcasMullScrews58, bom_CAMulls, "Quantity", CStr(iNS4))
                            bom_CAMulls.Parts.Add(bcasMullScrews58)
                            AddNewPartInstruction(bcasMullScrews58, bom_CAMulls, "Part Type", "Mull Screw")
                            Dim instrLooseMullVinylMullGridKit As New MultilevelBomInstruction("Loose Mull Connectors", "Yes")
                            bcasMullScrews58.Instructions.Add(instrLooseMullVinylMullGridKit)
                            Dim instrMullters As New MultilevelBomInstruction("Mull Connectors " & iLooseMullCounter, "Yes")
                            bcasMullScrews58.Instructions.Add(instrMullters)
                            If bSpreadInked = True Then
                                AddNewPartInstruction(bcasMullScrews58, bom_CAMulls, "Field Mull Hardware", "True")
                            End If
                        End If
                        Exit For
                    Next
                End If

                ' Straps are written whenever the running strap count is above zero, even when no
                ' rebar was taken.
                If iNumberOfStraps > 0 Then
                    Dim bcasMullStraps As New MultilevelBomPart("MullStrap", iNumberOfStraps)
                    bcasMullStraps.Description = "Mull Strap"
                    bcasMullStraps.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "MullStrap", "-")
                    AddNewPartInstruction(bcasMullStraps, bom_CAMulls, "Quantity", CStr(iNumberOfStraps))
                    bom_CAMulls.Parts.Add(bcasMullStraps)
                    Dim instrMullScrews58 As New MultilevelBomInstruction("Part Type", "Mull Strap")
                    bcasMullStraps.Instructions.Add(instrMullScrews58)

                    ' The strap screw quantity is the running total built at four per strap.
                    Dim bcasMullStrapScrews As New MultilevelBomPart("MullStrap", iLouverMullCover)
                    bcasMullStrapScrews.Description = "Mull Strap Screw"
                    bcasMullStrapScrews.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sField_SeriesName, "MullStrapScrew", "-")
                    AddNewPartInstruction(bcasMullStrapScrews, bom_CAMulls, "Quantity", CStr(iLouverMullCover))
                    bom_CAMulls.Parts.Add(bcasMullStrapScrews)
                    Dim instrMullStrapScrews As New MultilevelBomInstruction("Part Type", "Mull Screw")
                    bcasMullStrapScrews.Instructions.Add(instrMullStrapScrews)
                    ' Both strap parts get the Field Mull Hardware flag together.
                    If bSpreadInked = True Then
                        AddNewPartInstruction(bcasMullStraps, bom_CAMulls, "Field Mull Hardware", "True")
                        AddNewPartInstruction(bcasMullStrapScrews, bom_CAMulls, "Field Mull Hardware", "True")
                    End If
                End If
            End If

            If sField_SeriesName = "Latitude Series" Then

            End If

            ' Only a sub-BOM with a non-zero Count is added to the order and given assembly
            ' instructions.
            If bom_CAMulls.Count > 0 Then
                Common.MultiLevelBOM.Add(bom_CAMulls)
                ' Assembly instructions are added only after the BOM is in the order list, and
                ' only when it was added.
                AddMullAssemblyInstructions(Common, bom_CAMulls)
            End If

        End If
        ' The drip cap check runs even when the group has no mulls. Caps are added once, at the
        ' first window that needs them, and never when the group holds an exterior door or a
        ' swinging door transom.
        Dim bDisplayDripCaps As Boolean = False
        Dim iGIND As Integer
        ' Every window of the group is checked, including windows whose mulls went to another
        ' window's BOM.
        For iGIND = 0 To CAMullGroup.WIDs.Count - 1

            If CC_IsVinylDripCapNeeded(CAMullGroup.WIDs(iGIND)) Then
                ' Check to see if it is an exterior door 
                If bCAHasExteriorDoor = False And bCAHasSwingingDoorTransom = False Then
                    bDisplayDripCaps = True
                    Exit For
                End If
            End If
        Next
        If bDisplayDripCaps = True Then
            ' The window that qualified is not passed on; VinylAddDripCapParts receives only
            ' Common.
            VinylAddDripCapParts(Common)
        End If
    End Sub
    
End Class
