' Builds the bill-of-materials parts for one boxed corner mull and adds them to oMullAssembly. It
' first reads the series, the jamb depth and ship-loose answers, and the frame colours and species
' from the first window in Common.Windows. It then scans the mull's left windows to decide whether
' the corner is a boxed corner mull or a boxed corner post, and what width it has. Each part is
' made by adding name-value explode instructions to oInstructions and then calling
' CreatePartByLookup. The wood parts depend on the flags and width found by that scan, while the
' aluminium corner cover and the two cover fillers are added for every mull.
Imports TormeVex
Imports WeltaRia.PKLibrary.MullHelpers

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Wood Mull Components"

#Region "Boxed Corner"

    ''' <summary>
    ''' Adds the boxed corner mull parts for oMull to oMullAssembly. These are the wood corner
    ''' post or two-part mull posts with end caps, the interior stop, and the aluminium cover
    ''' and fillers. Series, jamb depth and colours are read from the first window in
    ''' Common.Windows, so that list must not be empty.
    ''' </summary>
    Private Sub WoodMullComponentGeoBom_CreateBoxedCornerMullParts(ByVal Common As AVSACommon, _
        ByVal oMull As Mull, ByRef oParentMullAssembly As MultilevelBom, ByRef oMullAssembly As MultilevelBom)

        ' The series checks further down compare this text exactly, so a series name that differs
        ' in case or spacing falls through to the combined colour-finish branch.
        Dim sCurrentSeries As String = Common.Windows.Item(0).SeriesName.ToString
        Dim dHeight As Single
        Dim dLength As Single
        Dim dWidth As Single
        Dim oWindowList As WindowList

        Dim iParts As Integer
        Dim iQTY As Single
        Dim iQB As Integer
        Dim oMullOption As MullOption
        Dim bIsBoxedCorner As Boolean
        Dim bIsBoxedCornerPost As Boolean
        Dim bIsPostCoverKit As Boolean
        Dim sPartDescription As String
        Dim sPartNumber As String
        Dim sPartClass As String
        Dim sPartType As String
        Dim dCutLength As Single
        Dim sExplodingItem As String
        Dim sProfile As String
        Dim sInteriorColor As String
        Dim sInteriorFinish As String
        Dim sInteriorSpeciesCompositeDescription As String
        Dim sExteriorColor As String
        Dim sExteriorFinish As String
        Dim sExteriorSpecies As String
        Dim sExteriorColorCode As String
        Dim sExteriorColorAbbreviation As String
        Dim sExteriorColorQA As String
        Dim sBillOfMaterialFormat As String
        Dim iSubMullParts As Integer
        Dim bIsSingle As Boolean
        Dim iMullCounter As Integer
        Dim bIsLooseLeftCornerPostKit As Boolean
        Dim bIsLooseRightCornerPostKit As Boolean
        Dim sMullType As String
        Dim oSubMullGroup As SubMullGroup
        Dim dMullWidth As Single
        Dim dMullPost1Width As Single
        Dim dMullPost2Width As Single
        Dim sPostHeightDescription As String
        Dim sJambDepth As String
        Dim sStudHeight As String
        Dim sPostCap As String
        Dim sPostSpanDepth As String
        Dim sPostHeight As String
        Dim bIsLiftRequired As Boolean
        Dim oInteriorSpeciesFinishColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oExteriorSpeciesFinishColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim sLastSpanCheck As String
        Dim sMullPostWidth As Single
        Dim sMullPost2LengthAddAmount As Single
        Dim dMullPostLength As Single
        Dim dMullPost2Length As Single
        Dim sMullPost As String
        Dim iLooseCornerPostCounter As Integer
        Dim iQ As Integer
        Dim bIsBoxedCornerMullPairCovers As Boolean
        Dim oSubMull As AWindow
        Dim dMullPost1LengthAddAmount As Single
        Dim iSubMullCounter As Integer
        Dim dPostSize As Single
        Dim bPlaceQTY As Boolean
        Dim oMullPairMull As AWindow
        Dim sMullPostLine As String
        Dim sPartJoinery As String
        Dim sInteriorSpecies As String
        Dim dMullPostWidth As Single
        Dim dMullPost2LengthAddAmount As Single
        Dim oInstructions As MultilevelBomInstructionList

        ' sMullPostWidth is a Single despite its s prefix, so it is zeroed like the other numeric
        ' locals.
        sMullPostWidth = 0.0
        dLength = 0.0
        dHeight = 0.0
        oWindowList = New WindowList

        'Get coier variables.
        sPartNumber = oMull.SelectedMullOption.BackendName
        bPlaceQTY = True
        iQTY = 0
        sPartDescription = String.Empty
        ' Each part block below sets its own sPartNumber, sExplodingItem and dCutLength before it
        ' builds instructions, so these starting values only matter until the first block runs.
        sPartNumber = String.Empty
        sExplodingItem = String.Empty
        ' This one list object is the one handed to every CreatePartByLookup call in this method.
        oInstructions = New MultilevelBomInstructionList
        dCutLength = 0.0
        dHeight = 0.75
        ' The mull type is turned into its string form so that each part block can compare it with
        ' the literal "FieldMull" when deciding whether to add the loose corner post kit
        ' instruction.
        sMullType = oMull.MullType.ToString

        ' The sub mull group comes from the first window rather than from oMull, and it is passed
        ' with oMull to BOM_GetLooseMullCounter below.
        oSubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows.Item(0))
        dMullPost1LengthAddAmount = 0.0

        ' The jamb depth answer is held as text, so Frac2Num turns it into a number before it
        ' is stored as a Single.
        sJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(Common.Windows.Item(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")

        dPostSize = CType(CommonConstants.Frac2Num(sJambDepth), Single)

        ' This reads from the same Casing-Jambs-Trim group of the first window's parent wrapping
        ' as the jamb depth, using the same True and empty-string arguments.
        sLastSpanCheck = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(Common.Windows.Item(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Ship Factory Mulled, Mull Covers Loose", True, "")

        'Get colors.
        sInteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(Common.Windows.Item(0), Window), "Frame", "Interior", True).ColorFinish
        sExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(Common.Windows.Item(0), Window), "Frame", "Exterior", True).ColorFinish
        ' The full info records are kept because the exterior finish, colour code, abbreviation,
        ' QA colour and both species are all taken from them below.
        oInteriorSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(Common.Windows.Item(0), Window), "Frame", "Interior", True)
        oExteriorSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(Common.Windows.Item(0), Window), "Frame", "Exterior", True)
        ' The plain colour name is taken first, so the series test that follows only has to switch
        ' to the combined form.
        sExteriorColor = oExteriorSpeciesFinishColorInfo.Color

        ' Ultra Series, Classic Series and VistaLuxe Collection keep the plain colour name
        ' from the line above. Every other series uses the combined colour-finish description.
        If sCurrentSeries <> "Ultra Series" And sCurrentSeries <> "Classic Series" And sCurrentSeries <> "VistaLuxe Collection" Then sExteriorColor = oExteriorSpeciesFinishColorInfo.ColorFinish

        ' These four exterior values feed only the instructions of the aluminium cover and fillers
        ' further down.
        sExteriorFinish = oExteriorSpeciesFinishColorInfo.Finish
        sExteriorColorCode = oExteriorSpeciesFinishColorInfo.ColorCode
        sExteriorColorAbbreviation = oExteriorSpeciesFinishColorInfo.ColorAbbreviation
        sExteriorColorQA = oExteriorSpeciesFinishColorInfo.Color_QA
        ' The interior species feeds only the corner interior stop. Every other wood part is
        ' described and exploded with the exterior species.
        sInteriorSpeciesCompositeDescription = oInteriorSpeciesFinishColorInfo.Species
        sExteriorSpecies = oExteriorSpeciesFinishColorInfo.Species

        iLooseCornerPostCounter = CSSharedFunctions.BOM_GetLooseMullCounter(oSubMullGroup, oMull)
        ' The flags and the width are reset before the scan. A mull with no left windows, or with
        ' none that match, therefore gets no wood parts and only the aluminium cover and fillers.
        bIsBoxedCorner = False
        bIsBoxedCornerPost = False
        dMullPostWidth = 0.0

        ' Stops at the first left window that is a boxed corner mull or post. If none match,
        ' both flags stay False and dMullPostWidth holds the width from the last left window's
        ' windowset. With no left windows it stays 0.
        For Each oSubMull In oMull.LeftWindows
            ' Each window is tested both as a boxed corner mull and as a boxed corner post. If
            ' both tests pass, both flags stay True, and the post block and the boxed corner
            ' blocks below all run.
            bIsBoxedCorner = CSSharedFunctions.CC_IsBoxedCornerMull(CType(oSubMull, Window))
            bIsBoxedCornerPost = CSSharedFunctions.CC_IsBoxedCornerPost(CType(oSubMull, Window))
            ' The width is read for every window visited, including windows that fail both tests,
            ' so it always reflects the last window examined.
            dMullPostWidth = CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(oSubMull.ParentWindowset)
            If bIsBoxedCorner Or bIsBoxedCornerPost Then Exit For
        Next

        ' Part numbers depend on the boxed corner width. Widths are Single, so they are
        ' matched with SinglesAreEqual rather than =, which could miss 1.678 after rounding.
        ' Any other width leaves part number 9999.
        If bIsBoxedCornerPost Then
            sExplodingItem = "Corner Post"
            ' The corner post description uses the exterior species. The empty strings and False
            ' are the same arguments that every description call in this method passes.
            sPartDescription = CSSharedFunctions.BOM_CreatePartDescription(sExplodingItem, sExteriorSpecies, "", "", False)
            sPartNumber = "9999"

            If CommonConstants.SinglesAreEqual(dMullPostWidth, 2) Then
                sPartNumber = "1144"
            ElseIf CommonConstants.SinglesAreEqual(dMullPostWidth, 1.678) Then
                sPartNumber = "1143"
            End If

            'Cut length.
            dCutLength = oMull.Height - 0.3125

            'Explode items.
            oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
            oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
            ' CStr formats the Single using the current culture, so on some systems the cut length
            ' text may use a comma as its decimal separator.
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
            oInstructions.Add(New MultilevelBomInstruction("Species", sExteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))

            ' Only field mulls are flagged as loose corner post kits. Other mull types get no
            ' such instruction.
            If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

            ' The part is looked up under the Wood Part class, with sPartNumber passed as both
            ' number arguments and a quantity of 1. A width with no match is looked up as 9999.
            CreatePartByLookup(oMullAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

        End If

        'Mull Post (Part A) for Boxed Corner.
        If bIsBoxedCorner AndAlso (CommonConstants.SinglesAreEqual(dMullPostWidth, 4.055) Or CommonConstants.SinglesAreEqual(dMullPostWidth, 4.555)) Then
            sExplodingItem = "Mull Post (Part A)"
            sPartDescription = CSSharedFunctions.BOM_CreatePartDescription(sExplodingItem, sExteriorSpecies, "", "", False)
            sPartNumber = "9999"
            dMullPost1LengthAddAmount = 0.0

            ' A width of 4.555 selects profile 3014 and 4.055 selects 4111.
            If CommonConstants.SinglesAreEqual(dMullPostWidth, 4.555) Then
                sPartNumber = "3014"
                dMullPost1LengthAddAmount = 4.375
            ElseIf CommonConstants.SinglesAreEqual(dMullPostWidth, 4.055) Then
                sPartNumber = "4111"
                dMullPost1LengthAddAmount = 3.875
            End If

            'Cut length.
            dCutLength = oMull.Height - 0.125

            'Explode items.
            oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
            oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
            oInstructions.Add(New MultilevelBomInstruction("Species", sExteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))

            If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

            CreatePartByLookup(oMullAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

            ' The second Part A call repeats the lookup arguments and instruction values of the
            ' first call.
            oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
            oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
            oInstructions.Add(New MultilevelBomInstruction("Species", sExteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))

            If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

            CreatePartByLookup(oMullAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

            'Mull Post (Part B)
            sExplodingItem = "Mull Post (Part B)"
            ' Because of the width guard above, only 4.555 or 4.055 reach this point, so one of
            ' the two branches below always replaces 9999.
            sPartNumber = "9999"
            dMullPost2LengthAddAmount = 0.0
            dMullPost2Width = 0.0
            ' A width of 4.555 selects profile 3015 and 4.055 selects 4112. Both are 0.75
            ' wide.
            If CommonConstants.SinglesAreEqual(dMullPostWidth, 4.555) Then
                sPartNumber = "3015"
                dMullPost2Width = 0.75
                dMullPost2LengthAddAmount = 4.555
            ElseIf CommonConstants.SinglesAreEqual(dMullPostWidth, 4.055) Then
                sPartNumber = "4112"
                dMullPost2Width = 0.75
                dMullPost2LengthAddAmount = 4.055
            End If

            ' The description is built after the width test, but it depends only on the part type
            ' and the exterior species.
            sPartDescription = CSSharedFunctions.BOM_CreatePartDescription(sExplodingItem, sExteriorSpecies, "", "", False)

            'Explode items.
            oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
            oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
            ' dCutLength has not been reassigned since Part A, so Part B uses the same cut length
            ' of mull height less 0.125, and a height of 80 again gives 79.875.
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
            oInstructions.Add(New MultilevelBomInstruction("Species", sExteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))

            If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

            ' Like Part A, Part B is created by two calls with identical arguments, and each
            ' passes a quantity of 1.
            CreatePartByLookup(oMullAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

            oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
            oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
            oInstructions.Add(New MultilevelBomInstruction("Species", sExteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))

            If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

            CreatePartByLookup(oMullAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

            'Mull Post EndCap.
            sExplodingItem = "Mull Post End Cap"
            ' The end cap keeps the Part B profile number, so a width of 4.555 gives 3015 and a
            ' width of 4.055 gives 4112 for the cap as well.
            sPartDescription = CSSharedFunctions.BOM_CreatePartDescription(sExplodingItem, sExteriorSpecies, "", "", False)

            'Explode items.
            dCutLength = dMullPost2LengthAddAmount
            oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
            oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
            oInstructions.Add(New MultilevelBomInstruction("Species", sExteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))

            If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

            ' Two end caps are created by this call and the one after it, both with the same
            ' profile, cut length and species.
            CreatePartByLookup(oMullAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

            oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
            oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
            oInstructions.Add(New MultilevelBomInstruction("Species", sExteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))

            If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

            CreatePartByLookup(oMullAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

        End If

        'Corner IS.
        If bIsBoxedCorner Then
            ' The interior stop is added for any boxed corner mull, at any width, not only at
            ' 4.055 and 4.555. A corner post on its own does not get one.
            sExplodingItem = "Corner Interior Stop"
            sPartDescription = CSSharedFunctions.BOM_CreatePartDescription(sExplodingItem, sInteriorSpeciesCompositeDescription, "", "", False)
            ' The interior stop always uses profile 4110, whatever the width.
            sPartNumber = "4110"
            ' For example, a height of 80 gives 77.125.
            dCutLength = oMull.Height - 2.875
            oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
            oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            ' Unlike the other wood parts, the stop takes the interior colour-finish and the
            ' interior species instead of Unfinished and the exterior species.
            oInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColor))
            oInstructions.Add(New MultilevelBomInstruction("Species", sInteriorSpeciesCompositeDescription))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))

            If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

            CreatePartByLookup(oMullAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

        End If

        'Corner Covers.
        sPartNumber = "BU826"
        ' The cover runs the full mull height with no deduction.
        dCutLength = oMull.Height
        sExplodingItem = "Corner Cover"
        ' The cover description uses sExteriorColor, which holds either the plain colour or the
        ' combined colour-finish, depending on the series test above.
        sPartDescription = CSSharedFunctions.BOM_CreatePartDescription(sExplodingItem, sExteriorColor, "", "", False)
        oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
        oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
        oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
        ' Aluminium parts carry the exterior finish type, colour code, abbreviation and QA
        ' colour, which the wood parts do not.
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
        oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
        oInstructions.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))
        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sExteriorColorCode))
        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sExteriorColorAbbreviation))
        oInstructions.Add(New MultilevelBomInstruction("Color_QA", sExteriorColorQA))

        If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

        ' Aluminium parts are looked up under the Aluminum Extrusion class rather than Wood Part,
        ' with the same quantity of 1.
        CreatePartByLookup(oMullAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

        'Corner Cover Filler.
        sPartNumber = "BU832"
        ' A corner post takes filler BU836. Everything else takes BU832.
        If bIsBoxedCornerPost Then sPartNumber = "BU836"

        sExplodingItem = "Corner Cover Filler"
        ' The filler uses the same 0.3125 deduction as the corner post, so a height of 80
        ' gives 79.6875.
        dCutLength = oMull.Height - 0.3125
        sPartDescription = CSSharedFunctions.BOM_CreatePartDescription(sExplodingItem, sExteriorColor, "", "", False)
        oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
        oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
        oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
        oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
        oInstructions.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))
        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sExteriorColorCode))
        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sExteriorColorAbbreviation))
        oInstructions.Add(New MultilevelBomInstruction("Color_QA", sExteriorColorQA))

        If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

        CreatePartByLookup(oMullAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)

        'Cover Filler.
        sPartNumber = "BU832"
        If bIsBoxedCornerPost Then sPartNumber = "BU836"

        sExplodingItem = "Corner Cover Filler"
        ' The same 0.3125 deduction applies here, so a height of 96 gives 95.6875.
        dCutLength = oMull.Height - 0.3125
        sPartDescription = CSSharedFunctions.BOM_CreatePartDescription(sExplodingItem, sExteriorColor, "", "", False)
        oInstructions.Add(New MultilevelBomInstruction("Profile", sPartNumber))
        oInstructions.Add(New MultilevelBomInstruction("Part Type", sExplodingItem))
        oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
        oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
        oInstructions.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Quantity", "1"))
        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sExteriorColorCode))
        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sExteriorColorAbbreviation))
        oInstructions.Add(New MultilevelBomInstruction("Color_QA", sExteriorColorQA))

        If sMullType = "FieldMull" Then oInstructions.Add(New MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))

        ' Every part in this method, this last filler included, is created in oMullAssembly.
        CreatePartByLookup(oMullAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, 1, "", sExplodingItem, "", oInstructions, Nothing)


    End Sub

#End Region 'Boxed Corner


#End Region 'Wood Mull Components

End Class 'BillOfMaterials_Wrapping
