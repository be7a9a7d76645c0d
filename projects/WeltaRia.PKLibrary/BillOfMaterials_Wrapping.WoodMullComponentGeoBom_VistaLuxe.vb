' Builds the "Mull Components" section of a multilevel bill of materials for the mulls in the
' sub-mull group that holds the first window of a wrapping, for wood mulls next to VistaLuxe
' products. Wrapping and window answers are read first, then each kept mull gets its own child
' node with assembly instructions and parts: an interior wood mull casing, optional connection
' barbs and extension jamb fillers, an aluminum exterior mull cover and an optional interior
' aluminum cover. Helper routines then add steel, miscellaneous and spread-mull parts to the same
' node. The whole section is attached to Common.MultiLevelBOM only when it ends up holding
' entries.
Imports ZALDETIA.Components
Imports TormeVex
Imports WeltaRia
Imports System.Math
Imports ZALDETIA.Collections

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Works entirely from Common.Windows(0): its sub-mull group, its parent wrapping and its
    ''' answers drive every decision, and Common.Mulls decides which group mulls this call owns.
    ''' Values read before the loop (casing, frame prep, sill, ship-loose, operation, colours) are
    ''' shared by every mull, while MullCoverSpecies, question and the casing sizes are reassigned
    ''' per mull.
    ''' </summary>
    Public Sub WoodMullComponentGeoBom_VistaLuxe(ByVal Common As WeltaRia.AVSACommon)
        ' The sub-mull group supplies the full mull list and the window list (WIDs) that later
        ' steps search for door, transom and leftmost-window checks.
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        Dim CurrentWrapping As VSAWrapping = CType(Common.Windows(0).ParentWrapping, VSAWrapping)
        Dim CategoryName As String = "Casing-Jambs-Trim"
        Dim QuestionName As String = "Jamb Base"
        Dim SearchSections As Boolean = False
        ' Jamb Base is read with SearchSections False, while the later Casing-Jambs-Trim questions
        ' are read with SearchSections True.
        Dim JambBase_Frac As String = GetQuestionCurrentBackEndValue(CurrentWrapping, CategoryName, QuestionName, SearchSections)
        Dim JambBase_Num As Single = Frac2Num(JambBase_Frac)
        CurrentWrapping = CType(Common.Windows(0).ParentWrapping, VSAWrapping)
        CategoryName = "Casing-Jambs-Trim"
        QuestionName = "Exterior Casing/Accessories"
        SearchSections = True
        ' Each Casing-Jambs-Trim question is asked of the same parent wrapping of the first
        ' window; CurrentWrapping is re-cast before each call but always from that same window.
        Dim Casing As String = GetQuestionCurrentBackEndValue(CurrentWrapping, CategoryName, QuestionName, SearchSections)
        CurrentWrapping = CType(Common.Windows(0).ParentWrapping, VSAWrapping)
        CategoryName = "Casing-Jambs-Trim"
        QuestionName = "Interior Frame Prep"
        SearchSections = True
        ' IFP is compared later with "Include Wood Adapter for Drywall Return" to decide whether a
        ' non-full casing gets the drywall-return deductions or the flat 1.75 deduction.
        Dim IFP As String = GetQuestionCurrentBackEndValue(CurrentWrapping, CategoryName, QuestionName, SearchSections)
        CurrentWrapping = CType(Common.Windows(0).ParentWrapping, VSAWrapping)
        CategoryName = "Casing-Jambs-Trim"
        QuestionName = "Door Sill"
        SearchSections = True
        ' DoorSill only matters for a vertical mull that touches an exterior door, starts at
        ' StartY 0 and whose first window's Operation is "Outswing"; then it replaces the casing
        ' cut length outright.
        Dim DoorSill As String = GetQuestionCurrentBackEndValue(CurrentWrapping, CategoryName, QuestionName, SearchSections)
        CategoryName = "Unit"
        QuestionName = "Operation"
        SearchSections = True
        ' Although held as EntryDoorHingeSide, this is the "Operation" answer of the first window
        ' itself, not of the wrapping, and it is later compared with "Outswing".
        Dim EntryDoorHingeSide As String = GetQuestionCurrentBackEndValue(Common.Windows(0), CategoryName, QuestionName, SearchSections)
        ' The interior frame ColorFinish becomes the Color instruction of every wood mull casing
        ' part.
        Dim FrameColor As String = GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Interior", True).ColorFinish
        CurrentWrapping = CType(Common.Windows(0).ParentWrapping, VSAWrapping)
        CategoryName = "Casing-Jambs-Trim"
        QuestionName = "Ship Factory Mulled, Mull Covers Loose"
        SearchSections = True
        ' ShipLoose is tested later with Contains("Interior") and Contains("Exterior"), so one
        ' answer can flag the interior casing, the exterior cover, both or neither for the loose
        ' kit.
        Dim ShipLoose As String = GetQuestionCurrentBackEndValue(CurrentWrapping, CategoryName, QuestionName, SearchSections)
        Dim IsLooseMullKit As Boolean = False
        ' Any non-empty answer other than exactly "No" counts as a loose mull kit.
        If ShipLoose <> "No" And ShipLoose.Length > 0 Then
            IsLooseMullKit = True
        End If
        Dim MullInstructionList As New MultilevelBomInstructionList
        ' With no mulls in the group nothing is built and Common.MultiLevelBOM is left unchanged.
        If SMG.Mulls.Count > 0 Then
            Dim BOM_MullComponents As New MultilevelBom("Mull Components", 0)
            BOM_MullComponents.Description = BOM_MullComponents.Name
            ' Species and finish instructions are put on the Mull Components node before any mull
            ' child is added to it.
            AddSpeciesFinishAssemblyInstructions_MullComponents(Common.Windows(0), BOM_MullComponents)
            ' The interior frame description supplies the casing species and the vinyl colour
            ' text, while the exterior description supplies the colour, finish, codes and QA text
            ' written onto the aluminum exterior mull cover.
            Dim SFCDI_Interior As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Interior", True)
            Dim SFCDI_Exterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(Common.Windows(0), "Frame", "Exterior", True)
            Dim SFC_Color As String = SFCDI_Exterior.Color
            Dim SFC_Finish As String = SFCDI_Exterior.Finish
            Dim SFC_ColorCode As String = SFCDI_Exterior.ColorCode
            Dim SFC_ColorAbbreviation As String = SFCDI_Exterior.ColorAbbreviation
            Dim SFC_Color_QA As String = SFCDI_Exterior.Color_QA
            Dim SFC_MullCasing_PartSpecies As String = SFCDI_Interior.Species
            ' This starting value is only a placeholder in practice: for factory and field mulls
            ' every branch of the casing Select below assigns a profile string to MullCoverSpecies
            ' before it is used.
            Dim MullCoverSpecies As String = SFCDI_Exterior.Species
            Dim MullSpeciesFinishColor As String = SFCDI_Interior.ColorFinish
            Dim BOM_Mull_Count As Single = 0
            Dim BOM_ProductName_ConnectionType As String = ""
            Dim BOM_MullCasing_PartName As String = ""
            ' Maps each mull to its interior casing kind; mulls missing from the dictionary are
            ' treated as Full further down.
            Dim MullInteriorMullCasingInfoDict As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = GetInteriorMullCasingInfo(SMG)
            ' Starts True and is switched off as soon as any factory mull is processed; if it
            ' stays True the whole node gets a "Loose Field Mull Kit" instruction after the loop.
            Dim ThisIsWithIGU As Boolean = True
            Dim ThisIsCasingCut_SteelMulls As Boolean = False
            ' indexLookupDict runs parallel to ListOfMulls: entry k holds the 1-based position, in
            ' SMG.Mulls, of the k-th kept mull, so BOM names keep the group numbering even when
            ' mulls are skipped.
            Dim indexLookupDict As New List(Of Integer)
            Dim indexCount As Integer = 1
            Dim ListOfMulls As New List(Of Mull)
            ' doEvens is True only when the group's first window is the very same object as this
            ' call's first window, so exactly one caller per group also picks up the field mulls.
            Dim doEvens As Boolean = CType(SMG.WIDs(0) Is Common.Windows(0), Boolean)
            ' Example: group mulls [field, factory not in Common.Mulls, factory in Common.Mulls]
            ' with doEvens True keeps mulls 1 and 3 and records [1, 3]; with doEvens False only
            ' mull 3 is kept and [3] is recorded.
            For Each loopMull As Mull In SMG.Mulls
                If doEvens Then
                    If loopMull.MullType = MullTypes.FieldMull Then
                        ListOfMulls.Add(loopMull)
                        indexLookupDict.Add(indexCount)
                    ElseIf loopMull.MullType = MullTypes.FactoryMull Then
                        ' Factory mulls are matched by reference against Common.Mulls, so only
                        ' mulls this call owns are listed.
                        For Each WindowObject As Mull In Common.Mulls
                            If loopMull Is WindowObject Then
                                ListOfMulls.Add(loopMull)
                                indexLookupDict.Add(indexCount)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    For Each WindowObject As Mull In Common.Mulls
                        If loopMull Is WindowObject Then
                            ListOfMulls.Add(loopMull)
                            indexLookupDict.Add(indexCount)
                            Exit For
                        End If
                    Next
                End If
                ' indexCount advances for every group mull, kept or not, which is what keeps the
                ' recorded positions aligned with SMG.Mulls.
                indexCount += 1
            Next
            Dim lookupCount As Integer = 0
            ' Kept mulls are walked in the order they were collected; lookupIndex is taken before
            ' lookupCount is advanced so it stays a 0-based index into indexLookupDict.
            For Each loopMull_Provided As Mull In ListOfMulls
                Dim loopMull As Mull = loopMull_Provided
                Dim lookupIndex As Integer = lookupCount
                lookupCount += 1
                ' A mull is turned into BOM lines only when its type is known and it has both a
                ' selected option and a current answer; otherwise it is skipped, and
                ' BOM_Mull_Count does not advance.
                If loopMull.MullType <> MullTypes.Unknown Then
                    If loopMull.SelectedMullOption IsNot Nothing Then
                        If loopMull.CurrentAnswer IsNot Nothing Then
                            BOM_Mull_Count += 1
                            ' MullCounter is the suffix of the "Field Mull Wood/Metal N" and "Mull
                            ' Connectors N" flags, tying each loose part to its loose mull.
                            Dim MullCounter As Integer = BOM_GetLooseMullCounter(SMG, loopMull)
                            Dim BOM_Mull As New MultilevelBom("Mull " & BOM_Mull_Count, 1)
                            ' The constructor name is replaced here. The number comes from
                            ' indexLookupDict at this mull's position in ListOfMulls, so each
                            ' name follows the group position recorded for the matching kept
                            ' mull.
                            BOM_Mull.Name = "Mull " & CStr(indexLookupDict(lookupIndex))
                            BOM_Mull.Description = BOM_Mull.Name
                            BOM_MullComponents.Add(BOM_Mull)
                            ' The option's BackendName selects the special paths below: "Mitered
                            ' Corner" stops processing, "Steel Stiffener" switches the casing to
                            ' steel cut sizes, and "Spread Mull" changes descriptions and adds
                            ' spread-mull parts.
                            BOM_ProductName_ConnectionType = loopMull.SelectedMullOption.BackendName
                            Dim BOM_Mull_Type = loopMull.MullType.ToString
                            Dim BOM_MullWidth_Option = loopMull.CurrentAnswer.DisplayName
                            BOM_MullCasing_PartName = BOM_MullWidth_Option
                            ' mullLength runs along the mull and mullHeight across it: a
                            ' horizontal mull uses Width for length and Height across, a vertical
                            ' one the reverse. Any other orientation leaves both at 0.
                            Dim mullLength As Single = 0.0
                            Dim mullHeight As Single = 0.0
                            Dim mullWidth As Single = loopMull.Width
                            Dim mullHeight2 As Single = loopMull.Height
                            If loopMull.MullOrientation.ToString = "Horizontal" Then
                                mullLength = mullWidth
                                mullHeight = mullHeight2
                            ElseIf loopMull.MullOrientation.ToString = "Vertical" Then
                                mullLength = mullHeight2
                                mullHeight = mullWidth
                            End If
                            ' The rounding group is written onto the casing, exterior cover and
                            ' interior cover only when it is non-empty.
                            Dim Argument_RoundingGroup As String = GetMullWoodExtrusionRoundingGroup(loopMull)
                            AddNewAssembyInstruction(BOM_Mull, "Mull Length", mullLength)
                            AddNewAssembyInstruction(BOM_Mull, "Mull Type", loopMull.MullType.ToString)
                            AddNewAssembyInstruction(BOM_Mull, "Mull Connection Type", BOM_ProductName_ConnectionType)
                            AddNewAssembyInstruction(BOM_Mull, "Mull Width", loopMull.Value)
                            AddNewAssembyInstruction(BOM_Mull, "Mull Orientation", loopMull.MullOrientation.ToString)
                            AddNewAssembyInstruction(BOM_Mull, "Mull Width Option", loopMull.CurrentAnswer.DisplayName)
                            AddNewAssembyInstruction(BOM_Mull, "Mull Visual Indicator", loopMull.VisualIndicator)
                            ' A field mull marks itself as a loose kit; a factory mull clears
                            ' ThisIsWithIGU, and this happens before the mitered-corner exit, so
                            ' mitered factory mulls clear it too.
                            If BOM_Mull_Type = "FieldMull" Then
                                AddNewAssembyInstruction(BOM_Mull, "Loose Field Mull Kit", "Yes")
                                IsLooseMullKit = True
                            ElseIf BOM_Mull_Type = "FactoryMull" Then
                                ThisIsWithIGU = False
                            End If
                            ' Mitered-corner mulls keep their mull-level instructions but get no
                            ' parts, and Continue For also skips the Ship Loose marking at the end
                            ' of the loop body.
                            If BOM_ProductName_ConnectionType.Contains("Mitered Corner") Then
                                Continue For
                            End If
                            ' Full is the default casing kind; it selects the Full branches in the
                            ' profile choice, the cut-length deductions and the extension jamb
                            ' fillers.
                            Dim InteriorMullCasingType As CommonConstants.MilenixInteriorMullCasingInfo = CommonConstants.MilenixInteriorMullCasingInfo.Full
                            If MullInteriorMullCasingInfoDict.ContainsKey(loopMull) Then
                                InteriorMullCasingType = MullInteriorMullCasingInfoDict(loopMull)
                            End If
                            Dim interiorMullCasingAnswer As String = ""
                            ' The casing answer is used only when both the question and its
                            ' current answer are visible; otherwise it stays empty, which sends
                            ' the profile choice to Case Else.
                            Dim interiorMullCasingQuestion As ExtensibleMullQuestion = loopMull.QuestionsForSelectedOption("Interior Mull Casing")
                            If interiorMullCasingQuestion IsNot Nothing AndAlso interiorMullCasingQuestion.Visible Then
                                If interiorMullCasingQuestion.CurrentAnswer IsNot Nothing Then
                                    If interiorMullCasingQuestion.CurrentAnswer.Visible Then
                                        interiorMullCasingAnswer = interiorMullCasingQuestion.CurrentAnswer.DisplayName
                                    End If
                                End If
                            End If
                            ThisIsCasingCut_SteelMulls = BOM_ProductName_ConnectionType = "Steel Stiffener"
                            ' Starting cover thickness 0.3125 and width 1.75; both are replaced
                            ' below when the casing answer gives a size or the profile choice sets
                            ' a width.
                            Dim spreadMullCover1_Virtual_InteriorMullCoverWidth As Single = 0.3125
                            Dim spreadMullCover1_Virtual_InteriorMullCoverHeight As Single = 1.75
                            Dim spreadMullCasing_Virtual_Width As String = interiorMullCasingAnswer
                            ' The answer is reduced to a width text. Example: "Standard (9/16")"
                            ' becomes 9/16" and then 9/16" Mull Casing, which matches a Case
                            ' below. An empty answer becomes plain "Mull Casing" with no leading
                            ' space.
                            spreadMullCasing_Virtual_Width = Replace(spreadMullCasing_Virtual_Width, "Standard (", "")
                            spreadMullCasing_Virtual_Width = Replace(spreadMullCasing_Virtual_Width, ")", "")
                            ' The bare width text, such as 9/16" or empty, is kept for the
                            ' drywall-adapter test, which excludes the empty and 5/16" widths.
                            Dim spreadMullCasing_Width As String = spreadMullCasing_Virtual_Width
                            If interiorMullCasingAnswer <> "" Then
                                spreadMullCasing_Virtual_Width = spreadMullCasing_Virtual_Width & " "
                            End If
                            spreadMullCasing_Virtual_Width = spreadMullCasing_Virtual_Width & "Mull Casing"
                            ' A Flush casing has no fixed width, so one is derived from the jamb
                            ' depth of a suitable window and written into the text in place of
                            ' "Flush".
                            If spreadMullCasing_Virtual_Width.Contains("Flush") Then
                                Dim spreadMullCasing_Length As Single = 4.5625
                                Dim windowObjectToUse As AWindow = Common.Windows(0)
                                ' The first group window that is Inswing and either an exterior
                                ' door whose Sidelite Operation is not "Fixed - Direct Set" or a
                                ' swinging-door transom whose Frame Type is not "Direct Set"
                                ' supplies the depths; without one, the first window is used.
                                For Each loopWindow As AWindow In SMG.WIDs
                                    Dim windowSideliteOperation As String
                                    windowSideliteOperation = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Sidelite Operation", True)
                                    Dim windowFrameType As String
                                    windowFrameType = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Frame Type", True)
                                    Dim windowOperation As String
                                    windowOperation = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Operation", True)
                                    ' VB's And binds tighter than Or, so the test reads Inswing
                                    ' AndAlso ((door And sidelite) Or (transom And frame type)).
                                    If windowOperation = "Inswing" AndAlso (CSSharedFunctions.CC_IsExteriorDoor(loopWindow) = True And windowSideliteOperation <> "Fixed - Direct Set" Or CSSharedFunctions.CC_IsSwingingDoorTransom(loopWindow) = True And windowFrameType <> "Direct Set") Then
                                        windowObjectToUse = loopWindow
                                        Exit For
                                    End If
                                Next
                                Dim windowPrepThickness As String = GetQuestionCurrentBackEndValue(windowObjectToUse, "Unit", "Frame Thickness", True)
                                Dim jambDepth As String = GetQuestionCurrentBackEndValue(CType(windowObjectToUse.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True)
                                Dim jambDepth_Num As Single = Frac2Num(jambDepth)
                                Dim frameDepth As Single = jambDepth_Num
                                ' Example with a 6 9/16" jamb depth (6.5625) and a frame thickness
                                ' other than 2 1/8": frameDepth 6.25 falls under 6.5625, so the
                                ' casing length is 5.5625 and the cover thickness is 6.5625 -
                                ' 5.5625 = 1.0.
                                frameDepth = frameDepth - spreadMullCover1_Virtual_InteriorMullCoverWidth
                                ' With a 2 1/8" frame thickness the steps move up by 0.375 to
                                ' 4.9375, 5.9375 and 6.9375, with thresholds 5.9375 and 6.9375.
                                If windowPrepThickness = "2 1/8""" Then 'Fix for 994
                                    Select Case frameDepth
                                        Case Is < 5.9375
                                            spreadMullCasing_Length = 4.9375
                                        Case Is < 6.9375
                                            spreadMullCasing_Length = 5.9375
                                        Case Else
                                            spreadMullCasing_Length = 6.9375
                                    End Select
                                Else
                                    Select Case frameDepth
                                        Case Is < 5.5625
                                            spreadMullCasing_Length = 4.5625
                                        Case Is < 6.5625
                                            spreadMullCasing_Length = 5.5625
                                        Case Else
                                            spreadMullCasing_Length = 6.5625
                                    End Select
                                End If
                                spreadMullCover1_Virtual_InteriorMullCoverWidth = jambDepth_Num - spreadMullCasing_Length
                                ' The remainder of the jamb depth after the casing length is
                                ' turned into fractional inch text plus an inch mark, and that
                                ' text replaces "Flush" in the casing description.
                                Dim spreadMullCasing As String = CommonConstants.Num2Frac(spreadMullCover1_Virtual_InteriorMullCoverWidth) & """"
                                spreadMullCasing_Virtual_Width = Replace(spreadMullCasing_Virtual_Width, "Flush", spreadMullCasing)
                            End If
                            Dim mullCasing_Width As String = spreadMullCasing_Virtual_Width
                            ' Any text ending in an inch mark and " Mull Casing" has its number
                            ' parsed back into the cover thickness, so standard and derived Flush
                            ' sizes both set the Part Thickness value.
                            If mullCasing_Width.Contains(""" Mull Casing") Then
                                Dim backendWidth As String = mullCasing_Width.Replace(""" Mull Casing", "")
                                spreadMullCover1_Virtual_InteriorMullCoverWidth = Frac2Num(backendWidth)
                            End If
                            AddNewAssembyInstruction(BOM_Mull, "Interior Mull Casing", interiorMullCasingAnswer)
                            Dim Width_String As String = ""
                            ' If this instruction exists and holds only an inch mark, both the
                            ' local copy and the instruction become 0"; Width_String is used only
                            ' in spread-mull cover descriptions.
                            If BOM_Mull.Instructions("Mull Width (Fractional Inches)") IsNot Nothing Then
                                Width_String = BOM_Mull.Instructions("Mull Width (Fractional Inches)").Value
                                If Width_String = """" Then
                                    Width_String = "0"""
                                    BOM_Mull.Instructions("Mull Width (Fractional Inches)").Value = "0"""
                                End If
                            End If
                            Dim question As String = ""
                            Dim vinylApply As Boolean = False
                            ' Only factory and field mulls get parts; other known types keep just
                            ' their mull-level instructions.
                            If BOM_Mull_Type = "FactoryMull" Or BOM_Mull_Type = "FieldMull" Then
                                ' Each named casing width picks a profile code and a cover width.
                                ' Non-steel mulls use 1.75 plus the mull's thickness across (for
                                ' example 1.75 + 0.5 = 2.25). Steel-stiffener mulls use fixed
                                ' widths: 2.015625, or 2.265625 when the width option starts with
                                ' 1/2" Steel.
                                Select Case mullCasing_Width
                                    Case "5/16"" Mull Casing"
                                        ' For the 5/16" width only the Full kind uses a different
                                        ' profile and 1.25 instead of 1.75; both steel branches
                                        ' for the non-full kind give the same result.
                                        If InteriorMullCasingType.ToString.StartsWith("Full") Then
                                            MullCoverSpecies = "4184"
                                            question = "Interior Mull Casing"
                                            spreadMullCover1_Virtual_InteriorMullCoverHeight = 1.25 + mullHeight
                                        Else
                                            If ThisIsCasingCut_SteelMulls = False Then
                                                MullCoverSpecies = "4185"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = 1.75 + mullHeight
                                            ElseIf ThisIsCasingCut_SteelMulls = True Then
                                                MullCoverSpecies = "4185"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = 1.75 + mullHeight
                                            End If
                                        End If
                                    Case "9/16"" Mull Casing"
                                        If ThisIsCasingCut_SteelMulls = False Then
                                            MullCoverSpecies = "4181"
                                            question = "Interior Mull Casing"
                                            spreadMullCover1_Virtual_InteriorMullCoverHeight = 1.75 + mullHeight
                                        ElseIf ThisIsCasingCut_SteelMulls = True Then
                                            If loopMull.CurrentAnswer.DisplayName.StartsWith("1/2"" Steel") = False Then
                                                MullCoverSpecies = "4188"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = (1.75 + 0.265625)
                                            Else
                                                MullCoverSpecies = "4222"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = (1.75 + 0.515625)
                                            End If
                                        End If
                                    Case "13/16"" Mull Casing"
                                        If ThisIsCasingCut_SteelMulls = False Then
                                            MullCoverSpecies = "4182"
                                            question = "Interior Mull Casing"
                                            spreadMullCover1_Virtual_InteriorMullCoverHeight = 1.75 + mullHeight
                                        ElseIf ThisIsCasingCut_SteelMulls = True Then
                                            If loopMull.CurrentAnswer.DisplayName.StartsWith("1/2"" Steel") = False Then
                                                MullCoverSpecies = "4189"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = (1.75 + 0.265625)
                                            Else
                                                MullCoverSpecies = "4223"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = (1.75 + 0.515625)
                                            End If
                                        End If
                                    Case "1 3/16"" Mull Casing"
                                        If ThisIsCasingCut_SteelMulls = False Then
                                            MullCoverSpecies = "4230"
                                            question = "Interior Mull Casing"
                                            spreadMullCover1_Virtual_InteriorMullCoverHeight = 1.75 + mullHeight
                                        ElseIf ThisIsCasingCut_SteelMulls = True Then
                                            If loopMull.CurrentAnswer.DisplayName.StartsWith("1/2"" Steel") = False Then
                                                MullCoverSpecies = "4231"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = (1.75 + 0.265625)
                                            Else
                                                MullCoverSpecies = "4232"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = (1.75 + 0.515625)
                                            End If
                                        End If
                                    Case "1 11/16"" Mull Casing"
                                        If ThisIsCasingCut_SteelMulls = False Then
                                            MullCoverSpecies = "4197"
                                            question = "Interior Mull Casing"
                                            spreadMullCover1_Virtual_InteriorMullCoverHeight = 1.75 + mullHeight
                                        ElseIf ThisIsCasingCut_SteelMulls = True Then
                                            If loopMull.CurrentAnswer.DisplayName.StartsWith("1/2"" Steel") = False Then
                                                MullCoverSpecies = "4196"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = (1.75 + 0.265625)
                                            Else
                                                MullCoverSpecies = "4224"
                                                question = "Interior Mull Casing"
                                                spreadMullCover1_Virtual_InteriorMullCoverHeight = (1.75 + 0.515625)
                                            End If
                                        End If
                                    ' Widths not listed here, including an empty answer and most
                                    ' derived Flush widths, leave question empty, so the casing
                                    ' gets an empty Part Type unless the single-door Flush
                                    ' override below applies.
                                    Case Else
                                        MullCoverSpecies = "9999"
                                End Select
                                '' START check for Vista Lux Bar
                                Dim thisIsWith_Single_Door As Boolean = False
                                Dim windowObject_ExteriorDoor As Boolean = False
                                Dim windowObject_DirectSet As Boolean = False
                                Dim thisIsVistaLuxe As Boolean = False
                                ' Scans the windows on both sides of the mull (left and right for
                                ' vertical, top and bottom for horizontal) and records whether any
                                ' is an exterior door, any Inswing door has a sidelite other than
                                ' "Fixed - Direct Set", or any is a VistaLuxe wood core.
                                If loopMull.MullOrientation = MullOrientations.Vertical Then
                                    If loopMull.LeftWindows.Count > 0 Then
                                        For Each loopWindow As AWindow In loopMull.LeftWindows
                                            If CSSharedFunctions.CC_IsExteriorDoor(loopWindow) = True Then
                                                windowObject_ExteriorDoor = True
                                                For Each loopWindow2 As AWindow In loopMull.RightWindows
                                                    ' Only for vertical mulls: a door facing a "Direct
                                                    ' Set" window across the mull with the same StartY
                                                    ' sets windowObject_DirectSet.
                                                    If CSSharedFunctions.CustomString("ReturnWindowProductName", , loopWindow2) = "Direct Set" Then
                                                        If loopWindow.StartY = loopWindow2.StartY Then
                                                            windowObject_DirectSet = True
                                                        End If
                                                    End If
                                                Next
                                                Dim windowOperation As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Operation", True)
                                                Dim sidelightOperation As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Sidelite Operation", True)
                                                If windowOperation = "Inswing" And sidelightOperation <> "Fixed - Direct Set" Then
                                                    thisIsWith_Single_Door = True
                                                End If
                                            End If
                                            If CSSharedFunctions.CC_IsVistaLuxeWoodCore(loopWindow) = True Then
                                                thisIsVistaLuxe = True
                                            End If
                                        Next
                                    End If
                                    If loopMull.RightWindows.Count > 0 Then
                                        For Each loopWindow As AWindow In loopMull.RightWindows
                                            If CSSharedFunctions.CC_IsExteriorDoor(loopWindow) = True Then
                                                windowObject_ExteriorDoor = True
                                                For Each loopWindow2 As AWindow In loopMull.LeftWindows
                                                    If CSSharedFunctions.CustomString("ReturnWindowProductName", , loopWindow2) = "Direct Set" Then
                                                        If loopWindow.StartY = loopWindow2.StartY Then
                                                            windowObject_DirectSet = True
                                                        End If
                                                    End If
                                                Next
                                                Dim windowOperation As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Operation", True)
                                                Dim sidelightOperation As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Sidelite Operation", True)
                                                If windowOperation = "Inswing" And sidelightOperation <> "Fixed - Direct Set" Then
                                                    thisIsWith_Single_Door = True
                                                End If
                                            End If
                                            If CSSharedFunctions.CC_IsVistaLuxeWoodCore(loopWindow) = True Then
                                                thisIsVistaLuxe = True
                                            End If
                                        Next
                                    End If
                                ElseIf loopMull.MullOrientation = MullOrientations.Horizontal Then
                                    If loopMull.TopWindows.Count > 0 Then
                                        For Each loopWindow As AWindow In loopMull.TopWindows
                                            If CSSharedFunctions.CC_IsExteriorDoor(loopWindow) = True Then
                                                windowObject_ExteriorDoor = True
                                                Dim windowOperation As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Operation", True)
                                                Dim sidelightOperation As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Sidelite Operation", True)
                                                If windowOperation = "Inswing" And sidelightOperation <> "Fixed - Direct Set" Then
                                                    thisIsWith_Single_Door = True
                                                End If
                                            End If
                                            If CSSharedFunctions.CC_IsVistaLuxeWoodCore(loopWindow) = True Then
                                                thisIsVistaLuxe = True
                                            End If
                                        Next
                                    End If
                                    If loopMull.BottomWindows.Count > 0 Then
                                        For Each loopWindow As AWindow In loopMull.BottomWindows
                                            If CSSharedFunctions.CC_IsExteriorDoor(loopWindow) = True Then
                                                windowObject_ExteriorDoor = True
                                                Dim windowOperation As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Operation", True)
                                                Dim sidelightOperation As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Sidelite Operation", True)
                                                If windowOperation = "Inswing" And sidelightOperation <> "Fixed - Direct Set" Then
                                                    thisIsWith_Single_Door = True
                                                End If
                                            End If
                                            If CSSharedFunctions.CC_IsVistaLuxeWoodCore(loopWindow) = True Then
                                                thisIsVistaLuxe = True
                                            End If
                                        Next
                                    End If
                                End If
                                '' END check for Vista Lux Bar
                                If thisIsWith_Single_Door = True And interiorMullCasingAnswer.Contains("Flush") = True Then
                                    MullCoverSpecies = "4184"
                                    question = "Interior Mull Casing"
                                    spreadMullCover1_Virtual_InteriorMullCoverHeight = 1.25 + mullHeight
                                End If
                                ' The part is held as Object, so Description and ID are bound at
                                ' run time; ID and the Profile instruction both carry the chosen
                                ' profile code.
                                Dim BOM_MullCasing As Object = New MultilevelBomPart(MullCoverSpecies)
                                BOM_MullCasing.Description = "Interior Mull Cover " & loopMull.MullOrientation.ToString()
                                BOM_MullCasing.ID = MullCoverSpecies
                                AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Profile", MullCoverSpecies)
                                AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Part Type", question)
                                Dim AddDrywallReturnAdapter As Boolean = False
                                Dim MullEndsWithinMull As Boolean = False
                                Dim MullEndsWithinMullOrAtGlassMull As Boolean = False
                                ' Both flags start False and are passed to
                                ' GetMullInfo_EndsWithinMull; each end the helper reports as set
                                ' triggers its own deduction below.
                                GetMullInfo_EndsWithinMull(loopMull, MullEndsWithinMull, MullEndsWithinMullOrAtGlassMull)
                                Dim vinylAdjustment As Integer = 0
                                Dim MullCutLength As Single
                                MullCutLength = mullLength
                                ' Full casing takes 0.625 off per flagged end; for example an 80"
                                ' vertical mull with both flags set is cut to 78.75.
                                If InteriorMullCasingType.ToString.StartsWith("Full") Then
                                    If MullEndsWithinMull = True Then
                                        MullCutLength = MullCutLength - 0.625
                                    End If
                                    If MullEndsWithinMullOrAtGlassMull = True Then
                                        MullCutLength = MullCutLength - 0.625
                                    End If
                                    ' For a vertical Flush Full casing whose second flag is False,
                                    ' the cut grows by the gap between the smallest StartY on the
                                    ' left and on the right. Example: left windows starting at 0
                                    ' and right ones at 2 add 2.
                                    If interiorMullCasingAnswer.Contains("Flush") = True And loopMull.MullOrientation = MullOrientations.Vertical Then
                                        If MullEndsWithinMullOrAtGlassMull = False Then
                                            Dim highestLeftWindow As Single = 0
                                            Dim highestRightWindow As Single = 0
                                            If loopMull.LeftWindows.Count > 0 Then
                                                For Each loopWindow As AWindow In loopMull.LeftWindows
                                                    ' The first window seeds the minimum, so the
                                                    ' starting 0 is never compared; an empty side keeps
                                                    ' 0.
                                                    If loopWindow Is loopMull.LeftWindows(0) OrElse loopWindow.StartY < highestLeftWindow Then
                                                        highestLeftWindow = loopWindow.StartY
                                                    End If
                                                Next
                                            End If
                                            If loopMull.RightWindows.Count > 0 Then
                                                For Each loopWindow As AWindow In loopMull.RightWindows
                                                    If loopWindow Is loopMull.RightWindows(0) OrElse loopWindow.StartY < highestRightWindow Then
                                                        highestRightWindow = loopWindow.StartY
                                                    End If
                                                Next
                                            End If
                                            If SinglesAreEqual(highestLeftWindow, highestRightWindow) = False Then
                                                If highestLeftWindow > highestRightWindow Then
                                                    MullCutLength = MullCutLength + (highestLeftWindow - highestRightWindow)
                                                Else
                                                    MullCutLength = MullCutLength + (highestRightWindow - highestLeftWindow)
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Non-full casings lose 0.875 per flagged end when
                                    ' drywall-return prep is chosen and the width is neither empty
                                    ' nor 5/16"; otherwise they lose a flat 1.75.
                                    If IFP = "Include Wood Adapter for Drywall Return" AndAlso Not (spreadMullCasing_Width = "" Or spreadMullCasing_Width = "5/16""") Then
                                        If MullEndsWithinMull = True Then
                                            MullCutLength = MullCutLength - 0.875
                                        End If
                                        If MullEndsWithinMullOrAtGlassMull = True Then
                                            MullCutLength = MullCutLength - 0.875
                                        End If
                                        ' The adapter is added unless both flags are True, so one
                                        ' flagged end or none still gets it.
                                        If Not (MullEndsWithinMull And MullEndsWithinMullOrAtGlassMull) Then
                                            AddDrywallReturnAdapter = True
                                        End If
                                    Else
                                        MullCutLength = MullCutLength - 1.75
                                    End If
                                End If
                                Dim MullRadiusLengthOffset As Single = 0.0
                                ' Adds 0.03125 for each window beyond the first on the busier
                                ' side. Example: a vertical mull with 3 left and 2 right windows
                                ' gets 2 × 0.03125 = 0.0625; one window per side adds nothing.
                                Select Case loopMull.MullOrientation
                                    Case MullOrientations.Horizontal
                                        Dim highestItemCount As Single = CType(loopMull.TopWindows, ArrayList).Count - 1
                                        If CType(loopMull.BottomWindows, ArrayList).Count > CType(loopMull.TopWindows, ArrayList).Count Then
                                            highestItemCount = CType(loopMull.BottomWindows, ArrayList).Count - 1
                                        End If
                                        If highestItemCount > 0 Then
                                            MullRadiusLengthOffset = highestItemCount * 0.03125
                                        End If
                                    Case MullOrientations.Vertical
                                        Dim highestItemCount As Single = CType(loopMull.LeftWindows, ArrayList).Count - 1
                                        If CType(loopMull.RightWindows, ArrayList).Count > CType(loopMull.LeftWindows, ArrayList).Count Then
                                            highestItemCount = CType(loopMull.RightWindows, ArrayList).Count - 1
                                        End If
                                        If highestItemCount > 0 Then
                                            MullRadiusLengthOffset = highestItemCount * 0.03125
                                        End If
                                End Select
                                ' This override discards the earlier deductions and starts again
                                ' from the full length; for example an "Aluminum" sill on an 80"
                                ' mull gives 77.625. The window-count offset is still added
                                ' afterwards.
                                If windowObject_ExteriorDoor = True And loopMull.MullOrientation = MullOrientations.Vertical And loopMull.StartY = 0 And EntryDoorHingeSide = "Outswing" Then
                                    Select Case DoorSill
                                        Case "ADA-compliant w/o Thermal Break"
                                            MullCutLength = mullLength - 1.125
                                        Case "ADA-compliant w/ Thermal Break"
                                            MullCutLength = mullLength - 1.375
                                        Case "Aluminum"
                                            MullCutLength = mullLength - 2.375
                                    End Select
                                End If
                                ' The cut length written is the adjusted casing length plus the
                                ' window-count offset.
                                AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Cut Length", MullCutLength + MullRadiusLengthOffset)
                                AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Quantity", 1)
                                If Argument_RoundingGroup <> "" Then AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Wood/Extrusion Length Rounding Group", Argument_RoundingGroup)
                                ' vinylApply starts False and nothing in this routine sets it, so
                                ' the wood branch supplies class, colour, width, thickness and
                                ' species.
                                If vinylApply Then
                                    AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Part Class", "Vinyl Component")
                                    AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Color", MullSpeciesFinishColor)
                                Else
                                    AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Part Class", "Wood Part")
                                    AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Color", FrameColor)
                                    AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Part Width", spreadMullCover1_Virtual_InteriorMullCoverHeight)
                                    AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Part Thickness", spreadMullCover1_Virtual_InteriorMullCoverWidth)
                                    AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Interior Species", SFC_MullCasing_PartSpecies)
                                    AddNewPartInstruction(BOM_MullCasing, BOM_Mull, "Exterior Species", "-")
                                End If
                                BOM_Mull.Parts.Add(BOM_MullCasing)
                                ' The loose flag goes on the Mull Components node, not on the
                                ' mull, and is keyed by MullCounter; it applies to field mulls,
                                ' interior ship-loose answers and casings that get the drywall
                                ' adapter.
                                If BOM_Mull_Type = "FieldMull" Or ShipLoose.Contains("Interior") Or AddDrywallReturnAdapter Then
                                    AddNewPartInstruction(BOM_MullCasing, BOM_MullComponents, "Field Mull Wood/Metal " & MullCounter, "True")
                                End If
                                ' Basic casings next to VistaLuxe wood-core windows get connection
                                ' barbs, counted per window from its height on a vertical mull or
                                ' its width on a horizontal one.
                                If InteriorMullCasingType.ToString.StartsWith("Basic") Then
                                    Dim vistaLuxeBarbQuantity As Integer = 0
                                    Dim windowList As New WindowList
                                    If loopMull.MullOrientation = MullOrientations.Vertical Then
                                        windowList.AddRange(loopMull.LeftWindows)
                                        windowList.AddRange(loopMull.RightWindows)
                                    ElseIf loopMull.MullOrientation = MullOrientations.Horizontal Then
                                        windowList.AddRange(loopMull.TopWindows)
                                        windowList.AddRange(loopMull.BottomWindows)
                                    End If
                                    For Each loopWindow As AWindow In windowList
                                        If CSSharedFunctions.CC_IsVistaLuxeWoodCore(loopWindow) Then
                                            Dim addedFieldMullWoodCasingMiterLength As Single = 0.0
                                            If loopMull.MullOrientation = MullOrientations.Vertical Then
                                                vistaLuxeBarbQuantity = vistaLuxeBarbQuantity + GetVistaLuxeConnectionBarbQuantity(loopWindow.Height)
                                            ElseIf loopMull.MullOrientation = MullOrientations.Horizontal Then
                                                vistaLuxeBarbQuantity = vistaLuxeBarbQuantity + GetVistaLuxeConnectionBarbQuantity(loopWindow.Width)
                                            End If
                                        End If
                                    Next
                                    ' No barb part is created when the total is zero; otherwise a
                                    ' 2" cut length and, when loose, a connector flag are added to
                                    ' MullInstructionList before the lookup part is made.
                                    If vistaLuxeBarbQuantity > 0 Then
                                        Dim barbLengthCut As Single = 2.0
                                        MullInstructionList.Add(New MultilevelBomInstruction("Cut Length", barbLengthCut))
                                        If BOM_Mull_Type = "FieldMull" Or ShipLoose.Contains("Interior") Or AddDrywallReturnAdapter Then
                                            MullInstructionList.Add(New MultilevelBomInstruction("Mull Connectors " & MullCounter, "True"))
                                        End If
                                        CreatePartByLookup(BOM_Mull, "Vinyl Component", "B5211", "5157550", "Connection Barb", vistaLuxeBarbQuantity, "", "Connection Barb", "", MullInstructionList)
                                    End If
                                End If
                                ' Full casings get extension jamb filler parts along each side of
                                ' the mull, skipping stretches covered by Inswing VistaLuxe
                                ' Collection doors or transoms that meet the same door/transom
                                ' test used for the Flush depth.
                                If InteriorMullCasingType.ToString.StartsWith("Full") Then
                                    Dim windowsThatShouldNotGetExtPrefab As New WindowList
                                    For Each loopWindow As AWindow In SMG.WIDs
                                        Dim SMG_WindowIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(loopWindow)
                                        Dim SMG_WindowIsSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(loopWindow)
                                        Dim SMG_WindowFrameType As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Frame Type", True)
                                        Dim SMG_WindowIsiLiteSide As String = GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Sidelite Operation", True)
                                        If loopWindow.SeriesName = "VistaLuxe Collection" Then
                                            If GetQuestionCurrentBackEndValue(loopWindow, "Unit", "Operation", True) = "Inswing" Then
                                                If SMG_WindowIsExteriorDoor = True And SMG_WindowIsiLiteSide <> "Fixed - Direct Set" Or SMG_WindowIsSwingingDoorTransom = True And SMG_WindowFrameType <> "Direct Set" Then
                                                    windowsThatShouldNotGetExtPrefab.Add(loopWindow)
                                                End If
                                            End If
                                        End If
                                    Next
                                    Dim itemsList As New List(Of Single)
                                    ' Side 0 is the bottom or left windows, side 1 the top or
                                    ' right; the start and end positions are reset for each side.
                                    For Each Argument_Orientation_Index As Integer In New Integer() {0, 1}
                                        Dim previousWindowHChar As Single = 0
                                        Dim currentWindowHChar As Single = 0
                                        Dim windowList As New WindowList
                                        If Argument_Orientation_Index = 0 Then
                                            Select Case loopMull.MullOrientation
                                                Case MullOrientations.Horizontal
                                                    windowList.AddRange(loopMull.BottomWindows)
                                                Case MullOrientations.Vertical
                                                    windowList.AddRange(loopMull.LeftWindows)
                                            End Select
                                        Else
                                            Select Case loopMull.MullOrientation
                                                Case MullOrientations.Horizontal
                                                    windowList.AddRange(loopMull.TopWindows)
                                                Case MullOrientations.Vertical
                                                    windowList.AddRange(loopMull.RightWindows)
                                            End Select
                                        End If
                                        'NOTE ALL BELOW IS FOR NEW EXTENSION JAMB FILLER LUMBER PARTS
                                        For Each loopWindow As AWindow In windowList
                                            ' A stretch starts at the mull start or at a window
                                            ' that follows an excluded one, and ends at the mull
                                            ' end or at a window followed by an excluded one.
                                            ' Example: vertical mull 0–80 with left windows 0–40
                                            ' and 40–80, none excluded, gives one stretch of 80.
                                            If windowsThatShouldNotGetExtPrefab.Contains(loopWindow) = False Then
                                                If windowList.IndexOf(loopWindow) - 1 >= 0 Then
                                                    If windowsThatShouldNotGetExtPrefab.Contains(windowList(windowList.IndexOf(loopWindow) - 1)) = True Then
                                                        Select Case loopMull.MullOrientation
                                                            Case MullOrientations.Horizontal
                                                                previousWindowHChar = windowList(windowList.IndexOf(loopWindow)).StartX
                                                            Case MullOrientations.Vertical
                                                                previousWindowHChar = windowList(windowList.IndexOf(loopWindow)).StartY
                                                        End Select
                                                    End If
                                                Else
                                                    Select Case loopMull.MullOrientation
                                                        Case MullOrientations.Horizontal
                                                            previousWindowHChar = loopMull.StartX
                                                        Case MullOrientations.Vertical
                                                            previousWindowHChar = loopMull.StartY
                                                    End Select
                                                End If
                                                If windowList.IndexOf(loopWindow) + 1 <= windowList.Count - 1 Then
                                                    If windowsThatShouldNotGetExtPrefab.Contains(windowList(windowList.IndexOf(loopWindow) + 1)) = True Then
                                                        Select Case loopMull.MullOrientation
                                                            Case MullOrientations.Horizontal
                                                                currentWindowHChar = windowList(windowList.IndexOf(loopWindow)).EndX
                                                            Case MullOrientations.Vertical
                                                                currentWindowHChar = windowList(windowList.IndexOf(loopWindow)).EndY
                                                        End Select
                                                        itemsList.Add(currentWindowHChar - previousWindowHChar)
                                                    End If
                                                Else
                                                    Select Case loopMull.MullOrientation
                                                        Case MullOrientations.Horizontal
                                                            currentWindowHChar = loopMull.EndX
                                                        Case MullOrientations.Vertical
                                                            currentWindowHChar = loopMull.EndY
                                                    End Select
                                                    itemsList.Add(currentWindowHChar - previousWindowHChar)
                                                End If
                                            End If
                                        Next
                                    Next
                                    Dim MullInstructionList_TheAdditionalWidth As Single = 0.0

                                    ' The filler width always comes from the first window's
                                    ' wrapping jamb depth minus 2.78125; for example 4 9/16" gives
                                    ' 1.78125, and a Flush answer also subtracts the cover
                                    ' thickness.
                                    Dim jambDepthString2 As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True)
                                    MullInstructionList_TheAdditionalWidth = Frac2Num(jambDepthString2) - 2.78125

                                    If interiorMullCasingAnswer.Contains("Flush") = True Then MullInstructionList_TheAdditionalWidth = MullInstructionList_TheAdditionalWidth - spreadMullCover1_Virtual_InteriorMullCoverWidth
                                    ' A zero or negative width adds no filler parts, and stretches
                                    ' of zero or less are skipped.
                                    If MullInstructionList_TheAdditionalWidth > 0 Then
                                        For Each itemPosition As Single In itemsList
                                            If itemPosition > 0 Then
                                                question = "Extension Jamb Filler"
                                                MullCoverSpecies = "4858"
                                                Dim partName As String = CommonConstants.Num2Frac(MullInstructionList_TheAdditionalWidth) & """ " & question
                                                MullInstructionList.Add(New MultilevelBomInstruction("Part Width", MullInstructionList_TheAdditionalWidth))
                                                MullInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                                                ' Each filler is cut 0.28125 shorter than its
                                                ' stretch, so the 80 stretch above becomes 79.71875.
                                                MullInstructionList.Add(New MultilevelBomInstruction("Cut Length", itemPosition - 0.28125))
                                                If BOM_Mull_Type = "FieldMull" Then
                                                    MullInstructionList.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & MullCounter, "True"))
                                                End If
                                                CreatePartByLookup(BOM_Mull, "Wood Part", MullCoverSpecies, MullCoverSpecies, partName, 1, "", question, "", MullInstructionList)
                                            End If
                                        Next
                                    End If
                                End If
                                ' The exterior cover profile comes from
                                ' GetMullPart_Profile_PartWidth_Wood and reuses MullCoverSpecies,
                                ' replacing the casing or filler code held there.
                                MullCoverSpecies = GetMullPart_Profile_PartWidth_Wood(Common, BOM_Mull, "Exterior Mull Cover " & loopMull.MullOrientation.ToString(), loopMull, 0)
                                Dim Aluminum_ExteriorMullCoverCurvedLength As Single
                                Aluminum_ExteriorMullCoverCurvedLength = 0
                                Dim Radiused_FrameDepthOffset As Single = -0.139F
                                Dim Aluminum_ExteriorMullCoverCurvedLength_FrameDepthOffset As Single = -0.139F
                                Dim Aluminum_ExteriorMullCoverCurvedLength_RadiusOffset As Single = -0.139F
                                ' A horizontal cover is 0.278 shorter than the mull. A vertical
                                ' one takes off 0.139 and adds the sill offset. That offset stays
                                ' -0.139 unless the mull starts at the smallest StartY in the
                                ' group, where it becomes the largest exterior offset among the
                                ' windows starting there.
                                If loopMull.MullOrientation = MullOrientations.Horizontal Then
                                    Aluminum_ExteriorMullCoverCurvedLength = mullLength + (Radiused_FrameDepthOffset + Radiused_FrameDepthOffset)
                                ElseIf loopMull.MullOrientation = MullOrientations.Vertical Then
                                    Dim leftMostWindowsHorizontalOffset As Single = 0
                                    For Each loopWindow As AWindow In CType(SMG.WIDs, ArrayList)
                                        ' The smallest StartY across every group window is found
                                        ' first; windows matching it are then gathered with
                                        ' SinglesAreEqual rather than =.
                                        If loopWindow Is SMG.WIDs(0) OrElse loopWindow.StartY < leftMostWindowsHorizontalOffset Then
                                            leftMostWindowsHorizontalOffset = loopWindow.StartY
                                        End If
                                    Next
                                    Dim leftMostWindows As New WindowList
                                    For Each loopWindow As AWindow In CType(SMG.WIDs, ArrayList)
                                        If SinglesAreEqual(loopWindow.StartY, leftMostWindowsHorizontalOffset) Then
                                            leftMostWindows.Add(loopWindow)
                                        End If
                                    Next
                                    If SinglesAreEqual(leftMostWindowsHorizontalOffset, loopMull.StartY) Then
                                        For Each loopWindow As AWindow In CType(leftMostWindows, ArrayList)
                                            Dim loopWindowExteriorSillOffset As Single = WoodExteriorMullComponentGeoBOM_GetCasingSillTrueOffset(loopWindow, "Exterior")
                                            ' Example: a 70" vertical mull at the lowest StartY
                                            ' whose leading windows report offsets 0.5 and 0.75
                                            ' gets 70 - 0.139 + 0.75 = 70.611.
                                            If loopWindow Is leftMostWindows(0) OrElse loopWindowExteriorSillOffset > Aluminum_ExteriorMullCoverCurvedLength_RadiusOffset Then
                                                Aluminum_ExteriorMullCoverCurvedLength_RadiusOffset = loopWindowExteriorSillOffset
                                            End If
                                        Next
                                    End If
                                    Aluminum_ExteriorMullCoverCurvedLength = mullLength + (Aluminum_ExteriorMullCoverCurvedLength_FrameDepthOffset + Aluminum_ExteriorMullCoverCurvedLength_RadiusOffset)
                                End If
                                Dim BOM_ExteriorMullCover As Object = New MultilevelBomPart(MullCoverSpecies)
                                If BOM_ProductName_ConnectionType = "Spread Mull" Then
                                    BOM_ExteriorMullCover.Description = Width_String & " Mull Cover Exterior " & loopMull.MullOrientation.ToString()
                                End If
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Profile", MullCoverSpecies)
                                Dim exteriorMullCoverPartType As String = "Mull Cover Exterior " & loopMull.MullOrientation.ToString
                                ' The part type, which also becomes the description, is "Mullion
                                ' Splice" plus orientation for the BU805 and BU943 profiles and
                                ' "Mull Cover Exterior" plus orientation otherwise.
                                If MullCoverSpecies = "BU805" Or MullCoverSpecies = "BU943" Then
                                    exteriorMullCoverPartType = "Mullion Splice " & loopMull.MullOrientation.ToString
                                End If
                                BOM_ExteriorMullCover.Description = exteriorMullCoverPartType
                                If Argument_RoundingGroup <> "" Then AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Wood/Extrusion Length Rounding Group", Argument_RoundingGroup)
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Part Type", exteriorMullCoverPartType)
                                ' The same window-count offset used for the casing is added to the
                                ' exterior cover length.
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Cut Length", Aluminum_ExteriorMullCoverCurvedLength + MullRadiusLengthOffset)
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Part Class", "Aluminum Extrusion")
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Color", SFC_Color)
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Finish Type", SFC_Finish)
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Milenix Color Code", SFC_ColorCode)
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Color Abbreviation", SFC_ColorAbbreviation)
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Color_QA", SFC_Color_QA)
                                AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Quantity", 1)
                                BOM_Mull.Parts.Add(BOM_ExteriorMullCover)
                                ' The exterior cover is flagged loose for field mulls or when the
                                ' ship-loose answer mentions "Exterior".
                                If BOM_Mull_Type = "FieldMull" Or ShipLoose.Contains("Exterior") Then
                                    AddNewPartInstruction(BOM_ExteriorMullCover, BOM_MullComponents, "Field Mull Wood/Metal " & MullCounter, "True")
                                End If
                                ' A horizontal mull next to any "Direct Set Corner Units" window
                                ' adds one "Mull Cover for Corner Unit" rounding group; Exit For
                                ' keeps it to one even with several such windows.
                                If loopMull.MullOrientation = MullOrientations.Horizontal Then
                                    Dim windowList As New WindowList
                                    windowList.AddRange(loopMull.TopWindows)
                                    windowList.AddRange(loopMull.BottomWindows)
                                    For Each loopWindow As AWindow In CType(windowList, ArrayList)
                                        If CSSharedFunctions.CustomString("ReturnWindowProductName", , loopWindow) = "Direct Set Corner Units" Then
                                            AddNewPartInstruction(BOM_ExteriorMullCover, BOM_Mull, "Wood/Extrusion Length Rounding Group", "Mull Cover for Corner Unit")
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' Same calculation as the exterior length but using the interior
                                ' sill offsets; the cover added below is cut to mullLength - 1
                                ' instead.
                                Dim Aluminum_InteriorMullCoverCurvedLength As Single
                                Aluminum_InteriorMullCoverCurvedLength = 0
                                Dim Radiused_InteriorFrameDepthOffset As Single = -0.139F
                                Dim Aluminum_InteriorMullCoverCurvedLength_FrameDepthOffset As Single = -0.139F
                                Dim Aluminum_InteriorMullCoverCurvedLength_RadiusOffset As Single = -0.139F
                                If loopMull.MullOrientation = MullOrientations.Horizontal Then
                                    Aluminum_InteriorMullCoverCurvedLength = mullLength + (Radiused_InteriorFrameDepthOffset + Radiused_InteriorFrameDepthOffset)
                                ElseIf loopMull.MullOrientation = MullOrientations.Vertical Then
                                    Dim LeftMostWindowsHorizontalOffset As Single = 0
                                    For Each loopWindow As AWindow In CType(SMG.WIDs, ArrayList)
                                        If loopWindow Is SMG.WIDs(0) OrElse loopWindow.StartY < LeftMostWindowsHorizontalOffset Then
                                            LeftMostWindowsHorizontalOffset = loopWindow.StartY
                                        End If
                                    Next
                                    Dim LeftMostWindows As New WindowList
                                    For Each loopWindow As AWindow In CType(SMG.WIDs, ArrayList)
                                        If SinglesAreEqual(loopWindow.StartY, LeftMostWindowsHorizontalOffset) Then
                                            LeftMostWindows.Add(loopWindow)
                                        End If
                                    Next
                                    If SinglesAreEqual(LeftMostWindowsHorizontalOffset, loopMull.StartY) Then
                                        For Each loopWindow As AWindow In CType(LeftMostWindows, ArrayList)
                                            Dim loopWindowSillOffset As Single = WoodExteriorMullComponentGeoBOM_GetCasingSillTrueOffset(loopWindow, "Interior")
                                            If loopWindow Is LeftMostWindows(0) OrElse loopWindowSillOffset > Aluminum_InteriorMullCoverCurvedLength_RadiusOffset Then
                                                Aluminum_InteriorMullCoverCurvedLength_RadiusOffset = loopWindowSillOffset
                                            End If
                                        Next
                                    End If
                                    Aluminum_InteriorMullCoverCurvedLength = mullLength + (Aluminum_InteriorMullCoverCurvedLength_FrameDepthOffset + Aluminum_InteriorMullCoverCurvedLength_RadiusOffset)
                                End If
                                ' The hidden mill-finish interior cover is added only for mulls
                                ' that are not steel-stiffener or spread, and have no VistaLuxe
                                ' wood core or exterior door beside them.
                                If ThisIsCasingCut_SteelMulls = False And Not BOM_ProductName_ConnectionType.Contains("Spread Mull") And thisIsVistaLuxe = False And windowObject_ExteriorDoor = False Then
                                    Dim BOM_InteriorMullCover As Object = New MultilevelBomPart("BU805")
                                    BOM_InteriorMullCover.Description = "Interior Mull Cover " & loopMull.MullOrientation.ToString()
                                    If BOM_ProductName_ConnectionType = "Spread Mull" Then
                                        BOM_InteriorMullCover.Description = Width_String & " Mull Cover Interior " & loopMull.MullOrientation.ToString()
                                    End If
                                    If Argument_RoundingGroup <> "" Then AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Wood/Extrusion Length Rounding Group", Argument_RoundingGroup)
                                    AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Profile", "BU805")
                                    AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Part Type", "Mull Cover Interior " & loopMull.MullOrientation.ToString())
                                    AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Cut Length", mullLength - 1)
                                    AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Part Class", "Aluminum Extrusion")
                                    AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Color", "Mill")
                                    AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Finish Type", "Mill")
                                    AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Quantity", 1)
                                    AddNewPartInstruction(BOM_InteriorMullCover, BOM_Mull, "Part Not Visible", "True")
                                    BOM_Mull.Parts.Add(BOM_InteriorMullCover)
                                    If BOM_Mull_Type = "FieldMull" Then
                                        AddNewPartInstruction(BOM_InteriorMullCover, BOM_MullComponents, "Field Mull Wood/Metal " & MullCounter, "True")
                                    End If
                                End If
                                ''TO FIX FIELD MULL PARTS
                                WoodMullComponentGeoBom_CreateSteelMullParts(Common, loopMull, BOM_MullComponents, BOM_Mull)
                                WoodMullComponentGeoBom_CreateMiscParts(Common, loopMull, BOM_MullComponents, BOM_Mull)
                                If BOM_ProductName_ConnectionType = "Spread Mull" Then
                                    WoodMullComponentGeoBom_CreateSpreadMullParts(Common, loopMull, BOM_MullComponents, BOM_Mull)
                                End If
                            End If
                            ' Every part on a field mull's node, including those added by the
                            ' helpers, is marked Ship Loose.
                            If loopMull.MullType = MullTypes.FieldMull Then
                                For Each part As MultilevelBomPart In BOM_Mull.Parts
                                    AddNewPartInstruction(part, BOM_Mull, "Ship Loose", "Yes")
                                Next
                            End If
                        End If
                    End If
                End If
            Next
            ' ''FIX S_PP_CODEX 4 FOR FACTORY MULL CASES
            If ThisIsWithIGU Then
                Dim doIt As New MultilevelBomInstruction("Loose Field Mull Kit", "Yes")
                BOM_MullComponents.Instructions.Add(doIt)
                IsLooseMullKit = True
            End If
            ' The node is attached to the bill only when its Count is above zero; each processed
            ' mull adds itself to it, and the catch-all mull assembly instructions are applied
            ' afterwards.
            If BOM_MullComponents.Count > 0 Then
                Common.MultiLevelBOM.Add(BOM_MullComponents)
                ''THIS IS NEW CODE THAT IS MEANT TO BE A CATCH ALL RE: MULL INSTRUCTIONS MADE DURING THE MULL SECTION
                AddMullAssemblyInstructions(Common, BOM_MullComponents)
                ''CODEX 765/766/767
            End If
        End If
    End Sub

End Class
