' Builds the name and value assembly instructions carried by a common's multilevel BOMs. It reads
' them from unit questions, dimensions, mulls, glass and grille data. The first pass walks every
' unit and each of its BOM entries: the entry named "Unit" collects unit-level values, each entry
' then copies its own instructions down to its direct children through an attribute lookup, and a
' last sub-pass adds descriptions and sash, panel and frame details. The second pass fills the
' common's own BOMs, mostly from the first unit and its wrapping, and gathers lists across all
' units. SubMullGroup and VinylJob come from the first unit and are shared by both passes, and
' several order-level steps read instructions the first pass has already written, so the passes
' cannot be swapped. Other items and parts leave the method before anything is written.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports TormeVex.ZALDETIACommonFunctions
Imports ZALDETIA.Interface
Imports ZALDETIA.PK
Imports ZALDETIA.PK.CC
Imports ZALDETIA.PK.CW
Imports ZALDETIA.PK.DT
Imports ZALDETIA.PK.TP
Imports ZALDETIA.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.WindowClassLibrary.Accoya
Imports ZALDETIA.WindowClassLibrary.CommonFunctions
Imports ZALDETIA.WindowClassLibrary.LibraryObject

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Builds all assembly instructions for one common. Each unit's "Unit" BOM collects its
    ''' values first, then copies them to that unit's sub-assemblies, and finally the
    ''' order-level BOMs receive the shared values. Later steps read instructions written by
    ''' earlier ones, so the order of steps matters.
    ''' </summary>
    Private Sub AddAssemblyInstructions(ByVal Common As VSACommon)

        'Get the SubMullGroup for the Parent Window/Common
        Dim SubMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        'If the product is an Other item or part then do not add Instructions here
        If CC_IsOtherMilenixItem(Common.Windows(0)) Or CC_IsOtherMilenixPart(Common.Windows(0)) Then Exit Sub

        'Check to see if it's a Vinyl job
        Dim VinylJob As Boolean = CC_IsVinyl(Common.Windows(0))

        ' v indexes Common.Windows, and every per-unit value in the loop is read through
        ' Common.Windows(v). The flags and strings declared below are reassigned inside the
        ' BOM-entry loop before they are read, so values taken from one unit are replaced before
        ' the next unit's instructions are built.
        Dim v As Integer
        Dim Manufactured As Boolean
        Dim HasCorner, CornerOnLeft, CornerOnRight As Boolean
        ' These flags hold the current unit's product classification and drive most branch choices
        ' further down. Several branches test them in combination, and some are tested again
        ' together with VinylJob to split wood from vinyl handling. A new product family therefore
        ' usually needs its flag set here and a check of every condition that combines these
        ' flags.
        Dim DHprod, DHBproduct, DoubleSlider, XSprod, FoldingDoor, IsGeoAngle, LLSproduct As Boolean
        Dim NewMilenixDoorPanels, prodPicSlider, HasPocket, QSprod, RPprod, prodSashKit, SHprod, SHBproduct As Boolean
        Dim SingleSlider, SSprod, prodFSCSlidingDoor, TripleSlidingDoor, vinylDirectSetProduct, VistaLuxeCasementProduct As Boolean
        Dim CommonFrameProduct As Boolean
        ' ComponentSeries, FrameType, Model and ReverseOperation are compared later as exact text.
        ' A change in the wording of an answer does not raise an error; the matching branch simply
        ' stops being taken and its instructions disappear from the BOM.
        Dim ProductTreeName, WindowProductType, WindowProductName, ComponentSeries, FrameType, Model, ReverseOperation As String
        ' numpanelswide is a Single because it comes straight from the layout question's float
        ' value. It feeds both the panel-count instruction and the astragal count, where CInt
        ' converts it after one is subtracted. CInt rounds halves to the even number, so a layout
        ' value of 3.5 gives 2.5, which becomes 2.
        Dim numpanelswide As Single
        ' WidthWG and HeightWG are the common-frame box sizes. They start as the unit's own width
        ' and height and are replaced by the calculated common box only for common-frame products.
        ' They then feed every BOM_CommonFrame_ size and the common-frame rough openings.
        Dim WidthWG, HeightWG As Single

        '****************************************************************************
        '****************************************************************************
        '************ Get The Unit/Common Numbers and Create The Components *********
        '****************************************************************************
        '****************************************************************************
        For v = 0 To Common.Windows.Count - 1
            Manufactured = True
            If Manufactured Then

                ''********************************************************************************************
                ''********************************************************************************************
                ''****************************** Assembly Naming *********************************************
                ''********************************************************************************************
                ''********************************************************************************************

                For DDD As Integer = 0 To Common.Windows(v).MultiLevelBOM.Count - 1
                    ' MNew is the BOM entry being filled. Enumerating it with For Each walks its
                    ' direct child sub-assemblies, and that is how instructions later reach the
                    ' sash, panel, frame, glass and screen entries.
                    Dim MNew As MultilevelBom = Common.Windows(v).MultiLevelBOM(DDD)
                    ' ComponentName starts as the entry's own name for the "Unit" test. It is then
                    ' reused as each child's name inside the copy loop and the per-child pass, so
                    ' after those loops it holds the last child's name, not the entry's.
                    Dim ComponentName As String = MNew.Name

                    Dim ComponentPartCode As String = ""

                    ' The series is read again for every BOM entry of the unit. The override below
                    ' therefore applies to the Unit entry and to every other entry of the same
                    ' unit alike.
                    ComponentSeries = Common.Windows(v).SeriesName.ToString
                    ' A non-empty "Component Series" answer replaces the unit's series name
                    ' for every series test below. For that reason the question is skipped
                    ' when all questions are copied.
                    Dim wSeries As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Component Parts", "Component Series")
                    If wSeries.Length > 0 Then
                        ComponentSeries = wSeries
                    End If

                    ' Each CC_ call below is made on the unit, not on MNew. A unit with several
                    ' BOM entries gets the same flag values for all of them, recomputed each time.
                    SSprod = CC_IsSingleSliding(Common.Windows(v))
                    XSprod = CC_IsDoubleSliding(Common.Windows(v))
                    HasPocket = CC_IsPocketWindow(Common.Windows(v))
                    TripleSlidingDoor = CC_IsTripleSliding(Common.Windows(v))
                    QSprod = CC_IsQuadSliding(Common.Windows(v))
                    prodPicSlider = CC_IsPictureSlider(Common.Windows(v))
                    DHprod = CC_IsDoubleHung(Common.Windows(v))
                    SHprod = CC_IsSingleHung(Common.Windows(v))
                    prodSashKit = CC_IsSashKit(Common.Windows(v))
                    prodFSCSlidingDoor = CC_IsSlidingDoor(Common.Windows(v))
                    DoubleSlider = CC_IsDoubleSlider(Common.Windows(v))
                    SingleSlider = CC_IsSingleSlider(Common.Windows(v))
                    FoldingDoor = CC_IsFoldingDoorOrWindow(Common.Windows(v))
                    vinylDirectSetProduct = CC_IsVinylDirectSet(Common.Windows(v))

                    ' The ProductType text is what later Contains tests such as "DoubleHung" and
                    ' "TripleSlider" examine. The override below can replace it with a fixed word
                    ' or with the tree name before any of those tests run.
                    WindowProductType = Common.Windows(v).ProductType.ToString
                    ' Most later product tests compare this name as exact text, for example
                    ' "Casement", "Awnings" or "Multi Slide Door". Inside the Unit branch it can
                    ' be replaced by the tree name when the outside frames touch. That replacement
                    ' lasts only until this line runs again for the next BOM entry.
                    WindowProductName = CustomString("ReturnWindowProductName", Nothing, Common.Windows(v))
                    ' The tree name is tested both with Contains, for Transom, Studio, Picture,
                    ' Bow and Bay, and with exact equality, for the folding and swinging door
                    ' names. A tree name that merely contains one of the Contains words still
                    ' takes those branches.
                    ProductTreeName = CustomString("ReturnProductTreeName", Nothing, Common.Windows(v))

                    IsGeoAngle = CC_IsGeometric(Common.Windows(v))
                    RPprod = CC_IsRadiusHead(Common.Windows(v))

                    ' ReverseOperation is read here for every entry. Inside the Unit branch it can
                    ' be replaced for the sliding windows tested there, and that new value then
                    ' stays for the rest of this entry.
                    ReverseOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Unit", "Reverse Operation")
                    FrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Unit", "Frame Type")
                    ' Model is compared as exact text, including embedded inch marks that the
                    ' source writes as doubled quotes. It decides the "Pocket " prefix, the vinyl
                    ' rough-opening rule, the sash-stop rule and the both-sash-stationary rule.
                    Model = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Unit", "Model")

                    NewMilenixDoorPanels = CC_IsNewKDoorPanels(Common.Windows(v))

                    DHBproduct = CC_IsDoubleHungBay(Common.Windows(v))
                    SHBproduct = CC_IsSingleHungBay(Common.Windows(v))

                    ' LLSproduct joins NewMilenixDoorPanels in choosing the calculated Panel OSM
                    ' for panel children in the per-child pass.
                    LLSproduct = CC_IsLiftandSlide(Common.Windows(v))

                    CornerOnRight = CC_IsCornerOnRightSide(Common.Windows(v))
                    CornerOnLeft = CC_IsCornerOnLeftSide(Common.Windows(v))
                    ' HasCorner is true when a corner sits on either side. It gates the copy of
                    ' the corner dimensions from the parent windowset.
                    HasCorner = CornerOnRight Or CornerOnLeft

                    ' This flag keeps a direct-set casement or awning product out of the sash OSM
                    ' calculation for the series tested there, alongside the direct-set product
                    ' names.
                    VistaLuxeCasementProduct = CC_IsVistaLuxeCasementAwningDirectSet(Common.Windows(v))

                    '******************************************************************************************
                    '******************************************************************************************

                    If prodPicSlider Then
                        ' Picture sliders, and tree names containing Transom, Studio or
                        ' Picture, override the product type used by the DoubleHung and slider
                        ' tests below.
                        WindowProductType = "PictureSlider"
                    ElseIf ProductTreeName.Contains("Transom") Or ProductTreeName.Contains("Studio") Or ProductTreeName.Contains("Picture") Then
                        ' This branch runs only when the unit is not a picture slider, so a
                        ' picture slider whose tree name also contains Picture keeps the fixed
                        ' "PictureSlider" value. A tree name such as "Casement Transom" becomes
                        ' the product type, and a later "DoubleHung" test on it then fails.
                        WindowProductType = ProductTreeName
                    End If

                    Dim VinHung As Boolean = False
                    If SHprod Or SingleSlider Or prodPicSlider Then
                        VinHung = True
                    End If

                    If vinylDirectSetProduct Then VinHung = True


                    numpanelswide = 0
                    ' numpanelswide stays 0 when there is no parent windowset or layout
                    ' question. The panel-count instruction is then omitted, and the astragal
                    ' count comes out negative and is not written.
                    If Not Common.Windows(v).ParentWindowset Is Nothing AndAlso Not Common.Windows(v).ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                        ' The float answer is kept as given. A value of 3 is written as "3" in the
                        ' panel-count instruction and gives an astragal base of 2 for swinging
                        ' doors.
                        numpanelswide = Common.Windows(v).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                    End If

                    ' Everything down to the sub-assembly copy applies only to the BOM entry
                    ' named "Unit". Other entries only take part in the copy and the
                    ' description steps.
                    If (ComponentName = "Unit") Then
                        ' Vinyl and non-vinyl units put the same frame sequence code on the Unit
                        ' entry but spread it differently. Vinyl hands the work to
                        ' AddAssembyInstructionToAllSubassemblies and adds a fixed scheduling note
                        ' of "N/A". Non-vinyl walks the children itself, so that sash and panel
                        ' children can get a different code.
                        If VinylJob Then
                            Dim instr5 As String = CustomString("ReturnProductSequenceCodeFrame", Common, Common.Windows(v))
                            Dim aList As New CommonLibrary.MultilevelBomInstruction("Product Sequence", instr5)
                            MNew.Instructions.Add(aList)
                            AddAssembyInstructionToAllSubassemblies(MNew, aList)
                            AddNewAssemblyInstruction(MNew, "Manawa Master Scheduling Note", "N/A")
                        Else
                            ' instr3 is kept in a variable so that each sash or panel child's own
                            ' code can be compared with it in the loop that follows.
                            Dim instr3 As String = CustomString("ReturnProductSequenceCodeFrame", Common, Common.Windows(v))
                            Dim aList As New CommonLibrary.MultilevelBomInstruction("Product Sequence", instr3)
                            MNew.Instructions.Add(aList)

                            'Add it to all of the parts
                            For Each XX As CommonLibrary.MultilevelBom In MNew
                                ' Children without a product sequence receive one; glass
                                ' children never do. Sash and panel children get their own
                                ' sash sequence code only when it differs from the frame code;
                                ' otherwise they share the frame's instruction object.
                                If XX.Instructions("Product Sequence") Is Nothing And XX.Name <> "Glass" Then
                                    ' Contains is case-sensitive, so a child whose name has "sash"
                                    ' or "panel" only in lower case is treated like any other
                                    ' child and shares the frame instruction.
                                    If XX.Name.Contains("Sash") Or XX.Name.Contains("Panel") Then
                                        Dim instr As String = CustomString("ReturnProductSequenceCodeSash", Common, Common.Windows(v))
                                        If instr <> instr3 Then AddNewAssemblyInstruction(XX, "Product Sequence", instr) Else XX.Instructions.Add(aList)
                                    Else
                                        XX.Instructions.Add(aList)
                                    End If
                                End If
                            Next
                        End If

                        ' Replacement and installation prep are read from the first unit's
                        ' wrapping, so every unit in the common gets the same values. Empty
                        ' answers add nothing.
                        Dim ReplacementPrepText1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Replacement Prep")
                        ' Each of the four prep questions is read by back-end value from the first
                        ' unit's wrapping and written under its own instruction name. The Prep for
                        ' Installation answer is read again at order level for the series tested
                        ' there.
                        If Not (ReplacementPrepText1 = "") Then AddNewAssemblyInstruction(MNew, "Replacement Prep", ReplacementPrepText1)
                        Dim ReplacementPrepText2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Prep for Installation")
                        If Not (ReplacementPrepText2 = "") Then AddNewAssemblyInstruction(MNew, "Prep for Installation", ReplacementPrepText2)
                        Dim ReplacementPrepText3 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Back Priming of Casing")
                        If Not (ReplacementPrepText3 = "") Then AddNewAssemblyInstruction(MNew, "Back Priming of Casing", ReplacementPrepText3)
                        Dim ReplacementPrepText4 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Back Priming of Frame")
                        If Not (ReplacementPrepText4 = "") Then AddNewAssemblyInstruction(MNew, "Back Priming of Frame", ReplacementPrepText4)

                        ' The created product type written here is read back at order level from
                        ' the first unit's first BOM. That happens only on non-vinyl jobs and only
                        ' when that BOM is named "Unit".
                        Dim prodType As String = CustomString("ReturnCreatedProductType", Nothing, Common.Windows(v))
                        Dim aList2 As New CommonLibrary.MultilevelBomInstruction("Product Type", prodType)
                        MNew.Instructions.Add(aList2)

                        ' When the outside frames touch, the product tree name replaces the
                        ' window product name for the Product instruction and its overrides.
                        If BB_DoOutsideFramesTouch(Common.Windows(v).ParentWindowset) Then WindowProductName = ProductTreeName
                        ' aList3 is created here but added to MNew only after the unit type has
                        ' been appended. This lets the model rule, the Casement/Awning rule and
                        ' the unit-type suffix all shape the Product value first.
                        Dim aList3 As New CommonLibrary.MultilevelBomInstruction("Product", WindowProductName)
                        ' The model is compared as exact text, including the inch mark. A
                        ' matching model prefixes "Pocket " to the product, for example
                        ' "Pocket Double Hung".
                        If Model = "Replacement : 3 1/4"" Frame" Then
                            ' The model rule comes first in this If chain. A matching model with a
                            ' Casement/Awning product name therefore gets the "Pocket " prefix,
                            ' not "Casement Studio".
                            aList3.Value = "Pocket " & WindowProductName
                        ElseIf WindowProductName.Contains("Casement/Awning") Then
                            ' A product name containing "Casement/Awning" is replaced outright, so
                            ' any other words in that name are dropped from the Product
                            ' instruction.
                            aList3.Value = "Casement Studio"
                        End If

                        ' ProdFam starts empty, so the first series branch can write an empty
                        ' family when neither keyword set matches.
                        Dim ProdFam As String = ""
                        ' For the two series tested here, a product family is always added. It
                        ' is empty when the first series' name keywords do not match; the
                        ' second series defaults to its door family.
                        If ComponentSeries = "Forgent Series" Then '<PK-5216>
                            ' Contains is case-sensitive, so only "Casement" and the plural
                            ' "Awnings" match here. A name containing only the singular "Awning"
                            ' falls through to the Double Hung test.
                            If WindowProductName.Contains("Casement") Or WindowProductName.Contains("Awnings") Then
                                ProdFam = "Casement"
                            ElseIf WindowProductName.Contains("Double Hung") Or WindowProductName.Contains("Sliding Window") Then
                                ' Sliding windows are grouped with double hung products, so a name
                                ' containing "Sliding Window" also gives the "Double Hung" family.
                                ProdFam = "Double Hung"
                            End If
                            Dim aList4 As New CommonLibrary.MultilevelBomInstruction("Product Family", ProdFam)
                            MNew.Instructions.Add(aList4)
                        ElseIf ComponentSeries = "Teutonic Series" Then
                            ' In the second series a product name containing Fixed or Tilt-Turn
                            ' gives the window family. Any other name, including an empty one,
                            ' gives the door family.
                            If WindowProductName.Contains("Fixed") Or WindowProductName.Contains("Tilt-Turn") Then
                                ProdFam = "Teutonic Windows"
                            Else
                                ProdFam = "Teutonic Doors"
                            End If
                            Dim aList4 As New CommonLibrary.MultilevelBomInstruction("Product Family", ProdFam)
                            MNew.Instructions.Add(aList4)
                        End If

                        ' UnitType is reused further down. The double hung sash stop needs a
                        ' complete unit or frame only, and the both-sash-stationary rule needs a
                        ' complete unit.
                        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(v), "Unit", "Unit Type")
                        ' A unit type other than empty or "Complete Unit" is appended, so
                        ' "Casement" with "Sash Only" becomes "Casement - Sash Only".
                        If Not (UnitType = "") And Not (UnitType = "Complete Unit") Then aList3.Value &= " - " & UnitType
                        ' Nothing after this Add changes aList3, so the Product value is final at
                        ' this point.
                        MNew.Instructions.Add(aList3)

                        ' Series carries the possibly overridden ComponentSeries. A Component
                        ' Series answer therefore changes both this instruction and every series
                        ' test that follows.
                        Dim aList8 As New CommonLibrary.MultilevelBomInstruction("Series", ComponentSeries)
                        MNew.Instructions.Add(aList8)

                        If numpanelswide > 0 Then
                            ' CType of a Single to String uses the general number format, so a
                            ' layout value of 4 is written as "4", with no decimals.
                            Dim aList38 As New CommonLibrary.MultilevelBomInstruction("Number of Panels Wide", CType(numpanelswide, String))
                            MNew.Instructions.Add(aList38)
                        End If

                        ' NumberOfUnits is written as its ToString text, for example "2" for two
                        ' units.
                        Dim aList12 As New CommonLibrary.MultilevelBomInstruction("Number of Units", Common.Windows(v).NumberOfUnits.ToString)
                        MNew.Instructions.Add(aList12)


                        'Unit Location
                        Dim LocName As String = BOM_GetUnitLocationDescription(Common, Common.Windows(v), MNew, "Location Name")
                        ' An empty location is written as "N/A" so the instruction always has
                        ' a value. The location ID that follows is written as returned, even
                        ' when empty.
                        If LocName = "" Then LocName = "N/A"
                        Dim aList13 As New CommonLibrary.MultilevelBomInstruction("Unit Location", LocName)
                        MNew.Instructions.Add(aList13)


                        ' A unit without a product code gets no Product Code instruction at all,
                        ' rather than an empty one.
                        If Not (Common.Windows(v).ProductCode Is Nothing) Then
                            Dim aList19 As New CommonLibrary.MultilevelBomInstruction("Product Code", Common.Windows(v).ProductCode.ToString)
                            MNew.Instructions.Add(aList19)
                        End If

                        If VinylJob And CC_IsExternalVendorUnit(Common.Windows(v)) Then
                            ' For vinyl units bought from an external vendor, the frame profile
                            ' text comes from GetFrameProfile_VinylPurchasedUnits, which receives
                            ' the common, the unit and MNew.
                            Dim vSeries As String = GetFrameProfile_VinylPurchasedUnits(Common, Common.Windows(v), MNew)
                            AddNewAssemblyInstruction(MNew, "Frame Profile", vSeries)
                        End If

                        'ML-6531: Update BOM for Forgent Sliding Windows
                        If CC_IsForgentSlidingWindow(Common.Windows(v)) Then
                            ' An exact hinging answer of "FA" here replaces ReverseOperation,
                            ' and that variable keeps the new value for the rest of this unit.
                            Dim seriesHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Unit", "Hinging")
                            ' The comparison is exact, so a hinging value that differs in any
                            ' character, such as an added space, does not add the
                            ' reverse-operation instruction.
                            If seriesHinging = "FA" Then
                                ReverseOperation = "Slider Reverse Operation"
                                AddNewAssemblyInstruction(MNew, "Reverse Operation", ReverseOperation)
                            End If
                        End If

                        Dim LocIDNum As String = BOM_GetUnitLocationDescription(Common, Common.Windows(v), MNew, "Location ID")
                        Dim aList40 As New CommonLibrary.MultilevelBomInstruction("Unit Location ID", LocIDNum)
                        MNew.Instructions.Add(aList40)

                        ' The Unit group and its Frame Designation question are both checked
                        ' before CurrentStringValue is read. A unit missing either writes no Frame
                        ' Number.
                        If Not Common.Windows(v).QuestionGroups("Unit") Is Nothing AndAlso Not Common.Windows(v).QuestionGroups("Unit").Questions("Frame Designation") Is Nothing Then
                            Dim csTemp As String = Common.Windows(v).QuestionGroups("Unit").Questions("Frame Designation").CurrentStringValue
                            ' Only the presence of a dot is tested. "12.3.1" still gives "Frame
                            ' 12", because only the first piece of the split is kept, and ".5"
                            ' gives "Frame " with nothing after it.
                            If csTemp.Contains(".") = True Then
                                ' The frame number is the text before the first dot, so "3.2"
                                ' gives "Frame 3". A designation without a dot adds nothing.
                                Dim FrameNumber As String = "Frame " & Split(csTemp, ".")(0)
                                AddNewAssemblyInstruction(MNew, "Frame Number", FrameNumber)
                            End If
                        End If

                        ' Mull counts are written only for sides that have at least one mull.
                        If Common.Windows(v).TopMulls.Count > 0 Then
                            ' The count is written as the list's Count text, so two top mulls give
                            ' "2". The same pattern repeats for the bottom, left and right lists
                            ' below.
                            Dim aList14 As New CommonLibrary.MultilevelBomInstruction("Number of Top Mulls", Common.Windows(v).TopMulls.Count.ToString)
                            MNew.Instructions.Add(aList14)
                        End If

                        If Common.Windows(v).BottomMulls.Count > 0 Then
                            Dim aList15 As New CommonLibrary.MultilevelBomInstruction("Number of Bottom Mulls", Common.Windows(v).BottomMulls.Count.ToString)
                            MNew.Instructions.Add(aList15)
                        End If

                        If Common.Windows(v).LeftMulls.Count > 0 Then
                            Dim aList16 As New CommonLibrary.MultilevelBomInstruction("Number of Left Mulls", Common.Windows(v).LeftMulls.Count.ToString)
                            MNew.Instructions.Add(aList16)
                        End If

                        If Common.Windows(v).RightMulls.Count > 0 Then
                            Dim aList17 As New CommonLibrary.MultilevelBomInstruction("Number of Right Mulls", Common.Windows(v).RightMulls.Count.ToString)
                            MNew.Instructions.Add(aList17)
                        End If

                        ' SMresult starts false for each Unit entry, so a touching field mull
                        ' found for one unit does not mark the next unit.
                        Dim SMresult As Boolean = False
                        ' SubMullGroup was taken from the first unit before the loops, so every
                        ' unit is checked against the same group of mulls.
                        For Each SM As Mull In SubMullGroup.Mulls
                            'Only want to check if field mulls exist.
                            If SM.MullType.ToString = "FieldMull" Then
                                ' Mulls are compared by reference. A unit counts as touching a
                                ' field mull when it is on any side of the mull, or when the
                                ' mull is the first entry of one of the unit's side lists. The
                                ' search stops at the first match.
                                If SM.LeftWindows.Contains(Common.Windows(v)) Or SM.RightWindows.Contains(Common.Windows(v)) Or _
                                   SM.TopWindows.Contains(Common.Windows(v)) Or SM.BottomWindows.Contains(Common.Windows(v)) Or _
                                   ((Common.Windows(v).LeftMulls.Count > 0) AndAlso SM Is Common.Windows.Item(v).LeftMulls.Item(0)) Or _
                                   ((Common.Windows(v).RightMulls.Count > 0) AndAlso SM Is Common.Windows.Item(v).RightMulls.Item(0)) Or _
                                   ((Common.Windows(v).TopMulls.Count > 0) AndAlso SM Is Common.Windows.Item(v).TopMulls.Item(0)) Or _
                                   ((Common.Windows(v).BottomMulls.Count > 0) AndAlso SM Is Common.Windows.Item(v).BottomMulls.Item(0)) Then
                                    SMresult = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' "Field Mull" is always written, as "No" unless a touching field mull
                        ' was found.
                        Dim aList18 As New CommonLibrary.MultilevelBomInstruction("Field Mull", "No")
                        If SMresult = True Then aList18.Value = "Yes"
                        MNew.Instructions.Add(aList18)

                        ' Shape is written from the unit's Shape value text. It is separate from
                        ' the display-based Shape Name that follows.
                        Dim aListShape As New CommonLibrary.MultilevelBomInstruction("Shape", Common.Windows(v).Shape.ToString)
                        MNew.Instructions.Add(aListShape)

                        If Not Common.Windows(v).ParentWindowset Is Nothing Then
                            ' Shape Name starts from the parent windowset's display name, not from
                            ' the unit, so every unit in the same windowset gets the same shape
                            ' name.
                            Dim strShapeName As String = Common.Windows(v).ParentWindowset.DisplayName.ToString
                            Select Case strShapeName
                                ' These exact shape names gain " w/Legs". A name containing
                                ' "w/o Legs" has that text removed and one trailing space
                                ' trimmed, so "Half Circle w/o Legs" becomes "Half Circle".
                                Case "Segment", "Quarter Segment", "Half Circle", "Quarter Circle"
                                    ' The " w/Legs" suffix is added before the "w/o Legs" removal.
                                    ' None of the listed names contain "w/o Legs", so the two
                                    ' rules never act on the same name.
                                    strShapeName += " w/Legs"
                            End Select

                            If strShapeName.Contains("w/o Legs") Then
                                strShapeName = Replace(strShapeName, "w/o Legs", "")
                            End If

                            ' Only one space is removed. A name that still ends in two spaces
                            ' after the removal keeps one of them.
                            If strShapeName.EndsWith(" ") = True Then
                                strShapeName = strShapeName.Remove(strShapeName.Length - 1, 1)
                            End If

                            Dim aList41 As New CommonLibrary.MultilevelBomInstruction("Shape Name", strShapeName)
                            MNew.Instructions.Add(aList41)

                        End If


                        ' realwidth and realheight start from the unit's own size. realwidth can
                        ' still gain the corner offset below, and both feed the Box Size, labor
                        ' grade, floor sill and rough-opening steps.
                        Dim realwidth As Single = Common.Windows(v).Width
                        Dim realheight As Single = Common.Windows(v).Height
                        WidthWG = realwidth
                        HeightWG = realheight
                        CommonFrameProduct = CC_IsCommonFrameProduct(Common.Windows(v))
                        ' For common-frame products, only the WG sizes take the common frame
                        ' box. The Box Size instructions still use the unit's own width and
                        ' height.
                        If CommonFrameProduct = True Then
                            ' The common-frame box sizes come from CalculateCommonFrameBoxSize,
                            ' called with "Width" and "Height" and given the whole common. They
                            ' replace the unit's size only in the WG values.
                            Dim WidthTemp As Single = CalculateCommonFrameBoxSize(Common, Common.Windows(v), "Width")
                            Dim HeightTemp As Single = CalculateCommonFrameBoxSize(Common, Common.Windows(v), "Height")
                            WidthWG = WidthTemp
                            HeightWG = HeightTemp
                        End If

                        ' The parentheses tie the configuration value 10 to the left mitered
                        ' corner only. A right mitered corner adds the offset in any
                        ' configuration.
                        If (Common.Windows(v).ProductConfiguration = 10 AndAlso CC_IsMiteredCornerOnLeftSide(Common.Windows(v))) Or _
                           CC_IsMiteredCornerOnRightSide(Common.Windows(v)) Then
                            ' This offset is added after WidthWG was copied from realwidth, so
                            ' the common-frame box width never carries the corner offset. Box
                            ' Size Width and the rough-opening fallback do carry it.
                            realwidth += Corner_ReturnOverallFrameOffsetOnCorner(Common.Windows(v).ParentWindowset)
                        End If

                        ' The geometric and radius helpers receive the unit itself, not realwidth,
                        ' so the corner offset just added does not reach them through this call.
                        If IsGeoAngle Then AddGeoAngleInstructions(Common, Common.Windows(v), MNew)
                        If RPprod Then AddRadiusAngleInstructions(Common, Common.Windows(v), MNew)

                        If Common.Windows(v).ProductConfiguration = ProductConfigurations.Bay Or Common.Windows(v).ProductConfiguration = ProductConfigurations.Bow Then
                            ' The angle of deflection is written only for bay and bow
                            ' configurations, as the plain number returned for the parent
                            ' windowset.
                            AddNewAssemblyInstruction(MNew, "Angle Of Deflection", CStr(CommonConstants.BB_GetAngleofDeflection(Common.Windows(v).ParentWindowset)))
                        End If

                        'Corner Offset
                        Dim aList32 As New CommonLibrary.MultilevelBomInstruction("Box Size Width", CType(realwidth, String))
                        ' Box Size Width and Height are written as plain decimals through CType,
                        ' for example "36.25". Their fractional forms follow.
                        MNew.Instructions.Add(aList32)
                        Dim aList26 As New CommonLibrary.MultilevelBomInstruction("Box Size Height", CType(realheight, String))
                        MNew.Instructions.Add(aList26)

                        ' The BOM_CommonFrame_ names carry the WG sizes. For a unit that is not a
                        ' common-frame product they equal the Box Size values, except where the
                        ' corner offset changed realwidth.
                        Dim aList36_1 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Box Size Width", CType(WidthWG, String))
                        MNew.Instructions.Add(aList36_1)
                        Dim aList30_1 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Box Size Height", CType(HeightWG, String))
                        MNew.Instructions.Add(aList30_1)

                        'Corner Offset
                        Dim tmpWid As String = GeneralMath.ConvertDecimalToFraction(realwidth, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                        ' Each size is rounded up to the next 1/64 before it becomes a fraction,
                        ' and Chr(34) appends the inch mark. For example, 36.51 is 32.64
                        ' sixty-fourths past 36, so it rounds up to 36 33/64.
                        Dim tmpHt As String = GeneralMath.ConvertDecimalToFraction(realheight, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                        'Corner Offset
                        Dim tmpWid1 As String = GeneralMath.ConvertDecimalToFraction(WidthWG, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                        ' The common-frame fractions are built the same way from WidthWG and
                        ' HeightWG. They can differ from the plain Box Size fractions only through
                        ' the common box or the corner offset.
                        Dim tmpHt1 As String = GeneralMath.ConvertDecimalToFraction(HeightWG, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))

                        Dim aList33 As New CommonLibrary.MultilevelBomInstruction("Box Size Width (Fractional Inches)", tmpWid)
                        MNew.Instructions.Add(aList33)
                        Dim aList27 As New CommonLibrary.MultilevelBomInstruction("Box Size Height (Fractional Inches)", tmpHt)
                        MNew.Instructions.Add(aList27)
                        Dim aList39_1 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Box Size Width (Fractional Inches)", tmpWid1)
                        MNew.Instructions.Add(aList39_1)
                        Dim aList37_1 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Box Size Height (Fractional Inches)", tmpHt1)
                        MNew.Instructions.Add(aList37_1)

                        ' Box Size joins the width and height fractions with " X ", each keeping
                        ' its own inch mark. The BOM_CommonFrame_ version does the same with the
                        ' WG fractions.
                        Dim aList34_1 As New CommonLibrary.MultilevelBomInstruction("Box Size", tmpWid + " X " + tmpHt)
                        MNew.Instructions.Add(aList34_1)
                        Dim aList31 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Box Size", tmpWid1 + " X " + tmpHt1)
                        MNew.Instructions.Add(aList31)

                        ' CustomValue returns the floor sill offset as a Single. A result of zero
                        ' or less adds no height-without-sill instruction.
                        Dim dShowFloor_Sill As Single = CustomValue("ReturnFloorSillOffset", Common, Common.Windows(v))
                        ' Written only for a positive floor sill offset, as height minus
                        ' offset. For example, 80 minus 1.5 gives 78.5.
                        If dShowFloor_Sill > 0 Then AddNewAssemblyInstruction(MNew, "Box Size Height without Floor Sill", CType(realheight - dShowFloor_Sill, String))

                        'Labor Grade
                        If ComponentSeries = "VistaLuxe Collection" Then
                            ' Complementary products are left out of the labor grade entirely, so
                            ' they get neither A nor B.
                            If Not CC_IsComplementaryProducts(Common.Windows(v)) Then
                                ' Grade A applies when the box fits within 46 by 80 in either
                                ' orientation. For example, 40 x 78 and 78 x 40 get A, while
                                ' 50 x 50 gets B.
                                If (realwidth <= 46 And realheight <= 80) Or (realwidth <= 80 And realheight <= 46) Then
                                    AddNewAssemblyInstruction(MNew, "Labor Grade", "A")
                                Else
                                    AddNewAssemblyInstruction(MNew, "Labor Grade", "B")
                                End If
                            End If
                        End If

                        '*********************************************************************************
                        '*********************************************************************************
                        '********************** Rough Opening Instruction ********************************
                        '*********************************************************************************
                        '*********************************************************************************

                        Dim RWO As Single = 0
                        ' RWO and RHO start at 0 because 0 is the value the fallback below treats
                        ' as no rough opening given.
                        Dim RHO As Single = 0
                        ' For vinyl bay, bow or 1 7/16" sash replacement units, the rough
                        ' opening is always the box size plus 0.5, so 36 x 60 gives 36.5 x
                        ' 60.5.
                        If (ProductTreeName.Contains("Bow") Or ProductTreeName.Contains("Bay") Or Model = "Replacement : 1 7/16"" Sash") And VinylJob Then
                            RWO = realwidth + 0.5
                            RHO = realheight + 0.5
                        Else
                            ' A per-window rough opening of 0 means none was given, and that
                            ' side falls back to box size plus 0.5. Each side falls back
                            ' separately.
                            ReturnPerWindowRODimensions(Common.Windows(v), RWO, RHO)
                            ' The fallback uses realwidth, which already carries any corner
                            ' offset. A 48 wide unit with a 1.5 offset falls back to 49.5 plus
                            ' 0.5, which is 50.
                            If RWO = 0 Then RWO = realwidth + 0.5
                            If RHO = 0 Then RHO = realheight + 0.5
                        End If

                        ' RWO1 and RHO1 start as copies of the plain openings. For a unit that is
                        ' not a common-frame product, the BOM_CommonFrame_ rough openings
                        ' therefore match the plain ones.
                        Dim RWO1 As Single = RWO
                        Dim RHO1 As Single = RHO

                        ' Common-frame rough openings always use the common box plus 0.5 and
                        ' ignore any per-window values.
                        If CommonFrameProduct Then
                            ' For example, a common box of 72 by 60 gives common rough openings of
                            ' 72.5 by 60.5, whatever the per-window values were.
                            RWO1 = WidthWG + 0.5
                            RHO1 = HeightWG + 0.5
                        End If

                        ' All rough-opening instructions, including the common-frame ones, are
                        ' written only when both plain values are positive.
                        If RWO > 0 And RHO > 0 Then
                            ' CStr writes the plain decimal, so an opening of 36.5 appears as
                            ' "36.5" next to its fractional form.
                            Dim aList35_1 As New CommonLibrary.MultilevelBomInstruction("Rough Opening Width", CStr(RWO))
                            MNew.Instructions.Add(aList35_1)
                            Dim aList29_1 As New CommonLibrary.MultilevelBomInstruction("Rough Opening Height", CStr(RHO))
                            MNew.Instructions.Add(aList29_1)

                            Dim aList43 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Rough Opening Width", CStr(RWO1))
                            MNew.Instructions.Add(aList43)
                            Dim aList41_1 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Rough Opening Height", CStr(RHO1))
                            MNew.Instructions.Add(aList41_1)

                            ' The fractional rough openings round up to 1/64, like the box sizes.
                            ' An opening of 36.5 is already on that grid, so rounding does not
                            ' change it.
                            Dim tmpWidRO As String = GeneralMath.ConvertDecimalToFraction(RWO, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                            Dim tmpHtRO As String = GeneralMath.ConvertDecimalToFraction(RHO, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))

                            Dim tmpWidRO1 As String = GeneralMath.ConvertDecimalToFraction(RWO1, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                            Dim tmpHtRO1 As String = GeneralMath.ConvertDecimalToFraction(RHO1, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))

                            Dim aList36_Inch As New CommonLibrary.MultilevelBomInstruction("Rough Opening Width (Fractional Inches)", tmpWidRO)
                            MNew.Instructions.Add(aList36_Inch)
                            Dim aList30_Inch As New CommonLibrary.MultilevelBomInstruction("Rough Opening Height (Fractional Inches)", tmpHtRO)
                            MNew.Instructions.Add(aList30_Inch)

                            Dim aList44 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Rough Opening Width (Fractional Inches)", tmpWidRO1)
                            MNew.Instructions.Add(aList44)
                            Dim aList42 As New CommonLibrary.MultilevelBomInstruction("BOM_CommonFrame_Rough Opening Height (Fractional Inches)", tmpHtRO1)
                            MNew.Instructions.Add(aList42)
                        End If

                        ' Nothing and visibility are checked before Value is read. A hidden
                        ' Individual Panel Width writes neither the decimal nor the fractional
                        ' panel width.
                        If Not (Common.Windows(v).Dimensions("Individual Panel Width") Is Nothing) AndAlso Common.Windows(v).Dimensions("Individual Panel Width").Visible = True Then
                            Dim PanelWidth As Single = Common.Windows(v).Dimensions("Individual Panel Width").Value
                            Dim aList30 As New CommonLibrary.MultilevelBomInstruction("Individual Panel Width", CStr(PanelWidth))
                            MNew.Instructions.Add(aList30)
                            Dim aList30_ As String = GeneralMath.ConvertDecimalToFraction(PanelWidth, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                            Dim aList30_Inch As New CommonLibrary.MultilevelBomInstruction("Individual Panel Width (Fractional Inches)", aList30_)
                            MNew.Instructions.Add(aList30_Inch)
                        Else
                            If (Common.Windows(v).ProductType.ToString).Contains("StileRailDoor") Then
                            End If
                        End If



                        ''5785
                        Dim PWdimension As Dimension = Common.Windows(v).Dimensions("Modify Panel Widths")
                        ' Panel widths are written only when "Modify Panel Widths" is visible
                        ' and answered with the backend value "Yes". The list follows the
                        ' order of the moving panels, for example "30, 30.5".
                        If PWdimension Is Nothing = False AndAlso PWdimension.Visible = True AndAlso PWdimension.CurrentAnswer Is Nothing = False AndAlso PWdimension.CurrentAnswer.Visible = True AndAlso PWdimension.CurrentAnswerBackendName = "Yes" Then
                            ' WidthList holds the decimal widths and WidthListDirect the matching
                            ' 1/64 fractions. Both are built in the same loop, so the nth entry of
                            ' one list belongs to the same panel as the nth entry of the other.
                            Dim WidthList As String = ""
                            Dim WidthListDirect As String = ""
                            For Each SB As AWindow In Common.Windows(v).SubUnits.GetByType(SubUnitTypes.MovingPanel)
                                If WidthList <> "" Then WidthList += ", "
                                WidthList += CType(SB.Width, String)

                                If WidthListDirect <> "" Then WidthListDirect += ", "
                                WidthListDirect += GeneralMath.ConvertDecimalToFraction(SB.Width, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                            Next
                            ' A unit with no moving panels leaves both lists empty and writes
                            ' neither instruction, even when Modify Panel Widths is answered Yes.
                            If WidthList <> "" Then MNew.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Panel Widths", WidthList))
                            If WidthListDirect <> "" Then MNew.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Panel Widths (Fractional Inches)", WidthListDirect))
                        End If

                        If CC_IsPivotDoor(Common.Windows(v)) = True Then
                            ' Both offsets start at 0, and both pivot instructions are requested
                            ' even when the values stay 0.
                            Dim PivotWindowPanelsFromFrameEdge As Single = 0
                            Dim PivotWindowPanelsFromPanelEdge As Single = 0
                            ' The pivot answer is read by back-end value and compared with exact
                            ' text. The comparison includes the inch mark, written with doubled
                            ' quotes in the source.
                            Dim tempS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Pivot Point Location (From Outside of Frame)")

                            ' Only the exact answer "Standard 10"" fixes the frame offset at
                            ' 10. Any other answer uses the visible specify question, or
                            ' leaves 0 when that question is hidden or missing.
                            Select Case tempS
                                Case "Standard 10""" : PivotWindowPanelsFromFrameEdge = 10
                                ' Group, question and visibility are checked in that order.
                                ' AndAlso stops at the first missing piece, so CurrentFloatValue
                                ' is never read on a missing question.
                                Case Else : If Not Common.Windows(v).QuestionGroups("Hardware-Accessories") Is Nothing AndAlso Not Common.Windows(v).QuestionGroups("Hardware-Accessories").Questions("Specify Pivot Point Location") Is Nothing AndAlso Common.Windows(v).QuestionGroups("Hardware-Accessories").Questions("Specify Pivot Point Location").Visible Then PivotWindowPanelsFromFrameEdge = Common.Windows(v).QuestionGroups("Hardware-Accessories").Questions("Specify Pivot Point Location").CurrentFloatValue
                            End Select

                            For Each SB As AWindow In Common.Windows(v).SubUnits.GetByType(SubUnitTypes.MovingPanel)
                                ' Only the first moving panel is used. The panel offset is the
                                ' frame offset minus the gap between the unit's and that
                                ' panel's EndX: for example, 10 - (48 - 46) = 8. With no
                                ' moving panel it stays 0.
                                PivotWindowPanelsFromPanelEdge = PivotWindowPanelsFromFrameEdge - (Common.Windows(v).EndX - SB.EndX)
                                Exit For
                            Next
                            ' CStr writes the offsets as plain decimals, for example "10" and "8"
                            ' for the case traced above.
                            AddNewAssemblyInstruction(MNew, "Pivot Location Frame (From Edge of Frame)", CStr(PivotWindowPanelsFromFrameEdge))
                            AddNewAssemblyInstruction(MNew, "Pivot Location Panel (From Edge of Panel)", CStr(PivotWindowPanelsFromPanelEdge))
                        End If

                        ' Individual panel height mirrors the panel width step. It writes a
                        ' decimal and a 1/64 fraction, and only when the dimension exists and is
                        ' visible.
                        If Not (Common.Windows(v).Dimensions("Individual Panel Height") Is Nothing) AndAlso Common.Windows(v).Dimensions("Individual Panel Height").Visible = True Then
                            Dim PanelHeight As Single = Common.Windows(v).Dimensions("Individual Panel Height").Value
                            Dim aListPH As New CommonLibrary.MultilevelBomInstruction("Individual Panel Height", CStr(PanelHeight))
                            MNew.Instructions.Add(aListPH)
                            Dim aListPH_ As String = GeneralMath.ConvertDecimalToFraction(PanelHeight, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                            Dim aListPH_Inch As New CommonLibrary.MultilevelBomInstruction("Individual Panel Height (Fractional Inches)", aListPH_)
                            MNew.Instructions.Add(aListPH_Inch)
                        End If

                        ' The sub-units found by FindSubUnits are copied into a WindowList, so
                        ' that each glass can be numbered by its index in the loop below.
                        Dim GlassList As New WindowList
                        For Each GLWin As AWindow In CommonConstants.FindSubUnits(Common.Windows(v), "Glass")
                            GlassList.Add(GLWin)
                        Next

                        For gLcount As Integer = 0 To GlassList.Count - 1
                            Dim dimW, dimH As Dimension
                            dimW = GlassList(gLcount).Dimensions("Glass Width")
                            dimH = GlassList(gLcount).Dimensions("Glass Height")
                            ' Both size dimensions must exist and be visible. If one size is
                            ' hidden, that glass is skipped entirely rather than written with half
                            ' a size.
                            If Not (dimW Is Nothing) AndAlso dimW.Visible AndAlso Not (dimH Is Nothing) AndAlso dimH.Visible Then
                                Dim Gldscr As String = GlassList(gLcount).VisualIndicator
                                ' Glass labels get "Glass" and a comma as needed, then the
                                ' sizes rounded up to 1/64. For example, visual indicator "A"
                                ' gives "A Glass, " followed by width x height.
                                If Gldscr = "" Then
                                    Gldscr = "Glass"
                                ElseIf Gldscr.Contains("Glass") = False Then
                                    ' A visual indicator that already contains "Glass" is kept as
                                    ' it is, so "Glass B" does not become "Glass B Glass".
                                    Gldscr += " Glass"
                                End If
                                If Not Gldscr.EndsWith(",") Then Gldscr += ","
                                ' Here the size is first rounded up to 1/64 with MathHelpers.Round
                                ' and then turned into text with Num2Frac. The box sizes above
                                ' convert in a single ConvertDecimalToFraction call instead.
                                Dim wdth As String = CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dimW.Value), 1 / 64, GeneralMath.RoundDirection.Up)) + CStr(Chr(34))
                                Dim hgth As String = CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dimH.Value), 1 / 64, GeneralMath.RoundDirection.Up)) + CStr(Chr(34))
                                Gldscr = Gldscr & " " & wdth & " x " & hgth

                                ' The number comes from the glass's position in the list, so
                                ' glass with hidden or missing size dimensions leaves gaps in
                                ' the numbering.
                                MNew.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Glass Information " & CStr(gLcount + 1), Gldscr))
                            End If
                        Next

                        ' This loop runs after the box and panel steps, so the presence check for
                        ' unanswered dimensions sees the instructions those steps wrote. For
                        ' example, a visible Individual Panel Width written above is not written a
                        ' second time here.
                        For Each Dm As Dimension In Common.Windows(v).Dimensions
                            ' Answered visible dimensions are always added. Unanswered
                            ' positive ones are added only when their name is not on the unit
                            ' yet, and individual frame sizes are left out for common-frame
                            ' products.
                            If Not (Dm.CurrentAnswer Is Nothing) And Dm.Visible Then
                                Dim DimName As String = Dm.DisplayName
                                ' Answered dimensions use the answer's display name as the value.
                                ' They are added without checking whether an instruction of that
                                ' name already exists on the unit.
                                Dim aListDimAnswer As New CommonLibrary.MultilevelBomInstruction(Dm.DisplayName, Dm.CurrentAnswer.DisplayName)
                                MNew.Instructions.Add(aListDimAnswer)
                            ElseIf Dm.Visible And Dm.Value > 0 And Dm.CurrentAnswer Is Nothing Then
                                Select Case Dm.DisplayName
                                    Case "Individual Frame Width", "Individual Frame Height"
                                        If Not CommonFrameProduct Then
                                            If MNew.Instructions(Dm.DisplayName) Is Nothing Then AddNewAssemblyInstruction(MNew, Dm.DisplayName, CStr(Dm.Value))
                                        End If
                                    Case Else
                                        If MNew.Instructions(Dm.DisplayName) Is Nothing Then AddNewAssemblyInstruction(MNew, Dm.DisplayName, CStr(Dm.Value))
                                End Select
                            End If
                        Next

                        ' Facing is written from the unit's Facing value text, except when that
                        ' text is empty or "NotSupported".
                        Dim tdst As String = Common.Windows(v).Facing.ToString
                        If Not (tdst = "") And Not (tdst = "NotSupported") Then
                            AddNewAssemblyInstruction(MNew, "Facing", tdst)
                        End If

                        If WindowProductType.Contains("DoubleHung") Then
                            ' The balance answer is read for every double hung unit. Only the
                            ' first of the two models tested below needs it; the second qualifies
                            ' without it.
                            Dim tmpSt As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Class 5 Balance")
                            If UnitType = "Complete Unit" Or UnitType = "Frame Only" Then
                                If (Model = "Sterling" AndAlso tmpSt = "Yes") Or (Model = "XL Sterling") Then
                                    For Each SUnit As AWindow In CommonConstants.FindSubUnits(Common.Windows(v), "Glass")
                                        ' Every glass sub-unit whose name contains "Upper"
                                        ' requests a Sash Stop Location. For an upper glass 30
                                        ' high, the value is 30 times 2 minus 7, which is 53.
                                        If SUnit.SubUnitName.Contains("Upper") Then
                                            Dim UnstH As Single = SUnit.Height
                                            Dim SashStopLocation As Single = UnstH * 2 - 7
                                            AddNewAssemblyInstruction(MNew, "Sash Stop Location", CStr(SashStopLocation))
                                        End If
                                    Next
                                End If
                            End If
                        End If

                        ' This Contains test looks for "Single Hung" with a space in
                        ' WindowProductType, which holds either the ProductType text or a
                        ' replacement set above.
                        If WindowProductType.Contains("Single Hung") Then
                            Dim bssTxt As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Unit", "Both Sash Stationary")
                            ' All three conditions are exact text tests: a complete unit, the
                            ' model tested, and a both-sash-stationary answer of "Yes". That
                            ' answer is also the value written.
                            If UnitType = "Complete Unit" And Model = "Sterling" And bssTxt = "Yes" Then AddNewAssemblyInstruction(MNew, "Both Sash Stationary", bssTxt)
                        End If

                        ' This must follow the dimension loop, which writes the answered Call
                        ' Width and Call Height. Only missing ones default to "Custom".
                        If MNew.Instructions("Call Width") Is Nothing Then
                            Dim aList42 As New CommonLibrary.MultilevelBomInstruction("Call Width", "Custom")
                            MNew.Instructions.Add(aList42)
                        End If
                        If MNew.Instructions("Call Height") Is Nothing Then
                            Dim aList43 As New CommonLibrary.MultilevelBomInstruction("Call Height", "Custom")
                            MNew.Instructions.Add(aList43)
                        End If

                        'Call Size
                        Dim cw As String = "Custom"
                        ' Call Size stays "Custom" unless both call dimensions are visible and
                        ' answered with values other than "Custom". " (Remod)" is then
                        ' removed, so "36 X 60 (Remod)" becomes "36 X 60".
                        If Not (Common.Windows(v).Dimensions("Call Width") Is Nothing) AndAlso (Not (Common.Windows(v).Dimensions("Call Width").CurrentAnswer Is Nothing) And Common.Windows(v).Dimensions("Call Width").Visible = True) Then
                            ' Call Size is built from the dimensions themselves, not from the Call
                            ' Width and Call Height instructions. The "Custom" defaults written
                            ' just above therefore do not feed it.
                            If Not (Common.Windows(v).Dimensions("Call Height") Is Nothing) AndAlso (Not (Common.Windows(v).Dimensions("Call Height").CurrentAnswer Is Nothing) And Common.Windows(v).Dimensions("Call Height").Visible = True) Then
                                If Not (Common.Windows(v).Dimensions("Call Width").CurrentAnswer.DisplayName = "Custom") AndAlso Not (Common.Windows(v).Dimensions("Call Height").CurrentAnswer.DisplayName = "Custom") Then
                                    ' The two answer names are joined with " X ", so "36" and "60
                                    ' (Remod)" give "36 X 60 (Remod)" before the removal that
                                    ' follows.
                                    cw = Common.Windows(v).Dimensions("Call Width").CurrentAnswer.DisplayName & " X " & Common.Windows(v).Dimensions("Call Height").CurrentAnswer.DisplayName
                                End If
                            End If
                        End If

                        If cw.Contains(" (Remod)") = True Then
                            cw = Replace(cw, " (Remod)", "")
                        End If

                        Dim aList9 As New CommonLibrary.MultilevelBomInstruction("Call Size", cw)
                        MNew.Instructions.Add(aList9)

                        ' Door lock, screen and hardware descriptions are added only for vinyl
                        ' sliding doors. The same questions on other units add nothing here.
                        If prodFSCSlidingDoor And VinylJob Then
                            Dim valueTXT As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Door Hardware")
                            ' An empty door hardware answer writes no Door Lock Type at all.
                            If Not valueTXT = "" Then
                                Dim aList41 As New CommonLibrary.MultilevelBomInstruction("Door Lock Type", valueTXT)
                                ' The lock text is reduced to its point type, with " Prep"
                                ' appended when present. For example, "Dual Point Prep Only"
                                ' gives "Dual Point Prep"; other answers stay unchanged.
                                If valueTXT.StartsWith("Dual") = True Then aList41.Value = "Dual Point"
                                If valueTXT.StartsWith("Single") = True Then aList41.Value = "Single Point"
                                ' The Prep test runs after both point-type tests and looks at the
                                ' original answer. "Single Point Prep" therefore first becomes
                                ' "Single Point" and then "Single Point Prep".
                                If valueTXT.Contains("Prep") = True Then aList41.Value += " Prep"
                                MNew.Instructions.Add(aList41)
                            End If

                            ' This performance value is written only for the one series named in
                            ' the test. The test uses the unit's own series name, not
                            ' ComponentSeries, so a Component Series override does not affect it.
                            If Common.Windows(v).SeriesName = "Windquest Series" Then 'For PK-5229
                                Dim valueTXT1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Performance", "Performance")
                                Dim aList411 As New CommonLibrary.MultilevelBomInstruction("Windquest Performance", valueTXT1)
                                MNew.Instructions.Add(aList411)
                            End If

                            Dim valueTXT2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Screen(s) Applied")
                            ' The screen description is written only when screens are applied,
                            ' as "<colour> Screen", with the mesh appended only for the one
                            ' mesh named here.
                            If valueTXT2 = "Yes" Then
                                ' Screen colour and mesh are read by back-end value. An empty
                                ' colour still gives the text " Screen".
                                Dim valueTXT3 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Species-Finish-Color", "Screen Color")
                                Dim valueTXT4 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Mesh Type")
                                Dim aList412 As New CommonLibrary.MultilevelBomInstruction("Screen Description", valueTXT3 + " Screen")
                                ' Only the exact mesh named here is appended, as " - " followed by
                                ' the mesh text. Any other mesh leaves just the colour and "
                                ' Screen".
                                If valueTXT4 = "Charcoal Aluminum" Then aList412.Value += " - " & valueTXT4
                                MNew.Instructions.Add(aList412)
                            End If
                            Dim valueTXT5 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Handle(s) Shipped Loose")
                            ' Hardware Description is written only when the handles are not
                            ' shipped loose. Its value is the hardware colour, with " - w/Bypass
                            ' Handle" added when the bypass answer is "Yes".
                            If valueTXT5 = "No" Then
                                Dim valueTXT6 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Hardware Color")
                                Dim valueTXT7 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Bypass Handle")
                                Dim aList413 As New CommonLibrary.MultilevelBomInstruction("Hardware Description", valueTXT6)
                                If valueTXT7 = "Yes" Then aList413.Value += " - w/Bypass Handle"
                                MNew.Instructions.Add(aList413)
                            End If
                        End If

                        ' The control device answer is read for every unit, vinyl or not, and an
                        ' empty answer writes nothing. At order level, these per-unit Yes or No
                        ' values are gathered by visual indicator.
                        Dim WOCD As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Window Opening Control Device")
                        If WOCD <> "" Then
                            Dim tmpWOCD As New CommonLibrary.MultilevelBomInstruction("Window Opening Control Device Applied", WOCD)
                            ' Sent-loose, "No" and "Prep Only" answers count as not applied;
                            ' every other non-empty answer counts as applied.
                            If WOCD.Contains("Sent Loose") Or WOCD = "No" Or WOCD = "Prep Only" Then
                                tmpWOCD.Value = "No"
                            Else
                                tmpWOCD.Value = "Yes"
                            End If
                            MNew.Instructions.Add(tmpWOCD)
                        End If

                        If HasCorner Then
                            ' CType narrows the parent windowset so that its Dimensions can be
                            ' read. A unit without a parent windowset writes no corner details.
                            Dim ws As Windowset = CType(Common.Windows(v).ParentWindowset, Windowset)
                            If Not ws Is Nothing Then
                                Dim d6 As Dimension = ws.Dimensions("Corner Unit Type")
                                ' Corner details come from the parent windowset and are
                                ' written only when visible. The custom angle is written as
                                ' its number; the others as the chosen answer.
                                If d6 Is Nothing = False AndAlso d6.Visible = True AndAlso Not d6.CurrentAnswer Is Nothing Then AddNewAssemblyInstruction(MNew, d6.DisplayName, d6.CurrentAnswer.DisplayName)
                                ' Corner Angle, like Corner Unit Type and Corner Connection Type,
                                ' needs a visible dimension with an answer. Each is written under
                                ' the dimension's own display name.
                                Dim d As Dimension = ws.Dimensions("Corner Angle")
                                If d Is Nothing = False AndAlso d.Visible = True AndAlso Not d.CurrentAnswer Is Nothing Then AddNewAssemblyInstruction(MNew, d.DisplayName, d.CurrentAnswer.DisplayName)
                                Dim d2 As Dimension = ws.Dimensions("Custom Corner Angle")
                                ' Unlike the other corner dimensions, the custom angle needs no
                                ' answer. A visible custom angle of 0 is still passed on as "0".
                                If d2 Is Nothing = False AndAlso d2.Visible = True Then AddNewAssemblyInstruction(MNew, d2.DisplayName, CStr(d2.Value))
                                Dim d3 As Dimension = ws.Dimensions("Corner Connection Type")
                                If d3 Is Nothing = False AndAlso d3.Visible = True AndAlso d3.CurrentAnswer Is Nothing = False Then AddNewAssemblyInstruction(MNew, d3.DisplayName, d3.CurrentAnswer.DisplayName)
                            End If
                        End If

                        ' The Unit group and its Hinging question are fetched once and checked for
                        ' Nothing before their display name and answer are read.
                        Dim QGU As QuestionGroup = Common.Windows(v).QuestionGroups("Unit")
                        If Not QGU Is Nothing Then
                            Dim QGUH As Question = QGU.Questions("Hinging")
                            If Not QGUH Is Nothing Then
                                ' Hinging is taken here only when the question uses the door
                                ' wording and no Hinging instruction exists yet.
                                If QGUH.DisplayName = "Hinging (As Door Pulls Towards You)" AndAlso QGUH.Visible = True AndAlso MNew.Instructions("Hinging") Is Nothing Then
                                    If Not QGUH.CurrentAnswer Is Nothing Then
                                        AddNewAssemblyInstruction(MNew, "Hinging", QGUH.CurrentAnswer.DisplayName)
                                    End If
                                End If
                            End If
                        End If

                        ' Top and bottom sash children get their own calculated sizes. Every
                        ' child of a sash kit receives the two instructions.
                        If CC_IsSashKit(Common.Windows(v)) = True Then
                            Dim SashOSMLength As Single = 0
                            Dim SashOSMHeight As Single = 0
                            For Each M As MultilevelBom In MNew
                                Dim strUnitName As String = M.Name
                                Select Case strUnitName
                                    ' Child names are matched exactly. Only "Sash - Top" and "Sash
                                    ' - Bottom" select their own calculations; names such as "Sash
                                    ' 1" match neither case.
                                    Case "Sash - Top"
                                        SashOSMLength = CustomValue("CalculateTopSashOSMWidth", Nothing, Common.Windows(v))
                                        SashOSMHeight = CustomValue("CalculateTopSashOSMHeight", Nothing, Common.Windows(v))
                                    Case "Sash - Bottom"
                                        SashOSMLength = CustomValue("CalculateBottomSashOSMWidth", Nothing, Common.Windows(v))
                                        SashOSMHeight = CustomValue("CalculateBottomSashOSMHeight", Nothing, Common.Windows(v))
                                End Select
                                AddNewAssemblyInstruction(M, "Sash OSM Width", CStr(SashOSMLength))
                                AddNewAssemblyInstruction(M, "Sash OSM Height", CStr(SashOSMHeight))
                            Next

                        End If

                        '*****************************************************************
                        '*****************************************************************
                        '******************* Unit Questions Without IssuesList ***********
                        '*****************************************************************
                        '*****************************************************************

                        For Each QG As QuestionGroup In Common.WrappingQuestionGroups
                            ' Only the Overall Dimensions and Casing-Jambs-Trim wrapping groups
                            ' are handled here. Every other wrapping group is skipped.
                            Dim QGName As String = QG.Name
                            Select Case QGName
                                Case "Overall Dimensions"
                                    For Each Q As Question In QG.Questions
                                        ' Overall dimensions need a positive float answer and
                                        ' visibility. A zero or negative overall size writes
                                        ' neither the decimal nor the fractional instruction.
                                        If Q.CurrentFloatValue > 0 And Q.Visible Then
                                            Dim dimDisplayString As String = Q.DisplayName
                                            ' The decimal value uses the Single's ToString, for
                                            ' example "72.5". The fractional instruction appends "
                                            ' (Fractional Inches)" to the same display name.
                                            Dim aListDim As New CommonLibrary.MultilevelBomInstruction(dimDisplayString, Q.CurrentFloatValue.ToString)
                                            MNew.Instructions.Add(aListDim)

                                            If (IsNumeric(Q.CurrentFloatValue)) Then
                                                Dim tDimFractionInchString As String = GeneralMath.ConvertDecimalToFraction(Q.CurrentFloatValue, 1 / 64, GeneralMath.RoundDirection.Up) + CStr(Chr(34))
                                                Dim aListDim_Inch As New CommonLibrary.MultilevelBomInstruction(dimDisplayString + " (Fractional Inches)", tDimFractionInchString)
                                                MNew.Instructions.Add(aListDim_Inch)
                                            End If
                                        End If
                                    Next
                                Case "Casing-Jambs-Trim"
                                    ' The product name test is exact, so only "Multi Slide Door"
                                    ' takes the branch that copies every visible answer.
                                    If WindowProductName = "Multi Slide Door" Then
                                        For Each Q As Question In QG.Questions.VisibleQuestions
                                            Select Case Q.QuestionType
                                                Case QuestionTypes.DropdownList
                                                    If Not (Q.CurrentAnswer Is Nothing) Then AddNewAssemblyInstruction(MNew, Q.DisplayName, Q.CurrentAnswer.DisplayName)
                                                Case QuestionTypes.FreeForm
                                                    AddNewAssemblyInstruction(MNew, Q.DisplayName, Q.CurrentStringValue)
                                            End Select
                                        Next
                                    Else
                                        ' Outside multi-slide doors, a casing question reaches
                                        ' the unit only when its attribute lookup contains
                                        ' "Unit". Multi-slide doors take every visible
                                        ' dropdown and free-form answer.
                                        For Each Q As Question In QG.Questions.VisibleQuestions
                                            Dim QName As String = Q.DisplayName
                                            Dim QAttributeString As String = ""
                                            Select Case Q.QuestionType
                                                Case QuestionTypes.DropdownList
                                                    If Not (Q.CurrentAnswer Is Nothing) Then QAttributeString = Q.CurrentAnswer.DisplayName
                                                Case QuestionTypes.FreeForm
                                                    QAttributeString = Q.CurrentStringValue
                                            End Select
                                            ' The attribute lookup is keyed by the question's
                                            ' display name. It always uses the first unit of the
                                            ' common, whichever unit is being processed.
                                            Dim tmpStr As String = CommonConstants.PK_LookupAttribute(Common.Windows(0), "219", QName, "-", "-")
                                            ' Contains is case-sensitive, so a lookup result that
                                            ' mentions "unit" only in lower case does not copy the
                                            ' answer.
                                            If tmpStr.Contains("Unit") Then AddNewAssemblyInstruction(MNew, QName, QAttributeString)
                                        Next
                                    End If
                            End Select
                        Next

                        ' Jamb depth comes from the first unit's wrapping, so every unit of the
                        ' common that is not a multi slide door writes the same depth.
                        If Not (WindowProductName = "Multi Slide Door") Then
                            Dim jambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
                            ' The jamb depth text is written as given and also as its
                            ' converted number, so "4 9/16" also gives 4.5625.
                            Dim s As Single = CommonConstants.Frac2Num(jambDepth)
                            ' CStr writes the converted Single as a decimal, while the fractional
                            ' instruction keeps the answer text exactly as given.
                            Dim aListJD As New CommonLibrary.MultilevelBomInstruction("Overall Jamb Depth", CStr(s))
                            MNew.Instructions.Add(aListJD)
                            Dim aListJD_Inch As New CommonLibrary.MultilevelBomInstruction("Overall Jamb Depth (Fractional Inches)", jambDepth)
                            MNew.Instructions.Add(aListJD_Inch)
                        End If

                        ' From here through the door sill colour, everything runs only for
                        ' non-vinyl jobs. None of these casing, OSM, glass size, astragal or jamb
                        ' instructions appear on vinyl units.
                        If Not VinylJob Then
                            'Extended Horns column in the BOM
                            Dim ehtext As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Extended Horns")
                            Dim ehcusttext As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size")
                            ' Extended Horns, its custom size and the combined size are written
                            ' only when the horns answer is not empty. A custom size without a
                            ' horns answer writes nothing.
                            If ehtext <> "" Then
                                Dim aListehtext As New MultilevelBomInstruction("Extended Horns", ehtext)
                                MNew.Instructions.Add(aListehtext)

                                Dim tvtxt As String = ehtext
                                If ehcusttext <> "" Then
                                    Dim aListehcusttext As New MultilevelBomInstruction("Custom Extended Horns Size", ehcusttext)
                                    MNew.Instructions.Add(aListehcusttext)
                                    ' The size joins the horns answer and the custom size with
                                    ' ": ", so an answer X with a custom size Y gives "X: Y".
                                    tvtxt += ": " & ehcusttext
                                End If
                                ' The combined size falls back to the horns answer alone when no
                                ' custom size is given.
                                Dim aListehstext As New MultilevelBomInstruction("Extended Horns Size", tvtxt)
                                MNew.Instructions.Add(aListehstext)
                            End If

                            AddNewAssemblyInstruction(MNew, "Exterior Casing/Accessories", CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories"))
                            ' This loop matches the group by BackendName, while the wrapping loop
                            ' above matched on QG.Name.
                            For Each QG As QuestionGroup In Common.WrappingQuestionGroups
                                If (QG.BackendName = "Casing-Jambs-Trim") Then
                                    ' Group question, visibility and a non-empty value are checked
                                    ' in that order before the custom text is written.
                                    If (Not QG.Questions("Custom Exterior Casing/Accessories") Is Nothing) AndAlso _
                                       (QG.Questions("Custom Exterior Casing/Accessories").Visible = True) AndAlso _
                                       (QG.Questions("Custom Exterior Casing/Accessories").CurrentStringValue.Length > 0) Then
                                        AddNewAssemblyInstruction(MNew, "Custom Exterior Casing/Accessories", QG.Questions("Custom Exterior Casing/Accessories").CurrentStringValue)
                                    End If
                                End If
                            Next

                            ' The first series named here qualifies only for non-complementary
                            ' products, while the second needs no such check. The parentheses
                            ' group the And and the Or.
                            If (ComponentSeries = "VistaLuxe Collection" AndAlso CC_IsComplementaryProducts(Common.Windows(v)) = False) Or ComponentSeries = "Vivante Windows and Doors" Then
                                ' The direct-set product names, the direct-set frame type, the
                                ' flagged direct-set casement products and exterior swinging doors
                                ' skip the OSM sizes. They still reach the applied-accessory check
                                ' below.
                                If Not (WindowProductName = "Direct Set") And Not (WindowProductName = "Direct Set Corner Units") And Not (FrameType = "Direct Set") And Not VistaLuxeCasementProduct AndAlso Not (WindowProductName = "Exterior Swinging Door") Then
                                    ' OSM sizes are calculated only when not yet present, so
                                    ' values written by the sash-kit step above are kept.
                                    If MNew.Instructions("Sash OSM Width") Is Nothing Then
                                        Dim SashOSMWidth As Single
                                        ' CustomValue calculates the OSM width from the unit, and
                                        ' the wood width below starts from this value.
                                        SashOSMWidth = CustomValue("CalculateSashOSMWidth", Nothing, Common.Windows(v))
                                        AddNewAssemblyInstruction(MNew, "Sash OSM Width", CStr(SashOSMWidth))

                                        ' The wood OSM width is written for the first series only.
                                        ' The second series tested above gets just the plain OSM
                                        ' width.
                                        If ComponentSeries <> "Vivante Windows and Doors" Then
                                            Dim WinStrict As Single = SashOSMWidth
                                            If WindowProductName = "Casement" Or WindowProductName = "Awnings" Then
                                                ' Casement and awning wood sizes are 0.4375 smaller
                                                ' than the OSM size, so 30 becomes 29.5625.
                                                WinStrict = WinStrict - 0.4375
                                            End If
                                            AddNewAssemblyInstruction(MNew, "Wood Sash OSM Width", CStr(WinStrict))
                                        End If
                                    End If
                                    ' The height is checked on its own, so an existing width does
                                    ' not stop a missing height from being calculated.
                                    If MNew.Instructions("Sash OSM Height") Is Nothing Then
                                        Dim SashOSMHeight As Single
                                        SashOSMHeight = CustomValue("CalculateSashOSMHeight", Nothing, Common.Windows(v))
                                        AddNewAssemblyInstruction(MNew, "Sash OSM Height", CStr(SashOSMHeight))

                                        If ComponentSeries <> "Vivante Windows and Doors" Then
                                            Dim WinStrict As Single = SashOSMHeight
                                            If WindowProductName = "Casement" Or WindowProductName = "Awnings" Then
                                                ' The same 0.4375 reduction applies to the height,
                                                ' so an OSM height of 40 gives a wood height of
                                                ' 39.5625.
                                                WinStrict = WinStrict - 0.4375
                                            End If
                                            AddNewAssemblyInstruction(MNew, "Wood Sash OSM Height", CStr(WinStrict))
                                        End If
                                    End If
                                End If
                                ' Applied accessories read the current unit's wrapping, not the
                                ' first unit's. They are written only when the apply answer is
                                ' exactly "Yes".
                                Dim AppliedAccessory As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
                                Dim AACApplied As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
                                If AACApplied = "Yes" Then
                                    ' The instruction is created empty and then given the
                                    ' accessory text, which can itself be empty.
                                    Dim AppliedList As New CommonLibrary.MultilevelBomInstruction("Applied Accessories", "")
                                    AppliedList.Value = AppliedAccessory
                                    MNew.Instructions.Add(AppliedList)
                                End If
                            ElseIf (DHprod Or SHprod Or prodSashKit Or DHBproduct Or SHBproduct Or HasPocket) And Not VinylJob Then
                                ' Sash children whose names contain Top or Bottom get the
                                ' matching top or bottom calculations. Other children get none
                                ' here.
                                For Each M As MultilevelBom In MNew
                                    ' Names are tested with Contains, so "Sash - Top" and "Top
                                    ' Sash" both match. A name containing both Top and Bottom
                                    ' takes the Top branch.
                                    If M.Name.Contains("Sash") And M.Name.Contains("Top") Then
                                        Dim SashOSMLength As Single = CustomValue("CalculateTopSashOSMWidth", Nothing, Common.Windows(v))
                                        AddNewAssemblyInstruction(M, "Sash OSM Width", CStr(SashOSMLength))
                                        Dim SashOSMHeight As Single = CustomValue("CalculateTopSashOSMHeight", Nothing, Common.Windows(v))
                                        AddNewAssemblyInstruction(M, "Sash OSM Height", CStr(SashOSMHeight))
                                    ElseIf M.Name.Contains("Sash") And M.Name.Contains("Bottom") Then
                                        Dim SashOSMLength As Single = CustomValue("CalculateBottomSashOSMWidth", Nothing, Common.Windows(v))
                                        AddNewAssemblyInstruction(M, "Sash OSM Width", CStr(SashOSMLength))
                                        Dim SashOSMHeight As Single = CustomValue("CalculateBottomSashOSMHeight", Nothing, Common.Windows(v))
                                        AddNewAssemblyInstruction(M, "Sash OSM Height", CStr(SashOSMHeight))
                                    End If
                                Next

                                ' Adds Lite Size labor instructions
                                Dim GlasCount As Integer = 0
                                ' The unit's glass list is walked in its own order, and the
                                ' running count decides the label. The first entry is labelled top
                                ' whatever its position on the unit.
                                For Each GLS As Glass In Common.Windows(v).glass
                                    GlasCount += 1
                                    ' Glass sizes round up to 1/64, become fractions with inch
                                    ' marks, and are joined as width X height.
                                    Dim glasswidth As String = CommonConstants.Num2Frac(MathHelpers.Round(CDbl(GLS.Width), 1 / 64, GeneralMath.RoundDirection.Up)) + CStr(Chr(34))
                                    Dim glassheight As String = CommonConstants.Num2Frac(MathHelpers.Round(CDbl(GLS.Height), 1 / 64, GeneralMath.RoundDirection.Up)) + CStr(Chr(34))
                                    ' Only the first two glass entries are labelled, as top
                                    ' and then bottom; any further glass is ignored.
                                    If GlasCount = 1 Then
                                        AddNewAssemblyInstruction(MNew, "Top Glass Size", glasswidth & " X " & glassheight)
                                    ElseIf GlasCount = 2 Then
                                        AddNewAssemblyInstruction(MNew, "Bottom Glass Size", glasswidth & " X " & glassheight)
                                    End If
                                Next

                                ' 6014
                            ElseIf (SSprod Or XSprod Or TripleSlidingDoor Or QSprod) And Not VinylJob Then
                                ' The count restarts for sliders, and the labels depend on which
                                ' slider flag is set. A single or double slider labels only its
                                ' first two glass entries.
                                Dim GlasCount As Integer = 0
                                For Each GLS As Glass In Common.Windows(v).glass
                                    GlasCount += 1
                                    Dim glasswidth As String = CommonConstants.Num2Frac(MathHelpers.Round(CDbl(GLS.Width), 1 / 64, GeneralMath.RoundDirection.Up)) + CStr(Chr(34))
                                    Dim glassheight As String = CommonConstants.Num2Frac(MathHelpers.Round(CDbl(GLS.Height), 1 / 64, GeneralMath.RoundDirection.Up)) + CStr(Chr(34))
                                    ' Glass positions are numbered from the left. A triple
                                    ' unit gives Left, Center, Right; a quad unit gives Left,
                                    ' Left/Center, Right/Center, Right.
                                    If GlasCount = 1 Then
                                        AddNewAssemblyInstruction(MNew, "Left Glass Size", glasswidth & " X " & glassheight)
                                    ElseIf GlasCount = 2 Then
                                        If SSprod Or XSprod Then
                                            AddNewAssemblyInstruction(MNew, "Right Glass Size", glasswidth & " X " & glassheight)
                                        ElseIf TripleSlidingDoor Then
                                            AddNewAssemblyInstruction(MNew, "Center Glass Size", glasswidth & " X " & glassheight)
                                        ElseIf QSprod Then
                                            AddNewAssemblyInstruction(MNew, "Left/Center Glass Size", glasswidth & " X " & glassheight)
                                        End If
                                    ElseIf GlasCount = 3 Then
                                        If TripleSlidingDoor Then
                                            AddNewAssemblyInstruction(MNew, "Right Glass Size", glasswidth & " X " & glassheight)
                                        ElseIf QSprod Then
                                            AddNewAssemblyInstruction(MNew, "Right/Center Glass Size", glasswidth & " X " & glassheight)
                                        End If
                                    ElseIf GlasCount = 4 Then
                                        If QSprod Then
                                            AddNewAssemblyInstruction(MNew, "Right Glass Size", glasswidth & " X " & glassheight)
                                        End If
                                    End If
                                Next
                            End If

                            ' The astragal answer is read for every non-vinyl unit, but only the
                            ' two swinging door tree names use it.
                            Dim acstxt As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Hardware-Accessories", "Astragal")
                            If ProductTreeName = "Exterior Swinging Door" Or ProductTreeName = "Commercial Swinging Door" Then
                                ' The astragal count is panels wide minus one, minus one more
                                ' when the answer contains "No". It is written only when
                                ' positive, so 3 panels give 2, or 1 with "No".
                                Dim astrc As Integer = CInt(numpanelswide - 1)
                                ' Contains is case-sensitive and matches anywhere, so any answer
                                ' containing "No", such as "None", lowers the count by one.
                                If acstxt.Contains("No") Then astrc = astrc - 1
                                If astrc > 0 Then AddNewAssemblyInstruction(MNew, "Astragal Count", CStr(astrc))
                            End If

                            ' The kerf, jambs-exact, door sill and sill colour answers all come
                            ' from the first unit's wrapping. Each is written only when it is not
                            ' empty.
                            Dim KerfJambTXT As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Kerf Jambs")
                            If KerfJambTXT <> "" Then
                                Dim KerfList As New CommonLibrary.MultilevelBomInstruction("Kerf Jambs", KerfJambTXT)
                                MNew.Instructions.Add(KerfList)
                            End If

                            Dim JEText As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Exact")
                            If JEText <> "" Then
                                Dim JEList As New CommonLibrary.MultilevelBomInstruction("Jambs Exact", JEText)
                                MNew.Instructions.Add(JEList)
                            End If

                            Dim DoorSillText As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
                            If DoorSillText <> "" Then
                                Dim DoorSillList As New CommonLibrary.MultilevelBomInstruction("Door Sill", DoorSillText)
                                MNew.Instructions.Add(DoorSillList)
                            End If

                            Dim DoorSillColorText As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color")
                            If DoorSillColorText <> "" Then
                                Dim DoorSillColorList As New CommonLibrary.MultilevelBomInstruction("Door Sill Color", DoorSillColorText)
                                MNew.Instructions.Add(DoorSillColorList)
                            End If
                        End If


                        ' Every question group of the unit is copied in this loop. The Performance
                        ' and Internal Use groups get extra handling after their questions are
                        ' copied.
                        For Each QuestionGroups As QuestionGroup In Common.Windows(v).QuestionGroups
                            ' A Nothing entry in the group collection is skipped rather than
                            ' stopping the copy.
                            If Not (QuestionGroups Is Nothing) Then
                                Dim QuestionGroupName As String = QuestionGroups.Name
                                For Each Q As Question In QuestionGroups.Questions
                                    Dim QDisplayName As String = Q.DisplayName
                                    ' Performance questions ending in " *" and the series
                                    ' override question are left out of the general copy.
                                    If Not (QuestionGroupName = "Performance" And QDisplayName.EndsWith(" *")) And Not (QuestionGroupName = "Component Parts" And QDisplayName = "Component Series") Then
                                        ' A hidden purchasing-notes question is filled from
                                        ' the manufacturing notes on non-vinyl jobs.
                                        If QDisplayName = "Purchasing Notes (Applied to Each Selected Unit)" And Not Q.Visible And Not VinylJob And Not (QuestionGroups.Questions("Manufacturing Notes") Is Nothing) Then
                                            ' The manufacturing notes are written under the
                                            ' purchasing name only when the purchasing question is
                                            ' hidden and the same group holds a Manufacturing
                                            ' Notes question.
                                            Dim Column35newval As String = QuestionGroups.Questions("Manufacturing Notes").CurrentStringValue
                                            AddNewAssemblyInstruction(MNew, "Purchasing Notes (Applied to Each Selected Unit)", Column35newval)
                                        End If
                                        ' The three branches are tried in order. An answered
                                        ' visible question writes its answer, a visible free-form
                                        ' question writes its non-empty text, and a visible
                                        ' question of type value 1 writes its float value.
                                        If Not (Q.CurrentAnswer Is Nothing) And Q.Visible Then
                                            Dim qi As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, Q.CurrentAnswer.DisplayName)
                                            ' A custom screen colour is written as the resolved
                                            ' colour description instead of the answer's text.
                                            If QDisplayName = "Screen Color" And Q.CurrentAnswer.DisplayName.Contains("Custom") Then qi.Value = GetSpeciesFinishColorDescription(Common.Windows(v), "Screen", "", True).DW_Color
                                            MNew.Instructions.Add(qi)
                                        ElseIf Q.Visible And Q.QuestionType = QuestionTypes.FreeForm And Not (Q.CurrentStringValue = "") Then
                                            Dim aaList322 As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, Q.CurrentStringValue)
                                            MNew.Instructions.Add(aaList322)
                                        ElseIf Q.Visible And Q.QuestionType = 1 Then
                                            Dim aaList322 As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, CStr(Q.CurrentFloatValue))
                                            MNew.Instructions.Add(aaList322)
                                        End If
                                    End If
                                Next

                                If QuestionGroupName = "Performance" Then
                                    If Not (Common.Windows(v).SeriesName = "Teutonic Series") And Not (Common.Windows(v).SeriesName = "Forgent Series") Then
                                        ' Performance instructions go through
                                        ' AddPerformanceAssemblyInstructions for every series
                                        ' except the two tested here, which keep only the plain
                                        ' copy above.
                                        AddPerformanceAssemblyInstructions(Common.Windows(v), MNew, QuestionGroups)
                                    End If

                                ElseIf QuestionGroupName = "Internal Use" Then
                                    For Each Q As Question In QuestionGroups.Questions
                                        If Not (Q.CurrentAnswer Is Nothing) And Q.Visible Then
                                            Dim qname As String = Q.DisplayName
                                            Dim aList323 As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, Q.CurrentAnswer.DisplayName)
                                            ' The general loop above has already copied this
                                            ' group, so an answered question usually finds its
                                            ' name present and is not added again. Hide Line is
                                            ' still handed to the order-level BOM below either
                                            ' way.
                                            If MNew.Instructions(aList323.Name) Is Nothing Then MNew.Instructions.Add(aList323)
                                            ' "Hide Line" is also added to the order-level
                                            ' parent window assembly instructions, which are
                                            ' taken to be the first order-level BOM only when
                                            ' they carry that name.
                                            If qname = "Hide Line" Then
                                                ' Common.MultiLevelBOM is checked for entries before
                                                ' its first element is read.
                                                If Common.MultiLevelBOM.Count > 0 Then
                                                    Dim mb As MultilevelBom = Common.MultiLevelBOM(0)
                                                    If Not (mb Is Nothing) AndAlso mb.Name = "Parent Window Assembly Instructions" Then
                                                        mb.Instructions.Add(aList323)
                                                    End If
                                                End If
                                            End If
                                        ElseIf (Q.QuestionType = QuestionTypes.FreeForm AndAlso Q.CurrentStringValue <> "") And Q.Visible Then
                                            Dim qname As String = Q.DisplayName
                                            Dim aList323 As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, Q.CurrentStringValue)
                                            If MNew.Instructions(aList323.Name) Is Nothing Then MNew.Instructions.Add(aList323)
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        '**************************************

                        Dim NFRCInstr As New CommonLibrary.MultilevelBomInstruction("NFRC Description", "")
                        ' "NFRC Description" is always written, and stays empty when the
                        ' question is missing.
                        If Not Common.Windows(v).QuestionGroups("Performance") Is Nothing AndAlso Not Common.Windows(v).QuestionGroups("Performance").Questions("NFRC Description") Is Nothing Then NFRCInstr.Value = Common.Windows(v).QuestionGroups("Performance").Questions("NFRC Description").CurrentStringValue
                        MNew.Instructions.Add(NFRCInstr)

                        ' Products named as pictures, transoms, studios or direct set get a fixed
                        ' Hinging of "Stationary". This Add does not check for an existing Hinging
                        ' instruction.
                        If WindowProductName = "Casement/Awning Picture" Or _
                        WindowProductName.Contains("Transom") Or _
                        WindowProductName.Contains("Studio") Or _
                        WindowProductName = "Direct Set" Or WindowProductName = "Direct Set Corner Units" Then
                            Dim aList337 As New CommonLibrary.MultilevelBomInstruction("Hinging", "Stationary")
                            MNew.Instructions.Add(aList337)
                        End If


                        If WindowProductName = "Multi Slide Door" Or WindowProductName = "Lift and Slide Door" Then
                            ' The hinge code comes from CustomString, which receives both the
                            ' common and the unit.
                            Dim HNGText1 As String = CustomString("ReturnLSUnitHinging", Common, Common.Windows(v))
                            Dim aList338 As New CommonLibrary.MultilevelBomInstruction("Unit Hinge Code", HNGText1)
                            MNew.Instructions.Add(aList338)
                        End If

                        ' For the series tested, the tree name must be Casement or Awnings, or the
                        ' product name must be exactly Casement.
                        If ComponentSeries = "Latitude Series" And _
                        (ProductTreeName = "Casement" Or ProductTreeName = "Awnings" Or _
                         WindowProductName = "Casement") Then

                            Dim GTtext1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(v), "Glass", "Glass Thickness")
                            ' Hinging is read again here by back-end value, separately from the
                            ' display-name Hinging handled earlier.
                            Dim HNGText2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(v), "Unit", "Hinging")
                            ' Rail fillers are added only for triple glazing and a hinging
                            ' backend value other than "S".
                            If GTtext1 = "Triple Glazed" And Not HNGText2 = "S" Then
                                Dim aList339 As New CommonLibrary.MultilevelBomInstruction("Rail Fillers", "Yes")
                                MNew.Instructions.Add(aList339)
                            End If
                        End If

                        '******************
                        Dim SSSWindows As WindowList = GetGlassSubAssemblies(Common.Windows(v))
                        ' DemoTxt is the grille application's back-end value. It is written as
                        ' Divided Lites, mapped for the non-vinyl type, and also gates the lite
                        ' count, PDL and wood grille steps below.
                        Dim DemoTxt As String = GetGrilleAppBackEndValue(Common.Windows(v).Grilleapp)
                        Dim aList333 As New CommonLibrary.MultilevelBomInstruction("Divided Lites", DemoTxt)
                        MNew.Instructions.Add(aList333)

                        If VinylJob = False Then
                            Dim aList334 As New CommonLibrary.MultilevelBomInstruction("Divided Lites Type", DemoTxt)
                            ' Only the two listed answers are renamed. Any other grille
                            ' application keeps its back-end text as the type.
                            Select Case DemoTxt
                                Case "Wood Removable" : aList334.Value = "Wood Grille(s)"
                                Case "Grids In Airspace" : aList334.Value = "Grids in Glass Airspace"
                            End Select
                            MNew.Instructions.Add(aList334)
                        End If

                        ' GlassCount333 counts sub-units whose name contains Glass. The second
                        ' such sub-unit passes 2 to IsGlassSubUnitSameAsAssembly even when the
                        ' first has no division type.
                        Dim GlassCount333 As Integer = 0
                        For Each aWinTemp As Window In SSSWindows
                            If aWinTemp.SubUnitName.Contains("Glass") Then
                                GlassCount333 += 1
                                Dim LiteNum As String = ""
                                ' The shared Divided Lites instruction is attached to each
                                ' matching glass sub-assembly whose first glass has a division
                                ' type other than None.
                                If (aWinTemp.glass.Count > 0) AndAlso Not (aWinTemp.glass(0).Questions("Grille Division Type") Is Nothing) AndAlso Not (aWinTemp.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing) Then
                                    ' The division type is the answer's ToString text, which is
                                    ' compared with "None" and with the empty string.
                                    LiteNum = aWinTemp.glass(0).Questions("Grille Division Type").CurrentAnswer.ToString
                                    If Not (LiteNum = "None") And Not (LiteNum = "") Then
                                        For Each mb As MultilevelBom In MNew
                                            If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWinTemp, mb, GlassCount333) Then
                                                mb.Instructions.Add(aList333)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next

                        ' 4861
                        If (ComponentSeries = "Forgent Series" Or (CC_IsFSCSlidingDoor(Common.Windows(v)) Or CC_IsFSCSlidingDoorTransom(Common.Windows(v)))) AndAlso DemoTxt = "Performance Divided Lites" Then

                            Dim TotLite As Single = 0
                            Dim LitesA As New List(Of Single)
                            For Each aWinTemp As Window In SSSWindows
                                If aWinTemp.SubUnitName.Contains("Glass") Then
                                    Dim litesC As Single = 0
                                    ' A lite count must be a positive float on the sub-unit's
                                    ' first glass entry. Other glass entries of the same sub-unit
                                    ' are not read.
                                    If (aWinTemp.glass.Count > 0) AndAlso Not (aWinTemp.glass(0).Questions("Number of Lites") Is Nothing) AndAlso (aWinTemp.glass(0).Questions("Number of Lites").CurrentFloatValue > 0) Then
                                        litesC = aWinTemp.glass(0).Questions("Number of Lites").CurrentFloatValue
                                        If litesC > 0 Then LitesA.Add(litesC)
                                    End If
                                End If
                            Next

                            ' The unit total is the sum of the per-glass lite counts, so two
                            ' glass sub-units with 6 lites each give 12. Glass with no
                            ' positive count adds nothing.
                            For Each l As Single In LitesA
                                TotLite = l + TotLite
                            Next

                            ' CStr writes the total as a plain number, so 12 lites appear as "12".
                            ' With no counts at all, the total is "0".
                            Dim aList339 As New CommonLibrary.MultilevelBomInstruction("Units Number of Lites", CStr(TotLite))
                            MNew.Instructions.Add(aList339)

                        End If

                        ' Grille Pattern is written on the unit whenever the unit has a pattern.
                        ' It then spreads only to sub-assemblies whose glass has a division type
                        ' other than None.
                        If Not (Common.Windows(v).Grillepattern Is Nothing) Then
                            Dim DemoTxtPattern As String = Common.Windows(v).Grillepattern.DisplayName
                            Dim aList335 As New CommonLibrary.MultilevelBomInstruction("Grille Pattern", DemoTxtPattern)
                            MNew.Instructions.Add(aList335)

                            ' The position counter restarts before each pass over SSSWindows.
                            ' IsGlassSubUnitSameAsAssembly receives the 1-based glass
                            ' position, and that position must be counted the same way in
                            ' every pass.
                            GlassCount333 = 0
                            For Each aWinTemp As Window In SSSWindows
                                If aWinTemp.SubUnitName.Contains("Glass") Then
                                    GlassCount333 += 1
                                    Dim TotalLitesTxt As String = ""
                                    If (aWinTemp.glass.Count > 0) AndAlso Not (aWinTemp.glass(0).Questions("Grille Division Type") Is Nothing) AndAlso Not (aWinTemp.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing) Then
                                        TotalLitesTxt = aWinTemp.glass(0).Questions("Grille Division Type").CurrentAnswer.ToString
                                        If Not (TotalLitesTxt = "None") And Not (TotalLitesTxt = "") Then
                                            For Each mb As MultilevelBom In MNew
                                                If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWinTemp, mb, GlassCount333) Then
                                                    mb.Instructions.Add(aList335)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Each answered, visible grille-application question is written on the
                        ' unit. It is then spread to the matching glass sub-assemblies, with the
                        ' exception described below.
                        For Each Q3355 As Question In Common.Windows(v).Grilleapp.Questions
                            If Not Q3355 Is Nothing AndAlso (Not (Q3355.CurrentAnswer Is Nothing) And Q3355.Visible) Then
                                Dim QNN2 As String = Q3355.DisplayName
                                Dim aList3355 As New CommonLibrary.MultilevelBomInstruction(Q3355.DisplayName, Q3355.CurrentAnswer.DisplayName)
                                MNew.Instructions.Add(aList3355)
                                ' The counter is reset for each grille-application question,
                                ' because every question walks the glass sub-units from the
                                ' first again.
                                GlassCount333 = 0

                                For Each aWinTemp As Window In SSSWindows
                                    If aWinTemp.SubUnitName.Contains("Glass") Then
                                        GlassCount333 += 1
                                        Dim TotalLitesTxt As String = ""
                                        If (aWinTemp.glass.Count > 0) AndAlso Not (aWinTemp.glass(0).Questions("Grille Division Type") Is Nothing) AndAlso Not (aWinTemp.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing) Then
                                            TotalLitesTxt = aWinTemp.glass(0).Questions("Grille Division Type").CurrentAnswer.ToString
                                            If Not (TotalLitesTxt = "None") And Not (TotalLitesTxt = "") Then
                                                For Each mb As MultilevelBom In MNew
                                                    ' The interior bar profile answer is never copied to
                                                    ' exterior grille bar or exterior PDL bar
                                                    ' assemblies.
                                                    If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWinTemp, mb, GlassCount333) AndAlso Not ((mb.Name.Contains("Exterior Grille Bars") Or mb.Name.Contains("Exterior PDL Bars")) And aList3355.Name = "Bar Profile - Interior") Then
                                                        mb.Instructions.Add(aList3355)
                                                        ' "Second Bar Size" is also written as "Bar Size 2",
                                                        ' with "None" shown as "N/A".
                                                        If aList3355.Name = "Second Bar Size" Then
                                                            Dim Bar As String = aList3355.Value
                                                            If aList3355.Value = "None" Then Bar = "N/A"
                                                            AddNewAssemblyInstruction(mb, "Bar Size 2", Bar)
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next

                        '************************************************************************************************
                        '************************************************************************************************
                        '******************** Stile Rail Doors Glass/Screen Instructions ******************************
                        '************************************************************************************************
                        '************************************************************************************************

                        GlassCount333 = 0
                        ' In this pass the position advances for every window in SSSWindows,
                        ' before any name test.
                        For Each aWin As Window In SSSWindows
                            GlassCount333 += 1

                            'Clean up the names of the products
                            Dim cName As String = aWin.SubUnitName

                            ' Multi-sliding-door sub-units are labelled with their name plus
                            ' the first glass number. Stile-and-rail sub-units take the "Glass
                            ' Location" value of the first matching assembly that has one;
                            ' otherwise the sub-unit name stays.
                            If aWin.ProductType.ToString = "MultiSlidingDoor" Then
                                ' A multi-sliding-door sub-unit with no glass keeps its bare
                                ' sub-unit name.
                                If aWin.glass.Count > 0 Then
                                    cName &= " " & aWin.glass(0).GlassNumber.ToString
                                End If
                            ElseIf aWin.ProductType.ToString.Contains("StileAndRailDoor") Then
                                Dim GlassLocation As String = ""
                                For Each MB As MultilevelBom In MNew
                                    ' The search stops at the first matching assembly that has a
                                    ' Glass Location, so later matches are not read.
                                    If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWin, MB, GlassCount333) AndAlso Not MB.Instructions("Glass Location") Is Nothing Then
                                        cName = MB.Instructions("Glass Location").Value.ToString
                                        Exit For
                                    End If
                                Next
                            End If

                            'Add Glass Information to the Assembly (Stile Rail Doors)
                            If Not aWin.glass Is Nothing AndAlso aWin.glass.Count > 0 Then
                                For Each QG As QuestionGroup In aWin.QuestionGroups
                                    If Not QG Is Nothing Then
                                        Dim QGName As String = QG.Name
                                        For Each Q As Question In QG.Questions
                                            ' Answered visible questions are written with the
                                            ' answer's display name. Free-form questions with text
                                            ' are handled the same way in the ElseIf below.
                                            If Not (Q.CurrentAnswer Is Nothing) And Q.Visible Then
                                                Dim tQ As String = Q.DisplayName
                                                ' A sub-unit named exactly "Glass" writes the
                                                ' question name unchanged on the unit. Any other
                                                ' name is appended, giving for example "Glass Type -
                                                ' Lite 2".
                                                If cName = "Glass" Then
                                                    'No Subunit Name Will Be Added to the End of the Question Text with this Instruction
                                                    Dim aListGlassQ As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, Q.CurrentAnswer.DisplayName)
                                                    MNew.Instructions.Add(aListGlassQ)
                                                Else
                                                    Dim aListSubQ As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName & " - " & cName, Q.CurrentAnswer.DisplayName)
                                                    MNew.Instructions.Add(aListSubQ)
                                                End If
                                                For Each MB As MultilevelBom In MNew
                                                    If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWin, MB, GlassCount333) Then
                                                        ' Dropdown answers reach matching sub-assemblies
                                                        ' under the question's backend name, and free-form
                                                        ' answers under the display name. Readers of
                                                        ' sub-assembly instructions must use the matching
                                                        ' key.
                                                        Dim aList5 As New CommonLibrary.MultilevelBomInstruction(Q.BackendName, Q.CurrentAnswer.DisplayName)
                                                        MB.Instructions.Add(aList5)
                                                    Else
                                                        ' When a direct child does not match this glass, its
                                                        ' own children are searched one level deeper. Deeper
                                                        ' levels are not searched.
                                                        For Each zmb As MultilevelBom In MB
                                                            If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWin, zmb, GlassCount333) Then
                                                                Dim aList5 As New CommonLibrary.MultilevelBomInstruction(Q.BackendName, Q.CurrentAnswer.DisplayName)
                                                                zmb.Instructions.Add(aList5)
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            ElseIf Q.QuestionType = QuestionTypes.FreeForm AndAlso Q.CurrentStringValue <> "" AndAlso Q.Visible = True Then
                                                Dim tQ As String = Q.DisplayName
                                                If cName = "Glass" Then
                                                    'No Subunit Name Will Be Added to the End of the Question Text with this Instruction
                                                    Dim aListGlassQ As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, Q.CurrentStringValue)
                                                    MNew.Instructions.Add(aListGlassQ)
                                                Else
                                                    Dim aListSubQ As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName & " - " & cName, Q.CurrentStringValue)
                                                    MNew.Instructions.Add(aListSubQ)
                                                End If
                                                For Each MB3 As MultilevelBom In MNew
                                                    If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWin, MB3, GlassCount333) Then
                                                        ' Free-form answers reach sub-assemblies under the
                                                        ' display name. Like the dropdown answers, they
                                                        ' reach at most one level below a non-matching
                                                        ' child.
                                                        Dim aList5 As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, Q.CurrentStringValue)
                                                        MB3.Instructions.Add(aList5)
                                                    Else
                                                        For Each zmb As MultilevelBom In MB3
                                                            If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWin, zmb, GlassCount333) Then
                                                                Dim aList5 As New CommonLibrary.MultilevelBomInstruction(Q.DisplayName, Q.CurrentStringValue)
                                                                zmb.Instructions.Add(aList5)
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                Next
                            End If

                            ' Actual glass sizes come from the sub-unit window's own Width and
                            ' Height, rounded up to the next 1/64 inch.
                            Dim AddWidth As Single = GeneralMath.Round(aWin.Width, 1 / 64, GeneralMath.RoundDirection.Up)
                            Dim AddHeight As Single = GeneralMath.Round(aWin.Height, 1 / 64, GeneralMath.RoundDirection.Up)

                            Dim AddWidth3 As Single = GeneralMath.Round(aWin.Width, 1 / 16, GeneralMath.RoundDirection.Up)
                            Dim AddHeight3 As Single = GeneralMath.Round(aWin.Height, 1 / 16, GeneralMath.RoundDirection.Up)

                            ' AddWidth is already on the 1/64 grid, so converting it with
                            ' rounding down keeps the same value. For example, 24.51 rounds up
                            ' to 24 33/64 and stays 24 33/64.
                            Dim AddWidth2 As String = GeneralMath.ConvertDecimalToFraction(AddWidth, 1 / 64, GeneralMath.RoundDirection.Down) + """"
                            Dim AddHeight2 As String = GeneralMath.ConvertDecimalToFraction(AddHeight, 1 / 64, GeneralMath.RoundDirection.Down) + """"

                            Dim AddWidth22 As String = GeneralMath.ConvertDecimalToFraction(aWin.Width, 1 / 16, GeneralMath.RoundDirection.Up) + """"
                            Dim AddHeight22 As String = GeneralMath.ConvertDecimalToFraction(aWin.Height, 1 / 16, GeneralMath.RoundDirection.Up) + """"
                            '
                            ' PK-5025 
                            If FoldingDoor Then
                                AddWidth3 = GeneralMath.Round(aWin.Width, 1 / 16, GeneralMath.RoundDirection.Up)
                                ' Subtracting 0.00001 before rounding up to 1/16 stops a
                                ' height sitting a hair above a sixteenth from gaining a whole
                                ' extra sixteenth. For example, 80.000001 gives 80 rather than
                                ' 80 1/16.
                                AddHeight3 = GeneralMath.Round((aWin.Height - 0.00001), 1 / 16, GeneralMath.RoundDirection.Up)
                                AddWidth22 = GeneralMath.ConvertDecimalToFraction(aWin.Width, 1 / 16, GeneralMath.RoundDirection.Up) + """"
                                AddHeight22 = GeneralMath.ConvertDecimalToFraction(aWin.Height - 0.00001, 1 / 16, GeneralMath.RoundDirection.Up) + """"
                            End If
                            '
                            For Each MB As MultilevelBom In MNew
                                ' Actual glass sizes go only to matching sub-assemblies, not to
                                ' the unit entry itself.
                                If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWin, MB, GlassCount333) Then
                                    Dim aList563 As New CommonLibrary.MultilevelBomInstruction("Actual Glass Width", CType(AddWidth, String))
                                    MB.Instructions.Add(aList563)
                                    Dim aList584 As New CommonLibrary.MultilevelBomInstruction("Actual Glass Width (Fractional Inches)", AddWidth2)
                                    MB.Instructions.Add(aList584)
                                    Dim aList574 As New CommonLibrary.MultilevelBomInstruction("Actual Glass Height", CType(AddHeight, String))
                                    MB.Instructions.Add(aList574)
                                    Dim aList593 As New CommonLibrary.MultilevelBomInstruction("Actual Glass Height (Fractional Inches)", AddHeight2)
                                    MB.Instructions.Add(aList593)
                                End If
                            Next

                            ' DivideType stays empty when the sub-unit has no glass or no answered
                            ' division question. An empty value skips both branches below.
                            Dim DivideType As String = ""
                            If (aWin.glass.Count > 0) AndAlso Not aWin.glass(0).Questions("Grille Division Type") Is Nothing AndAlso Not aWin.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                DivideType = aWin.glass(0).Questions("Grille Division Type").CurrentAnswer.ToString
                            End If

                            ' Both the unit's grille application and this glass's division type
                            ' must be set and not None before the glass questions are copied.
                            If Not (DemoTxt = "None") And Not (DemoTxt = "") And Not (DivideType = "None") And Not (DivideType = "") Then

                                ' Only the questions of each sub-unit's first glass entry are read
                                ' here.
                                For Each GLQ As Question In aWin.glass(0).Questions
                                    If Not (GLQ.CurrentAnswer Is Nothing) And GLQ.Visible Then
                                        Dim questName As String = GLQ.BackendName
                                        ' Backend names containing " Applied " are replaced by
                                        ' the display name in both the unit-level and the
                                        ' sub-assembly instruction names.
                                        If questName.Contains(" Applied ") Then questName = GLQ.DisplayName
                                        ' For example, back-end name "Grille Color" on sub-unit
                                        ' "Lite 2" gives "Grille Color - Lite 2" on the unit and
                                        ' "Grille Color" on the matching sub-assembly.
                                        Dim aList663 As New CommonLibrary.MultilevelBomInstruction(questName & " - " & cName, GLQ.CurrentAnswer.DisplayName)
                                        MNew.Instructions.Add(aList663)
                                        For Each MB As MultilevelBom In MNew
                                            If IsGlassSubUnitSameAsAssembly(Common.Windows(v), aWin, MB, GlassCount333) Then
                                                Dim aList5 As New CommonLibrary.MultilevelBomInstruction(questName, GLQ.CurrentAnswer.DisplayName)
                                                MB.Instructions.Add(aList5)
                                            End If
                                        Next
                                    End If
                                Next

                                ' The PDL description and bar profiles are written once per
                                ' unit; the "PDL Description" check stops repeats for later
                                ' glass sub-units. The exterior profile is fixed text that
                                ' depends only on the series.
                                If DemoTxt = "Performance Divided Lites" And MNew.Instructions("PDL Description") Is Nothing Then
                                    AddPDLDescriptionInstruction(Common.Windows(v), MNew)
                                    ' The interior profile is copied from the unit's "Bar Profile
                                    ' - Interior" instruction, which the grille-application
                                    ' questions above can supply.
                                    AddNewAssemblyInstruction(MNew, "PDL Bar Profile Interior", GetInstructionValues(MNew.Instructions("Bar Profile - Interior")))
                                    Dim BarProfileInteriorTXT As String = "Beveled"
                                    ' BarProfileInteriorTXT holds the exterior profile text,
                                    ' despite its name. It is "Beveled" unless the unit's series
                                    ' is the one named in this test.
                                    If ComponentSeries = "VistaLuxe Collection" Then BarProfileInteriorTXT = "Square (S4S)"
                                    AddNewAssemblyInstruction(MNew, "PDL Bar Profile Exterior", BarProfileInteriorTXT)

                                    ' The order-level BOM takes "Divided Lites" and "PDL
                                    ' Description" from the first unit that reaches this
                                    ' point. Later units never replace them.
                                    If Not Common.MultiLevelBOM Is Nothing AndAlso Common.MultiLevelBOM.Count > 0 Then
                                        If Common.MultiLevelBOM(0).Instructions("Divided Lites") Is Nothing Then AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "Divided Lites", DemoTxt)
                                        If Common.MultiLevelBOM(0).Instructions("PDL Description") Is Nothing Then AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "PDL Description", GetInstructionValues(MNew.Instructions("PDL Description")))
                                    End If

                                ElseIf DemoTxt = "Wood Removable" And MNew.Instructions("Wood Grille Description") Is Nothing Then
                                    ' The wood grille description is written once per unit,
                                    ' guarded by its own presence check.
                                    AddWoodGrilleDescriptionInstruction(Common.Windows(v), MNew)
                                End If

                            ElseIf DivideType = "None" Then
                                ' DivideType can only be "None" when glass(0) exists and its
                                ' division question has an answer, so the unchecked glass(0)
                                ' access here cannot hit an empty glass list.
                                Dim aList6 As New CommonLibrary.MultilevelBomInstruction(aWin.glass(0).Questions("Grille Division Type").BackendName & " - " & cName, aWin.glass(0).Questions("Grille Division Type").CurrentAnswer.DisplayName)
                                MNew.Instructions.Add(aList6)
                            End If

                        Next
                    End If

                    'Added all of the instructions from the unit to each assembly.
                    Dim MLBOMCollection As MultilevelBomInstructionList = MNew.Instructions
                    ' Instructions are copied in the order they were added to the entry. The
                    ' attribute lookup is repeated for each instruction and each child.
                    For Each MLBOM As CommonLibrary.MultilevelBomInstruction In MLBOMCollection

                        Dim InstructionName As String = MLBOM.Name

                        For Each SubBom As CommonLibrary.MultilevelBom In MNew

                            'clean up the names of the products
                            ComponentName = SubBom.Name
                            ' The attribute lookup result is a text of sub-assembly kinds.
                            ' Each case below copies the instruction only when that text
                            ' contains the kind's keyword, such as "Frame", "Sash" or
                            ' "Screen".
                            Dim concatstring As String = CommonConstants.PK_LookupAttribute(Common.Windows(0), "219", InstructionName, "-", "-")

                            ' An instruction the sub-assembly already holds is never
                            ' overwritten, so values set directly on a sash, panel or glass
                            ' earlier take precedence over the unit's value.
                            If SubBom.Instructions(InstructionName) Is Nothing Then
                                ' ComponentName is the child's exact name, so the cases below
                                ' match whole names. A child named "Frame 2", for example, falls
                                ' to Case Else.
                                Select Case ComponentName
                                    Case "Frame"
                                        ' Frame children need "Frame" in the lookup result. Every
                                        ' other instruction is left off frames.
                                        If concatstring.Contains("Frame") Then
                                            Dim aListFrame As New CommonLibrary.MultilevelBomInstruction(InstructionName, MLBOM.Value)
                                            SubBom.Instructions.Add(aListFrame)
                                        End If
                                    ' Only these exact sash and panel names take part. Any
                                    ' other name falls to Case Else, where only names
                                    ' containing "PDL" receive instructions.
                                    Case "Sash", "Sash - Top", "Sash - Bottom", "Sash - Left", "Sash - Right", "Sash - Center", "Sash - Center/Right", "Sash - Center/Left", "Sash 1", "Sash 2", "Sash 3", "Sash 4", _
                                         "Panel 1", "Panel 2", "Panel 3", "Panel 4", "Panel 5", "Panel 6", "Panel 7", "Panel 8", "Panel 9", "Panel 10", "Panel 11", "Panel 12", "Panel 13", "Panel 14", "Panel 15", "Panel 16"
                                        ' Continue For moves on to the next sub-assembly, so
                                        ' the remaining checks for this instruction are
                                        ' skipped for this one only.
                                        If Not (concatstring.Contains("Sash")) Then Continue For
                                        ' QAppend starts true, and each rule below can only turn
                                        ' it off. An instruction reaches a sash or panel unless
                                        ' one of those rules applies.
                                        Dim QAppend As Boolean = True
                                        'This QA is hidden from the bottom sash even though the attribute applies it to all the sashes and panels
                                        If InstructionName = "Top Sash Handle" And ComponentName = "Sash - Bottom" Then QAppend = False
                                        ' Glass type and tempering answers stay off sashes and
                                        ' panels, and the Glass case excludes them as well.
                                        ' They reach glass sub-assemblies only through the
                                        ' per-glass copies made earlier.
                                        If InstructionName.Contains("Glass Type") Or InstructionName.Contains("Tempered") Then QAppend = False
                                        ' This runs only when the unit has more than one
                                        ' glass. The sash's "Glass Label" selects the
                                        ' per-glass "Grille Division Type - <label>"
                                        ' instruction, and a "None" division keeps the bar
                                        ' colour off that sash.
                                        If InstructionName = "Grids In Airspace Bar Color" AndAlso Common.Windows(v).glass.Count > 1 AndAlso Not (SubBom.Instructions("Glass Label") Is Nothing) AndAlso Not (MNew.Instructions("Grille Division Type - " & SubBom.Instructions("Glass Label").Value) Is Nothing) Then
                                            ' For example, a sash with Glass Label "A" looks up
                                            ' "Grille Division Type - A". A value of "None" there
                                            ' keeps the bar colour off that sash.
                                            Dim GrillType As String = MNew.Instructions("Grille Division Type - " & SubBom.Instructions("Glass Label").Value).Value
                                            If GrillType = "None" Then QAppend = False
                                        End If
                                        If QAppend Then
                                            Dim aList44 As New CommonLibrary.MultilevelBomInstruction(InstructionName, MLBOM.Value)
                                            SubBom.Instructions.Add(aList44)
                                        End If
                                    Case "Glass"
                                        ' Glass children need "Glass" in the lookup result and
                                        ' never receive Glass Type or Tempered names from the
                                        ' unit.
                                        If concatstring.Contains("Glass") Then
                                            If Not (InstructionName.Contains("Glass Type") Or InstructionName.Contains("Tempered")) Then
                                                Dim aList44 As New CommonLibrary.MultilevelBomInstruction(InstructionName, MLBOM.Value)
                                                SubBom.Instructions.Add(aList44)
                                            End If
                                        End If
                                    Case "Screen", "Screen - Flanker Left", "Screen - Flanker Right", "Screen - w/Astragal", "Screen - Left", "Screen - Right"
                                        ' As in the sash case, Continue For skips only this child.
                                        ' Other children still get their checks.
                                        If Not (concatstring.Contains("Screen")) Then Continue For
                                        ' Each flanker screen gets only its own side's part
                                        ' code: the left code never goes to the right flanker,
                                        ' and the right code never goes to the left flanker.
                                        If Not ((InstructionName = "Left Screen Part Code" And ComponentName = "Screen - Flanker Right") Or (InstructionName = "Right Screen Part Code" And ComponentName = "Screen - Flanker Left")) Then
                                            Dim aList44 As New CommonLibrary.MultilevelBomInstruction(InstructionName, MLBOM.Value)
                                            SubBom.Instructions.Add(aList44)
                                        End If
                                    Case "Jambliner"
                                        ' The lookup keyword is "JambLiner" while the child name
                                        ' is "Jambliner". Contains is case-sensitive, so the
                                        ' instruction is copied only when the lookup result
                                        ' contains "JambLiner" with a capital L.
                                        If concatstring.Contains("JambLiner") Then
                                            Dim aList44 As New CommonLibrary.MultilevelBomInstruction(InstructionName, MLBOM.Value)
                                            SubBom.Instructions.Add(aList44)
                                        End If
                                    Case "Accessory Pack"
                                        If concatstring.Contains("Accessory Pack") Then
                                            Dim aList44 As New CommonLibrary.MultilevelBomInstruction(InstructionName, MLBOM.Value)
                                            SubBom.Instructions.Add(aList44)
                                        End If
                                    Case "Astragal"
                                        If concatstring.Contains("Astragal") Then
                                            Dim aList44 As New CommonLibrary.MultilevelBomInstruction(InstructionName, MLBOM.Value)
                                            SubBom.Instructions.Add(aList44)
                                        End If
                                    Case Else
                                        ' Case Else children need "PDL" both in their own name and
                                        ' in the lookup result.
                                        If SubBom.Name.Contains("PDL") AndAlso concatstring.Contains("PDL") Then
                                            Dim aList44 As New CommonLibrary.MultilevelBomInstruction(InstructionName, MLBOM.Value)
                                            SubBom.Instructions.Add(aList44)
                                        End If
                                End Select
                            End If
                        Next

                    Next

                    ' Written after the copy step, so a description made for the unit is not
                    ' copied down. Each child gets its own description below.
                    If MNew.Instructions("Assembly Description") Is Nothing Then
                        ' The description is built from the common, the unit, MNew and the shared
                        ' mull group.
                        Dim AsmDescName As New CommonLibrary.MultilevelBomInstruction("Assembly Description", GetAssemblyDescriptionName(Common, Common.Windows(v), MNew, SubMullGroup))
                        MNew.Instructions.Add(AsmDescName)
                    End If

                    ' Folding doors and windows, matched on the exact tree names, get three extra
                    ' instruction sets from their helpers.
                    If (ProductTreeName = "Folding Door" Or ProductTreeName = "Folding Window") Then
                        AddUnitHingingInstruction_FoldingDoors(Common.Windows(v), MNew)
                        AddPanelInstallationOrderInstructions_FoldingDoors(Common.Windows(v), MNew)
                        AddGlassInstallationOrderInstructions_FoldingDoors(Common.Windows(v), MNew)
                    End If

                    'Added it to the Data Warehouse
                    AddDataWarehouseInstructions(Common)

                    ' An approval answer of "No" is shown as "N/A".
                    If Not (MNew.Instructions("Miami-Dade Approval No.") Is Nothing) Then
                        ' The comparison is exact, so only a bare "No" becomes "N/A". The
                        ' instruction is changed in place, after the copy to children has already
                        ' run.
                        If MNew.Instructions("Miami-Dade Approval No.").Value = "No" Then
                            MNew.Instructions("Miami-Dade Approval No.").Value = "N/A"
                        End If
                    End If

                    ' This per-child pass runs after the copy, so sash, panel and frame children
                    ' already hold the unit's copied instructions when these helpers and checks
                    ' read them.
                    For Each MB As MultilevelBom In MNew

                        ComponentName = MB.Name

                        ' Each child gets its own description from the same builder, which is
                        ' passed the child instead of MNew. This happens only when the child has
                        ' no description yet.
                        If MB.Instructions("Assembly Description") Is Nothing Then
                            Dim AsmDescName As New CommonLibrary.MultilevelBomInstruction("Assembly Description", GetAssemblyDescriptionName(Common, Common.Windows(v), MB, SubMullGroup))
                            MB.Instructions.Add(AsmDescName)
                        End If

                        ' A child is handled by the first test its name passes: Sash, then Panel,
                        ' then Frame. A name containing both Sash and Panel takes only the sash
                        ' branch.
                        If MB.Name.Contains("Sash") Then

                            If VinylJob Then

                                ' For vinyl sashes, the rebar sort instruction is added for every
                                ' sash child before any product-specific helper runs.
                                AddSashRebarAssemblySortInstruction(Common.Windows(v), MB)

                                If prodFSCSlidingDoor Then AddPanelOperationInstruction_VinylSlidingDoors(Common.Windows(v), MB)
                                If WindowProductName = "Casement" Or WindowProductName = "Awnings" Then
                                    AddKeeperLocationInstruction(Common.Windows(v), MB)
                                    AddSnubberLocationInstruction(Common.Windows(v), MB)
                                End If

                                ' Lock quantities go to sashes of double hung, replacement-frame
                                ' double hung, single hung and slider products, except for the one
                                ' series excluded by name.
                                If Not (ComponentSeries = "Forgent Series") And (WindowProductName = "Double Hung" Or WindowProductName = "Double Hung-Replacement : 3 1/4"" Frame" Or WindowProductName = "Single Hung" Or WindowProductName.Contains("Slider")) Then
                                    AddHungLockQuantityInstruction(Common.Windows(v), MB)
                                    If (WindowProductName = "Double Hung" Or WindowProductName = "Double Hung-Replacement : 3 1/4"" Frame" Or WindowProductName.Contains("Double Slider") Or WindowProductName.Contains("Triple Slider")) And VinylJob Then
                                        AddHungHandleLocationInstructions(Common.Windows(v), MB)
                                    End If
                                End If

                                ' Add Rebate Dimensions to BOM/JL Instructions
                                If ComponentSeries = "Teutonic Series" Or ComponentSeries = "Forgent Series" _
                                 And (WindowProductName = "Casement" Or WindowProductName = "Awnings" Or _
                                         WindowProductName = "Casement/Awning Picture Sash Set") Then

                                    AddRebateDimensionInstructions_4500Series(Common.Windows(v), MB)
                                End If
                                ' Forgent Rebates
                                If ComponentSeries = "Forgent Series" Then
                                    ' In the series tested, double hung sashes get top or bottom
                                    ' sizes by name, triple sliders get flanker or center sizes,
                                    ' and every other sash gets the general sash OSM size.
                                    If WindowProductType.Contains("DoubleHung") Then
                                        If MB.Name.Contains("Top") Then
                                            Dim SashOSMLength As Single = CustomValue("CalculateTopSashOSMWidth", Nothing, Common.Windows(v))
                                            AddNewAssemblyInstruction(MB, "Sash OSM Width", CStr(SashOSMLength))
                                            Dim SashOSMHeight As Single = CustomValue("CalculateTopSashOSMHeight", Nothing, Common.Windows(v))
                                            AddNewAssemblyInstruction(MB, "Sash OSM Height", CStr(SashOSMHeight))
                                        ElseIf MB.Name.Contains("Bottom") Then
                                            Dim SashOSMLength As Single = CustomValue("CalculateBottomSashOSMWidth", Nothing, Common.Windows(v))
                                            AddNewAssemblyInstruction(MB, "Sash OSM Width", CStr(SashOSMLength))
                                            Dim SashOSMHeight As Single = CustomValue("CalculateBottomSashOSMHeight", Nothing, Common.Windows(v))
                                            AddNewAssemblyInstruction(MB, "Sash OSM Height", CStr(SashOSMHeight))
                                        End If
                                    ElseIf WindowProductType.Contains("TripleSlider") Then
                                        Dim sashLength As Single = 0
                                        Dim sashHeight As Single = 0

                                        ' Left and Right are tested before Center, so a name such
                                        ' as "Sash - Center/Left" gets the flanker size.
                                        If MB.Name.Contains("Left") Or MB.Name.Contains("Right") Then
                                            sashLength = CustomValue("CalculateFlankerSashOSMWidth", Nothing, Common.Windows(v))
                                            sashHeight = CustomValue("CalculateFlankerSashOSMHeight", Nothing, Common.Windows(v))
                                            AddNewAssemblyInstruction(MB, "Sash OSM Width", CStr(sashLength))
                                            AddNewAssemblyInstruction(MB, "Sash OSM Height", CStr(sashHeight))
                                        ElseIf MB.Name.Contains("Center") Then
                                            sashLength = CustomValue("CalculateCenterSashOSMWidth", Nothing, Common.Windows(v))
                                            sashHeight = CustomValue("CalculateCenterSashOSMHeight", Nothing, Common.Windows(v))
                                            AddNewAssemblyInstruction(MB, "Sash OSM Width", CStr(sashLength))
                                            AddNewAssemblyInstruction(MB, "Sash OSM Height", CStr(sashHeight))
                                        End If
                                    Else
                                        Dim SashOSMLength As Single = CustomValue("CalculateSashOSMWidth", Nothing, Common.Windows(v))
                                        Dim SashOSMHeight As Single = CustomValue("CalculateSashOSMHeight", Nothing, Common.Windows(v))
                                        AddNewAssemblyInstruction(MB, "Sash OSM Width", CStr(SashOSMLength))
                                        AddNewAssemblyInstruction(MB, "Sash OSM Height", CStr(SashOSMHeight))
                                    End If

                                    ' The hardware helper runs for double hung and slider sashes
                                    ' of that series, after their sizes are written.
                                    If WindowProductType.Contains("DoubleHung") Or WindowProductType.Contains("Slider") Then
                                        AddForgentHungSashHardwareInstructions(Common.Windows(v), MB)
                                    End If
                                End If

                            ElseIf Not VinylJob Then

                                'Copy the definition from the panel.
                                If prodFSCSlidingDoor AndAlso MB.Instructions("Panel OSM") Is Nothing AndAlso (Not (MB.Instructions("Panel OSM Width (Fractional Inches)") Is Nothing) And Not (MB.Instructions("Panel OSM Height (Fractional Inches)") Is Nothing)) Then
                                    ' A missing Panel OSM is built from the fractional OSM
                                    ' sizes as "width X height". This is done only when both
                                    ' sizes exist.
                                    Dim PKOSM As String = MB.Instructions("Panel OSM Width (Fractional Inches)").Value & " X " & MB.Instructions("Panel OSM Height (Fractional Inches)").Value
                                    ' For example, fractional sizes of 30 1/2 and 79, each with
                                    ' its inch mark, are joined with " X " to form the Panel OSM.
                                    AddNewAssemblyInstruction(MB, "Panel OSM", PKOSM)
                                End If

                                ' PDL Description 2 is built only on children that already hold a
                                ' PDL Description.
                                If Not (MB.Instructions("PDL Description") Is Nothing) Then
                                    Dim aInstruction As New CommonLibrary.MultilevelBomInstruction("PDL Description 2", "")
                                    ' "PDL Description 2" joins the pattern, then ", wide",
                                    ' then " X high" when high is present, for example
                                    ' "Colonial, 3 X 2".
                                    If Not (MB.Instructions("Grille Pattern") Is Nothing) Then aInstruction.Value += MB.Instructions("Grille Pattern").Value
                                    If Not (MB.Instructions("Number Wide") Is Nothing) Then
                                        aInstruction.Value += ", " + MB.Instructions("Number Wide").Value
                                        If Not (MB.Instructions("Number High") Is Nothing) Then aInstruction.Value += " X " + MB.Instructions("Number High").Value
                                    End If
                                    MB.Instructions.Add(aInstruction)
                                End If

                                ' CC_PrimedCSSashEdges is checked first and writes Yes. The No
                                ' rule runs only when that check fails and the unit has no parent
                                ' window.
                                If CC_PrimedCSSashEdges(Common.Windows(v)) = True Then
                                    AddNewAssemblyInstruction(MB, "Primed Latex Stationary Sash Edges", "Yes")
                                ElseIf Common.Windows(v).ParentWindow Is Nothing Then
                                    Dim casement As Boolean = CC_IsCasement(Common.Windows(v))
                                    Dim awning As Boolean = CC_IsAwning(Common.Windows(v))
                                    Dim isCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(Common.Windows(v))
                                    Dim isCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(Common.Windows(v))
                                    Dim isSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(Common.Windows(v))
                                    Dim isSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(Common.Windows(v))
                                    'CS# 7178 - adding the logic for all series
                                    Dim Hinging As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(v), "Unit", "Hinging")
                                    ' These answers are read with
                                    ' CommonConstants.GetQuestionCurrentBackEndValue, not the
                                    ' CSSharedFunctions version used elsewhere in this method.
                                    Dim UnitType As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(v), "Unit", "Unit Type")
                                    Dim SashHingeFinish As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(v), "Species-Finish-Color", "Interior Sash Finish")

                                    'PK-5289
                                    If (ComponentSeries = "Heritage Series" Or ComponentSeries = "Classic Series" Or ComponentSeries = "Ultra Series") AndAlso (UnitType = "Complete Unit" Or UnitType = "Sash Only") Then
                                        ' The series and unit type are exact text tests. The
                                        ' product tests that follow decide whether No is written.
                                        If Not (casement Or awning) Then
                                            If Not (isCasementAwningPicture) Then
                                                ' For the three series and unit types tested,
                                                ' casement and awning units and casement/awning
                                                ' pictures always get "No". Other units get it only
                                                ' when this nested test passes, and otherwise skip
                                                ' to Finished.
                                                If Not (Not FrameType.Contains("Direct Set") And (isCasementAwningTransom Or (isSwingingDoorTransom Or isSlidingDoorTransom) And (Model.Contains("Push Out") Or Model.Contains("Crank Out")))) Then GoTo Finished
                                            End If
                                        End If
                                        AddNewAssemblyInstruction(MB, "Primed Latex Stationary Sash Edges", "No")
                                    End If
                                End If
