' Builds one child bill of materials for each selected mull of the first window's sub-mull group
' and collects them under a Mull Components node in Common. It first reads the casing, trim, model
' and colour answers once and derives the cover, cap and interior colour strings. It then picks
' mulls by type and by membership in Common.Mulls, writes header instructions for each one and
' adds parts by joint type. Every part lookup receives one instruction list that only grows, and
' most parts are followed by CreatePartGeoBom_CombineGeoBomParts. After the loop come the
' group-level kit and the assembly instructions, and the drip cap is added last.
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary
#Region "Vinyl Detail Wiki Logic"
    ''' <summary>
    ''' Builds the Mull Components BOM for the selected mulls of the first window's sub-mull group.
    ''' Each mull gets one child BOM, and its covers, claddings, reinforcements, brackets,
    ''' fasteners, anchors, straps and caps are chosen by joint type, product family, Forgent
    ''' generation and the casing and trim answers. The drip cap is handled once at the end.
    ''' </summary>
    Public Sub VinylMullComponentGeoBom_ForgentSeries(ByVal Common As AVSACommon)
        ' The sub-mull group is found from the first window only, and every answer below is also
        ' read from that window or its parent wrapping. Every mull selected in this call is
        ' therefore built with that one window's configuration.
        Dim windowSMG As SubMullGroup = GetSMGFromWindow(Common.Windows.Item(0))
        ' Leaves unless the first window is in the Forgent Series or is an FSC sliding door or
        ' sliding door transom. Both tests must fail for the method to exit.
        If Not Common.Windows(0).SeriesName.ToString = "Forgent Series" And Not (CC_IsFSCSlidingDoor(Common.Windows(0)) Or CC_IsFSCSlidingDoorTransom(Common.Windows(0))) Then Exit Sub
        ' Starts False, so any window that fails the Forgent 2.0 test takes the older profiles and
        ' deductions.
        Dim Forgent2_0 As Boolean = False
        ' Forgent 2.0 switches several profiles and most of the length deductions below.
        If CC_IsForgent2_0(Common.Windows(0)) Then Forgent2_0 = True
        ' The casing questions are read from the first window's parent wrapping under the
        ' Casing-Jambs-Trim section. The Model, Performance and Species questions are read from
        ' the window itself.
        Dim casingWrap As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim jtrimName As String = "Casing-Jambs-Trim"
        'Question Name
        Dim JambBaseQuestionName As String = "Jamb Base"
        'flag for current value
        Dim JambBaseQuestionCurrentValue As Boolean = False
        ' The Boolean passed as the fourth argument is False for Jamb Base and Jamb Depth and True
        ' for every other question read here.
        Dim JambBaseQuestionAnswer As String = GetQuestionCurrentBackEndValue(casingWrap, jtrimName, JambBaseQuestionName, JambBaseQuestionCurrentValue)
        ' JambBase is used only in the anchor length test of the reinforced joint, where it is
        ' compared with the converted jamb depth.
        Dim JambBase As Single = CommonConstants.Frac2Num(JambBaseQuestionAnswer)
        Dim casingWrap_JambDepth As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim jtrimName_JambDepth As String = "Casing-Jambs-Trim"
        Dim jamb1QuestionName_JambDepth As String = "Jamb Depth"
        Dim jamb1QuestionCurrentValue_JambDepth As Boolean = False
        ' The anchor step keeps this answer as text because it first compares it with "Other" and
        ' may replace it. It converts the string again at that point rather than using jambDepth.
        Dim jamb1QuestionAnswer_JambDepth As String = GetQuestionCurrentBackEndValue(casingWrap_JambDepth, jtrimName_JambDepth, jamb1QuestionName_JambDepth, jamb1QuestionCurrentValue_JambDepth)
        Dim jambDepth As Single = CommonConstants.Frac2Num(jamb1QuestionAnswer_JambDepth)
        Dim casingWrap_jamb2Depth As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim jtrimName_jamb2Depth As String = "Casing-Jambs-Trim"
        'Question Name
        Dim jamb2QuestionName_jamb2Depth As String = "Other Jamb Depth"
        'flag for current value
        Dim jamb2QuestionCurrentValue_jamb2Depth As Boolean = True
        ' The Other Jamb Depth answer is used only when the Jamb Depth answer is "Other".
        Dim jamb2QuestionAnswer_jamdepth2 As String = GetQuestionCurrentBackEndValue(casingWrap_jamb2Depth, jtrimName_jamb2Depth, jamb2QuestionName_jamb2Depth, jamb2QuestionCurrentValue_jamb2Depth)
        Dim casingWrap_Trim As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim jtrimName_Trim As String = "Casing-Jambs-Trim"
        ' Installation Prep: a non-empty answer without "Drill" adds anchors to reinforced mulls,
        ' and "Drill" on a direct set changes the strap and its screw count.
        Dim jamb1QuestionName_Trim As String = "Installation Prep"
        Dim jamb1QuestionCurrentValue_Trim As Boolean = True
        ' An empty answer fails the non-empty test in the anchor step, so it never triggers
        ' anchors on its own. It also never matches "Drill" in the strap choice.
        Dim jamb1QuestionAnswer_Trim As String = GetQuestionCurrentBackEndValue(casingWrap_Trim, jtrimName_Trim, jamb1QuestionName_Trim, jamb1QuestionCurrentValue_Trim)
        Dim casingWrap_Trim2 As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim jtrimName_Trim2 As String = "Casing-Jambs-Trim"
        ' Prep for Installation: "Remove Fin" drops all mull caps, and an answer containing "No"
        ' adds the anchors for reinforced mulls.
        Dim jamb1QuestionName_Trim2 As String = "Prep for Installation"
        Dim jamb1QuestionCurrentValue_Trim2 As Boolean = True
        ' An empty answer contains neither "Remove Fin" nor "No". In that case caps are counted
        ' normally and anchors depend only on the Installation Prep answer.
        Dim jamb1QuestionAnswer_Trim2 As String = GetQuestionCurrentBackEndValue(casingWrap_Trim2, jtrimName_Trim2, jamb1QuestionName_Trim2, jamb1QuestionCurrentValue_Trim2)
        Dim casingWrap_Trim3 As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim jtrimName_Trim3 As String = "Casing-Jambs-Trim"
        Dim jamb1QuestionName_Trim3 As String = "Exterior Casing/Accessories"
        Dim jamb1QuestionCurrentValue_Trim3 As Boolean = True
        Dim jamb1QuestionAnswer_Trim3 As String = GetQuestionCurrentBackEndValue(casingWrap_Trim3, jtrimName_Trim3, jamb1QuestionName_Trim3, jamb1QuestionCurrentValue_Trim3)
        Dim casingWrap_Trim4 As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim jtrimName_Trim4 As String = "Casing-Jambs-Trim"
        ' Drip Cap: any answer containing "Yes" lowers the cap count on horizontal mulls, and "Yes
        ' (Head Only)" also adds the drip cap at the end.
        Dim jamb1QuestionName_Trim4 As String = "Drip Cap"
        Dim jamb1QuestionCurrentValue_Trim4 As Boolean = True
        ' An empty answer adds no drip cap and never lowers a cap count.
        Dim jamb1QuestionAnswer_Trim4 As String = GetQuestionCurrentBackEndValue(casingWrap_Trim4, jtrimName_Trim4, jamb1QuestionName_Trim4, jamb1QuestionCurrentValue_Trim4)
        Dim PerformanceLevel As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Performance", "Performance", True)

        ' The exterior description supplies the base colour, the finish and the exterior colour.
        ' The interior description supplies only the interior colour. These four strings feed the
        ' interior mull cover, cap and exterior cover colours built below.
        Dim ExtColorDescription As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Exterior", True)
        Dim IntColorDescription As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Interior", True)
        Dim strFrameColor As String = ExtColorDescription.BaseColor
        Dim strFrameFinish As String = ExtColorDescription.Finish
        Dim strFrameExtColor As String = ExtColorDescription.Color
        Dim strFrameIntColor As String = IntColorDescription.Color

        ' The product-family flags are computed once from the first window. Several can be true at
        ' once, and the branches below test casement and awning before hung and slider, so the
        ' first family that matches wins.
        Dim blnIsCasement As Boolean = CC_IsCasement(Common.Windows(0))
        Dim blnIsAwning As Boolean = CC_IsAwning(Common.Windows(0))
        Dim blnIsDoubleHung As Boolean = CC_IsDoubleHung(Common.Windows(0))
        ' The slider flag comes from the Forgent sliding-window test. It is separate from the FSC
        ' sliding-door tests used for the exit check and the flush joint.
        Dim blnIsSlider As Boolean = CC_IsForgentSlidingWindow(Common.Windows(0))
        Dim blnIsForgentCasementAwningDirectSet As Boolean = CC_IsForgentCasementAwningDirectSet(Common.Windows(0))
        ' The direct-set flags join the casement and hung family tests, and they also select the
        ' last reinforcement screw branch in the impact joint.
        Dim blnIsForgentHungDirectSet As Boolean = CC_IsForgentDoubleHungDirectSet(Common.Windows(0))

        ' The product name is matched exactly against "Casement/Awning Picture Sash Set" and
        ' "Double Hung Studio Sash Set", and searched for "Direct Set".
        Dim strProductName As String = CustomString("ReturnWindowProductName", Nothing, Common.Windows(0))

        ' These holders are shared across all parts and mulls and are overwritten step by step. A
        ' branch that does not set one keeps the value left by the previous part.
        Dim strMullCoverSupportDescriptioHolder As String = ""
        Dim MullPost_Forgent_Length As Single = 0.0
        ' Holds whichever count the current step needs: receptors, reinforcement screws or
        ' stiffener screws. Each of those steps reassigns it before using it.
        Dim numRecieverParts As Single = 0.0
        Dim strPartDescriptionHolder As String = ""
        ' This colour string is written in a different format at each step. It is two-part for the
        ' flush and impact exterior covers, three-part for the reinforced exterior cover, and an
        ' interior-plus-base form for the sliding door interior part.
        Dim stringProductMatValue As String = ""
        ' A single list shared by every part of every mull in this method, and the method only
        ' ever adds to it. Each CreatePartByLookup call receives the list after the instructions
        ' for its part have been appended.
        Dim partsListForMullBom As New MultilevelBomInstructionList
        ' This product code goes to most part lookups. Anchors, straps and their screws pass an
        ' empty code instead.
        Dim strWindowBOMProductCode As String = CustomString("ReturnProductSequenceCodeFrame", Common.Windows(0).ParentCommon, Common.Windows(0))

        Dim SpeciesQuestionCurrentBackEndAnswer As String = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Species-Finish-Color", "Species", True)

        ' The same interior description is looked up twice more here. Its colour is also used
        ' alone in the sliding door interior part.
        Dim strColorForMullReinforcement As String = GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Interior", True).Color
        Dim strFinishForMullReinforcement As String = GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Interior", True).Finish
        ' Interior colour and finish joined by a space. Every wood part below uses it as its
        ' colour.
        Dim strSpeciesIntColorForgent As String = strColorForMullReinforcement & " " & strFinishForMullReinforcement

        ' The Model question is read from the window itself under the Unit section, not from the
        ' parent wrapping like the casing questions.
        Dim jtrimName_Trim5 As String = "Unit"
        Dim jamb1QuestionName_Trim5 As String = "Model"
        Dim jamb1QuestionCurrentValue_Trim5 As Boolean = True
        ' The Model answer decides whether wood casing and cladding parts are added. Most joint
        ' types test whether it contains "Glastra/Wood".
        Dim jamb1QuestionAnswer_Trim5 As String = GetQuestionCurrentBackEndValue(Common.Windows(0), jtrimName_Trim5, jamb1QuestionName_Trim5, jamb1QuestionCurrentValue_Trim5)

        Dim casingWrap_Trim6 As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim jtrimName_Trim6 As String = "Casing-Jambs-Trim"
        Dim jamb1QuestionName_Trim6 As String = "Installation Clips"
        Dim jamb1QuestionCurrentValue_Trim6 As Boolean = True

        Dim jamb1QuestionAnswer_Trim6 As String = GetQuestionCurrentBackEndValue(casingWrap_Trim6, jtrimName_Trim6, jamb1QuestionName_Trim6, jamb1QuestionCurrentValue_Trim6)

        ' This colour is used by the flush interior cover, the impact interior cover in the
        ' non-Glastra/Wood branch and the reinforced interior cover.
        Dim strInteriorMullCover As String = ""
        ' The interior mull cover colour becomes "exterior | base | interior" only when the
        ' interior colour names Midnight, Bronze, Silver or Moondance and the base colour differs
        ' from the exterior. Otherwise it is the base colour alone.
        If (strFrameIntColor.Contains("Midnight") Or strFrameIntColor.Contains("Bronze") Or strFrameIntColor.Contains("Silver") Or strFrameIntColor.Contains("Moondance")) And (Not strFrameColor = strFrameExtColor) Then
            ' Example: an interior colour of Bronze, an exterior of Silver and a base of Cloud
            ' give "Silver | Cloud | Bronze". Contains is case-sensitive, so "bronze" in lower
            ' case takes the Else branch.
            strInteriorMullCover = strFrameExtColor & " | " & strFrameColor & " | " & strFrameIntColor
        Else
            ' For the other interior colours the interior and exterior colours play no part, and
            ' only the base colour is used.
            strInteriorMullCover = strFrameColor
        End If


        ' Cap colour is the base colour when exterior and base match. Otherwise it is the exterior
        ' colour, a middle colour and the exterior again, with Cloud in the middle for Silver and
        ' Moondance and Sahara for all others, e.g. "Silver | Cloud | Silver".
        Dim strTapeColor As String = ""
        ' The comparisons are exact, case-sensitive string equality. An exterior colour that
        ' merely contains "Silver" goes to the Sahara branch.
        If strFrameExtColor = strFrameColor Then
            strTapeColor = strFrameColor
        ElseIf strFrameExtColor = "Silver" Or strFrameExtColor = "Moondance" Then
            strTapeColor = strFrameExtColor & " | Cloud | " & strFrameExtColor
        Else
            ' Example: a Bronze exterior on a different base gives "Bronze | Sahara | Bronze".
            strTapeColor = strFrameExtColor & " | Sahara | " & strFrameExtColor
        End If

        ' With no mulls in the group nothing is built or attached, and execution goes straight to
        ' the drip cap check.
        If windowSMG.Mulls.Count > 0 Then
            Dim vinyl_memBOM As MultilevelBom = Nothing
            ' An existing Mull Components node is reused, so mulls from several calls land under
            ' one node.
            If Common.MultiLevelBOM.Item("Mull Components") Is Nothing Then
                ' A new node starts with quantity 1.0. It is attached to Common only after the
                ' loop, and only if it received mull BOMs.
                vinyl_memBOM = New MultilevelBom("Mull Components", 1.0)
            Else
                vinyl_memBOM = Common.MultiLevelBOM.Item("Mull Components")
            End If
            ' Counts mulls that reach BOM creation. It only seeds the temporary BOM name before
            ' the rename to the group position.
            Dim numLooseMullCounter As Single = 0.0
            Dim numLooseMulCoverCounter As Single = 0.0
            Dim numLooseMullTapeCounter As Single = 0.0
            Dim SMGWidth As Single = CustomValue("CalculateSMGMullBoxWidth", Common, Common.Windows(0))
            Dim SMGHeight As Single = CustomValue("CalculateSMGMullBoxHeight", Common, Common.Windows(0))
            ' Starts True and can only be cleared, by a factory mull that reaches the part stage.
            Dim ShouldAddMulls As Boolean = True
            ' Set only by a field mull that reaches the part stage. Mulls skipped for a missing
            ' option or as narrow posts never set it.
            Dim needsLooseFieldMullsKit As Boolean = False

            Dim listOfSelectedMullPositions As New List(Of Integer)
            ' Positions are 1-based and advance for every mull in the group, selected or not, so a
            ' BOM name keeps the mull's place in the whole group.
            Dim currentMullPosition As Integer = 1
            Dim listOfSelectedMulls As New List(Of Mull)
            Dim DirectSetExists As Boolean = False

            ' Factory mulls are picked up only while building the first window of the sub-mull
            ' group, so they are counted once per group. Field mulls, and every mull when a later
            ' window is built, are taken only when that mull is also in Common.Mulls.
            Dim isFirstWindowOfSMG As Boolean = windowSMG.WIDs(0) Is Common.Windows(0)

            ' Selection pass: it builds the parallel lists of chosen mulls and their group
            ' positions but creates no BOM yet.
            For Each currentM As Mull In windowSMG.Mulls
                If isFirstWindowOfSMG Then
                    If currentM.MullType = MullTypes.FactoryMull Then
                        ' The mull list and the position list always grow together, so the same
                        ' index in each refers to the same mull.
                        listOfSelectedMulls.Add(currentM)
                        listOfSelectedMullPositions.Add(currentMullPosition)
                    ElseIf currentM.MullType = MullTypes.FieldMull Then
                        ' For each field mull this scans Common.Mulls until the first reference
                        ' match. Exit For ensures the mull is added at most once.
                        For Each commonMull As Mull In Common.Mulls
                            ' Is compares references. A mull counts only if it is this exact
                            ' object, not merely one with equal values.
                            If currentM Is commonMull Then
                                listOfSelectedMulls.Add(currentM)
                                listOfSelectedMullPositions.Add(currentMullPosition)
                                Exit For
                            End If
                        Next
                    End If
                ElseIf Not isFirstWindowOfSMG Then
                    ' On later windows, mulls of any type can be selected through Common.Mulls,
                    ' including NoMull entries. The NoMull check in the next loop screens those
                    ' out.
                    For Each commonMull As Mull In Common.Mulls
                        If currentM Is commonMull Then
                            listOfSelectedMulls.Add(currentM)
                            listOfSelectedMullPositions.Add(currentMullPosition)
                            Exit For
                        End If
                    Next
                End If

                currentMullPosition += 1
            Next
            Dim mullBOM As MultilevelBomPart = Nothing
            ' This index into listOfSelectedMullPositions is advanced exactly once on every path
            ' through the loop body, so it stays in step with the For Each.
            Dim listIndex As Integer = 0
            For Each currentM As Mull In listOfSelectedMulls
                ' NoMull entries produce nothing. The Else at the end of the loop only advances
                ' the index for them.
                If Not currentM.MullType = MullTypes.NoMull Then
                    ' Mulls with no selected option or no current answer are passed over before
                    ' any BOM is made for them.
                    If currentM.SelectedMullOption Is Nothing OrElse currentM.CurrentAnswer Is Nothing Then
                        ' The index is advanced before Continue For so the next mull still pairs
                        ' with its own position.
                        listIndex += 1
                        Continue For
                    End If
                    ' Narrow mull posts get no BOM at all and do not advance numLooseMullCounter.
                    If currentM.SelectedMullOption.BackendName = "Narrow (Mull Post)" Then
                        ' The option's backend name must match exactly. Any other wording goes on
                        ' to get a BOM.
                        listIndex += 1
                        Continue For
                    End If
                    'skip specific mulls
                    numLooseMullCounter += 1
                    'create instruction multilevel bom
                    Dim multiLevelBom As New MultilevelBom("Mull " & numLooseMullCounter, 1.0)
                    ' The BOM is created under the running counter and then renamed to the mull's
                    ' group position. numLooseMullCounter only counts mulls that reach this point.
                    multiLevelBom.Name = "Mull " & listOfSelectedMullPositions(listIndex)
                    'increment position of mull
                    listIndex += 1
                    ' The description copies the position-based name. For example, the third mull
                    ' of the group is "Mull 3" even when it is the first one built.
                    multiLevelBom.Description = multiLevelBom.Name
                    ' The child BOM is attached before any parts are added. A mull whose joint
                    ' type matches no case therefore still appears, carrying only its header
                    ' instructions.
                    vinyl_memBOM.Add(multiLevelBom)
                    ' The selected option's backend name chooses the joint-type case and is
                    ' written as Mull Connection Type. The current answer's backend name is
                    ' written as Mull Width Option on the header and on every part.
                    Dim Vinyl_Mull_current_MullType As String = currentM.SelectedMullOption.BackendName
                    ' MullType as text. It is compared below with the literal strings
                    ' "FactoryMull" and "FieldMull", so those comparisons depend on the enum
                    ' member names.
                    Dim memFrameType As String = currentM.MullType.ToString
                    Dim CurrentMullConnectorString As String = currentM.CurrentAnswer.BackendName
                    Dim numMullLength As Single = 0.0
                    ' Both dimensions are read, but only one becomes the mull length, chosen by
                    ' orientation.
                    Dim Vinyl_width As Single = currentM.Width
                    Dim Vinyl_height As Single = currentM.Height
                    ' Horizontal mulls are measured by width and vertical mulls by height. Any
                    ' other orientation leaves the length at 0, and that 0 flows into every cut
                    ' length below.
                    If currentM.MullOrientation.ToString = "Horizontal" Then
                        numMullLength = Vinyl_width
                    ElseIf currentM.MullOrientation.ToString = "Vertical" Then
                        numMullLength = Vinyl_height
                    End If

                    Dim isLooseFieldMull_Horizontal As Boolean = False
                    If memFrameType = "FieldMull" AndAlso currentM.MullOrientation.ToString = "Horizontal" Then
                        isLooseFieldMull_Horizontal = True
                    End If
                    Dim isLooseFieldMull_Vertical As Boolean = False
                    If Not isLooseFieldMull_Horizontal AndAlso currentM.MullOrientation.ToString = "Vertical" Then
                        isLooseFieldMull_Vertical = True
                    End If
                    ' Mull Length uses the default ToString of the Single, so 47.5 is written as
                    ' "47.5" and a whole 48 as "48".
                    AddNewAssembyInstruction(multiLevelBom, "Mull Length", numMullLength.ToString)
                    Dim Vinyl_mull_type As New MultilevelBomInstruction("Mull Type", currentM.MullType.ToString)
                    multiLevelBom.Instructions.Add(Vinyl_mull_type)
                    Dim vinyl_mull_width As New MultilevelBomInstruction("Mull Connection Type", Vinyl_Mull_current_MullType)
                    multiLevelBom.Instructions.Add(vinyl_mull_width)
                    ' The mull width goes on the header as text. The fractional form is added
                    ' below only when the value is numeric.
                    Dim vinyl_actual_mull_width As New MultilevelBomInstruction("Mull Width", currentM.Value.ToString)
                    multiLevelBom.Instructions.Add(vinyl_actual_mull_width)
                    Dim Vinyl_Mull_orientation As New MultilevelBomInstruction("Mull Orientation", currentM.MullOrientation.ToString)
                    multiLevelBom.Instructions.Add(Vinyl_Mull_orientation)
                    Dim Vinyl_Mull_width_option As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                    multiLevelBom.Instructions.Add(Vinyl_Mull_width_option)
                    ' The same visual indicator labels every part of this mull through its Parts
                    ' for Mull instruction.
                    AddNewAssembyInstruction(multiLevelBom, "Mull Visual Indicator", currentM.VisualIndicator)

                    Dim _mullWidth As String = ""
                    ' A mull width that is not numeric gets no fractional-inch instruction.
                    If IsNumeric(currentM.Value) Then
                        ' The instruction is created with the raw value and overwritten with the
                        ' fractional text before it is added.
                        Dim _mullWidth_fraction As New MultilevelBomInstruction("Mull Width (Fractional Inches)", currentM.Value.ToString)
                        ' Rounded to the nearest 1/64 inch (0.015625) and followed by an inch
                        ' mark.
                        _mullWidth_fraction.Value = TormeVex.GeneralMath.ConvertDecimalToFraction(currentM.Value, 0.015625F, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                        ' A result with nothing before the inch mark is written as 0", and a
                        ' leading space is dropped.
                        If _mullWidth_fraction.Value.StartsWith("""") Then _mullWidth_fraction.Value = "0"""
                        If _mullWidth_fraction.Value.StartsWith(" ") Then _mullWidth_fraction.Value = _mullWidth_fraction.Value.Remove(0, 1)
                        multiLevelBom.Instructions.Add(_mullWidth_fraction)
                        _mullWidth = _mullWidth_fraction.Value
                    End If
                    ' Each field mull also carries its own kit instruction, and this one also arms
                    ' the group-level kit.
                    If memFrameType = "FieldMull" Then
                        Dim vinyl_Loose_Field_Mull_Kit As New MultilevelBomInstruction("Loose Field Mull Kit", "Yes")
                        multiLevelBom.Instructions.Add(vinyl_Loose_Field_Mull_Kit)
                        needsLooseFieldMullsKit = True
                    ElseIf memFrameType = "FactoryMull" Then
                        ' Any factory mull processed in this call blocks the group-level kit added
                        ' after the loop.
                        ShouldAddMulls = False
                    End If

                    ' This counter tags the mull's parts through the Field Mull Wood/Metal and
                    ' Mull Connectors instructions.
                    Dim looseMullCounterFromSMG As Integer = BOM_GetLooseMullCounter(windowSMG, currentM)

                    ' These are working values for the receptor and screw counts in the impact and
                    ' reinforced branches. They are declared inside the loop, so each mull starts
                    ' from zero.
                    Dim minJamb_Forgent2_0 As Single = 0.0
                    Dim memCoveSupportReceiverOrMullPostLength As Single = 0.0
                    Dim NumberOfStiffenerAluminumParts As Single = 0.0
                    ' numberOfClipsRequired sums the receptor rows. numberOfClipsRequired_OffSet
                    ' is the Integer each Single term is converted to before summing.
                    ' numberOfClipsRequired_forceOffSet is the loop variable reused by all three
                    ' counting loops.
                    Dim numberOfClipsRequired As Integer = 0
                    Dim numberOfClipsRequired_OffSet As Integer = 0
                    Dim numberOfClipsRequired_forceOffSet As Single = 0

                    ' Only factory and field mulls get parts; other types keep just the header
                    ' instructions above.
                    If memFrameType = "FactoryMull" Or memFrameType = "FieldMull" Then
                        'What type of Mull are we using?
                        Dim stringMullConnectorType As String = Vinyl_Mull_current_MullType

                        ' Handled joint types are Flush Mull, Impact or V707, and Reinforced 1/2"
                        ' Mull. Any other connection type adds no parts.
                        Select Case stringMullConnectorType
                            Case "Flush Mull"
                                ' FSC sliding doors skip the interior cover and, unless the model
                                ' is Glastra/Wood, have no cladding. They get the exterior cover
                                ' at full length plus the clip reinforcement and tape at the end
                                ' of this case.
                                If Not CC_IsFSCSlidingDoor(Common.Windows(0)) And Not CC_IsFSCSlidingDoorTransom(Common.Windows(0)) Then
                                    strMullCoverSupportDescriptioHolder = "Mull Cover"
                                    ' Interior cover deductions are 1 9/16 inch for casement and
                                    ' awning, 1 19/32 for Forgent 2.0 hung and slider, and 2 5/8
                                    ' for other hung and slider units. A 48-inch mull gives
                                    ' 46.4375, 46.40625 or 45.375. Products outside both families
                                    ' keep the profile and length from the previous part.
                                    If (blnIsCasement OrElse blnIsAwning OrElse blnIsForgentCasementAwningDirectSet OrElse (strProductName = "Casement/Awning Picture Sash Set")) Then
                                        strPartDescriptionHolder = "MW008"
                                        ' The vertical and horizontal branches apply the same
                                        ' deduction, so orientation does not change the interior
                                        ' cover length. The same holds for most cut lengths in
                                        ' this method.
                                        If currentM.MullOrientation.ToString = "Vertical" Then
                                            MullPost_Forgent_Length = numMullLength - 1.5625
                                        Else
                                            MullPost_Forgent_Length = numMullLength - 1.5625
                                        End If
                                    ElseIf (blnIsDoubleHung OrElse blnIsSlider OrElse blnIsForgentHungDirectSet OrElse (strProductName = "Double Hung Studio Sash Set")) Then
                                        ' Forgent 2.0 hung and slider units reuse profile MW008
                                        ' with a deduction 1/32 inch larger than casement (1.59375
                                        ' - 1.5625). Older units switch to MW017.
                                        If Forgent2_0 Then
                                            strPartDescriptionHolder = "MW008"
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 1.59375
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 1.59375
                                            End If
                                        Else
                                            strPartDescriptionHolder = "MW017"
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 2.625
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 2.625
                                            End If
                                        End If
                                    End If

                                    ' Each instruction value is converted to a string when it is
                                    ' built. A later change to the shared length or profile
                                    ' holders does not alter the instructions already created for
                                    ' this part.
                                    Dim Vinyl_mullfascia_width_opt As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                    ' For example, a 48-inch vertical casement mull writes a Cut
                                    ' Length of "46.4375".
                                    Dim vinyl_CutLengthSecondMullType_BottomReceptor As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                    Dim vinyl_mullfascia_part_orientation_P As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                    Dim vinyl_profile_number_P As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                    Dim color_orientation_P As New MultilevelBomInstruction("Color Orientation", "Interior")
                                    Dim color_1_P As New MultilevelBomInstruction("Color", strInteriorMullCover)
                                    Dim numberMullCount_P As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                    ' The quantity is given twice, as this Quantity instruction
                                    ' and as the lookup's quantity argument. Both are 1 for this
                                    ' cover.
                                    Dim NumberOfRecievers_P As New MultilevelBomInstruction("Quantity", 1.ToString)

                                    partsListForMullBom.Add(Vinyl_mullfascia_width_opt)
                                    partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor)
                                    partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P)
                                    partsListForMullBom.Add(vinyl_profile_number_P)
                                    partsListForMullBom.Add(color_orientation_P)
                                    partsListForMullBom.Add(color_1_P)
                                    partsListForMullBom.Add(numberMullCount_P)
                                    partsListForMullBom.Add(NumberOfRecievers_P)

                                    ' Field mulls tag each part with a Field Mull Wood/Metal
                                    ' instruction. The tag name ends with the group counter, so
                                    ' parts of different field mulls carry differently named tags.
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If

                                    ' The same colour string goes into the description and into
                                    ' the lookup's colour argument, so the two stay in step.
                                    Dim partDescriptionArguments_P As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strInteriorMullCover, "")
                                    ' The arguments are the category, the profile in both the
                                    ' third and fourth slots, the description, quantity 1, the
                                    ' colour, the description holder, the window product code and
                                    ' the shared list. The hardware and fastener calls below put a
                                    ' fixed number in the fourth slot instead.
                                    CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P, 1, strInteriorMullCover, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    ' The combine step runs on the whole mull BOM after each part
                                    ' is added. The caps, anchors, straps and their screws are not
                                    ' followed by it.
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                End If

                                'Mulling Casing
                                If jamb1QuestionAnswer_Trim5.Contains("Glastra/Wood") Then
                                    ' Wood cladding is added only when the Model answer contains
                                    ' "Glastra/Wood". Species is fixed at Pine, and the colour is
                                    ' the interior colour and finish.
                                    strMullCoverSupportDescriptioHolder = "Mull Cladding"
                                    ' Cladding deductions are 2 3/8 for casement and awning, 2
                                    ' 19/32 for Forgent 2.0 hung and slider, and 3 3/8 otherwise.
                                    ' A 48-inch mull becomes 45.625, 45.40625 or 44.625.
                                    If (blnIsCasement OrElse blnIsAwning OrElse blnIsForgentCasementAwningDirectSet OrElse (strProductName = "Casement/Awning Picture Sash Set")) Then
                                        ' Casement and awning cladding is profile 4476, with the
                                        ' same 2 3/8 deduction in every orientation branch.
                                        strPartDescriptionHolder = "4476"
                                        If currentM.MullOrientation.ToString = "Vertical" Then
                                            If isLooseFieldMull_Horizontal Then
                                                MullPost_Forgent_Length = numMullLength - 2.375
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 2.375
                                            End If
                                        Else
                                            MullPost_Forgent_Length = numMullLength - 2.375
                                        End If
                                    ElseIf (blnIsDoubleHung OrElse blnIsSlider OrElse blnIsForgentHungDirectSet OrElse (strProductName = "Double Hung Studio Sash Set")) Then
                                        ' Hung and slider cladding changes profile with the
                                        ' generation: 4248 on Forgent 2.0 and 4239 otherwise.
                                        If Forgent2_0 Then
                                            strPartDescriptionHolder = "4248"
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 2.59375
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 2.59375
                                            End If
                                        Else
                                            strPartDescriptionHolder = "4239"
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 3.375
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 3.375
                                            End If
                                        End If
                                    End If

                                    Dim Vinyl_mullfascia_width_opt As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                    ' For example, a 48-inch casement mull writes "45.625" here.
                                    Dim vinyl_CutLengthSecondMullType_BottomReceptor As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                    Dim vinyl_mullfascia_part_orientation_P As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                    ' Cladding carries both Part Orientation and Orientation, plus
                                    ' Species Pine, which the vinyl covers do not have.
                                    Dim vinyl_mullfascia_orientation_P As New MultilevelBomInstruction("Orientation", currentM.MullOrientation.ToString)
                                    Dim vinyl_profile_number_P As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                    Dim color_orientation_P As New MultilevelBomInstruction("Color Orientation", "Interior")
                                    Dim color_1_P As New MultilevelBomInstruction("Color", strSpeciesIntColorForgent)
                                    Dim color_2_P As New MultilevelBomInstruction("Species", "Pine")
                                    Dim numberMullCount_P As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                    Dim NumberOfRecievers_P As New MultilevelBomInstruction("Quantity", 1.ToString)

                                    partsListForMullBom.Add(Vinyl_mullfascia_width_opt)
                                    partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor)
                                    partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P)
                                    partsListForMullBom.Add(vinyl_mullfascia_orientation_P)
                                    partsListForMullBom.Add(vinyl_profile_number_P)
                                    partsListForMullBom.Add(color_orientation_P)
                                    partsListForMullBom.Add(color_1_P)
                                    partsListForMullBom.Add(color_2_P)
                                    partsListForMullBom.Add(numberMullCount_P)
                                    partsListForMullBom.Add(NumberOfRecievers_P)

                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If

                                    Dim partDescriptionArguments_P As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strSpeciesIntColorForgent, "")
                                    ' The cladding is looked up as a Wood Part with the interior
                                    ' species colour, while the covers are looked up as Vinyl
                                    ' Extrusion.
                                    CreatePartByLookup(multiLevelBom, "Wood Part", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P, 1, strSpeciesIntColorForgent, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                End If

                                'Vinyl Flush Mull Cover
                                strMullCoverSupportDescriptioHolder = "Flush Mull Cover"

                                ' Two-part colour for the exterior flush cover: the exterior
                                ' colour and the middle colour only, e.g. "Silver | Cloud".
                                If strFrameExtColor = strFrameColor Then
                                    stringProductMatValue = strFrameColor
                                ElseIf strFrameExtColor = "Silver" Or strFrameExtColor = "Moondance" Then
                                    stringProductMatValue = strFrameExtColor & " | Cloud"
                                Else
                                    stringProductMatValue = strFrameExtColor & " | Sahara"
                                End If
                                ' MW041 is set for every product, including sliding doors and
                                ' products outside both families, so every flush mull gets this
                                ' exterior cover.
                                strPartDescriptionHolder = "MW041"
                                ' The exterior cover runs the full mull length on sliding doors
                                ' and 13/32 inch short elsewhere, so 48 becomes 47.59375.
                                If currentM.MullOrientation.ToString = "Vertical" Then
                                    ' The sliding door test is repeated in both orientation
                                    ' branches, and both branches follow the same rule.
                                    If (CC_IsFSCSlidingDoor(Common.Windows(0)) Or CC_IsFSCSlidingDoorTransom(Common.Windows(0))) Then
                                        MullPost_Forgent_Length = numMullLength
                                    Else
                                        MullPost_Forgent_Length = numMullLength - 0.40625
                                    End If
                                Else
                                    If (CC_IsFSCSlidingDoor(Common.Windows(0)) Or CC_IsFSCSlidingDoorTransom(Common.Windows(0))) Then
                                        MullPost_Forgent_Length = numMullLength
                                    Else
                                        MullPost_Forgent_Length = numMullLength - 0.40625
                                    End If
                                End If

                                Dim Vinyl_mullfascia_width_opt_Cover As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                Dim vinyl_CutLengthSecondMullType_BottomReceptor_Cover As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                Dim vinyl_mullfascia_part_orientation_P_Cover As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                Dim vinyl_profile_number_P_Cover As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                ' This exterior cover uses Color Orientation Exterior. The
                                ' interior cover and cladding above use Interior.
                                Dim color_orientation_P_Cover As New MultilevelBomInstruction("Color Orientation", "Exterior")
                                Dim color_1_P_Cover As New MultilevelBomInstruction("Color", stringProductMatValue)
                                Dim numberMullCount_P_Cover As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                Dim NumberOfRecievers_P_Cover As New MultilevelBomInstruction("Quantity", 1.ToString)

                                partsListForMullBom.Add(Vinyl_mullfascia_width_opt_Cover)
                                partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor_Cover)
                                partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P_Cover)
                                partsListForMullBom.Add(vinyl_profile_number_P_Cover)
                                partsListForMullBom.Add(color_orientation_P_Cover)
                                partsListForMullBom.Add(color_1_P_Cover)
                                partsListForMullBom.Add(numberMullCount_P_Cover)
                                partsListForMullBom.Add(NumberOfRecievers_P_Cover)

                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If

                                Dim partDescriptionArguments_P_cover As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", stringProductMatValue, "")
                                CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover, 1, stringProductMatValue, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                'Mull Cap
                                Dim vinylSeamCover_QTYadjust As Integer = 0

                                ' Both flags start False for every mull. An orientation that is
                                ' neither vertical nor horizontal leaves them False, so the count
                                ' reaches the full 2 unless the fin is removed.
                                Dim NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top As Boolean = False
                                Dim NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom As Boolean = False
                                Select Case currentM.MullOrientation
                                    Case MullOrientations.Vertical
                                        ' The two flags are passed in a different order for
                                        ' vertical and horizontal mulls, so which one ends up as
                                        ' top or bottom depends on the orientation. Keep the
                                        ' pairing if either call changes, because the cap count
                                        ' below reads them as top and bottom.
                                        GetMullInfo_EndsWithinMull(currentM, NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom, NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top)
                                    Case MullOrientations.Horizontal
                                        ' For a horizontal mull the first flag filled is the top
                                        ' one, and that top flag is the one tested against the
                                        ' drip cap.
                                        GetMullInfo_EndsWithinMull(currentM, NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top, NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom)
                                End Select
                                ' Caps are counted only while the fin stays on. Each end that does
                                ' not end within another mull takes one, so 0 to 2. A horizontal
                                ' mull with a free top end loses one when the Drip Cap answer
                                ' contains "Yes". For example, a horizontal mull with both ends
                                ' free and a drip cap chosen gets 1 cap; with "Remove Fin" it gets
                                ' 0.
                                If Not jamb1QuestionAnswer_Trim2.Contains("Remove Fin") Then
                                    If NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top = False Then
                                        vinylSeamCover_QTYadjust += 1
                                    End If
                                    If NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom = False Then
                                        vinylSeamCover_QTYadjust += 1
                                    End If
                                    ' Only horizontal mulls lose a cap to the drip cap. A vertical
                                    ' mull with both ends free keeps 2 caps whatever the Drip Cap
                                    ' answer.
                                    If jamb1QuestionAnswer_Trim4.Contains("Yes") And (currentM.MullOrientation = MullOrientations.Horizontal And NeedtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top = False) Then
                                        vinylSeamCover_QTYadjust -= 1
                                    End If
                                End If
                                strMullCoverSupportDescriptioHolder = "Mull Cap"
                                ' MW126 is the cap profile in all three joint types.
                                strPartDescriptionHolder = "MW126"

                                ' Caps use the three-part tape colour, while the flush exterior
                                ' cover beside them uses the two-part form.
                                Dim Vinyl_Cap_Color_Connector As New MultilevelBomInstruction("Color", strTapeColor)
                                ' Caps have a fixed cut length of 4 and always ship loose.
                                Dim color_1_Cap As New MultilevelBomInstruction("Cut Length", 4.ToString)
                                ' The count from above, 0 to 2, is written as text and is also
                                ' passed as the lookup quantity.
                                Dim QTY_Cap As New MultilevelBomInstruction("Quantity", vinylSeamCover_QTYadjust.ToString)
                                ' The cap carries Ship Loose on its own instructions whatever the
                                ' mull type. Factory mulls also get Ship Loose on every part after
                                ' the joint-type branches.
                                Dim Ship_Loose_Cap As New MultilevelBomInstruction("Ship Loose", "Yes")
                                partsListForMullBom.Add(Vinyl_Cap_Color_Connector)
                                partsListForMullBom.Add(color_1_Cap)
                                partsListForMullBom.Add(QTY_Cap)
                                partsListForMullBom.Add(Ship_Loose_Cap)
                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If

                                Dim CapDescription As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strTapeColor, "")
                                ' The quantity can be 0 here, and the lookup is still called with
                                ' it.
                                CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, CapDescription, vinylSeamCover_QTYadjust, strTapeColor, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)

                                ' Only sliding doors get an extra interior vinyl part after the
                                ' cap.
                                If CC_IsFSCSlidingDoor(Common.Windows(0)) Or CC_IsFSCSlidingDoorTransom(Common.Windows(0)) Then
                                    ' Interior colour for the sliding door part: the interior
                                    ' frame colour in front of the base colour, unless it is empty
                                    ' or already equal to the base colour.
                                    If Not strColorForMullReinforcement = "" AndAlso Not strColorForMullReinforcement = strFrameColor Then
                                        ' Example: an interior colour A on a base B gives "A | B".
                                        ' When the interior colour is empty or equal to the base,
                                        ' the base is used alone.
                                        stringProductMatValue = strColorForMullReinforcement & " | " & strFrameColor
                                    Else
                                        stringProductMatValue = strFrameColor
                                    End If
                                    Dim Vinyl_mullfascia_width_opt1 As New CommonLibrary.MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                    ' This part takes its profile and description from the Mull
                                    ' Cap step and its cut length from the Flush Mull Cover step.
                                    ' The shared holders are not reset in between, so moving,
                                    ' dropping or changing either of those steps changes this
                                    ' part.
                                    Dim vinyl_CutLengthSecondMullType_BottomReceptor1 As New CommonLibrary.MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                    Dim vinyl_mullfascia_part_orientation_P1 As New CommonLibrary.MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                    Dim vinyl_profile_number_P1 As New CommonLibrary.MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                    Dim color_orientation_P1 As New CommonLibrary.MultilevelBomInstruction("Color Orientation", "Interior")
                                    Dim color_1_P1 As New CommonLibrary.MultilevelBomInstruction("Color", stringProductMatValue)
                                    Dim numberMullCount_P1 As New CommonLibrary.MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                    Dim NumberOfRecievers_P1 As New CommonLibrary.MultilevelBomInstruction("Quantity", 1.ToString)
                                    partsListForMullBom.Add(Vinyl_mullfascia_width_opt1)
                                    partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor1)
                                    partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P1)
                                    partsListForMullBom.Add(vinyl_profile_number_P1)
                                    partsListForMullBom.Add(color_orientation_P1)
                                    partsListForMullBom.Add(color_1_P1)
                                    partsListForMullBom.Add(numberMullCount_P1)
                                    partsListForMullBom.Add(NumberOfRecievers_P1)

                                    Dim partDescriptionArguments_P_cover1 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", stringProductMatValue, "")
                                    ' This part always has quantity 1, whatever the cap count was.
                                    CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover1, 1, stringProductMatValue, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                End If

                                For Each vinylMullCover_part As MultilevelBomPart In multiLevelBom.Parts
                                    ' Cart Name is set at most once per mull BOM, by the first
                                    ' part whose description lacks "Mull Cladding".
                                    If Not vinylMullCover_part.Description.Contains("Mull Cladding") AndAlso multiLevelBom.Instructions.Item("Cart Name") Is Nothing Then
                                        ' The Cart Name "40 - Mull" is added to the mull BOM's own
                                        ' instructions, not to a part.
                                        Dim vinylVertical_Top_caddy As New MultilevelBomInstruction("Cart Name", "40 - Mull")
                                        multiLevelBom.Instructions.Add(vinylVertical_Top_caddy)
                                    End If
                                Next

                                ' Clip reinforcement (two 10-inch pieces) and foam tape (quantity
                                ' 2) are added only for FSC sliding doors.
                                If CC_IsFSCSlidingDoor(Common.Windows(0)) Or CC_IsFSCSlidingDoorTransom(Common.Windows(0)) Then
                                    '***************the following parts are only needed for FSCSD**********************
                                    'Clip mull reinforcement
                                    strMullCoverSupportDescriptioHolder = "Clip Mull Reinforcement"
                                    ' The clip reinforcement has a fixed 10-inch cut whatever the
                                    ' mull length. Its quantity 2 is given both as an instruction
                                    ' and as the lookup quantity.
                                    strPartDescriptionHolder = "MW034"
                                    MullPost_Forgent_Length = 10
                                    Dim Vinyl_mullfascia_width_opt3 As New CommonLibrary.MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                    Dim vinyl_CutLengthSecondMullType_BottomReceptor3 As New CommonLibrary.MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                    Dim vinyl_mullfascia_part_orientation_P3 As New CommonLibrary.MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                    Dim vinyl_profile_number_P3 As New CommonLibrary.MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                    Dim color_orientation_P3 As New CommonLibrary.MultilevelBomInstruction("Color Orientation", "Interior")
                                    Dim numberMullCount_P3 As New CommonLibrary.MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                    Dim NumberOfRecievers_P3 As New CommonLibrary.MultilevelBomInstruction("Quantity", 2.ToString)
                                    partsListForMullBom.Add(Vinyl_mullfascia_width_opt3)
                                    partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor3)
                                    partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P3)
                                    partsListForMullBom.Add(vinyl_profile_number_P3)
                                    partsListForMullBom.Add(color_orientation_P3)
                                    partsListForMullBom.Add(numberMullCount_P3)
                                    partsListForMullBom.Add(NumberOfRecievers_P3)
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If

                                    ' Aluminium parts carry no colour. The description gets only
                                    ' empty extra arguments and the lookup an empty colour.
                                    Dim partDescriptionArguments_R1CR3 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")

                                    CreatePartByLookup(multiLevelBom, "Aluminum Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_R1CR3, 2, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                    'Foam Tape
                                    strMullCoverSupportDescriptioHolder = "Mull Tape"
                                    ' The foam tape gets only Parts for Mull and Quantity
                                    ' instructions, with no cut length, orientation or colour.
                                    strPartDescriptionHolder = "BFMMW - FOAM, TAPE, SHIMS"
                                    Dim numberMullCount_R4T As New CommonLibrary.MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                    Dim NumberOfRecievers_R4T As New CommonLibrary.MultilevelBomInstruction("Quantity", 2.ToString)
                                    partsListForMullBom.Add(numberMullCount_R4T)
                                    partsListForMullBom.Add(NumberOfRecievers_R4T)
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If

                                    ' Foam tape is looked up by the fixed number 910030 rather
                                    ' than by the profile string.
                                    CreatePartByLookup(multiLevelBom, "Foam,Tape,Shims", strPartDescriptionHolder, "910030", BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", ""), 2, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                End If

                            ' Impact and V707 share one branch. The reinforcement screw step is
                            ' the only place that tests for Impact alone.
                            Case "Impact", "V707"

                                ' These two flags drive both the bracket choice and the cap count
                                ' below.
                                Dim mullend_Window As Boolean = False
                                Dim mullend_VentOV As Boolean = False
                                Select Case currentM.MullOrientation
                                    Case MullOrientations.Vertical
                                        ' Vertical mulls pass VentOV first and horizontal mulls
                                        ' pass Window first. In both orientations mullend_Window
                                        ' therefore fills the position the flush branch gives its
                                        ' top flag.
                                        GetMullInfo_EndsWithinMull(currentM, mullend_VentOV, mullend_Window)
                                    Case MullOrientations.Horizontal
                                        GetMullInfo_EndsWithinMull(currentM, mullend_Window, mullend_VentOV)
                                End Select
                                Dim SCexpensivelag As Integer = 0
                                Dim SCexpensivelagslip As Integer = 0
                                ' Declared for each mull. With Remove Fin it stays 0 and is still
                                ' passed to the cap lookup.
                                Dim numberOfMullsBuyCap As Integer = 0
                                strMullCoverSupportDescriptioHolder = "Mull Cover"
                                ' MW025 is set before the product test, so every product gets this
                                ' profile, whatever its family.
                                strPartDescriptionHolder = "MW025"

                                ' The impact exterior cover is 0.406 short for both product
                                ' families; other products keep the previous length.
                                If (blnIsCasement OrElse blnIsAwning OrElse blnIsForgentCasementAwningDirectSet OrElse (strProductName = "Casement/Awning Picture Sash Set")) Then
                                    If currentM.MullOrientation.ToString = "Vertical" Then
                                        ' 0.406 is used here rather than 0.40625, so a 48-inch
                                        ' mull gives 47.594.
                                        MullPost_Forgent_Length = numMullLength - 0.406
                                    Else
                                        MullPost_Forgent_Length = numMullLength - 0.406
                                    End If
                                ElseIf (blnIsDoubleHung OrElse blnIsSlider OrElse blnIsForgentHungDirectSet OrElse (strProductName = "Double Hung Studio Sash Set")) Then
                                    If currentM.MullOrientation.ToString = "Vertical" Then
                                        MullPost_Forgent_Length = numMullLength - 0.406
                                    Else
                                        MullPost_Forgent_Length = numMullLength - 0.406
                                    End If
                                End If

                                ' This is the same two-part exterior colour rule as the flush
                                ' cover. It is recomputed because stringProductMatValue may still
                                ' hold a value from an earlier step or mull.
                                If strFrameExtColor = strFrameColor Then
                                    stringProductMatValue = strFrameColor
                                ElseIf strFrameExtColor = "Silver" Or strFrameExtColor = "Moondance" Then
                                    stringProductMatValue = strFrameExtColor & " | Cloud"
                                Else
                                    stringProductMatValue = strFrameExtColor & " | Sahara"
                                End If

                                Dim Vinyl_mullfascia_width_opt As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                ' For example, a 48-inch hung mull writes "47.594".
                                Dim vinyl_CutLengthSecondMullType_BottomReceptor As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                Dim vinyl_mullfascia_part_orientation_P As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                Dim vinyl_profile_number_P As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                Dim color_orientation_P As New MultilevelBomInstruction("Color Orientation", "Exterior")
                                Dim color_1_P As New MultilevelBomInstruction("Color", stringProductMatValue)
                                Dim numberMullCount_P As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                Dim NumberOfRecievers_P As New MultilevelBomInstruction("Quantity", 1.ToString)

                                partsListForMullBom.Add(Vinyl_mullfascia_width_opt)
                                partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor)
                                partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P)
                                partsListForMullBom.Add(vinyl_profile_number_P)
                                partsListForMullBom.Add(color_orientation_P)
                                partsListForMullBom.Add(color_1_P)
                                partsListForMullBom.Add(numberMullCount_P)
                                partsListForMullBom.Add(NumberOfRecievers_P)

                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If

                                Dim partDescriptionArguments_P_cover As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", stringProductMatValue, "")
                                CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover, 1, stringProductMatValue, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                ' Casing stop, cladding and receptors are added only for
                                ' Glastra/Wood models. The Else branch puts a vinyl interior cover
                                ' in their place.
                                If jamb1QuestionAnswer_Trim5.Contains("Glastra/Wood") Then
                                    ' The description is Casing Stop for both product branches. A
                                    ' product in neither family gets no stop but still gets the
                                    ' cladding and receptors below.
                                    strMullCoverSupportDescriptioHolder = "Casing Stop"
                                    If (blnIsCasement OrElse blnIsAwning OrElse blnIsForgentCasementAwningDirectSet OrElse (strProductName = "Casement/Awning Picture Sash Set")) Then
                                        ' The casement casing stop is profile 2478, with one
                                        ' deduction and no orientation test.
                                        strPartDescriptionHolder = "2478"
                                        ' The casement casing stop is 2 3/8 short, so 48 becomes
                                        ' 45.625.
                                        MullPost_Forgent_Length = numMullLength - 2.375
                                        Dim Vinyl_Mull_Color_2_Stop As New MultilevelBomInstruction("Species", "Pine")
                                        Dim Vinyl_mullfascia_width_opt1 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                        ' For a 48-inch casement mull this writes "45.625".
                                        Dim vinyl_CutLengthSecondMullType_BottomReceptor1 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                        Dim vinyl_mullfascia_part_orientation_P1 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                        Dim vinyl_profile_number_P1 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                        Dim color_orientation_P1 As New MultilevelBomInstruction("Color Orientation", "Interior")
                                        Dim color_1_P1 As New MultilevelBomInstruction("Color", strSpeciesIntColorForgent)
                                        Dim numberMullCount_P1 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                        Dim NumberOfRecievers_P1 As New MultilevelBomInstruction("Quantity", 2.ToString)

                                        partsListForMullBom.Add(Vinyl_Mull_Color_2_Stop)
                                        partsListForMullBom.Add(Vinyl_mullfascia_width_opt1)
                                        partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor1)
                                        partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P1)
                                        partsListForMullBom.Add(vinyl_profile_number_P1)
                                        partsListForMullBom.Add(color_orientation_P1)
                                        partsListForMullBom.Add(color_1_P1)
                                        partsListForMullBom.Add(numberMullCount_P1)
                                        partsListForMullBom.Add(NumberOfRecievers_P1)

                                        If memFrameType = "FieldMull" Then
                                            partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                        End If

                                        Dim partDescriptionArguments_P_cover1 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strSpeciesIntColorForgent)
                                        ' The stop is looked up as a Wood Part, with the interior
                                        ' species colour in the description and in the colour
                                        ' argument.
                                        CreatePartByLookup(multiLevelBom, "Wood Part", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover1, 1, strSpeciesIntColorForgent, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                        CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                    ElseIf (blnIsDoubleHung OrElse blnIsSlider OrElse blnIsForgentHungDirectSet OrElse (strProductName = "Double Hung Studio Sash Set")) Then
                                        If Forgent2_0 Then
                                            ' The hung and slider casing stop uses profile 4478
                                            ' and is 2 19/32 short on Forgent 2.0. Otherwise it
                                            ' uses profile 2478 and is 3 3/8 short.
                                            strPartDescriptionHolder = "4478"
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 2.59375
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 2.59375
                                            End If
                                        Else
                                            ' Older hung and slider units reuse the casement stop
                                            ' profile 2478 with the larger 3 3/8 deduction, so a
                                            ' 48-inch mull gives 44.625.
                                            strPartDescriptionHolder = "2478"
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 3.375
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 3.375
                                            End If
                                        End If
                                        Dim Vinyl_Mull_Color_2_Stop As New MultilevelBomInstruction("Species", "Pine")
                                        Dim Vinyl_mullfascia_width_opt1 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                        Dim vinyl_CutLengthSecondMullType_BottomReceptor1 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                        Dim vinyl_mullfascia_part_orientation_P1 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                        Dim vinyl_profile_number_P1 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                        Dim color_orientation_P1 As New MultilevelBomInstruction("Color Orientation", "Interior")
                                        Dim color_1_P1 As New MultilevelBomInstruction("Color", strSpeciesIntColorForgent)
                                        Dim numberMullCount_P1 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                        Dim NumberOfRecievers_P1 As New MultilevelBomInstruction("Quantity", 2.ToString)

                                        partsListForMullBom.Add(Vinyl_Mull_Color_2_Stop)
                                        partsListForMullBom.Add(Vinyl_mullfascia_width_opt1)
                                        partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor1)
                                        partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P1)
                                        partsListForMullBom.Add(vinyl_profile_number_P1)
                                        partsListForMullBom.Add(color_orientation_P1)
                                        partsListForMullBom.Add(color_1_P1)
                                        partsListForMullBom.Add(numberMullCount_P1)
                                        partsListForMullBom.Add(NumberOfRecievers_P1)

                                        If memFrameType = "FieldMull" Then
                                            partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                        End If

                                        Dim partDescriptionArguments_P_cover1 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strSpeciesIntColorForgent)
                                        CreatePartByLookup(multiLevelBom, "Wood Part", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover1, 1, strSpeciesIntColorForgent, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                        CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                    End If

                                    'Mulling Casing
                                    strMullCoverSupportDescriptioHolder = "Mull Cladding"
                                    ' One cladding profile serves all products; only the deduction
                                    ' varies with product family and generation.
                                    strPartDescriptionHolder = "4241"

                                    ' On Forgent 2.0 hung a 48-inch mull gives 45.40625, and on
                                    ' older hung units 44.625.
                                    If (blnIsCasement OrElse blnIsAwning OrElse blnIsForgentCasementAwningDirectSet OrElse (strProductName = "Casement/Awning Picture Sash Set")) Then
                                        If currentM.MullOrientation.ToString = "Vertical" Then
                                            MullPost_Forgent_Length = numMullLength - 2.375
                                        Else
                                            MullPost_Forgent_Length = numMullLength - 2.375
                                        End If
                                    ElseIf (blnIsDoubleHung OrElse blnIsSlider OrElse blnIsForgentHungDirectSet OrElse (strProductName = "Double Hung Studio Sash Set")) Then
                                        If Forgent2_0 Then
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 2.59375
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 2.59375
                                            End If
                                        Else
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 3.375
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 3.375
                                            End If
                                        End If
                                    End If
                                    Dim Vinyl_Mull_Color_2_Cladding As New MultilevelBomInstruction("Species", "Pine")
                                    Dim Vinyl_mullfascia_width_opt2 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                    ' The cladding Cut Length comes from the deduction above. For
                                    ' products in neither family it keeps the length of the
                                    ' previous part.
                                    Dim vinyl_CutLengthSecondMullType_BottomReceptor2 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                    Dim vinyl_mullfascia_part_orientation_P2 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                    Dim vinyl_profile_number_P2 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                    Dim color_orientation_P2 As New MultilevelBomInstruction("Color Orientation", "Interior")
                                    Dim color_1_P2 As New MultilevelBomInstruction("Color", strSpeciesIntColorForgent)
                                    Dim numberMullCount_P2 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                    Dim NumberOfRecievers_P2 As New MultilevelBomInstruction("Quantity", 1.ToString)

                                    partsListForMullBom.Add(Vinyl_Mull_Color_2_Cladding)
                                    partsListForMullBom.Add(Vinyl_mullfascia_width_opt2)
                                    partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor2)
                                    partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P2)
                                    partsListForMullBom.Add(vinyl_profile_number_P2)
                                    partsListForMullBom.Add(color_orientation_P2)
                                    partsListForMullBom.Add(color_1_P2)
                                    partsListForMullBom.Add(numberMullCount_P2)
                                    partsListForMullBom.Add(NumberOfRecievers_P2)

                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If

                                    Dim partDescriptionArguments_P_cover2 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strSpeciesIntColorForgent)
                                    ' Cladding 4241 is looked up as a Wood Part, coloured like the
                                    ' casing stop.
                                    CreatePartByLookup(multiLevelBom, "Wood Part", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover2, 1, strSpeciesIntColorForgent, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                    'Mull Receptor
                                    strMullCoverSupportDescriptioHolder = "Mull Receptor"
                                    strPartDescriptionHolder = "MW027"
                                    ' Receptors are fixed 4-inch pieces in Cloud; only their count
                                    ' varies with mull length.
                                    MullPost_Forgent_Length = 4

                                    ' This value serves as the 18-inch receptor row spacing.
                                    minJamb_Forgent2_0 = 18.0
                                    memCoveSupportReceiverOrMullPostLength = 0.0
                                    ' NumberOfStiffenerAluminumParts holds a length allowance here
                                    ' and in the later screw counts (2, then 6, then 5.5), not a
                                    ' number of parts.
                                    NumberOfStiffenerAluminumParts = 2.0 'floor
                                    Dim numReceptorScrewRows As Single = 0.0

                                    ' The list holds the row terms to add up: a fixed 2 first,
                                    ' then the spacing term.
                                    Dim totalSimtecToCountQTY As New List(Of Single)
                                    'minimum size of mull or more
                                    totalSimtecToCountQTY.Add(2)

                                    ' Both orientations use the same formula, so orientation does
                                    ' not change the receptor count.
                                    If currentM.MullOrientation.ToString = "Vertical" Then
                                        memCoveSupportReceiverOrMullPostLength = numMullLength - NumberOfStiffenerAluminumParts
                                        ' Receptor rows: one per 18 inches of mull beyond a 2-inch
                                        ' allowance, less one, rounded up, on top of the fixed 2
                                        ' already in the list. A 48-inch mull gives (48 - 2) / 18
                                        ' - 1 = 1.56, rounded up to 2, so 2 + 2 = 4 rows. For
                                        ' mulls from just over 2 up to 20 inches the extra term is
                                        ' 0.
                                        numReceptorScrewRows = Ceiling(memCoveSupportReceiverOrMullPostLength / minJamb_Forgent2_0 - 1)
                                        ' For a mull of 2 inches or less the spacing term is -1.
                                        ' For example, a 2-inch mull gives Ceiling(0 / 18 - 1) =
                                        ' -1, which brings the total to 1 row and 2 receptors.
                                        totalSimtecToCountQTY.Add(numReceptorScrewRows)
                                    Else
                                        memCoveSupportReceiverOrMullPostLength = numMullLength - NumberOfStiffenerAluminumParts
                                        numReceptorScrewRows = Ceiling(memCoveSupportReceiverOrMullPostLength / minJamb_Forgent2_0 - 1)
                                        totalSimtecToCountQTY.Add(numReceptorScrewRows)
                                    End If

                                    numberOfClipsRequired = 0
                                    numberOfClipsRequired_OffSet = 0
                                    numberOfClipsRequired_forceOffSet = 0.0
                                    ' Each Single in the list is assigned to an Integer before it
                                    ' is added, so it is converted to a whole number first. After
                                    ' Ceiling the values already are whole.
                                    For Each numberOfClipsRequired_forceOffSet In totalSimtecToCountQTY
                                        numberOfClipsRequired_OffSet = numberOfClipsRequired_forceOffSet
                                        numberOfClipsRequired += numberOfClipsRequired_OffSet
                                    Next

                                    ' Two receptors per row, so the 48-inch example gets 8
                                    ' receptors.
                                    numRecieverParts = numberOfClipsRequired * 2

                                    ' Receptors carry the colour Cloud directly and get no Color
                                    ' Orientation instruction.
                                    Dim Vinyl_mullfascia_width_opt6 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                    Dim vinyl_CutLengthSecondMullType_R1 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                    Dim vinyl_mullfascia_part_orientation_R1 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                    Dim numberMullCount_R1fascia As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                    Dim color_3_R1fascia As New MultilevelBomInstruction("Color", "Cloud")
                                    Dim color_orientation_R1fascia As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                    ' The Single count is written with default formatting, so 8
                                    ' receptors are written as "8".
                                    Dim quantity_split_R1fascia As New MultilevelBomInstruction("Quantity", numRecieverParts.ToString)
                                    partsListForMullBom.Add(Vinyl_mullfascia_width_opt6)
                                    partsListForMullBom.Add(vinyl_CutLengthSecondMullType_R1)
                                    partsListForMullBom.Add(vinyl_mullfascia_part_orientation_R1)
                                    partsListForMullBom.Add(numberMullCount_R1fascia)
                                    partsListForMullBom.Add(color_3_R1fascia)
                                    partsListForMullBom.Add(color_orientation_R1fascia)
                                    partsListForMullBom.Add(quantity_split_R1fascia)
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If
                                    ' The receptor count is passed as the lookup quantity, and
                                    ' Cloud fills both the description colour and the colour
                                    ' argument.
                                    CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "Cloud"), numRecieverParts, "Cloud", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                Else
                                    If (blnIsCasement OrElse blnIsAwning OrElse blnIsForgentCasementAwningDirectSet OrElse (strProductName = "Casement/Awning Picture Sash Set")) Then
                                        'New cover part for aluminum jamb ends
                                        strMullCoverSupportDescriptioHolder = "Mull Cover"
                                        strPartDescriptionHolder = "MW009"
                                        ' Without Glastra/Wood, the cover is MW009 at 1 9/16 short
                                        ' for casement and awning and MW009 at 1 19/32 short on
                                        ' Forgent 2.0 hung. Other hung units get MW018 at 2 5/8
                                        ' short.
                                        MullPost_Forgent_Length = numMullLength - 1.5625
                                    ElseIf (blnIsDoubleHung OrElse blnIsSlider OrElse blnIsForgentHungDirectSet OrElse (strProductName = "Double Hung Studio Sash Set")) Then
                                        'one cover part for alu mull.
                                        strMullCoverSupportDescriptioHolder = "Mull Cover"
                                        If Forgent2_0 Then
                                            strPartDescriptionHolder = "MW009"
                                            MullPost_Forgent_Length = numMullLength - 1.59375
                                        Else
                                            strPartDescriptionHolder = "MW018"
                                            If currentM.MullOrientation.ToString = "Vertical" Then
                                                MullPost_Forgent_Length = numMullLength - 2.625
                                            Else
                                                MullPost_Forgent_Length = numMullLength - 2.625
                                            End If
                                        End If
                                    End If
                                    ' This cover uses the interior mull cover colour, like the
                                    ' flush interior cover, so it takes the three-part form only
                                    ' for the listed interior colours.
                                    Dim Vinyl_mullfascia_width_opt5 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                    Dim vinyl_CutLengthSecondMullType_BottomReceptor5 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                    Dim vinyl_mullfascia_part_orientation_P5 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                    Dim vinyl_profile_number_P5 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                    Dim color_orientation_P5 As New MultilevelBomInstruction("Color Orientation", "Interior")
                                    Dim color_1_P5 As New MultilevelBomInstruction("Color", strInteriorMullCover)
                                    Dim numberMullCount_P5 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                    Dim NumberOfRecievers_P5 As New MultilevelBomInstruction("Quantity", 1.ToString)

                                    partsListForMullBom.Add(Vinyl_mullfascia_width_opt5)
                                    partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor5)
                                    partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P5)
                                    partsListForMullBom.Add(vinyl_profile_number_P5)
                                    partsListForMullBom.Add(color_orientation_P5)
                                    partsListForMullBom.Add(color_1_P5)
                                    partsListForMullBom.Add(numberMullCount_P5)
                                    partsListForMullBom.Add(NumberOfRecievers_P5)

                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If

                                    Dim partDescriptionArguments_P_cover5 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strInteriorMullCover, "")
                                    CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover5, 1, strInteriorMullCover, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                End If

                                'Aluminum Extrusion.
                                strMullCoverSupportDescriptioHolder = "Aluminum Reinforcement"
                                ' MW119 reinforcement is added for every impact and V707 mull,
                                ' whatever the model or product family.
                                strPartDescriptionHolder = "MW119"

                                ' Forgent 2.0 deducts 13/32 (0.40625) and older units deduct
                                ' 0.406, so 48 becomes 47.59375 or 47.594.
                                If Forgent2_0 Then
                                    MullPost_Forgent_Length = numMullLength - 0.40625
                                Else
                                    If currentM.MullOrientation.ToString = "Vertical" Then
                                        MullPost_Forgent_Length = numMullLength - 0.406
                                    Else
                                        MullPost_Forgent_Length = numMullLength - 0.406
                                    End If
                                End If
                                Dim Vinyl_mullfascia_width_opt8 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                ' For example, a 48-inch Forgent 2.0 mull writes "47.59375" and an
                                ' older one "47.594".
                                Dim vinyl_CutLengthSecondMullType_BottomReceptor8 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                Dim vinyl_mullfascia_part_orientation_P8 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                Dim vinyl_profile_number_P8 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                ' The reinforcement gets no colour or Color Orientation
                                ' instruction.
                                Dim numberMullCount_P8 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                Dim NumberOfRecievers_P8 As New MultilevelBomInstruction("Quantity", 1.ToString)
                                partsListForMullBom.Add(Vinyl_mullfascia_width_opt8)
                                partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor8)
                                partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P8)
                                partsListForMullBom.Add(vinyl_profile_number_P8)
                                partsListForMullBom.Add(numberMullCount_P8)
                                partsListForMullBom.Add(NumberOfRecievers_P8)
                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If

                                Dim partDescriptionArguments_P8 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                CreatePartByLookup(multiLevelBom, "Aluminum Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P8, 1, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                ' Forgent 2.0 also gets a spacer cut to the same length as the
                                ' reinforcement.
                                If Forgent2_0 Then
                                    'Aluminum Spacer insert for forgent 2.0
                                    strMullCoverSupportDescriptioHolder = "Aluminum Spacer"
                                    ' The spacer repeats the Forgent 2.0 reinforcement deduction
                                    ' instead of reading it back, so the two lengths have to be
                                    ' changed together.
                                    strPartDescriptionHolder = "MW120"
                                    MullPost_Forgent_Length = numMullLength - 0.40625
                                    Dim Vinyl_mullfascia_width_opt9 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                    Dim vinyl_CutLengthSecondMullType_R9 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                    Dim vinyl_mullfascia_part_orientation_R9 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                    Dim numberMullCount_R9fascia As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                    Dim color_orientation_R9fascia As New MultilevelBomInstruction("Parts For Mull", currentM.VisualIndicator)
                                    Dim quantity_split_R9fascia As New MultilevelBomInstruction("Quantity", 1.ToString)

                                    partsListForMullBom.Add(Vinyl_mullfascia_width_opt9)
                                    partsListForMullBom.Add(vinyl_CutLengthSecondMullType_R9)
                                    partsListForMullBom.Add(vinyl_mullfascia_part_orientation_R9)
                                    partsListForMullBom.Add(numberMullCount_R9fascia)
                                    partsListForMullBom.Add(color_orientation_R9fascia)
                                    partsListForMullBom.Add(quantity_split_R9fascia)
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If
                                    CreatePartByLookup(multiLevelBom, "Aluminum Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", ""), 1, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                End If

                                ' Each of the two mull ends takes one bracket. An end whose flag
                                ' is set gets a standard bracket and an end whose flag is clear
                                ' gets an offset bracket, so the two counts always add up to 2.
                                If mullend_Window Then
                                    SCexpensivelagslip += 1
                                Else
                                    SCexpensivelag += 1
                                End If
                                If mullend_VentOV Then
                                    SCexpensivelagslip += 1
                                Else
                                    SCexpensivelag += 1
                                End If

                                ' Example: both flags set give 2 standard brackets and 16 screws.
                                ' Both flags clear give 2 offset brackets and no bracket screws,
                                ' since screws are added only in this block.
                                If SCexpensivelagslip > 0 Then
                                    ' Both bracket types use the BHDMW profile. The fourth
                                    ' argument tells them apart: 1100000086 for standard brackets
                                    ' and 1100000087 for offset brackets.
                                    strPartDescriptionHolder = "BHDMW"
                                    ' The description holder starts with a space, and that space
                                    ' is passed into the description.
                                    strMullCoverSupportDescriptioHolder = " Standard Mull Bracket"
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If
                                    Dim partDescriptionArguments_BP As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                    ' The number of standard bracket ends, 1 or 2, is the lookup
                                    ' quantity. No Quantity instruction is added for the brackets
                                    ' or their screws.
                                    CreatePartByLookup(multiLevelBom, "Hardware", strPartDescriptionHolder, "1100000086", partDescriptionArguments_BP, SCexpensivelagslip, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                    strPartDescriptionHolder = "BFSMW"
                                    ' A doubled quote inside a Visual Basic string is one literal
                                    ' quote character, so the description carries an inch mark.
                                    strMullCoverSupportDescriptioHolder = "10 x 5/8"" PH Flat HD Tek 410 SS SMS"
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                    End If

                                    ' Eight screws per standard bracket. With both ends standard
                                    ' that is 16 screws; with one end standard it is 8.
                                    Dim QTYPerBracket As Single = 8.0

                                    Dim partDescriptionArguments_Screw As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                    CreatePartByLookup(multiLevelBom, "Fastener", strPartDescriptionHolder, "11000000311", partDescriptionArguments_Screw, SCexpensivelagslip * QTYPerBracket, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                End If
                                If SCexpensivelag > 0 Then
                                    strPartDescriptionHolder = "BHDMW"
                                    strMullCoverSupportDescriptioHolder = " Offset Mull Bracket"

                                    ' Offset brackets ship loose on field mulls. On factory mulls
                                    ' they are tagged as loose mull connectors belonging to this
                                    ' mull's counter.
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                                    ElseIf memFrameType = "FactoryMull" And (stringMullConnectorType = "Impact" Or stringMullConnectorType = "V707") Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Loose Mull Connectors", "Yes"))
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Mull Connectors " & looseMullCounterFromSMG, "True"))
                                    End If
                                    Dim partDescriptionArguments_BP As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                    ' The number of offset ends, 1 or 2, is the lookup quantity.
                                    CreatePartByLookup(multiLevelBom, "Hardware", strPartDescriptionHolder, "1100000087", partDescriptionArguments_BP, SCexpensivelag, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                End If

                                'Screws for the aluminum reinforcement
                                numRecieverParts = 0.0
                                ' Reinforcement screws use a 12-inch spacing, after the 6-inch
                                ' allowance set just below.
                                Dim alumScrewSpacing As Single = 12
                                memCoveSupportReceiverOrMullPostLength = 0.0
                                NumberOfStiffenerAluminumParts = 6.0
                                Dim numAlumScrewRows As Single = 0.0

                                Dim totalForgent2_0_alumscrew As New List(Of Single)
                                'minimum size of mull or more
                                totalForgent2_0_alumscrew.Add(2)

                                If currentM.MullOrientation.ToString = "Vertical" Then
                                    memCoveSupportReceiverOrMullPostLength = numMullLength - NumberOfStiffenerAluminumParts
                                    ' Screw rows for the aluminium reinforcement use 12-inch
                                    ' spacing after a 6-inch allowance, less one, rounded up. A
                                    ' vertical 48-inch mull gives (48 - 6) / 12 - 1 = 2.5, rounded
                                    ' up to 3, plus the fixed 2, which is 5 rows.
                                    numAlumScrewRows = Ceiling(memCoveSupportReceiverOrMullPostLength / alumScrewSpacing - 1)
                                    totalForgent2_0_alumscrew.Add(numAlumScrewRows)
                                Else
                                    ' Horizontal mulls get 4 extra rows before the spacing term. A
                                    ' horizontal 48-inch mull gives 2 + 4 + 3 = 9 rows.
                                    totalForgent2_0_alumscrew.Add(4)
                                    memCoveSupportReceiverOrMullPostLength = numMullLength - NumberOfStiffenerAluminumParts
                                    numAlumScrewRows = Ceiling(memCoveSupportReceiverOrMullPostLength / alumScrewSpacing - 1)
                                    totalForgent2_0_alumscrew.Add(numAlumScrewRows)
                                End If

                                Dim numberOfAlumScrews As Integer = 0
                                numberOfClipsRequired_OffSet = 0
                                numberOfClipsRequired_forceOffSet = 0.0
                                For Each numberOfClipsRequired_forceOffSet In totalForgent2_0_alumscrew
                                    numberOfClipsRequired_OffSet = numberOfClipsRequired_forceOffSet
                                    ' Each Single term is converted to Integer before it is added,
                                    ' as in the receptor loop.
                                    numberOfAlumScrews += numberOfClipsRequired_OffSet
                                Next
                                ' Two screws per row: 10 screws for the vertical example and 18
                                ' for the horizontal one.
                                numRecieverParts = numberOfAlumScrews * 2

                                ' Screw length follows the product: 1 1/4 for casement or awning
                                ' outside the picture sash set, 2 for the picture sash set, 1 3/4
                                ' for hung, slider and studio sets, and 1 for direct sets. The
                                ' branches are tested in this order, so a unit matching more than
                                ' one takes the first.
                                If (blnIsCasement Or blnIsAwning) AndAlso Not strProductName = "Casement/Awning Picture Sash Set" Then
                                    strPartDescriptionHolder = "BFSMW"
                                    strMullCoverSupportDescriptioHolder = "8-18 x 1 1/4"" PH Flat HD Tek 410 SS SMS"
                                    If memFrameType = "FieldMull" Then
                                    ElseIf memFrameType = "FactoryMull" And stringMullConnectorType = "Impact" Then
                                        ' Only Impact factory mulls mark these screws as loose
                                        ' mull connectors. V707 factory mulls and field mulls add
                                        ' no tag here.
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Loose Mull Connectors", "Yes"))
                                    End If
                                    Dim partDescriptionArguments_Screw As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                    ' Every screw branch uses the same count. For example, a
                                    ' vertical 48-inch mull gets 10 screws whichever screw length
                                    ' is chosen.
                                    CreatePartByLookup(multiLevelBom, "Fastener", strPartDescriptionHolder, "11000000309", partDescriptionArguments_Screw, numRecieverParts, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                ElseIf strProductName = "Casement/Awning Picture Sash Set" Then
                                    strPartDescriptionHolder = "BFSMW"
                                    strMullCoverSupportDescriptioHolder = "8 x 2"" PH Flat HD Tek 410 SS SMS"
                                    If memFrameType = "FieldMull" Then
                                    ElseIf memFrameType = "FactoryMull" And stringMullConnectorType = "Impact" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Loose Mull Connectors", "Yes"))
                                    End If
                                    Dim partDescriptionArguments_Screw As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                    CreatePartByLookup(multiLevelBom, "Fastener", strPartDescriptionHolder, "11000000310", partDescriptionArguments_Screw, numRecieverParts, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                ElseIf blnIsDoubleHung Or blnIsSlider Or strProductName = "Double Hung Studio Sash Set" Then
                                    strPartDescriptionHolder = "BFSMW"
                                    strMullCoverSupportDescriptioHolder = "8-18 x 1 3/4"" PH Flat HD Tek 410 SS SMS"
                                    If memFrameType = "FieldMull" Then
                                    ElseIf memFrameType = "FactoryMull" And stringMullConnectorType = "Impact" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Loose Mull Connectors", "Yes"))
                                    End If
                                    Dim partDescriptionArguments_Screw As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                    CreatePartByLookup(multiLevelBom, "Fastener", strPartDescriptionHolder, "11000000315", partDescriptionArguments_Screw, numRecieverParts, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                ElseIf blnIsForgentCasementAwningDirectSet Or blnIsForgentHungDirectSet Then
                                    strPartDescriptionHolder = "BFSMW"
                                    strMullCoverSupportDescriptioHolder = "8-18 x 1"" PH Flat HD Tek 410 SS SMS"
                                    If memFrameType = "FieldMull" Then
                                    ElseIf memFrameType = "FactoryMull" And stringMullConnectorType = "Impact" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Loose Mull Connectors", "Yes"))
                                    End If
                                    Dim partDescriptionArguments_Screw As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                    CreatePartByLookup(multiLevelBom, "Fastener", strPartDescriptionHolder, "11000000308", partDescriptionArguments_Screw, numRecieverParts, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                    CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                End If

                                'Mull Cap
                                If Not jamb1QuestionAnswer_Trim2.Contains("Remove Fin") Then
                                    ' Same cap rule as the flush joint, counted from the bracket
                                    ' flags. There is one cap per free end and none when the fin
                                    ' is removed. A horizontal mull with a drip cap and a free
                                    ' window end gets one fewer.
                                    If mullend_Window = False Then
                                        ' Example: a vertical mull with a free window end and its
                                        ' vent end inside another mull gets 1 cap.
                                        numberOfMullsBuyCap += 1
                                    End If
                                    If mullend_VentOV = False Then
                                        numberOfMullsBuyCap += 1
                                    End If
                                    If jamb1QuestionAnswer_Trim4.Contains("Yes") And (currentM.MullOrientation = MullOrientations.Horizontal And mullend_Window = False) Then
                                        numberOfMullsBuyCap -= 1
                                    End If
                                End If

                                strMullCoverSupportDescriptioHolder = "Mull Cap"
                                strPartDescriptionHolder = "MW126"
                                Dim Vinyl_Cap_Color_Connector As New MultilevelBomInstruction("Color", strTapeColor)
                                Dim color_1_Cap As New MultilevelBomInstruction("Cut Length", 4.ToString)
                                ' The count, 0 to 2, is written as text and is also passed as the
                                ' lookup quantity.
                                Dim QTY_Cap As New MultilevelBomInstruction("Quantity", numberOfMullsBuyCap.ToString)
                                Dim Ship_Loose_Cap As New MultilevelBomInstruction("Ship Loose", "Yes")
                                partsListForMullBom.Add(Vinyl_Cap_Color_Connector)
                                partsListForMullBom.Add(color_1_Cap)
                                partsListForMullBom.Add(QTY_Cap)
                                partsListForMullBom.Add(Ship_Loose_Cap)
                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                ElseIf memFrameType = "FactoryMull" Then
                                    ' Factory mull caps are tagged as loose mull connectors for
                                    ' this mull, while field mull caps carry the field mull tag.
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Loose Mull Connectors", "Yes"))
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Mull Connectors " & looseMullCounterFromSMG, "True"))
                                End If
                                Dim CapDescription As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strTapeColor, "")
                                CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, CapDescription, numberOfMullsBuyCap, strTapeColor, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)

                                ' Cart Name is set only once per mull BOM, whichever part reaches
                                ' it first.
                                For Each vinylMullCover_part As MultilevelBomPart In multiLevelBom.Parts
                                    ' The part class comes from the part's own Part Class
                                    ' instruction and stays empty when that instruction is
                                    ' missing.
                                    Dim vinylMullCoverPart_part_class As String = ""
                                    If Not vinylMullCover_part.Instructions.Item("Part Class") Is Nothing Then
                                        vinylMullCoverPart_part_class = vinylMullCover_part.Instructions.Item("Part Class").Value
                                    End If

                                    If (Not vinylMullCover_part.Description.Contains("Mull Cladding") Or Not vinylMullCover_part.Description.Contains("Mull Cover Support") Or Not vinylMullCoverPart_part_class = "Fastener" Or Not vinylMullCoverPart_part_class = "Hardware") AndAlso multiLevelBom.Instructions.Item("Cart Name") Is Nothing Then
                                        Dim vinylVertical_Top_caddy As New MultilevelBomInstruction("Cart Name", "40 - Mull")
                                        multiLevelBom.Instructions.Add(vinylVertical_Top_caddy)
                                    End If
                                Next

                            ' The doubled quote inside the literal makes it match the backend name
                            ' Reinforced 1/2" Mull, with an inch mark.
                            Case "Reinforced 1/2"" Mull"
                                ' Holds the anchor part number that is used as the lookup key in
                                ' the anchor step.
                                Dim vinylSeamCover_part_description As String = ""
                                ' The reinforced exterior cover uses the three-part form, the same
                                ' as the cap colour.
                                If strFrameExtColor = strFrameColor Then
                                    stringProductMatValue = strFrameColor
                                ElseIf strFrameExtColor = "Silver" Or strFrameExtColor = "Moondance" Then
                                    stringProductMatValue = strFrameExtColor & " | Cloud | " & strFrameExtColor
                                Else
                                    stringProductMatValue = strFrameExtColor & " | Sahara | " & strFrameExtColor
                                End If

                                ' Both flags start False. If the orientation is neither vertical
                                ' nor horizontal, both ends count as free, giving 8 anchors, 2
                                ' straps and, without Remove Fin, 2 caps.
                                Dim neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top As Boolean = False
                                Dim neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom As Boolean = False
                                Dim vinylSeamCover_QTYadjust_Override As Integer = 0
                                Dim vinylSeamCover_QTYadjust As Integer = 0
                                Dim numberOfMullsBuyCap_ROP As Integer = 0
                                Select Case currentM.MullOrientation
                                    Case MullOrientations.Vertical
                                        ' The argument order is the same as in the flush joint, so
                                        ' top and bottom mean the same ends here.
                                        GetMullInfo_EndsWithinMull(currentM, neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom, neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top)
                                    Case MullOrientations.Horizontal
                                        GetMullInfo_EndsWithinMull(currentM, neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top, neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom)
                                End Select
                                ' Anchors: 4 for each end that does not end within another mull,
                                ' so 0, 4 or 8.
                                If neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top = False Then
                                    ' Example: one end within another mull and one end free give 4
                                    ' anchors, 1 strap and at most 1 cap.
                                    vinylSeamCover_QTYadjust_Override += 4
                                End If
                                If neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom = False Then
                                    vinylSeamCover_QTYadjust_Override += 4
                                End If
                                ' Straps: one for each free end, so 0 to 2.
                                If neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top = False Then
                                    vinylSeamCover_QTYadjust += 1
                                End If
                                If neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom = False Then
                                    vinylSeamCover_QTYadjust += 1
                                End If
                                ' Caps follow the same rule as the other joint types. There is one
                                ' per free end, none when "Remove Fin" is chosen, and one fewer
                                ' for a horizontal mull with a drip cap and a free top end.
                                If Not jamb1QuestionAnswer_Trim2.Contains("Remove Fin") Then
                                    If neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top = False Then
                                        numberOfMullsBuyCap_ROP += 1
                                    End If
                                    If neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Bottom = False Then
                                        numberOfMullsBuyCap_ROP += 1
                                    End If
                                    If jamb1QuestionAnswer_Trim4.Contains("Yes") And (currentM.MullOrientation = MullOrientations.Horizontal And neddtoadjustcapCoverQTY_Strip_Part_Pulled_Off_Top = False) Then
                                        numberOfMullsBuyCap_ROP -= 1
                                    End If
                                End If
                                'Part 1
                                strMullCoverSupportDescriptioHolder = "Exterior Mull Cover"
                                ' The exterior cover is 0.4062 short and the interior cover 1 9/16
                                ' short, so a 48-inch mull gives 47.5938 and 46.4375.
                                strPartDescriptionHolder = "MW124"
                                If currentM.MullOrientation.ToString = "Vertical" Then
                                    MullPost_Forgent_Length = numMullLength - 0.4062
                                Else
                                    MullPost_Forgent_Length = numMullLength - 0.4062
                                End If
                                Dim Vinyl_mullfascia_width_opt As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                Dim vinyl_CutLengthSecondMullType_BottomReceptor As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                Dim vinyl_mullfascia_part_orientation_P As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                Dim vinyl_profile_number_P As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                Dim color_orientation_P As New MultilevelBomInstruction("Color Orientation", "Exterior")
                                ' The three-part exterior colour goes into this instruction, into
                                ' the description and into the lookup colour.
                                Dim color_1_P As New MultilevelBomInstruction("Color", stringProductMatValue)
                                Dim numberMullCount_P As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                Dim NumberOfRecievers_P As New MultilevelBomInstruction("Quantity", 1.ToString)

                                partsListForMullBom.Add(Vinyl_mullfascia_width_opt)
                                partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor)
                                partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P)
                                partsListForMullBom.Add(vinyl_profile_number_P)
                                partsListForMullBom.Add(color_orientation_P)
                                partsListForMullBom.Add(color_1_P)
                                partsListForMullBom.Add(numberMullCount_P)
                                partsListForMullBom.Add(NumberOfRecievers_P)

                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If

                                Dim partDescriptionArguments_P_cover As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", stringProductMatValue, "")
                                CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover, 1, stringProductMatValue, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                strMullCoverSupportDescriptioHolder = "Interior Mull Cover"
                                ' The interior cover uses the interior mull cover colour, so it
                                ' gets the three-part form only for the colours listed at the top.
                                strPartDescriptionHolder = "MW125"
                                If currentM.MullOrientation.ToString = "Vertical" Then
                                    MullPost_Forgent_Length = numMullLength - 1.5625
                                Else
                                    MullPost_Forgent_Length = numMullLength - 1.5625
                                End If
                                Dim Vinyl_mullfascia_width_opt1 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                ' For a 48-inch mull this writes "46.4375" in either orientation.
                                Dim vinyl_CutLengthSecondMullType_BottomReceptor1 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                Dim vinyl_mullfascia_part_orientation_P1 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                Dim vinyl_profile_number_P1 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                Dim color_orientation_P1 As New MultilevelBomInstruction("Color Orientation", "Interior")
                                Dim color_1_P1 As New MultilevelBomInstruction("Color", strInteriorMullCover)
                                Dim numberMullCount_P1 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                Dim NumberOfRecievers_P1 As New MultilevelBomInstruction("Quantity", 1.ToString)

                                partsListForMullBom.Add(Vinyl_mullfascia_width_opt1)
                                partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor1)
                                partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P1)
                                partsListForMullBom.Add(vinyl_profile_number_P1)
                                partsListForMullBom.Add(color_orientation_P1)
                                partsListForMullBom.Add(color_1_P1)
                                partsListForMullBom.Add(numberMullCount_P1)
                                partsListForMullBom.Add(NumberOfRecievers_P1)

                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If

                                Dim partDescriptionArguments_P_cover1 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strInteriorMullCover, "")
                                CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_cover1, 1, strInteriorMullCover, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                'Aluminum Stiffener
                                strMullCoverSupportDescriptioHolder = "Aluminum Stiffener"
                                ' The stiffener profile depends on the generation, but both are
                                ' cut 0.4687 short, so 48 becomes 47.5313.
                                If Forgent2_0 Then
                                    strPartDescriptionHolder = "MW129"
                                    If currentM.MullOrientation.ToString = "Vertical" Then
                                        MullPost_Forgent_Length = numMullLength - 0.4687
                                    Else
                                        MullPost_Forgent_Length = numMullLength - 0.4687
                                    End If
                                Else
                                    strPartDescriptionHolder = "MW128"
                                    If currentM.MullOrientation.ToString = "Vertical" Then
                                        MullPost_Forgent_Length = numMullLength - 0.4687
                                    Else
                                        MullPost_Forgent_Length = numMullLength - 0.4687
                                    End If
                                End If

                                Dim Vinyl_mullfascia_width_opt2 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                ' For a 48-inch mull this writes "47.5313" for both stiffener
                                ' profiles.
                                Dim vinyl_CutLengthSecondMullType_BottomReceptor2 As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                Dim vinyl_mullfascia_part_orientation_P2 As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                Dim vinyl_profile_number_P2 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                ' The stiffener has no colour instructions. Its list is the width
                                ' option, cut length, orientation, profile, visual indicator and
                                ' quantity.
                                Dim color_orientation_P2 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                Dim color_1_P2 As New MultilevelBomInstruction("Quantity", 1.ToString)

                                partsListForMullBom.Add(Vinyl_mullfascia_width_opt2)
                                partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomReceptor2)
                                partsListForMullBom.Add(vinyl_mullfascia_part_orientation_P2)
                                partsListForMullBom.Add(vinyl_profile_number_P2)
                                partsListForMullBom.Add(color_orientation_P2)
                                partsListForMullBom.Add(color_1_P2)

                                ' The stiffener length is captured here, before any later part can
                                ' reassign the shared length. This keeps the screw count below
                                ' tied to this stiffener.
                                Dim fullLengthOfStiffener As Single = MullPost_Forgent_Length

                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If

                                Dim partDescriptionArguments_P_stiffner As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                ' The stiffener is looked up as an Aluminum Extrusion with no
                                ' colour, using the profile chosen by generation.
                                CreatePartByLookup(multiLevelBom, "Aluminum Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, partDescriptionArguments_P_stiffner, 1, "", strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)

                                'Stiffener screws
                                numRecieverParts = 0.0
                                Dim stiffenerScrewSpacing As Single = 12
                                memCoveSupportReceiverOrMullPostLength = 0.0
                                ' This is the 5.5-inch allowance subtracted from the stiffener
                                ' length before dividing by the 12-inch spacing.
                                NumberOfStiffenerAluminumParts = 5.5
                                Dim numStiffenerScrewRows As Single = 0.0

                                Dim totalStiffnerSimtecToCountQTY As New List(Of Single)
                                'minimum size of mull or more
                                totalStiffnerSimtecToCountQTY.Add(2)

                                ' Stiffener screws are counted from the stiffener's own cut
                                ' length, not the mull length, with 12-inch spacing after a
                                ' 5.5-inch allowance. For a 48-inch mull the stiffener is 47.5313,
                                ' and (47.5313 - 5.5) / 12 - 1 = 2.50, rounded up to 3. Adding the
                                ' fixed 2 gives 5 rows.
                                memCoveSupportReceiverOrMullPostLength = fullLengthOfStiffener - NumberOfStiffenerAluminumParts
                                ' A mull with zero length gives a stiffener of -0.4687 and a term
                                ' of Ceiling(-5.9687 / 12 - 1) = -1. That leaves 1 row and 2
                                ' screws.
                                numStiffenerScrewRows = Ceiling(memCoveSupportReceiverOrMullPostLength / stiffenerScrewSpacing - 1)
                                totalStiffnerSimtecToCountQTY.Add(numStiffenerScrewRows)

                                Dim numstifferScrews As Integer = 0
                                numberOfClipsRequired_OffSet = 0
                                For Each numberOfClipsRequired_forceOffSet In totalStiffnerSimtecToCountQTY
                                    numberOfClipsRequired_OffSet = numberOfClipsRequired_forceOffSet
                                    ' The same Integer conversion and summing as the receptor and
                                    ' reinforcement loops.
                                    numstifferScrews += numberOfClipsRequired_OffSet
                                Next
                                ' Two screws per row, 10 for the 48-inch example. These screws are
                                ' looked up by fixed part number and description, with no profile
                                ' and no product code.
                                numRecieverParts = numstifferScrews * 2
                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If
                                'forgent2.0 custom alum part
                                CreatePartByLookup(multiLevelBom, "Fastener", "", "1100000631", "Screw #8-18x1 #2 HXWHDT17 ZN", numRecieverParts, "", "Aluminun Stiffner Screw", "", partsListForMullBom)

                                ' Anchors are added when the Prep for Installation answer contains
                                ' "No", or when the Installation Prep answer is set and does not
                                ' mention "Drill". insertScrews is 1 or 0 and acts as a flag in
                                ' the test below.
                                Dim insertFourAnchors As Boolean = jamb1QuestionAnswer_Trim2.Contains("No")
                                Dim insertScrews As Integer = If(jamb1QuestionAnswer_Trim <> "" AndAlso Not jamb1QuestionAnswer_Trim.Contains("Drill"), 1, 0)

                                If insertFourAnchors Or insertScrews Then
                                    strMullCoverSupportDescriptioHolder = "Mulling Anchors"
                                    ' Anchors and their screws both take the 4-per-free-end count,
                                    ' so a mull with both ends free gets 8 of each. With no free
                                    ' end the count is 0 and both lookups still run.
                                    Dim numAnchors As Single = vinylSeamCover_QTYadjust_Override

                                    ' An "Other" jamb depth is replaced by the Other Jamb Depth
                                    ' answer before the anchor length is chosen.
                                    If jamb1QuestionAnswer_JambDepth = "Other" Then
                                        ' The method-level answer is overwritten here, so the
                                        ' substitution also holds for the later reinforced mulls
                                        ' in this call.
                                        jamb1QuestionAnswer_JambDepth = jamb2QuestionAnswer_jamdepth2
                                    End If

                                    'get sill than jam depth and if sill is minor use long part.
                                    Dim usingLongerAnchors As Boolean = False
                                    ' The test is strictly less-than, so equal converted values
                                    ' keep the standard anchor.
                                    If JambBase < CommonConstants.Frac2Num(jamb1QuestionAnswer_JambDepth) Then
                                        usingLongerAnchors = True
                                    End If
                                    ' 1100000183 is the longer anchor and 254095 the standard one.
                                    If usingLongerAnchors Then
                                        vinylSeamCover_part_description = "1100000183"
                                    Else
                                        vinylSeamCover_part_description = "254095"
                                    End If

                                    ' The anchor count is added as a Quantity instruction before
                                    ' the tags, and the lookup receives the same count.
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Quantity", numAnchors.ToString))
                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                        ' Anchors ship loose on field mulls. On factory mulls they
                                        ' are tagged as loose mull connectors for this mull's
                                        ' counter.
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                                    ElseIf memFrameType = "FactoryMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Loose Mull Connectors", "Yes"))
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Mull Connectors " & looseMullCounterFromSMG, "True"))
                                    End If
                                    Dim vinylSeamCover_PartDescription_Anchors As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")

                                    ' The anchor is looked up by the chosen number alone, with an
                                    ' empty profile and an empty product code.
                                    CreatePartByLookup(multiLevelBom, "Hardware", "", vinylSeamCover_part_description, vinylSeamCover_PartDescription_Anchors, numAnchors, "", strMullCoverSupportDescriptioHolder, "", partsListForMullBom)

                                    'mulling screws.
                                    strMullCoverSupportDescriptioHolder = "Screw #8-18x1/2 PPH Self Tapping"

                                    ' Anchor screws reuse the anchor count, so there is one screw
                                    ' for each anchor.
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Quantity", numAnchors.ToString))

                                    If memFrameType = "FieldMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                                    ElseIf memFrameType = "FactoryMull" Then
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Loose Mull Connectors", "Yes"))
                                        partsListForMullBom.Add(New MultilevelBomInstruction("Mull Connectors " & looseMullCounterFromSMG, "True"))
                                    End If
                                    Dim vinylSeamCover_PartDescription_Screw As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")

                                    ' 935020 is the same screw number used for the strap screws
                                    ' below.
                                    CreatePartByLookup(multiLevelBom, "Fastener", "", "935020", vinylSeamCover_PartDescription_Screw, numAnchors, "", strMullCoverSupportDescriptioHolder, "", partsListForMullBom)

                                End If

                                'Mull straps
                                strMullCoverSupportDescriptioHolder = "Mull Strap"
                                ' The strap quantity is the per-end count, 0 to 2, not the anchor
                                ' count.
                                partsListForMullBom.Add(New MultilevelBomInstruction("Quantity", vinylSeamCover_QTYadjust.ToString))
                                ' Straps are added for every reinforced mull, whatever the
                                ' installation answers. Only the strap number and its screw count
                                ' depend on those answers.
                                Dim stringDescriptionStrap As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")

                                Dim numberOfStrapScrews As Single = 0.0

                                ' Direct Set products whose Installation Prep answer mentions
                                ' "Drill" use strap 1100000665 with 6 screws each. Every other
                                ' case uses strap 1100000412 with 4 screws each.
                                If strProductName.Contains("Direct Set") AndAlso jamb1QuestionAnswer_Trim.Contains("Drill") Then
                                    numberOfStrapScrews = 6.0
                                    ' The strap count, 0 to 2, is the lookup quantity in both
                                    ' branches.
                                    CreatePartByLookup(multiLevelBom, "Hardware", "", "1100000665", stringDescriptionStrap, vinylSeamCover_QTYadjust, "", strMullCoverSupportDescriptioHolder, "", partsListForMullBom)
                                Else
                                    numberOfStrapScrews = 4.0
                                    CreatePartByLookup(multiLevelBom, "Hardware", "", "1100000412", stringDescriptionStrap, vinylSeamCover_QTYadjust, "", strMullCoverSupportDescriptioHolder, "", partsListForMullBom)
                                End If
                                strMullCoverSupportDescriptioHolder = "Screw #8-18x1/2 PPH Self Tapping"
                                ' Example: two free ends on a drilled direct set give 2 straps and
                                ' 12 screws; in any other case the same mull gets 8 screws.
                                Dim numStrapScrews As Single = vinylSeamCover_QTYadjust * numberOfStrapScrews
                                partsListForMullBom.Add(New MultilevelBomInstruction("Quantity", numStrapScrews.ToString))
                                ' Strap screws get the field mull tag, but here they get no Ship
                                ' Loose or loose connector tags, unlike the anchor screws.
                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If

                                Dim stringDescriptionScrewStrap As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", "")
                                ' The strap screws use the same fastener number as the anchor
                                ' screws, with the count computed above.
                                CreatePartByLookup(multiLevelBom, "Fastener", "", "935020", stringDescriptionScrewStrap, numStrapScrews, "", strMullCoverSupportDescriptioHolder, "", partsListForMullBom)

                                strMullCoverSupportDescriptioHolder = "Mull Cap"
                                strPartDescriptionHolder = "MW126"

                                Dim Vinyl_Cap_Color_Connector As New MultilevelBomInstruction("Color", strTapeColor)
                                Dim color_1_Cap As New MultilevelBomInstruction("Cut Length", 4.ToString)
                                ' The cap count here follows the Remove Fin and Drip Cap rules,
                                ' unlike the strap count, which ignores them.
                                Dim QTY_Cap As New MultilevelBomInstruction("Quantity", numberOfMullsBuyCap_ROP.ToString)
                                ' Like the other joint types, the cap is marked Ship Loose on its
                                ' own instructions.
                                Dim Ship_Loose_Cap As New MultilevelBomInstruction("Ship Loose", "Yes")
                                partsListForMullBom.Add(Vinyl_Cap_Color_Connector)
                                partsListForMullBom.Add(color_1_Cap)
                                partsListForMullBom.Add(QTY_Cap)
                                partsListForMullBom.Add(Ship_Loose_Cap)
                                If memFrameType = "FieldMull" Then
                                    partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                End If
                                Dim stringDescriptionCap As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strTapeColor, "")
                                CreatePartByLookup(multiLevelBom, "Vinyl Extrusion", strPartDescriptionHolder, strPartDescriptionHolder, stringDescriptionCap, numberOfMullsBuyCap_ROP, strTapeColor, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)

                                ' Here the Model answer must equal "Glastra/Wood" exactly, while
                                ' the other joint types accept any answer that contains it.
                                If jamb1QuestionAnswer_Trim5 = "Glastra/Wood" Then
                                    If Forgent2_0 Then
                                        ' Forgent 2.0 cladding is 2.5937 short and other cladding
                                        ' 2.375 short, so 48 becomes 45.4063 or 45.625.
                                        strMullCoverSupportDescriptioHolder = "3 1/8"" Mull Wood Cladding"
                                        ' Forgent 2.0 uses profile 3999, described as 3 1/8 inch
                                        ' cladding. Other generations use 3998, described as 2 7/8
                                        ' inch.
                                        strPartDescriptionHolder = "3999"
                                        If currentM.MullOrientation.ToString = "Vertical" Then
                                            MullPost_Forgent_Length = numMullLength - 2.5937
                                        Else
                                            MullPost_Forgent_Length = numMullLength - 2.5937
                                        End If

                                        Dim Vinyl_mullfascia_width_opt4 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                        Dim vinyl_CutLengthSecondMullType_BottomCladding As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                        Dim vinyl_CutLengthSecondMullOrientation_BottomCladding As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                        Dim vinyl_mullfascia_orientation_P As New MultilevelBomInstruction("Orientation", currentM.MullOrientation.ToString)
                                        Dim vinyl_profile_number_H4 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                        Dim color_orientation_R4fascia As New MultilevelBomInstruction("Color Orientation", "Interior")
                                        Dim color_1_R4fascia As New MultilevelBomInstruction("Color", strSpeciesIntColorForgent)
                                        Dim color_2_R4fascia As New MultilevelBomInstruction("Species", "Pine")
                                        Dim numberMullCount_R4 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                        Dim NumberOfRecievers_R4 As New MultilevelBomInstruction("Quantity", 1.ToString)

                                        partsListForMullBom.Add(Vinyl_mullfascia_width_opt4)
                                        partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomCladding)
                                        partsListForMullBom.Add(vinyl_CutLengthSecondMullOrientation_BottomCladding)
                                        partsListForMullBom.Add(vinyl_mullfascia_orientation_P)
                                        partsListForMullBom.Add(vinyl_profile_number_H4)
                                        partsListForMullBom.Add(color_orientation_R4fascia)
                                        partsListForMullBom.Add(color_1_R4fascia)
                                        partsListForMullBom.Add(color_2_R4fascia)
                                        partsListForMullBom.Add(numberMullCount_R4)
                                        partsListForMullBom.Add(NumberOfRecievers_R4)

                                        If memFrameType = "FieldMull" Then
                                            partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                        End If

                                        Dim CladdingMullingActionSet_Description_bottom_R4_R5 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strSpeciesIntColorForgent)
                                        ' The cladding is looked up as a Wood Part with the
                                        ' interior species colour.
                                        CreatePartByLookup(multiLevelBom, "Wood Part", strPartDescriptionHolder, strPartDescriptionHolder, CladdingMullingActionSet_Description_bottom_R4_R5, 1, strSpeciesIntColorForgent, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                        CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                    Else
                                        strMullCoverSupportDescriptioHolder = "2 7/8"" Mull Wood Cladding"
                                        strPartDescriptionHolder = "3998"
                                        If currentM.MullOrientation.ToString = "Vertical" Then
                                            ' For a 48-inch mull this gives 45.625, the same as
                                            ' the casement cladding in the other joints.
                                            MullPost_Forgent_Length = numMullLength - 2.375
                                        Else
                                            MullPost_Forgent_Length = numMullLength - 2.375
                                        End If

                                        Dim Vinyl_mullfascia_width_opt4 As New MultilevelBomInstruction("Mull Width Option", CurrentMullConnectorString)
                                        Dim vinyl_CutLengthSecondMullType_BottomCladding As New MultilevelBomInstruction("Cut Length", MullPost_Forgent_Length.ToString)
                                        Dim vinyl_CutLengthSecondMullOrientation_BottomCladding As New MultilevelBomInstruction("Part Orientation", currentM.MullOrientation.ToString)
                                        Dim vinyl_mullfascia_orientation_P As New MultilevelBomInstruction("Orientation", currentM.MullOrientation.ToString)
                                        Dim vinyl_profile_number_H4 As New MultilevelBomInstruction("Part Profile", strPartDescriptionHolder)
                                        Dim color_orientation_R4fascia As New MultilevelBomInstruction("Color Orientation", "Interior")
                                        Dim color_1_R4fascia As New MultilevelBomInstruction("Color", strSpeciesIntColorForgent)
                                        Dim color_2_R4fascia As New MultilevelBomInstruction("Species", "Pine")
                                        Dim numberMullCount_R4 As New MultilevelBomInstruction("Parts for Mull", currentM.VisualIndicator)
                                        Dim NumberOfRecievers_R4 As New MultilevelBomInstruction("Quantity", 1.ToString)

                                        partsListForMullBom.Add(Vinyl_mullfascia_width_opt4)
                                        partsListForMullBom.Add(vinyl_CutLengthSecondMullType_BottomCladding)
                                        partsListForMullBom.Add(vinyl_CutLengthSecondMullOrientation_BottomCladding)
                                        partsListForMullBom.Add(vinyl_mullfascia_orientation_P)
                                        partsListForMullBom.Add(vinyl_profile_number_H4)
                                        partsListForMullBom.Add(color_orientation_R4fascia)
                                        partsListForMullBom.Add(color_1_R4fascia)
                                        partsListForMullBom.Add(color_2_R4fascia)
                                        partsListForMullBom.Add(numberMullCount_R4)
                                        partsListForMullBom.Add(NumberOfRecievers_R4)
                                        If memFrameType = "FieldMull" Then
                                            partsListForMullBom.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & looseMullCounterFromSMG, "True"))
                                        End If

                                        Dim CladdingMullingActionSet_Description_bottom_R4 As String = BOM_CreatePartDescription(strMullCoverSupportDescriptioHolder, "", strSpeciesIntColorForgent)
                                        CreatePartByLookup(multiLevelBom, "Wood Part", strPartDescriptionHolder, strPartDescriptionHolder, CladdingMullingActionSet_Description_bottom_R4, 1, strSpeciesIntColorForgent, strMullCoverSupportDescriptioHolder, strWindowBOMProductCode, partsListForMullBom)
                                        CreatePartGeoBom_CombineGeoBomParts(multiLevelBom)
                                    End If
                                End If

                                ' As in the other joint types, Cart Name is set once, by the first
                                ' part that passes the test.
                                For Each vinylMullCover_part As MultilevelBomPart In multiLevelBom.Parts
                                    ' The part class comes from the part's Part Class instruction,
                                    ' or stays empty when it is missing.
                                    Dim vinylMullCoverPart_part_class As String = ""
                                    If Not vinylMullCover_part.Instructions.Item("Part Class") Is Nothing Then
                                        vinylMullCoverPart_part_class = vinylMullCover_part.Instructions.Item("Part Class").Value
                                    End If

                                    If Not vinylMullCover_part.Description.Contains("Mull Cladding") Or Not vinylMullCover_part.Description.Contains("Mull Cover Support") Or Not vinylMullCoverPart_part_class = "Fastener" Or Not vinylMullCoverPart_part_class = "Hardware" Then
                                        If multiLevelBom.Instructions.Item("Cart Name") Is Nothing Then
                                            Dim vinylVertical_Top_caddy As New MultilevelBomInstruction("Cart Name", "40 - Mull")
                                            ' The Cart Name "40 - Mull" goes on the mull BOM, and
                                            ' the Nothing test keeps it to one entry.
                                            multiLevelBom.Instructions.Add(vinylVertical_Top_caddy)
                                        End If
                                    Else
                                        If vinylMullCover_part.Description = "Aluminum Stiffener" AndAlso multiLevelBom.Instructions.Item("Cart Name") Is Nothing Then
                                            Dim vinylVertical_Top_caddy As New MultilevelBomInstruction("Cart Name", "Rebar")
                                            multiLevelBom.Instructions.Add(vinylVertical_Top_caddy)
                                        End If
                                    End If
                                Next

                        End Select
                    End If

                    ' This runs after every part for the mull exists, so all of them, including
                    ' those added inside the joint-type branches, ship loose when the mull is a
                    ' factory mull.
                    If currentM.MullType = MullTypes.FactoryMull Then
                        For Each vinylmullcover_part As MultilevelBomPart In multiLevelBom.Parts
                            ' The part and its parent mull BOM are both passed, once for each part
                            ' of this mull.
                            AddNewPartInstruction(vinylmullcover_part, multiLevelBom, "Ship Loose", "Yes")
                        Next
                    End If
                Else
                    ' NoMull entries only advance the index, so the next mull still pairs with its
                    ' own position.
                    listIndex += 1
                End If

            Next
            ' The group-level Loose Field Mull Kit is added only when at least one field mull was
            ' processed and no factory mull was. A single factory mull in the list suppresses it.
            If ShouldAddMulls And needsLooseFieldMullsKit Then
                Dim vinyl_Loose_Field_Mull_Kit2 As New MultilevelBomInstruction("Loose Field Mull Kit", "Yes")
                ' The kit instruction is written on the Mull Components node itself, not on any
                ' mull BOM.
                vinyl_memBOM.Instructions.Add(vinyl_Loose_Field_Mull_Kit2)
                needsLooseFieldMullsKit = True
            End If
            ' Only a BOM that has received entries is attached to Common and given assembly
            ' instructions.
            If vinyl_memBOM.Count > 0 Then
                Common.MultiLevelBOM.Add(vinyl_memBOM)
                ' The assembly instructions are added only after the node has been attached to
                ' Common.
                AddMullAssemblyInstructions(Common, vinyl_memBOM)
            End If
        End If

        ' This runs even when the group has no mulls. Only the exact answer "Yes (Head Only)" adds
        ' the drip cap, whereas the cap deductions above accept any answer containing "Yes".
        If jamb1QuestionAnswer_Trim4 = "Yes (Head Only)" Then
            ' The drip cap routine receives only Common and does not use any mull selected here.
            VinylAddForgentDripCap_New(Common)
        End If


    End Sub
#End Region
End Class