' The label closes the non-vinyl sash branch, so the jump above skips only the No instruction for
' that child.
Finished:
                            End If

                        ElseIf MB.Name.Contains("Panel") Then

                            ' Panel OSM is tried in this order: individual panel sizes, then
                            ' the fractional OSM sizes, then calculated sizes for the door
                            ' panel types tested. The first that applies wins.
                            If MB.Instructions("Panel OSM") Is Nothing Then
                                ' Both individual fractional sizes must be present. One alone is
                                ' ignored, and the next source is tried.
                                If Not (MB.Instructions("Individual Panel Width (Fractional Inches)") Is Nothing) And Not (MB.Instructions("Individual Panel Height (Fractional Inches)") Is Nothing) Then
                                    Dim PKOSM As String = MB.Instructions("Individual Panel Width (Fractional Inches)").Value & " X " & MB.Instructions("Individual Panel Height (Fractional Inches)").Value
                                    AddNewAssemblyInstruction(MB, "Panel OSM", PKOSM)
                                ElseIf Not (MB.Instructions("Panel OSM Width (Fractional Inches)") Is Nothing) And Not (MB.Instructions("Panel OSM Height (Fractional Inches)") Is Nothing) Then
                                    Dim PKOSM As String = MB.Instructions("Panel OSM Width (Fractional Inches)").Value & " X " & MB.Instructions("Panel OSM Height (Fractional Inches)").Value
                                    AddNewAssemblyInstruction(MB, "Panel OSM", PKOSM)
                                End If

                                If MB.Instructions("Panel OSM") Is Nothing Then
                                    ' For new door panels and lift-and-slide units, the calculated
                                    ' size uses the general sash OSM width and height, rounded up
                                    ' to 1/64 as fractions.
                                    If NewMilenixDoorPanels Or LLSproduct Then '<PKLA-7076>
                                        Dim CPW As Single = CustomValue("CalculateSashOSMWidth", Nothing, Common.Windows(v))
                                        Dim CPh As Single = CustomValue("CalculateSashOSMHeight", Nothing, Common.Windows(v))
                                        Dim Wid As String = GeneralMath.ConvertDecimalToFraction(CPW, 1 / 64, GeneralMath.RoundDirection.Up) + """"
                                        Dim Ht As String = GeneralMath.ConvertDecimalToFraction(CPh, 1 / 64, GeneralMath.RoundDirection.Up) + """"
                                        AddNewAssemblyInstruction(MB, "Panel OSM", Wid & " X " & Ht)
                                    ElseIf prodFSCSlidingDoor AndAlso MB.Instructions("Panel OSM") Is Nothing AndAlso _
                                    (Not (MB.Instructions("Panel OSM Width (Fractional Inches)") Is Nothing) And Not (MB.Instructions("Panel OSM Height (Fractional Inches)") Is Nothing)) Then '<PK-5251> Copy the original Panel Width and Height values to the Panel OSM
                                        Dim PKOSM As String = MB.Instructions("Panel OSM Width (Fractional Inches)").Value & " X " & MB.Instructions("Panel OSM Height (Fractional Inches)").Value
                                        AddNewAssemblyInstruction(MB, "Panel OSM", PKOSM)
                                    End If
                                End If

                                ' This last fallback, for sliding doors in the two series tested,
                                ' also fills the individual panel sizes from the same calculated
                                ' values.
                                If ComponentSeries = "Forgent Series" Or ComponentSeries = "Teutonic Series" Then
                                    If prodFSCSlidingDoor AndAlso MB.Name.Contains("Panel") AndAlso MB.Instructions("Panel OSM") Is Nothing Then
                                        Dim SashOSMLength As Single = CustomValue("CalculateSashOSMWidth", Nothing, Common.Windows(v))
                                        Dim SashOSMHeight As Single = CustomValue("CalculateSashOSMHeight", Nothing, Common.Windows(v))
                                        Dim Wid1 As String = GeneralMath.ConvertDecimalToFraction(SashOSMLength, 1 / 64, GeneralMath.RoundDirection.Up) + """"
                                        Dim Ht1 As String = GeneralMath.ConvertDecimalToFraction(SashOSMHeight, 1 / 64, GeneralMath.RoundDirection.Up) + """"

                                        ' For example, calculated sizes of 35.25 and 79.5 become
                                        ' two 1/64 fractions with inch marks, joined by " X ".
                                        AddNewAssemblyInstruction(MB, "Panel OSM", Wid1 & " X " & Ht1)

                                        ' Individual panel sizes are filled only when both the
                                        ' width and the height are missing, so one present
                                        ' value is never paired with a calculated one.
                                        If MB.Instructions("Individual Panel Width") Is Nothing And MB.Instructions("Individual Panel Height") Is Nothing Then
                                            AddNewAssemblyInstruction(MB, "Individual Panel Width", CStr(SashOSMLength))
                                            AddNewAssemblyInstruction(MB, "Individual Panel Height", CStr(SashOSMHeight))
                                        End If
                                        If MB.Instructions("Individual Panel Width (Fractional Inches)") Is Nothing And MB.Instructions("Individual Panel Height (Fractional Inches)") Is Nothing Then
                                            AddNewAssemblyInstruction(MB, "Individual Panel Width (Fractional Inches)", Wid1)
                                            AddNewAssemblyInstruction(MB, "Individual Panel Height (Fractional Inches)", Ht1)
                                        End If
                                    End If
                                End If
                            End If

                            ' Panels build PDL Description 2 the same way as non-vinyl sashes,
                            ' whether or not the job is vinyl.
                            If Not (MB.Instructions("PDL Description") Is Nothing) Then
                                Dim aInstruction As New CommonLibrary.MultilevelBomInstruction("PDL Description 2", "")
                                If Not (MB.Instructions("Grille Pattern") Is Nothing) Then aInstruction.Value += MB.Instructions("Grille Pattern").Value
                                If Not (MB.Instructions("Number Wide") Is Nothing) Then
                                    aInstruction.Value += ", " + MB.Instructions("Number Wide").Value
                                    If Not (MB.Instructions("Number High") Is Nothing) Then aInstruction.Value += " X " + MB.Instructions("Number High").Value
                                End If
                                MB.Instructions.Add(aInstruction)
                            End If

                        ElseIf MB.Name.Contains("Frame") Then

                            ' Frame helpers are chosen by the first product test that matches:
                            ' vinyl single hung or slider types, then vinyl casements and awnings,
                            ' then the two replacement-frame names.
                            If VinylJob And (SHprod Or SingleSlider Or prodPicSlider) Then
                                AddMeetingRailLocationInstruction(Common.Windows(v), MB)

                            ElseIf (WindowProductName = "Casement" Or WindowProductName = "Awnings") And VinylJob Then
                                AddOperatorLocationInstruction(Common.Windows(v), MB)
                                AddSnubberLocationInstruction(Common.Windows(v), MB)

                            ElseIf WindowProductName = "Double Hung Studio-Replacement : 3 1/4"" Frame" Or WindowProductName = "Double Hung Transom-Replacement : 3 1/4"" Frame" Then
                                Add314FramePrepInstruction(Common.Windows(v), MB)
                            End If

                            ' A frame's Call Size follows the unit's first BOM. It is "Custom"
                            ' when either call value is "Custom"; otherwise it is "width X
                            ' height".
                            If ComponentSeries = "Forgent Series" And MB.Name.Contains("Frame") AndAlso _
                               Not Common.Windows(v).MultiLevelBOM Is Nothing AndAlso Common.Windows(v).MultiLevelBOM.Count > 0 AndAlso _
                               Common.Windows(v).MultiLevelBOM(0).Instructions("Call Width") Is Nothing = False AndAlso Common.Windows(v).MultiLevelBOM(0).Instructions("Call Height") Is Nothing = False Then
                                ' The call values are read from the unit's first BOM entry, which
                                ' holds them when that entry is the Unit entry filled above.
                                Dim CallListFrame As New CommonLibrary.MultilevelBomInstruction("Call Size", "")
                                If Common.Windows(v).MultiLevelBOM(0).Instructions("Call Width").Value = "Custom" Or Common.Windows(v).MultiLevelBOM(0).Instructions("Call Height").Value = "Custom" Then
                                    CallListFrame.Value = "Custom"
                                Else
                                    CallListFrame.Value = Common.Windows(v).MultiLevelBOM(0).Instructions("Call Width").Value & " X " & Common.Windows(v).MultiLevelBOM(0).Instructions("Call Height").Value
                                End If
                                MB.Instructions.Add(CallListFrame)
                            End If

                        End If

                    Next ' For Each MB As MultilevelBom In MNew
                Next
            End If
        Next ' For v = 0 To Common.Windows.Count - 1

        '****************************************************************************************************
        '****************************************************************************************************
        '************* Add BOM instructions from the common to all of the sub assemblies ********************
        '****************************************************************************************************
        '****************************************************************************************************

        For ComponentLoopCount As Integer = 0 To Common.MultiLevelBOM.Count - 1

            ''*******************************
            ''Add the Assembly Description BOM Instructions
            If Common.MultiLevelBOM(ComponentLoopCount).Instructions("Assembly Description") Is Nothing Then
                ' Order-level descriptions are always built from the first unit.
                Dim aList As New CommonLibrary.MultilevelBomInstruction("Assembly Description", GetAssemblyDescriptionName(Common, Common.Windows(0), Common.MultiLevelBOM(ComponentLoopCount), SubMullGroup))
                Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(aList)
            End If

            ''*****************************
            ''Get the Drawing# (Applied to Each Selected Unit) information from all windows and put it at the common level
            For Each win As AWindow In Common.Windows
                ' Every BOM of every unit is searched for each order-level BOM. The presence check
                ' on the order-level BOM keeps only the first drawing number found.
                For Each mb As MultilevelBom In win.MultiLevelBOM
                    ' The first drawing number found across all units and their BOMs is kept;
                    ' later ones are ignored.
                    If Not (mb.Instructions("Drawing# (Applied to Each Selected Unit)") Is Nothing) And (Common.MultiLevelBOM(ComponentLoopCount).Instructions("Drawing# (Applied to Each Selected Unit)") Is Nothing) Then
                        AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), mb.Instructions("Drawing# (Applied to Each Selected Unit)").Name, mb.Instructions("Drawing# (Applied to Each Selected Unit)").Value)
                    End If
                Next
            Next

            ''**********************************************************
            ''All of the questions in the new groups should be on the parent window BOM
            If Common.MultiLevelBOM(ComponentLoopCount).Name = "Parent Window Assembly Instructions" Then
                'Add all of the Performance Questions
                Dim QG As QuestionGroup = Common.Windows(0).ParentWrapping.QuestionGroups("Overall Performance")
                ' Overall performance answers come from the first unit's wrapping group. They go
                ' through the same performance helper as the per-unit Performance group.
                If Not (QG Is Nothing) Then AddPerformanceAssemblyInstructions(Common.Windows(0), Common.MultiLevelBOM(ComponentLoopCount), QG)

                'Milenix Project #
                Dim MilenixProjectText As String = ""
                ' Each link from LibraryObject to the header XML is checked before Split. A
                ' missing quote or header leaves the project text empty.
                If Not LibraryObject Is Nothing AndAlso Not LibraryObject.Quote Is Nothing AndAlso Not LibraryObject.Quote.QuoteHeader Is Nothing AndAlso Not LibraryObject.Quote.QuoteHeader.QuoteHeaderXML Is Nothing Then
                    ' Splitting on "<" gives one fragment per element, each beginning with the
                    ' element's tag name or a closing slash. That is why the fixed opening text
                    ' can be removed with Replace.
                    Dim QHX As String() = LibraryObject.Quote.QuoteHeader.QuoteHeaderXML.Split("<"c)

                    ' The quote header XML is cut at every "<", and the first fragment naming
                    ' Configurable22 is used. The loop stops there even when the cleaned value
                    ' is empty, so later fragments are never read.
                    For i As Integer = 0 To UBound(QHX)
                        ' Contains finds the tag name anywhere in the fragment, so the first
                        ' fragment that mentions it is the one used.
                        If QHX(i).Contains("Configurable22") Then
                            ' The value is freed by removing the fixed opening text and the
                            ' fixed Name attribute text. This works only when the attributes
                            ' appear in exactly this order and spacing; otherwise the leftover
                            ' markup stays in the value.
                            QHX(i) = Replace(QHX(i), "Configurable22 Value=""", "")
                            ' After both removals only the value between them remains, so a
                            ' fragment carrying a value X leaves "X", plus any line break and
                            ' spaces, which are cleared next.
                            QHX(i) = Replace(QHX(i), """ Name=""Milenix Project #"" />", "")
                            'This block added for XL vinyl 
                            QHX(i) = Replace(QHX(i), vbCrLf, "")
                            ' The line break is removed before trimming, so a fragment that ends
                            ' with a line break before the next element still reduces to the bare
                            ' value.
                            QHX(i) = Trim(QHX(i))
                            If (QHX(i) = "") Then
                                Exit For
                            Else
                                MilenixProjectText = QHX(i)
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' The project instruction is added even when no value was found, in which case its
                ' value is empty.
                Dim aList5 As New CommonLibrary.MultilevelBomInstruction("Milenix Project", MilenixProjectText)
                Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(aList5)

                ' The unit count is the number of windows in the common, written as text, for
                ' example "3".
                Dim aList6 As New CommonLibrary.MultilevelBomInstruction("Number Of Units In Common", CType(Common.Windows.Count, String))
                Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(aList6)

                ' At order level, a field mull anywhere in the group counts, unlike the
                ' per-unit check, which needs the mull to touch that unit.
                Dim FDtxt As Boolean = False
                For Each m As Mull In SubMullGroup.Mulls
                    If m.MullType.ToString = "FieldMull" Then
                        FDtxt = True
                        Exit For
                    End If
                Next

                Dim aList7 As New CommonLibrary.MultilevelBomInstruction("Field Mull", "No")
                If FDtxt = True Then aList7.Value = "Yes"
                Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(aList7)

                'Special Sill Prep
                If CC_IsFoldingDoorOrWindow(Common.Windows.Item(0)) Then
                    ' The special sill prep rules read only the first unit, so the other units of
                    ' the common do not change the result.
                    Dim UnitTypeText As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Unit Type")
                    Dim FrameThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Frame Thickness")
                    Dim ScreenLocation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Screen Mounting Location")
                    ' Both frame thickness answers carry an inch mark, written with doubled quotes
                    ' in the source. A screen mounted on the frame skips the rule entirely and
                    ' writes no Special Sill Prep.
                    If (FrameThickness = "1 3/4""" Or FrameThickness = "2 1/4""") _
                    And Not (ScreenLocation = "Frame") _
                    And (UnitTypeText = "Complete Unit" Or UnitTypeText = "Frame Only") Then
                        ' CorrectProfile marks panels only on the right and CorrectNumberOnOutside
                        ' marks panels only on the left. Both lead to the same route text below.
                        Dim CorrectProfile As Boolean = False
                        Dim CorrectNumberOnOutside As Boolean = False

                        Dim Backset As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Backset")
                        ' Any backset other than exactly "35 mm" leaves both flags false, which
                        ' leads to the no-special-route instruction.
                        If Backset = "35 mm" Then
                            Dim LeftPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Number of Left Panels")
                            Dim RightPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Number of Right Panels")

                            ' The special route applies only with a 35 mm backset, zero panels
                            ' on one side and an odd count of 1, 3, 5 or 7 on the other. Panel
                            ' counts are compared as text.
                            If LeftPanels = "0" AndAlso (RightPanels = "1" Or RightPanels = "3" Or RightPanels = "5" Or RightPanels = "7") Then
                                CorrectProfile = True
                            ElseIf RightPanels = "0" AndAlso (LeftPanels = "1" Or LeftPanels = "3" Or LeftPanels = "5" Or LeftPanels = "7") Then
                                CorrectNumberOnOutside = True
                            End If
                        End If

                        ' When none of these conditions match, the folding unit is marked with
                        ' no special route. The profile text is chosen from the exact frame
                        ' thickness answer.
                        If CorrectProfile Or CorrectNumberOnOutside Then
                            If FrameThickness = "1 3/4""" Then
                                Dim aList2 As New CommonLibrary.MultilevelBomInstruction("Special Sill Prep", "Profile 2529 Interior Side Stop - Special Route Needed")
                                Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(aList2)
                            ElseIf FrameThickness = "2 1/4""" Then
                                Dim aList2 As New CommonLibrary.MultilevelBomInstruction("Special Sill Prep", "Profile 2530 Interior Side Stop - Special Route Needed")
                                Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(aList2)
                            End If
                        Else
                            Dim aList2 As New CommonLibrary.MultilevelBomInstruction("Special Sill Prep", "No Special Route Needed")
                            Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(aList2)
                        End If
                    End If
                End If

                ' Only the three listed screen locations write a description. Any other non-empty
                ' answer writes nothing.
                Dim SMLD As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Hardware-Accessories", "Screen Mounting Location")
                If SMLD <> "" Then
                    Select Case SMLD
                        Case "Frame"
                            AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Screen Location Description", "Frame Mounted Screen")
                        Case "Extension Jamb"
                            AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Screen Location Description", "Extension Jamb Mounted Screen")
                        Case "Extension Jamb with Pocket"
                            AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Screen Location Description", "Extension Jamb Mounted Screen with Pocket")
                    End Select
                End If

                ' InstromentAM is read here and used again below for the extension-jamb pick
                ' or shape text. Moving or reusing it changes that later instruction.
                Dim InstromentAM As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
                ' The finished jamb depth is used only when the jamb depth answer is empty and the
                ' finished question is visible and has text.
                If InstromentAM = "" Then
                    Dim QG2345 As QuestionGroup = Common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If (Not QG2345 Is Nothing) Then
                        Dim Q2345 As Question = QG2345.Questions("Finished Jamb Depth")
                        If (Not Q2345 Is Nothing) AndAlso Q2345.Visible AndAlso Q2345.CurrentStringValue <> "" Then
                            AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Jamb Depth", Q2345.CurrentStringValue)
                        End If
                    End If
                End If


                '6745
                Dim InstromentAC As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit")
                ' The display unit answer is handed to AddNewAssemblyInstruction exactly as read,
                ' even when it is empty.
                AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Display Unit", InstromentAC)


                '6796
                Dim g As Single = CustomValue("CalculateMullBoxWidth", Common, Common.Windows(0))
                ' The mull box sizes are calculated from the common and its first unit and are
                ' written as plain decimals.
                Dim g1 As Single = CustomValue("CalculateMullBoxHeight", Common, Common.Windows(0))
                AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Overall Work Order Width", CStr(g))
                AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Overall Work Order Height", CStr(g1))

                '6842
                Dim PDL As String = ""
                ' Each unit of the common is checked both for a PDL bar tape colour and for
                ' purchased PDL.
                For Each w As AWindow In Common.Windows
                    '5976
                    If CSSharedFunctions.GetGrilleAppBackEndValue(w.Grilleapp) = "Performance Divided Lites" Then
                        ' A bar tape colour is requested for every PDL unit whose colour text is
                        ' not empty. A common with several PDL units asks for this instruction
                        ' more than once.
                        Dim PT As String = CustomString("ReturnPDLBarTapeColor", Nothing, w)
                        If PT.Length > 0 Then AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Bar Tape Color", PT)
                    End If


                    'Pkg XL vinyl
                    If CC_PurchasedInteriorPDL(w) Or CC_PurchasedExteriorPDL(w) Then
                        ' The supplier text lists the visual indicators of units with
                        ' purchased PDL, joined by ", ".
                        If PDL = "" Then PDL = w.VisualIndicator Else PDL += ", " & w.VisualIndicator
                    End If

                Next
                ' For example, units A and C with purchased PDL give a supplier text that ends
                ' with "(A, C)".
                If Not (PDL = "") Then AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "PDL Supplier", "Frontline (" + PDL + ")")

                '6843
                Dim templist2 As New System.Collections.Generic.List(Of String())
                ' Each pair names a question group and a question. The whole list is handed to the
                ' copy helper below in this order.
                templist2.Add(New String() {"Unit", "Model"})
                templist2.Add(New String() {"Unit", "Frame Thickness"})
                templist2.Add(New String() {"Unit", "Clad Profile"})
                templist2.Add(New String() {"Unit", "Basic Jamb Profile"})
                templist2.Add(New String() {"Unit", "Stop Profile"})
                templist2.Add(New String() {"Unit", "Hinging"})

                'BZ5129
                templist2.Add(New String() {"Hardware-Accessories", "Screen"})
                templist2.Add(New String() {"Hardware-Accessories", "Door Hardware"})
                templist2.Add(New String() {"Hardware-Accessories", "Door Strike Color"})
                templist2.Add(New String() {"Hardware-Accessories", "Boring"})
                templist2.Add(New String() {"Hardware-Accessories", "Backset"})
                templist2.Add(New String() {"Hardware-Accessories", "Center to Center Distance"})
                templist2.Add(New String() {"Hardware-Accessories", "Mortise"})
                templist2.Add(New String() {"Hardware-Accessories", "Strike Prep"})
                templist2.Add(New String() {"Hardware-Accessories", "Dead Lock Strike Prep"})
                templist2.Add(New String() {"Hardware-Accessories", "Hinge Type"})
                'MLID-782
                templist2.Add(New String() {"Hardware-Accessories", "Hinge Color"})
                templist2.Add(New String() {"Hardware-Accessories", "Door Handle Type"})

                ' These Unit and Hardware question pairs are copied from the units to this
                ' order-level BOM.
                AddAssemblyInstructions_CopyQAFromWindowsToCommonAssembly(templist2, Common.Windows, Common.MultiLevelBOM(ComponentLoopCount))

                'BZ6059(PKG XL Fields)
                Dim WOCDTXT As New CommonLibrary.MultilevelBomInstruction("Window Opening Control Device Applied", "")
                ' WOCDTXT collects indicator-and-value pairs across units, while WOCDTXT1 keeps a
                ' single device value.
                Dim WOCDTXT1 As New CommonLibrary.MultilevelBomInstruction("Window Opening Control Device", "")
                For Each w As AWindow In Common.Windows
                    For Each wb As CommonLibrary.MultilevelBom In w.MultiLevelBOM
                        ' Per-unit control-device values are gathered as "<visual indicator>:
                        ' <value>, ", for example "A: Yes, B: No, ".
                        Dim tmptxt As String = GetInstructionValues(wb.Instructions("Window Opening Control Device Applied"))
                        ' A unit with several BOMs adds one pair for each BOM that carries the
                        ' instruction.
                        If tmptxt.Length > 0 Then WOCDTXT.Value += w.VisualIndicator & ": " & tmptxt & ", "
                        Dim tmptxt1 As String = GetInstructionValues(wb.Instructions("Window Opening Control Device"))
                        ' Each non-empty value overwrites the previous one, so the last unit and
                        ' BOM that carry a value decide it.
                        If tmptxt1.Length > 0 Then WOCDTXT1.Value = tmptxt1
                    Next
                Next
                ' If no unit reported "Yes", the whole value becomes "No". Otherwise the
                ' trailing ", " is removed, so "A: Yes, B: No, " becomes "A: Yes, B: No".
                If WOCDTXT.Value.Length > 0 Then
                    ' For example, "A: No, B: No, " becomes "No". "A: Yes, B: No, " keeps both
                    ' pairs and only loses the trailing separator.
                    If Not WOCDTXT.Value.Contains("Yes") Then WOCDTXT.Value = "No"
                    If WOCDTXT.Value.EndsWith(", ") Then WOCDTXT.Value = WOCDTXT.Value.Remove(WOCDTXT.Value.Length - 2, 2)
                    Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(WOCDTXT)
                    ' The device value is added only when the applied list itself was added.
                    If WOCDTXT1.Value.Length > 0 Then Common.MultiLevelBOM(ComponentLoopCount).Instructions.Add(WOCDTXT1)
                End If

                If VinylJob = False Then
                    ' Product Type and Bottom Bevel are taken from the first unit's first BOM, and
                    ' only when that BOM is named "Unit".
                    If Not (Common.Windows(0).MultiLevelBOM Is Nothing) AndAlso Common.Windows(0).MultiLevelBOM.Count > 0 AndAlso Common.Windows(0).MultiLevelBOM(0).Name = "Unit" Then
                        If Not Common.Windows(0).MultiLevelBOM(0).Instructions("Product Type") Is Nothing Then AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Product Type", Common.Windows(0).MultiLevelBOM(0).Instructions("Product Type").Value)
                        If Not Common.Windows(0).MultiLevelBOM(0).Instructions("Bottom Bevel") Is Nothing Then AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Bottom Bevel", Common.Windows(0).MultiLevelBOM(0).Instructions("Bottom Bevel").Value)
                    End If

                    '4885
                    Dim HingList As String = ""
                    ' Hinging answers are gathered in unit order from every unit with a visible,
                    ' answered Unit hinging question.
                    For Each wndw As AWindow In Common.Windows
                        If Not wndw.QuestionGroups("Unit") Is Nothing Then
                            If Not wndw.QuestionGroups("Unit").Questions("Hinging") Is Nothing Then
                                If wndw.QuestionGroups("Unit").Questions("Hinging").Visible Then
                                    If Not (wndw.QuestionGroups("Unit").Questions("Hinging").CurrentAnswer Is Nothing) Then
                                        If (wndw.QuestionGroups("Unit").Questions("Hinging").CurrentAnswer.DisplayName.Length > 0) Then
                                            Dim HingTXT As String = wndw.QuestionGroups("Unit").Questions("Hinging").CurrentAnswer.DisplayName
                                            ' Hinging and screen answers of all qualifying units
                                            ' are joined with ", ", for example "Left, Right".
                                            ' An empty list is still written.
                                            If HingList.Length > 0 Then HingList = HingList & ", " & HingTXT Else HingList = HingTXT
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Hinging (All Units)", HingList)


                    '6096
                    Dim ScreenList As String = ""
                    For Each wndw As AWindow In Common.Windows 'BZ5415 
                        ' Only hung, pocket and sliding units contribute screen answers. Other
                        ' product types are skipped.
                        If CC_IsDoubleHung(wndw) Or CC_IsSingleHung(wndw) Or CC_IsDoubleHungBay(wndw) Or CC_IsSingleHungBay(wndw) Or CC_IsPocketWindow(wndw) Or CC_IsSingleSliding(wndw) Or CC_IsDoubleSliding(wndw) Or CC_IsTripleSliding(wndw) Or CC_IsQuadSliding(wndw) Then
                            If Not wndw.QuestionGroups("Hardware-Accessories") Is Nothing Then
                                If Not wndw.QuestionGroups("Hardware-Accessories").Questions("Screen") Is Nothing Then
                                    If wndw.QuestionGroups("Hardware-Accessories").Questions("Screen").Visible Then
                                        If Not (wndw.QuestionGroups("Hardware-Accessories").Questions("Screen").CurrentAnswer Is Nothing) Then
                                            If (wndw.QuestionGroups("Hardware-Accessories").Questions("Screen").CurrentAnswer.DisplayName.Length > 0) Then
                                                Dim ScreenTXT As String = wndw.QuestionGroups("Hardware-Accessories").Questions("Screen").CurrentAnswer.DisplayName
                                                If ScreenList.Length > 0 Then ScreenList = ScreenList & ", " & ScreenTXT Else ScreenList = ScreenTXT
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Screen (All Units)", ScreenList)

                    '1206
                    Dim OprList As String = ""
                    ' The presence check sits inside the unit loop. After the first match, later
                    ' units are still visited but add nothing.
                    For Each wndw As AWindow In Common.Windows
                        'Folding Door Multilevel BOM has "Operation" with Min and MM for all panels
                        If Not wndw.QuestionGroups("Unit") Is Nothing Then
                            If Not wndw.QuestionGroups("Unit").Questions("Operation") Is Nothing Then
                                If wndw.QuestionGroups("Unit").Questions("Operation").Visible Then
                                    If Not (wndw.QuestionGroups("Unit").Questions("Operation").CurrentAnswer Is Nothing) Then
                                        If (wndw.QuestionGroups("Unit").Questions("Operation").CurrentAnswer.DisplayName.Length > 0) Then
                                            ' Only the first unit with a visible, non-empty
                                            ' operation answer sets Operation.
                                            If Common.MultiLevelBOM(ComponentLoopCount).Instructions("Operation") Is Nothing Then
                                                OprList = wndw.QuestionGroups("Unit").Questions("Operation").CurrentAnswer.DisplayName
                                                AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Operation", OprList)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If '   If VinylJob = False Then


                '6703
                Dim CasingStopQAValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Casing Stops")
                ' A casing stop answer containing "Yes" is added to every order-level BOM
                ' named parent window assembly instructions.
                If CasingStopQAValue.Contains("Yes") Then
                    ' The casing stop goes on the parent window BOMs of the first unit's parent
                    ' common, found by name, rather than on the BOM this loop is filling.
                    For Each wndw As MultilevelBom In Common.Windows.Item(0).ParentCommon.MultiLevelBOM
                        If wndw.Name = "Parent Window Assembly Instructions" Then
                            Dim aList3 As New CommonLibrary.MultilevelBomInstruction("Casing Stop", CasingStopQAValue)
                            wndw.Instructions.Add(aList3)
                        End If
                    Next
                End If

                '5742
                Dim Prompt As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Model")
                ' Prompt holds the first unit's model answer. It is used below both to exclude one
                ' model text and to select another.
                Dim SldDrp As Boolean = CC_IsSlidingDoor(Common.Windows.Item(0))
                ' These installation and jamb rules run only for the first series tested, or for
                ' the second series when the first unit is a sliding door.
                If Common.Windows(0).SeriesName = "Forgent Series" Or (Common.Windows(0).SeriesName = "Teutonic Series" AndAlso SldDrp) Then
                    Dim PK1355 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep")
                    Dim PK1355B As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Prep for Installation")
                    Dim PK1356 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Frame Groove Filler")
                    Dim PK1357 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Offset Jambs")
                    Dim PK1357B As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth")
                    Dim blnPK1357 As Boolean = False

                    ' A jamb depth of "Other" is replaced by the "Other Jamb Depth" text
                    ' before conversion. The PICK and SHAPING REQUIRED texts then show the
                    ' replaced value.
                    If InstromentAM = "Other" Then InstromentAM = PK1357B
                    Dim frctonum As Single = 0.0
                    Dim Proc2015 As String = InstromentAM
                    ' Frac2Num turns the fractional text into a Single, so "4 1/16" becomes
                    ' 4.0625.
                    frctonum = CommonConstants.Frac2Num(Proc2015)

                    ' As with the casing stop, these instructions go on every parent window BOM of
                    ' the first unit's parent common.
                    For Each aWin As MultilevelBom In Common.Windows.Item(0).ParentCommon.MultiLevelBOM
                        If aWin.Name = "Parent Window Assembly Instructions" Then
                            If Not (PK1355B Is Nothing) Or Not (PK1355B = "") Then
                                ' Installation Prep is written only when the prep-for-installation
                                ' answer is exactly "Yes". Its value is the installation prep
                                ' text.
                                If PK1355B = "Yes" Then
                                    Dim PK1355BL As New CommonLibrary.MultilevelBomInstruction("Installation Prep", PK1355)
                                    aWin.Instructions.Add(PK1355BL)
                                End If
                                ' frctonum is a Single from Frac2Num and is compared for exact
                                ' equality. Only a jamb depth that converts to exactly this
                                ' value adds the replacement stop.
                                If frctonum = 4.0625 Then
                                    Dim aListN As New CommonLibrary.MultilevelBomInstruction("Replacement Stop", "Replacement Stop Required")
                                    aWin.Instructions.Add(aListN)
                                End If
                            End If
                            If Not Prompt.Contains("Glastra/Wood") Then
                                ' The groove filler depends on the fin answer together with an
                                ' exact converted jamb depth. Models whose name contains the
                                ' excluded text never get it.
                                If (PK1355.Contains("Remove Fin") = False AndAlso frctonum = 2.5) Or (PK1355.Contains("Remove Fin") = True AndAlso frctonum = 3.25) Then
                                    Dim aListA As New CommonLibrary.MultilevelBomInstruction("Accessory Groove Filler", "Yes")
                                    aWin.Instructions.Add(aListA)
                                End If
                            End If
                            If PK1357 = "All Sides Offset" Then blnPK1357 = True

                            ' LocBool starts true, which means shaping is required. Only a
                            ' recognised face width turns it off.
                            Dim LocBool As Boolean = True
                            Dim FaceWidthLength As String = ""
                            ' Each "Extension Jambs" part with a "Face Width" overwrites the
                            ' previous one, so the last such part found decides.
                            For Each winb As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
                                If winb.Name.Contains("Extension Jambs") Then
                                    For Each prt As MultilevelBomPart In winb.Parts
                                        ' GetInstructionValues reads each part's face width text.
                                        ' A part without that instruction leaves the previous
                                        ' value in place.
                                        If Not (prt.Instructions("Face Width") Is Nothing) Then FaceWidthLength = GetInstructionValues(prt.Instructions("Face Width"))
                                    Next
                                End If
                            Next

                            If Not (FaceWidthLength = "") Then
                                ' Face widths are compared as text. Only these exact strings
                                ' give PICK, so a value formatted differently, such as
                                ' "2.06250", gives SHAPING REQUIRED.
                                Select Case FaceWidthLength
                                    Case "2.0625", "4.0625", "6.5"
                                        LocBool = False
                                    Case "0.8125", "2.8125", "5.25"
                                        LocBool = False
                                End Select
                            End If

                            ' For example, a jamb depth of 4 9/16 with face width "2.0625" gives
                            ' "4 9/16 PICK". With no recognised width it gives "4 9/16 SHAPING
                            ' REQUIRED".
                            If LocBool = True Then
                                Dim NewExtenCallBL As New CommonLibrary.MultilevelBomInstruction("Extension Jambs - Pick or Shape", InstromentAM + " SHAPING REQUIRED")
                                aWin.Instructions.Add(NewExtenCallBL)
                            Else
                                Dim NewExtenCall As New CommonLibrary.MultilevelBomInstruction("Extension Jambs - Pick or Shape", InstromentAM + " PICK")
                                aWin.Instructions.Add(NewExtenCall)
                            End If

                            ' The groove filler carries the wrapping answer as read. The test uses
                            ' the first unit's series and product flags, or its model text for the
                            ' units flagged by CC_IsForgent2_0.
                            If (Common.Windows.Item(0).SeriesName = "Forgent Series" AndAlso (CC_IsCasement(Common.Windows.Item(0)) Or CC_IsAwning(Common.Windows.Item(0)) Or CC_IsCasementAwningPicture(Common.Windows.Item(0)) Or CC_IsForgentCasementAwningDirectSet(Common.Windows.Item(0)))) Or _
                               (CC_IsForgent2_0(Common.Windows.Item(0)) AndAlso Prompt = "Glastra") Then
                                Dim PCON As New CommonLibrary.MultilevelBomInstruction("Frame Groove Filler", PK1356)
                                aWin.Instructions.Add(PCON)
                            End If
                        End If
                    Next
                End If


            End If

            ' For non-vinyl orders, each order-level BOM and every one of its children gets
            ' the first unit's product sequence. This happens only when the first unit's first
            ' BOM is "Unit" and the order-level BOM has no sequence yet.
            If Not VinylJob AndAlso Not (Common.Windows(0).MultiLevelBOM Is Nothing) AndAlso Common.Windows(0).MultiLevelBOM.Count > 0 AndAlso _
               Common.Windows(0).MultiLevelBOM(0).Name = "Unit" AndAlso Not (Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence") Is Nothing) AndAlso _
               Common.MultiLevelBOM(ComponentLoopCount).Instructions("Product Sequence") Is Nothing Then
                ' The first unit's first BOM supplies the sequence value for the order-level BOM
                ' and for each of its direct children.
                AddNewAssemblyInstruction(Common.MultiLevelBOM(ComponentLoopCount), "Product Sequence", Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence").Value)
                For Each SeqBom As MultilevelBom In Common.MultiLevelBOM(ComponentLoopCount)
                    AddNewAssemblyInstruction(SeqBom, "Product Sequence", Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence").Value)
                Next
            End If

            If Common.MultiLevelBOM(ComponentLoopCount).Name = "Mull Components" Then
                For Each MullBom As MultilevelBom In Common.MultiLevelBOM(ComponentLoopCount)
                    ' GetInstructionValues gives the mull BOM's visual indicator text, which is
                    ' compared exactly with each mull's VisualIndicator.
                    Dim MullVI As String = GetInstructionValues(MullBom.Instructions("Mull Visual Indicator"))
                    ' Mull components are matched to mulls by visual indicator text. A mull
                    ' BOM without that instruction matches only a mull whose indicator equals
                    ' the empty result.
                    For Each aMull As Mull In SubMullGroup.Mulls
                        If aMull.VisualIndicator = MullVI Then
                            ' Matching mulls get performance instructions through the mull helper,
                            ' which is passed the first unit.
                            AddPerformanceAssemblyInstructions_Mulls(Common.Windows(0), aMull, MullBom)
                        End If
                    Next
                Next
            End If

        Next


        'Add the Exterior Coating/Color question
        AddExteriorCoatingColorInstructions(Common)

        ' Exterior coating has already run for every job after both passes. The purchase order
        ' description and the mull connection type follow only for vinyl jobs.
        If Not VinylJob Then
        ElseIf VinylJob Then
            'Manawa Purchase Order Description Instruction Added to Frame
            AddPurchaseOrderDescriptionInstruction(Common)

            'for Mull Components
            AddMullConnectionTypeInstruction_Vinyl(Common)
        End If

    End Sub



End Class
