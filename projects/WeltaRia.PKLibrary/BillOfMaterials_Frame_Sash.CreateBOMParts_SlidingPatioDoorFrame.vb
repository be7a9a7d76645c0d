' Builds the frame and sill bill of materials for a sliding patio door unit, as one method of a
' partial class that inherits VSAPKLibrary. The method first reads the unit's question answers and
' its color and species lookups into local strings. It then adds parts to the given MultilevelBom
' one at a time: a batch of MultilevelBomInstruction entries goes onto one shared instruction list
' just before each CreatePartsWithDimensions or CreatePartByLookup call. Many steps then change
' the part just added by reading the last index of oAssembly.Parts, so each creation call and its
' follow-up must stay next to each other. A closing pass fills in geometry for parts that still
' have no cut length, and the part list is sorted at the very end.
Imports System.Data.SqlClient
Imports System.Math
Imports TormeVex
Imports ZALDETIA.PlantLibrary
Imports WeltaRia
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.ClassLibrary.Globals.DimensioningSharedFunctions
Imports ZALDETIA.SharedLibrary
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary
#Region "Extracted methods"
    ''' <summary>
    ''' Adds the frame, parting stop, stop, sill and optional kit parts for one unit to oAssembly.
    ''' FrameSegments is used only in the closing pass, where it feeds the component-length
    ''' calculation for parts that got no explicit Cut Length. The width class (one to four wide)
    ''' and the Hinging answer held in SashLift (values such as "AF", "FA" or "AFA" are tested)
    ''' decide which parts appear and how their quantities and lengths are worked out.
    ''' </summary>
    Private Sub CreateBOMParts_SlidingPatioDoorFrame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal FrameSegments() As CompSegment)
        ' The four width tests are evaluated once here and reused throughout; IsTwoWide is read
        ' but no branch below tests it, so two-wide units follow the default (not three- or
        ' four-wide) paths.
        Dim IsOneWide As Boolean = CSSharedFunctions.CC_IsOneWide(oWindow)
        Dim IsTwoWide As Boolean = CSSharedFunctions.CC_IsTwoWide(oWindow)
        Dim IsThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(oWindow)
        Dim IsFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(oWindow)
        ' A one-wide unit leaves before any lookup, so this method adds no parts or instructions
        ' to oAssembly for it.
        If IsOneWide Then
            Return
        End If
        Dim containsclad, isflushfin As Boolean
        Dim oCommon As VSACommon = oWindow.ParentCommon
        Dim oWindows As WindowList
        Dim oInstructions As MultilevelBomInstructionList
        Dim oOffsets As CompSettings
        Dim ExtColorInfo, IntColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim ptrLen, FrmHeight, frmWidth, MullVerticalLen, vrtLen As Single
        Dim ExtColorAbbr, ExtColorCode, ExtColorQA As String
        Dim MainUnit As String
        Dim orderinstruct As String
        Dim scrntrimSpecies As String
        Dim FrameCladColor As String
        Dim exteriorFrameColor As String
        Dim StopInteriorSpecies As String
        Dim FrameCladFinish As String
        Dim FrameSpecies As String
        Dim PartLength As String
        Dim SashLift As String
        Dim Interiorstopcolor As String
        Dim FrameInteriorFinish As String
        Dim interiorfinish As String
        Dim panelAuto As String
        Dim stopExteriors As String
        Dim ScreenTrackColor As String
        Dim ScreenChannelColor As String
        Dim StopInteriorColor As String
        Dim sheet As String
        Dim FrameSillProfile As String
        Dim AccessoryField As String
        Dim InteriorStopFinish As String
        Dim ScreenType As String
        Dim ScreenColor As String
        Dim ScreenTrack As String
        Dim ScreenTrackFinish As String
        Dim SeriesName As String = oWindow.SeriesName.ToString
        Dim exteriorStopSpecies As String
        Dim exteriorStopFinish As String
        Dim UnitType As String
        Dim Vintage As String
        Dim StopWidth As Single
        Dim RetbarName As String
        Dim vertHorns As Boolean
        Dim oSMG As MullHelpers.SubMullGroup
        Dim LeftExt, winAdd, LAddl, RAddl, OpSize, RRAddl As Single
        Dim LeftWinVi As String
        Dim HornSize As String
        Dim ExtendHorns As String
        Dim RightWinVi As String
        Dim overallOpSize As Single
        Dim oMull As Mull
        Dim aQuestGroup As QuestionGroup
        Dim aQuestion As Question
        Dim wds As AWindow
        Dim LAddlFeet As String
        Dim aWindow2, aWindow3, aWindow4 As AWindow
        Dim SillWidth As Single
        Dim oPart As MultilevelBomPart
        Dim oSegments As CompSegment()
        Dim AddnlCompLen As Single
        Dim oCom As MultilevelBomPart
        Dim CornerType As String

        ' Every answer is read by question group and question name. Later branches compare these
        ' strings to exact literals such as "No", "AFA", "Sill Only" or the 2 1/4-inch thickness
        ' text, so those literals must match the back-end values character for character.
        SashLift = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        PartLength = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)
        ScreenColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True)
        ScreenType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
        ' The screen trim species is read from the parent wrapping, not from the unit itself.
        scrntrimSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        ScreenTrackFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Track Color", True)
        ScreenTrack = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Track", True)
        MainUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True)
        AccessoryField = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part", True)
        Vintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        panelAuto = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation", True)
        ' When Component Part is blank, the Replacement Component Part answer takes its place.
        If MainUnit = "" Then : MainUnit = AccessoryField : End If
        UnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        ' For field service orders, Unit Type is replaced by the Replacement Item answer, and that
        ' value is what the "Sill Only" checks further down see.
        If CSSharedFunctions.CC_IsFieldService(oWindow) Then : UnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True) : End If
        interiorfinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interlock and Weatherstrip Color", True)
        ' With no interlock or weatherstrip color chosen, Beige is used, or Black on VistaLuxe
        ' Collection. This color goes on every weatherstrip part below and on the ADA interlock
        ' parts.
        If interiorfinish = "" Then
            interiorfinish = "Beige" : If oWindow.SeriesName = "VistaLuxe Collection" Then : interiorfinish = "Black" : End If
        End If
        isflushfin = False
        ' isflushfin can be true only on four-wide units, when Vintage is one of the listed values
        ' or the frame thickness is 2 1/4 inches. VB And and Or do not short-circuit, but every
        ' operand is a plain string comparison, so all of them are evaluated.
        If IsFourWide And (Vintage = "#217" Or Vintage = "#218 Lock Location" Or Vintage = "#418" Or Vintage = "#918" Or Vintage = "#1218 Lock Location" Or Vintage = "#220" Or PartLength = "2 1/4""") Then : isflushfin = True : End If

        ' sheet holds the product sequence code and is passed to every CreatePartByLookup call in
        ' this method.
        sheet = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        frmWidth = 0 : MullVerticalLen = 0 : FrmHeight = 0
        ' Frame width and height come from the first frame sub-unit. With no frame sub-units,
        ' frmWidth, FrmHeight and MullVerticalLen stay 0, and the cut-length formulas below start
        ' from 0.
        oWindows = oWindow.SubUnits.GetByType(SubUnitTypes.cFrame)
        If Not oWindows Is Nothing Then
            If oWindows.Count > 0 Then
                frmWidth = oWindows.Item(0).Width : FrmHeight = oWindows.Item(0).Height
            End If
            ' MullVerticalLen is set only for AFA hinging with at least two frame sub-units, from
            ' the second one's width. It then takes the place of frmWidth in the AFA wood parting
            ' stop and bulb weatherstrip head lengths.
            If oWindows.Count > 1 And SashLift = "AFA" Then
                MullVerticalLen = oWindows.Item(1).Width
            End If
        End If
        FrameSillProfile = ""
        vrtLen = 1
        ptrLen = 0
        ' Runs on oAssembly before the next lines read Frame Species, Interior Species, Exterior
        ' Species, Exterior Frame Color and Finish Type from oAssembly.Instructions, so it must
        ' stay ahead of them.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
        ' This one list is reused for every part in the method. Each part call is preceded by the
        ' instructions meant for that part.
        oInstructions = New MultilevelBomInstructionList
        FrameSpecies = GetInstructionValues(oAssembly.Instructions.Item("Frame Species"))
        ' The names do not match the contents: FrameInteriorFinish holds the Interior Species
        ' value and StopInteriorSpecies holds the Exterior Species value. Both are written back
        ' later under those same instruction keys.
        FrameInteriorFinish = GetInstructionValues(oAssembly.Instructions.Item("Interior Species"))
        StopInteriorSpecies = GetInstructionValues(oAssembly.Instructions.Item("Exterior Species"))
        exteriorFrameColor = GetInstructionValues(oAssembly.Instructions.Item("Exterior Frame Color"))
        FrameCladFinish = GetInstructionValues(oAssembly.Instructions.Item("Finish Type"))

        ' InteriorStopFinish ends up as the Finish Type of the screen channel pieces. It starts as
        ' the frame's Finish Type and is forced to Polyester for Classic Series before the screen
        ' rules below.
        InteriorStopFinish = FrameCladFinish

        If SeriesName = "Classic Series" Then
            InteriorStopFinish = "Polyester" : End If
        ' containsclad is true only for an exact "Yes" answer. Its only effect is to enable the
        ' small winAdd deduction in the sill nosing length.
        containsclad = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True) = "Yes"
        ' The exterior color info supplies the color code, abbreviation and QA value stamped on
        ' every exterior aluminum part. The interior info supplies the interior stop color.
        ExtColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        IntColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        ExtColorCode = ExtColorInfo.ColorCode
        ExtColorAbbr = ExtColorInfo.ColorAbbreviation
        ExtColorQA = ExtColorInfo.Color_QA
        Interiorstopcolor = IntColorInfo.ColorFinish
        FrameCladColor = ExtColorInfo.ColorFinish

        ' This branch runs when a screen track color is set but no screen color is. The track
        ' color becomes the screen color. The finish becomes "70% Fluoropolymer" if no finish was
        ' chosen at all, or if the finish is primed while the screen color is not.
        If ScreenTrackFinish.Length > 0 And ScreenColor.Length = 0 Then
            ScreenColor = ScreenTrackFinish
            If FrameCladFinish.Length = 0 And InteriorStopFinish.Length = 0 And ScreenTrackFinish.Length > 0 Then
                InteriorStopFinish = "70% Fluoropolymer"
            Else
                If Not ScreenColor.Contains("Prime") And InteriorStopFinish.Contains("Prime") Then
                    InteriorStopFinish = "70% Fluoropolymer"
                End If
            End If

        Else
            ' Without a track-derived screen color, a blank, "Unfinished" or "K-Kron2" finish
            ' becomes "70% Fluoropolymer". So does a primed finish paired with a screen color that
            ' is not primed. Example: finish "Primed" with screen color "White" gives "70%
            ' Fluoropolymer".
            If InteriorStopFinish = "" Or InteriorStopFinish = "Unfinished" Or InteriorStopFinish = "K-Kron2" Then
                InteriorStopFinish = "70% Fluoropolymer"
            ElseIf InteriorStopFinish.Contains("Primed") And Not ScreenColor.Contains("Primed") Then
                InteriorStopFinish = "70% Fluoropolymer"
            End If

        End If
        ' exteriorStopSpecies is used only as the Species of the interior sill stop. Any species
        ' whose name contains Fir or Pine, or that equals Oak, becomes Oak; every other species
        ' passes through unchanged.
        exteriorStopSpecies = FrameInteriorFinish

        If FrameInteriorFinish.Contains("Fir") Or FrameInteriorFinish.Contains("Pine") Or FrameInteriorFinish = "Oak" Then
            exteriorStopSpecies = "Oak"
        Else
            exteriorStopSpecies = FrameInteriorFinish
        End If
        ' These three colors start from the interior stop color and the exterior frame color. Only
        ' Heritage Series with a clad color changes them.
        StopInteriorColor = Interiorstopcolor
        stopExteriors = exteriorFrameColor
        ScreenChannelColor = Interiorstopcolor
        ' For Heritage, the jamb color becomes the interior color, a slash and the clad color; for
        ' example, "Natural" and "Bronze" give "Natural/Bronze". The exterior mull casing then
        ' uses the clad color alone.
        If SeriesName = "Heritage Series" And FrameCladColor <> "" Then
            ScreenChannelColor = ScreenChannelColor + "/" + FrameCladColor
            stopExteriors = FrameCladColor
        End If
        ' A screen color that is still blank takes the exterior frame color. This means the screen
        ' channel test below sees a non-empty color whenever an exterior color exists.
        If ScreenColor.Length = 0 Then : ScreenColor = exteriorFrameColor : End If
        ' FrameSillProfile is a working variable reused for every profile lookup below, not only
        ' for sill parts. Offsets are looked up for the orientation and profile of the part being
        ' added.
        FrameSillProfile = GetPartProfile_Frame_SlidingPatioDoor(oWindow, "Frame Head Jamb")
        oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "Head", FrameSillProfile)
        'Add head jamb to BOM
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        ' The wood jambs all get the same set of instruction keys: part class, the species for
        ' frame, interior and exterior, color and parent assembly "Frame".
        oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Exterior Species", StopInteriorSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Color", ScreenChannelColor))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        ' Across the head and side calls, only the thickness argument changes (HeadT, LeftSideT or
        ' RightSideT). The remaining offsets and the rectangular head and sill flags are passed as
        ' a set from the current oOffsets.
        CreatePartsWithDimensions("Frame Head Jamb", _
        FrameSillProfile, _
         "Head", oOffsets.HeadT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                  oOffsets.RectSill.ToString, "Head Jamb", oWindow, oAssembly, oInstructions)
        'Add Left Side Jamb to BOM
        FrameSillProfile = GetPartProfile_Frame_SlidingPatioDoor(oWindow, "Frame Side Jamb")
        ' The side-jamb profile is looked up once, and this LeftSide offset set serves both side
        ' jambs.
        oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "LeftSide", FrameSillProfile)
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Exterior Species", StopInteriorSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Color", ScreenChannelColor))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        CreatePartsWithDimensions("Frame Left Side Jamb", _
        FrameSillProfile, _
         "LeftSide", oOffsets.LeftSideT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                  oOffsets.RectSill.ToString, "Side Jamb", oWindow, oAssembly, oInstructions)
        'Add Right Side Jamb to BOM
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Exterior Species", StopInteriorSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Color", ScreenChannelColor))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        ' The right jamb makes no new lookup. It reuses the side-jamb profile and the LeftSide
        ' offsets, taking RightSideT from them as its thickness.
        CreatePartsWithDimensions("Frame Right Side Jamb", _
FrameSillProfile, _
 "RightSide", oOffsets.RightSideT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                  oOffsets.RectSill.ToString, "Side Jamb", oWindow, oAssembly, oInstructions)

        ' The panel automation field kit is added when the answer is anything other than "No" or
        ' blank. Four-wide units get jamb covers on both sides. Otherwise "AF" gets only left
        ' covers, "FA" only right covers, and any other hinging, including "AFA", gets none.
        If panelAuto <> "No" And panelAuto <> "" Then
            ' The connection barb quantity is 1, or 2 on four-wide units.
            vrtLen = 1 : If IsFourWide Then : vrtLen = 2 : End If
            If IsFourWide Or SashLift = "AF" Then
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Jamb Cover Kit", "Yes"))
                oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                ' Each covered side gets two covers, profiles 4531 and 4532, each with its own
                ' fixed thickness and offsets instead of looked-up values.
                CreatePartsWithDimensions("Interior Left Side Jamb Cover", "4531", "LeftSide", 0.5, -1.578125, 0, -1.578125, 0, "LapSideThrough", "LapSideThrough", "Interior Jamb Cover", oWindow, oAssembly, oInstructions)

                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Jamb Cover Kit", "Yes"))
                oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                CreatePartsWithDimensions("Interior Left Side Jamb Cover", "4532", "LeftSide", 0.625, -1.078125, 0, -1.078125, 0, "LapSideThrough", "LapSideThrough", "Interior Jamb Cover", oWindow, oAssembly, oInstructions)
            End If
            If IsFourWide Or SashLift = "FA" Then
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Jamb Cover Kit", "Yes"))
                oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                CreatePartsWithDimensions("Interior Right Side Jamb Cover", "4531", "RightSide", 0.5, -1.578125, 0, -1.578125, 0, "LapSideThrough", "LapSideThrough", "Interior Jamb Cover", oWindow, oAssembly, oInstructions)

                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Jamb Cover Kit", "Yes"))
                oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                CreatePartsWithDimensions("Interior Right Side Jamb Cover", "4532", "RightSide", 0.625, -1.078125, 0, -1.078125, 0, "LapSideThrough", "LapSideThrough", "Interior Jamb Cover", oWindow, oAssembly, oInstructions)
            End If

            ' The barb cut length is the unit height less 3.15625; for example, a height of 80
            ' gives 76.84375.
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", oWindow.Height - 3.15625))
            oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Kit", "Yes"))
            CreatePartByLookup(oAssembly, "Vinyl Component", "B5211", "B5211", "Connection Barb", vrtLen, "", "Connection Barb", sheet, oInstructions, Nothing)
            ' The motor and belt screws start at 4 and the retainer blocks at 2, before the height
            ' and width adjustments on the next two lines.
            vrtLen = 4 : StopWidth = 2
            ' Blocks grow with height once Height − 8 exceeds 16: they become 2 + Ceiling((Height
            ' − 16) / 16) − 1. A height of 80 gives 72 > 16, so 2 + 4 − 1 = 5. A height of 20
            ' gives 12, which is not over 16, so the count stays 2.
            If oWindow.Height - 8 > 16 Then : StopWidth = StopWidth + Ceiling((oWindow.Height - 16) / 16) - 1 : End If
            ' Four-wide units double both counts; for example, 5 blocks become 10 and the 4 motor
            ' and belt screws become 8.
            If IsFourWide Then : StopWidth = StopWidth * 2 : vrtLen = vrtLen * 2 : End If
            oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Kit", "Yes"))
            CreatePartByLookup(oAssembly, "Hardware", "", "5158740", "Stationary Sash Retainer Block", StopWidth, "", "Stat Block", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Kit", "Yes"))
            ' Each block takes two screws of each listed type, so both screw lines use StopWidth *
            ' 2; five blocks give 10 of each.
            CreatePartByLookup(oAssembly, "Hardware", "", "5159160", "Screw #7 X 3/4"" PFHSMS", StopWidth * 2, "", "Stat Block Screw", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Kit", "Yes"))
            CreatePartByLookup(oAssembly, "Hardware", "", "5028570", "Screw #8 X 1-1/2"" PFHY", StopWidth * 2, "", "Stat Block Screw", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Kit", "Yes"))
            CreatePartByLookup(oAssembly, "Hardware", "", "5097720", "Screw #9 X 3"" PFHSMS", vrtLen, "", "Black Motor Screw", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Kit", "Yes"))
            CreatePartByLookup(oAssembly, "Hardware", "", "5098950", "Screw #9 X 2"" PFHSMS", vrtLen, "", "Black Belt Connector Screw", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Kit", "Yes"))
            ' The instruction sheet and the jig are one each, whatever the unit size.
            CreatePartByLookup(oAssembly, "Hardware", "", "5170100", "GA Panel Automation Instruction", 1, "", "Automation Installation Instruction", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Loose Automation Field Kit", "Yes"))
            CreatePartByLookup(oAssembly, "Hardware", "", "PanelAutomationJig", "GA Panel Automation Jig", 1, "", "Panel Automation Jig", sheet, oInstructions, Nothing)

        End If
        ' This is the wood head parting stop. oOffsets is not looked up again for this profile, so
        ' its offset arguments come from the LeftSide side-jamb lookup made earlier.
        FrameSillProfile = GetPartProfile_Frame_SlidingPatioDoor(oWindow, "Frame Parting Stop")
        ' The parting stop quantity is 1, or 2 on four-wide units. It is written both as a
        ' Quantity instruction and, after creation, as the part's Value.
        vrtLen = 1 : If IsFourWide Then : vrtLen = 2 : End If
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        oInstructions.Add(New MultilevelBomInstruction("Quantity", vrtLen))
        oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
        oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop-Complete Set"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Parting Stop-Head"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Parting Stop-Head and Side"))
        CreatePartsWithDimensions("Frame Head Parting Stop", _
         FrameSillProfile, _
        "Head", oOffsets.HeadT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                 oOffsets.RectSill.ToString, "Parting Stop", oWindow, oAssembly, oInstructions)
        ' The cut length is then set on the last part added, which must be this head parting stop.
        ' Non-AFA units use frame width less 1.6875, so 70 gives 68.3125. AFA uses the second
        ' sub-unit width less 3.375.
        If IsFourWide Then
            If isflushfin = True Then
                AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Cut Length", frmWidth - 1.6875)
            Else
                AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Cut Length", frmWidth - 1.6875)
            End If
        ElseIf SashLift = "AFA" Then
            AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Cut Length", MullVerticalLen - 3.375)
        Else
            AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Cut Length", frmWidth - 1.6875)
        End If
        ' Value carries the quantity of the last part. This indexing relies on no part being added
        ' between the creation call and this line.
        oAssembly.Parts.Item(oAssembly.Parts.Count - 1).Value = vrtLen
        ' AFA units get no wood side parting stop. Other units get one on the right side, with the
        ' same quantity as the head and offsets looked up for RightSide.
        If SashLift <> "AFA" Then
            oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "RightSide", FrameSillProfile)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", vrtLen))
            oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop-Complete Set"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Parting Stop-Side"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Parting Stop-Head and Side"))
            CreatePartsWithDimensions("Frame Side Parting Stop", _
            FrameSillProfile, _
            "RightSide", oOffsets.RightSideT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                     oOffsets.RectSill.ToString, "Parting Stop", oWindow, oAssembly, oInstructions)
            oAssembly.Parts.Item(oAssembly.Parts.Count - 1).Value = vrtLen
        End If

        ' The aluminum base, aluminum cap and head weatherstrip quantity is 1, or 2 for AFA. This
        ' vrtLen value is shared by the next three head parts.
        vrtLen = 1 : If SashLift = "AFA" Then : vrtLen = 2 : End If
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
        oInstructions.Add(New MultilevelBomInstruction("Quantity", vrtLen))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Color", "Mill"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop Base-Complete Set"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Parting Stop Base-Head"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Parting Stop Base-Head and Side"))

        ' The aluminum base gets fixed values instead of looked-up offsets, and its cut length is
        ' replaced right after creation.
        CreatePartsWithDimensions("Parting Stop Base Head", "BU154", "Head", 1.0625, 0, 0, 0, 0, "LapHeadThrough", "LapHeadThrough", "Aluminum Parting Stop Base", oWindow, oAssembly, oInstructions)

        ' Aluminum head length on four-wide units is twice the frame width less 4.625 with
        ' isflushfin, or less 4.875 without; a width of 70 gives 135.375 or 135.125. Other widths
        ' use frame width less 3.46875, so 70 gives 66.53125.
        If IsFourWide Then
            If isflushfin = True Then
                ptrLen = (frmWidth * 2) - 4.625
            Else
                ptrLen = (frmWidth * 2) - 4.875
            End If
        Else
            ptrLen = frmWidth - 3.46875
        End If
        AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Cut Length", ptrLen)
        oAssembly.Parts.Item(oAssembly.Parts.Count - 1).Value = vrtLen

        ' ScreenTrackColor takes the exterior frame color before that color can change. The two
        ' clear or stain finishes then set exteriorFrameColor to "Unfinished", which makes the
        ' track Beige. The changed exteriorFrameColor also carries into the Classic, Ultra and
        ' VistaLuxe cladding and the Classic astragal added later.
        ScreenTrackColor = exteriorFrameColor
        If FrameCladFinish = "Stain with Double Coat Sealer" Or FrameCladFinish = "Double Coat Clear" Then : exteriorFrameColor = "Unfinished" : End If
        If exteriorFrameColor = "Unfinished" Then : ScreenTrackColor = "Beige" : End If
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
        oInstructions.Add(New MultilevelBomInstruction("Quantity", vrtLen))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Color", ScreenTrackColor))
        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
        oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
        ' The cap finish follows the frame finish, except that blank, Polyester, Unfinished or
        ' K-Kron2 become "70% Fluoropolymer". The same rule is applied again before each side cap
        ' below.
        exteriorStopFinish = FrameCladFinish
        If FrameCladFinish = "" Or FrameCladFinish = "Polyester" Or FrameCladFinish = "Unfinished" Or FrameCladFinish = "K-Kron2" Then : exteriorStopFinish = "70% Fluoropolymer" : End If
        oInstructions.Add(New MultilevelBomInstruction("Finish Type", exteriorStopFinish))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop Cap-Complete Set"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Parting Stop Cap-Head"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Parting Stop Cap-Head and Side"))
        CreatePartsWithDimensions("Parting Stop Cap Head", "BU119", "Head", 1.0625, 0, 0, 0, 0, "LapHeadThrough", "LapHeadThrough", "Aluminum Parting Stop Cap", oWindow, oAssembly, oInstructions)
        ' The cap head reuses the base's ptrLen, so both aluminum head parts share one length and
        ' one quantity.
        AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Cut Length", ptrLen)
        oAssembly.Parts.Item(oAssembly.Parts.Count - 1).Value = vrtLen
        ' The head parting stop weatherstrip takes the interlock and weatherstrip color and is cut
        ' like the base and cap.
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))
        oInstructions.Add(New MultilevelBomInstruction("Color", interiorfinish))
        oInstructions.Add(New MultilevelBomInstruction("Quantity", vrtLen))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Frame Weatherstrip-Head"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Frame Weatherstrip-Head and Side"))
        CreatePartsWithDimensions("Parting Stop Weatherstrip Head", "B5257", "Head", 1.0625, 0, 0, 0, 0, "LapHeadThrough", "LapHeadThrough", "Parting Stop Weatherstrip", oWindow, oAssembly, oInstructions)
        If IsFourWide Then
            If isflushfin = True Then
                ptrLen = (frmWidth * 2) - 4.625
            Else
                ptrLen = (frmWidth * 2) - 4.875
            End If
        Else
            ptrLen = frmWidth - 3.46875
        End If
        ' As with the base and cap, the length and quantity are patched onto the last part, which
        ' is the weatherstrip just created.
        AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Cut Length", ptrLen)
        oAssembly.Parts.Item(oAssembly.Parts.Count - 1).Value = vrtLen
        ' Units that are not four-wide get a side aluminum base, cap and weatherstrip. Hinging
        ' that starts with "A" ("AF", "AFA") puts them on LeftSide; any other hinging puts them on
        ' RightSide. These side parts get no Quantity or Cut Length here, so the closing pass
        ' computes their lengths.
        If Not IsFourWide Then
            RetbarName = "RightSide" : If SashLift.StartsWith("A") Then : RetbarName = "LeftSide" : End If
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Mill"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop Base-Complete Set"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Parting Stop Base-Side"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Parting Stop Base-Head and Side"))
            ' Part names are the prefix joined to RetbarName, with or without a space depending on
            ' the part. This gives, for example, "Parting Stop BaseLeftSide" next to "Parting Stop
            ' Cap LeftSide".
            CreatePartsWithDimensions("Parting Stop Base" + RetbarName, "BU154", RetbarName, 1.0625, -0.828125, 0, -0.828125, 0, "LapHeadThrough", "LapHeadThrough", "Aluminum Parting Stop Base", oWindow, oAssembly, oInstructions)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", ScreenTrackColor))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
            exteriorStopFinish = FrameCladFinish
            If FrameCladFinish = "" Or FrameCladFinish = "Polyester" Or FrameCladFinish = "Unfinished" Or FrameCladFinish = "K-Kron2" Then : exteriorStopFinish = "70% Fluoropolymer" : End If
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", exteriorStopFinish))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop Cap-Complete Set"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Parting Stop Cap-Side"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Parting Stop Cap-Head and Side"))
            ' The side cap and weatherstrip pass LapSillThrough as their second joint type, where
            ' the side base passes LapHeadThrough for both.
            CreatePartsWithDimensions("Parting Stop Cap " + RetbarName, "BU119", RetbarName, 1.0625, -0.828125, 0, -0.828125, 0, "LapHeadThrough", "LapSillThrough", "Aluminum Parting Stop Cap", oWindow, oAssembly, oInstructions)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))
            oInstructions.Add(New MultilevelBomInstruction("Color", interiorfinish))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Frame Weatherstrip-Side"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Frame Weatherstrip-Head and Side"))
            CreatePartsWithDimensions("Parting Stop Weatherstrip " + RetbarName, "B5257", RetbarName, 1.0625, -0.78125, 0, -0.78125, 0, "LapHeadThrough", "LapSillThrough", "Parting Stop Weatherstrip", oWindow, oAssembly, oInstructions)
        End If

        ' AFA units already got left-side pieces above; they also get the same three pieces on
        ' RightSide, so AFA ends up with aluminum pieces on both sides.
        If Not IsFourWide And SashLift = "AFA" Then
            RetbarName = "RightSide"
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Mill"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop Base-Complete Set"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Parting Stop Base-Side"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Parting Stop Base-Head and Side"))
            CreatePartsWithDimensions("Parting Stop Base" + RetbarName, "BU154", RetbarName, 1.0625, -0.828125, 0, -0.828125, 0, "LapHeadThrough", "LapHeadThrough", "Aluminum Parting Stop Base", oWindow, oAssembly, oInstructions)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))

            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", ScreenTrackColor))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
            exteriorStopFinish = FrameCladFinish
            If FrameCladFinish = "" Or FrameCladFinish = "Polyester" Or FrameCladFinish = "Unfinished" Or FrameCladFinish = "K-Kron2" Then : exteriorStopFinish = "70% Fluoropolymer" : End If
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", exteriorStopFinish))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Parting Stop Cap-Complete Set"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Parting Stop Cap-Side"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Parting Stop Cap-Head and Side"))
            CreatePartsWithDimensions("Parting Stop Cap " + RetbarName, "BU119", RetbarName, 1.0625, -0.828125, 0, -0.828125, 0, "LapHeadThrough", "LapSillThrough", "Aluminum Parting Stop Cap", oWindow, oAssembly, oInstructions)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))
            oInstructions.Add(New MultilevelBomInstruction("Color", interiorfinish))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Frame Weatherstrip-Side"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Frame Weatherstrip-Head and Side"))
            CreatePartsWithDimensions("Parting Stop Weatherstrip " + RetbarName, "B5257", RetbarName, 1.0625, -0.78125, 0, -0.78125, 0, "LapHeadThrough", "LapSillThrough", "Parting Stop Weatherstrip", oWindow, oAssembly, oInstructions)
        End If
        ' The bulb weatherstrip quantity is 1, or 2 on four-wide units. Its head length follows
        ' the wood parting stop rule: frame width less 1.6875, or for AFA the second sub-unit
        ' width less 3.375.
        vrtLen = 1 : If IsFourWide Then : vrtLen = 2 : End If
        If IsFourWide Then
            If isflushfin = True Then
                ptrLen = frmWidth - 1.6875
            Else
                ptrLen = frmWidth - 1.6875
            End If
        ElseIf SashLift = "AFA" Then
            ptrLen = MullVerticalLen - 3.375
        Else
            ptrLen = frmWidth - 1.6875
        End If
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Cut Length", ptrLen))
        oInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", "Black"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Frame Weatherstrip-Head"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Frame Weatherstrip-Head and Side"))
        ' This part comes from CreatePartByLookup, so its Cut Length travels as an instruction and
        ' is not patched afterwards.
        CreatePartByLookup(oAssembly, "Weatherstrip", "B5046", "5002220", "Bulb Arloc Weatherstrip", vrtLen, "", "Bulb Arloc Weatherstrip", sheet, oInstructions, Nothing)
        ' Non-AFA units also get a side bulb strip cut to the unit height plus 2.4375; a height of
        ' 80 gives 82.4375.
        If SashLift <> "AFA" Then
            ptrLen = oWindow.Height + 2.4375
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", ptrLen))
            oInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", "Black"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Frame Weatherstrip-Side"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 3", "Frame Weatherstrip-Head and Side"))
            CreatePartByLookup(oAssembly, "Weatherstrip", "B5046", "5002220", "Bulb Arloc Weatherstrip", vrtLen, "", "Bulb Arloc Weatherstrip", sheet, oInstructions, Nothing)
        End If

        ' VB evaluates And before Or. The test is therefore true when a track, a screen color and
        ' a real screen are all present on a series other than Ultra or VistaLuxe, or when the
        ' unit is Heritage Series with a screen track color. Example: Heritage with a track color
        ' passes even with "No Screen", while Ultra never passes.
        If ScreenTrack <> "No" And ScreenColor <> "" And ScreenType <> "No Screen" And ScreenType <> "No Screen - No Prep" And Not (SeriesName = "Ultra Series" Or SeriesName = "VistaLuxe Collection") Or SeriesName = "Heritage Series" And ScreenTrackFinish.Length > 0 Then
            FrameSillProfile = GetPartProfile_Frame_SlidingPatioDoor(oWindow, "Screen Channel")
            oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "Head", FrameSillProfile)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            ' The screen channel color and finish come from the screen rules resolved near the top
            ' of the method.
            oInstructions.Add(New MultilevelBomInstruction("Color", ScreenColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", InteriorStopFinish))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Screen Channel-Complete Set"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Screen Channel-Head"))
            CreatePartsWithDimensions("Screen Channel Head", _
            FrameSillProfile, _
             "Head", oOffsets.HeadT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                      oOffsets.RectSill.ToString, "Aluminum Screen Channel", oWindow, oAssembly, oInstructions)
            ' One LeftSide offset lookup serves both side channels. All three channel pieces pass
            ' HeadT as their thickness argument.
            oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "LeftSide", FrameSillProfile)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", ScreenColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", InteriorStopFinish))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Screen Channel-Complete Set"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Screen Channel-Left"))
            CreatePartsWithDimensions("Screen Channel LeftSide", _
            FrameSillProfile, _
            "LeftSide", oOffsets.HeadT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                     oOffsets.RectSill.ToString, "Aluminum Screen Channel", oWindow, oAssembly, oInstructions)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", ScreenColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", InteriorStopFinish))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Screen Channel-Complete Set"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Screen Channel-Right"))
            CreatePartsWithDimensions("Screen Channel RightSide", _
            FrameSillProfile, _
            "RightSide", oOffsets.HeadT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                     oOffsets.RectSill.ToString, "Aluminum Screen Channel", oWindow, oAssembly, oInstructions)

        End If
        ' The interior head stop is added first, then its vinyl holder, which reuses the stop's
        ' head offsets with profile B5211.
        FrameSillProfile = GetPartProfile_Frame_SlidingPatioDoor(oWindow, "Frame Head Stop Interior")
        oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "Head", FrameSillProfile)
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
        oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Interior Stop-Complete Set"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Interior Stop-Head"))
        CreatePartsWithDimensions("Frame Head Stop Interior", _
        FrameSillProfile, _
        "Head", oOffsets.HeadT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                 oOffsets.RectSill.ToString, "Interior Stop", oWindow, oAssembly, oInstructions)
        'Interior Head Stop Holder
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Interior Head Stop Holder"))
        CreatePartsWithDimensions("Interior Head Stop Holder", "B5211", "Head", oOffsets.HeadT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                 oOffsets.RectSill.ToString, "Interior Head Stop Holder", oWindow, oAssembly, oInstructions)

        ' The side interior stops use one profile and one LeftSide offset lookup, with LeftSideT
        ' and RightSideT as their thicknesses.
        FrameSillProfile = GetPartProfile_Frame_SlidingPatioDoor(oWindow, "Frame Side Stop Interior")

        oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "LeftSide", FrameSillProfile)
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
        oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Interior Stop-Complete Set"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Interior Stop-Left"))
        CreatePartsWithDimensions("Frame Left Side Stop Interior", _
            FrameSillProfile, _
            "LeftSide", oOffsets.LeftSideT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                     oOffsets.RectSill.ToString, "Interior Stop", oWindow, oAssembly, oInstructions)
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
        oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
        oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Interior Stop-Complete Set"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Interior Stop-Right"))
        CreatePartsWithDimensions("Frame Right Side Stop Interior", _
           FrameSillProfile, _
           "RightSide", oOffsets.RightSideT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                    oOffsets.RectSill.ToString, "Interior Stop", oWindow, oAssembly, oInstructions)
        ' The active-sash retainer bracket is aluminum, Dark Bronze and anodized, when the profile
        ' lookup returns BU134, and a wood part otherwise. The parent assembly and part name that
        ' follow apply in both cases.
        FrameSillProfile = GetPartProfile_Frame_SlidingPatioDoor(oWindow, "Frame Retainer Bracket Active Sash")
        oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "Head", FrameSillProfile)
        If FrameSillProfile = "BU134" Then
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Color", "Dark Bronze"))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))
        Else
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", StopInteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
        End If
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Sash Retainer Bracket"))
        CreatePartsWithDimensions("Frame Retainer Bracket Active Sash", _
         FrameSillProfile, _
        "Head", oOffsets.HeadT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                 oOffsets.RectSill.ToString, "Active Sash Retainer Bracket", oWindow, oAssembly, oInstructions)
        If UnitType = "Sill Only" Then
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        End If
        ' The door sill is fiberglass with fixed values and sits under the Sill parent assembly.
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Fiberglass Component"))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))

        CreatePartsWithDimensions("Door Sill", "B1709", "Sill", 1.1875, 0, -1.0625, 0, -1.0625, "LapSillThrough", "LapSillThrough", "Door Sill", oWindow, oAssembly, oInstructions)

        'Interior Sill Stop
        FrameSillProfile = GetPartProfile_Frame_SlidingPatioDoor(oWindow, "Frame Sill Stop Interior")
        ' The interior sill stop takes its species from the Fir/Pine-to-Oak rule, under the key
        ' "Species" instead of the separate frame, interior and exterior keys.
        oOffsets = GetOffsets_Frame_SlidingPatioDoor(oCommon, "Sill", FrameSillProfile)
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Interior Sill Stop"))
        oInstructions.Add(New MultilevelBomInstruction("Species", exteriorStopSpecies))
        oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        CreatePartsWithDimensions("Frame Sill Stop Interior", _
        FrameSillProfile, _
        "Sill", oOffsets.SillT, oOffsets.SillO, oOffsets.LeftSideO, oOffsets.HeadO, oOffsets.RightSideO, oOffsets.RectHead.ToString, _
                  oOffsets.RectSill.ToString, "Interior Stop", oWindow, oAssembly, oInstructions)
        ' Sill trim nosing and horn handling run only when this window is the first one in the
        ' common's window list. A multi-unit assembly therefore gets one nosing sized across all
        ' its units.
        If oWindow Is oCommon.Windows.Item(0) Then
            ExtendHorns = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Extended Horns", True)

            HornSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size", True)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            ' Horn instructions are added only for an answer other than "No" or blank. The custom
            ' size instruction is added only when a size is given.
            If ExtendHorns <> "No" And ExtendHorns <> "" Then
                oInstructions.Add(New MultilevelBomInstruction("Extended Horns", ExtendHorns))
                If HornSize <> "" Then
                    oInstructions.Add(New MultilevelBomInstruction("Custom Extended Horns Size", HornSize))
                End If
            End If
            ' The nosing profile is B1701, or B1712 for 2 1/4-inch frames. The closing pass leaves
            ' these two profiles out of the three-wide length change.
            FrameSillProfile = "B1701"
            If PartLength = "2 1/4""" Then : FrameSillProfile = "B1712" : End If

            winAdd = 0
            ' For these series and for clad units, winAdd of 0.03125 is subtracted from each end's
            ' horn extension.
            If SeriesName = "Classic Series" Or SeriesName = "Ultra Series" Or SeriesName = "VistaLuxe Collection" Or containsclad = True Or SeriesName = "Heritage Series" Then : winAdd = 0.03125 : End If

            If UnitType = "Sill Only" Then
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            End If
            oInstructions.Add(New MultilevelBomInstruction("Color", "Mill"))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Mill"))
            CreatePartsWithDimensions("Sill Trim Nosing", FrameSillProfile, "Sill", 0.375, 0, 0, 0, 0, "LapSillThrough", "LapHeadThrough", "Sill Trim Nosing", oWindow, oAssembly, oInstructions)
            ' vertHorns becomes true if any plain mull in the first window's sub-mull group is
            ' vertical and starts at Y 0. Only then is the horn description added.
            oSMG = MullHelpers.GetSMGFromWindow(oCommon.Windows.Item(0))

            vertHorns = False
            For Each oMull In oSMG.Mulls
                If oMull.MullType = MullTypes.cMull And oMull.StartY = 0 And oMull.MullOrientation = MullOrientations.cVertical Then
                    vertHorns = True
                End If
            Next

            ' Both widths default to the unit width. A visible Overall Unit Dimension Width or
            ' Overall Frame Width answer above zero replaces the matching value.
            overallOpSize = oWindow.Width
            OpSize = oWindow.Width

            For Each aQuestGroup In oCommon.WrappingQuestionGroups
                If aQuestGroup.Name = "Overall Dimensions" Then
                    For Each aQuestion In aQuestGroup.Questions
                        If aQuestion.BackendName = "Overall Unit Dimension Width" And aQuestion.CurrentFloatValue > 0 And aQuestion.Visible = True Then
                            overallOpSize = aQuestion.CurrentFloatValue
                        ElseIf aQuestion.BackendName = "Overall Frame Width" And aQuestion.CurrentFloatValue > 0 And aQuestion.Visible = True Then
                            OpSize = aQuestion.CurrentFloatValue
                        End If
                    Next
                End If
            Next
            ' The left indicator comes from the group's first window. The right indicator comes
            ' from any window on row Y 0 whose right edge equals OpSize; if several match, the
            ' last one wins.
            LeftWinVi = ""
            If Not oSMG.WIDs(0) Is Nothing Then
                LeftWinVi = oSMG.WIDs(0).VisualIndicator
            End If
            RightWinVi = ""
            For Each wds In oSMG.WIDs
                If wds.StartY = 0 And wds.EndX = OpSize Then : RightWinVi = wds.VisualIndicator : End If
            Next
            If vertHorns = True And ExtendHorns <> "No" And ExtendHorns <> "" Then
                AddNewAssembyInstruction(oAssembly, "Extended Horns Description", "Extend Horns on Units " + LeftWinVi + " and " + RightWinVi)
            End If
            ' LeftExt is half the difference between overall width and frame width; 74 and 70 give
            ' 2.
            LeftExt = (overallOpSize - OpSize) / 2
            LAddl = 0
            ' The horn extension is 6 for the six-inch-each-side answer. A custom size containing
            ' an inch mark replaces it: the mark is stripped and the text converted with a 1/64
            ' step and an upward rounding direction.
            If ExtendHorns <> "No" And ExtendHorns <> "" Then
                If ExtendHorns = "6"" on Each Side" Then : LAddl = 6 : End If
                If HornSize <> "" Then
                    If HornSize.Contains("""") Then
                        LAddlFeet = HornSize.Replace("""", "")
                        LAddl = GeneralMath.ConvertFractionToDecimal(LAddlFeet, 1 / 64, GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If
            ' RAddl applies when this window starts at X 0, and RRAddl when the last window ends
            ' at OpSize. Each equals LeftExt + LAddl − winAdd, so 2 + 6 − 0.03125 = 7.96875, and a
            ' 70 windowset with both gets 85.9375.
            RAddl = 0 : RRAddl = 0

            If Not oCommon.Windows.Item(oCommon.Windows.Count - 1) Is Nothing Then
                If oWindow.StartX = 0 Then
                    RAddl = LeftExt + LAddl - winAdd
                End If
                If oCommon.Windows.Item(oCommon.Windows.Count - 1).EndX = OpSize Then
                    RRAddl = LeftExt + LAddl - winAdd
                End If
                ptrLen = oWindow.ParentWindowset.Width + RAddl + RRAddl
            End If
            ' For each wall post to the right, its width and the width of the first window beyond
            ' it are added, following up to four posts. The chain stops at the first right mull
            ' that is missing or is not a wall post. Example: 85.9375 + post 4 + window 36 =
            ' 125.9375.
            If Not oWindow.RightMull Is Nothing Then
                If oWindow.RightMull.MullType = MullTypes.cWallPost Then
                    ptrLen = ptrLen + oWindow.RightMull.Width
                    If Not oWindow.RightMull.RightWindows.Item(0) Is Nothing Then
                        aWindow2 = oWindow.RightMull.RightWindows.Item(0)
                        ptrLen = ptrLen + aWindow2.Width
                        If Not aWindow2.RightMull Is Nothing Then
                            If aWindow2.RightMull.MullType = MullTypes.cWallPost Then
                                ptrLen = ptrLen + aWindow2.RightMull.Width
                                If Not aWindow2.RightMull.RightWindows.Item(0) Is Nothing Then
                                    aWindow3 = aWindow2.RightMull.RightWindows.Item(0)
                                    ptrLen = ptrLen + aWindow3.Width
                                    If Not aWindow3.RightMull Is Nothing Then
                                        If aWindow3.RightMull.MullType = MullTypes.cWallPost Then
                                            ptrLen = ptrLen + aWindow3.RightMull.Width
                                            If Not aWindow3.RightMull.RightWindows.Item(0) Is Nothing Then
                                                aWindow4 = aWindow3.RightMull.RightWindows.Item(0)
                                                ptrLen = ptrLen + aWindow4.Width
                                                If Not aWindow4.RightMull Is Nothing Then
                                                    If aWindow4.RightMull.MullType = MullTypes.cWallPost Then
                                                        ptrLen = ptrLen + aWindow4.RightMull.Width
                                                        If Not aWindow4.RightMull.RightWindows.Item(0) Is Nothing Then
                                                            ptrLen = ptrLen + aWindow4.RightMull.RightWindows.Item(0).Width
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Sets the cut length on the last part in oAssembly.Parts, which at this point is the
            ' nosing, since no part has been added since it.
            AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Cut Length", ptrLen)
        End If
        ' Exterior cladding depends on the series. Classic gets Polyester B0004 head and side
        ' pieces. Ultra and VistaLuxe get BU700 extrusions, or BU722 on 2 1/4-inch frames, with
        ' the frame finish. Other series get no cladding here.
        If SeriesName = "Classic Series" Then
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", exteriorFrameColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Polyester"))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))

            ' Classic cladding is mitered at the head. The sides pass LapSillThrough at their sill
            ' end.
            CreatePartsWithDimensions("Cladding Head", "B0004", "Head", 0.875, 0, -0.0625, 0, -0.0625, "Miter", "Miter", "Frame Extrusion", oWindow, oAssembly, oInstructions)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", exteriorFrameColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Polyester"))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
            CreatePartsWithDimensions("Cladding Left Side Jamb", "B0004", "LeftSide", 0.875, -0.09375, 0, -0.09375, 0, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, oInstructions)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", exteriorFrameColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Polyester"))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
            CreatePartsWithDimensions("Cladding Right Side Jamb", "B0004", "RightSide", 0.875, -0.09375, 0, -0.09375, 0, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, oInstructions)
        ElseIf SeriesName = "Ultra Series" Or SeriesName = "VistaLuxe Collection" Then
            FrameSillProfile = "BU700"
            If PartLength = "2 1/4""" Then : FrameSillProfile = "BU722" : End If
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", exteriorFrameColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", FrameCladFinish))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
            CreatePartsWithDimensions("Head Extrusion", FrameSillProfile, "Head", 1.6875, 1.6875, 0, 1.6875, 0, "Miter", "Miter", "Frame Extrusion", oWindow, oAssembly, oInstructions)

            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", exteriorFrameColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", FrameCladFinish))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
            CreatePartsWithDimensions("Left Side Extrusion", FrameSillProfile, "LeftSide", 1.6875, -0.1875, 1.6875, 0, 1.6875, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, oInstructions)
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Color", exteriorFrameColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", FrameCladFinish))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
            CreatePartsWithDimensions("Right Side Extrusion", FrameSillProfile, "RightSide", 1.6875, -0.1875, 1.6875, 0, 1.6875, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, oInstructions)

        End If
        ' Three-wide units that are not AFA get a part between panels, chosen by series: a splice
        ' for Ultra and VistaLuxe, an exterior mull casing for Heritage, or a vinyl joining
        ' astragal for Classic. An interior mull casing follows for every series.
        If IsThreeWide And SashLift <> "AFA" Then
            If SeriesName = "Ultra Series" Or SeriesName = "VistaLuxe Collection" Then
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                oInstructions.Add(New MultilevelBomInstruction("Color", exteriorFrameColor))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", FrameCladFinish))
                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
                oInstructions.Add(New MultilevelBomInstruction("Color_QA", ExtColorQA))
                oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Mull U Splice"))
                CreatePartsWithDimensions("Mull Post Splice", "BU943", "RightSide", 1.6875, -0.09375, 0, -0.09375, 0, "LapHeadThrough", "LapSillThrough", "Mull Post Splice", oWindow, oAssembly, oInstructions)
            ElseIf SeriesName = "Heritage Series" Then
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", StopInteriorSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Color", stopExteriors))
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Exterior Mull Casing"))
                oInstructions.Add(New MultilevelBomInstruction("Part Width", "1.625"))

                CreatePartsWithDimensions("Exterior Mull Casing", "2723", "RightSide", 1.6875, -0.5, 0, -0.5, 0, "LapHeadThrough", "LapSillThrough", "Exterior Mull Casing", oWindow, oAssembly, oInstructions)
            ElseIf SeriesName = "Classic Series" Then
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "PVC Component"))
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                oInstructions.Add(New MultilevelBomInstruction("Color", exteriorFrameColor))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Polyester"))
                oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Joining Astragal"))
                CreatePartsWithDimensions("Vinyl Joining Astragal", "B5113", "RightSide", 1.6875, -0.09375, 0, -0.09375, 0, "LapHeadThrough", "LapSillThrough", "Joining Astragal", oWindow, oAssembly, oInstructions)
            End If

            ' The interior mull casing is added whatever the series, with the interior stop color
            ' and a numeric part width.
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", StopInteriorColor))
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Part Width", 1.75))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Interior Mull Casing"))
            CreatePartsWithDimensions("Interior Mull Casing", "8842", "RightSide", 1.6875, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", "Interior Mull Casing", oWindow, oAssembly, oInstructions)

        End If
        ' Ultra and VistaLuxe sills get two end keys and two corner keys.
        If SeriesName = "Ultra Series" Or SeriesName = "VistaLuxe Collection" Then
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 2))
            CreatePartByLookup(oAssembly, "Hardware", "BHDUG", "5585380", "End Key Ultra", 2, "", "End Key", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 2))
            CreatePartByLookup(oAssembly, "Hardware", "BHDUG", "5585610", "Corner Key Ultra", 2, "", "Corner Key", sheet, oInstructions, Nothing)
        End If

        ' The ADA kit is added only when Component Part Type is exactly "ADA Ramp Kit".
        orderinstruct = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)

        ' The ramp pieces and the wood filler come two each at a fixed cut length of 60, and the
        ' end caps two each with no cut length. The bracket is cut to unit width less 3.125, the
        ' interlock to height less 3.6875, and the interlock weatherstrip to the frame sub-unit
        ' height.
        If orderinstruct = "ADA Ramp Kit" Then
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 2))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", 60))
            CreatePartByLookup(oAssembly, "Aluminum Extrusion", "BHDAD", "5139840", "Aluminum Ramp Side Piece", 2, "", "Aluminum Ramp", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 2))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", 60))
            CreatePartByLookup(oAssembly, "Aluminum Extrusion", "BHDAD", "5139970", "Aluminum Ramp Center Piece", 2, "", "Aluminum Ramp", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 2))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", 60))
            CreatePartByLookup(oAssembly, "Aluminum Extrusion", "BHDAD", "5140060", "Aluminum Ramp Outer Piece", 2, "", "Aluminum Ramp", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 2))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", 60))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", "Mahogany (African)"))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            CreatePartByLookup(oAssembly, "Wood Part", "2700", "2700", "Wood Filler Aluminum Sill", 2, "", "Wood Filler", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 2))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            CreatePartByLookup(oAssembly, "Hardware", "BHDAD", "5137000", "Sill End Cap Left", 2, "", "End Cap", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 2))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            CreatePartByLookup(oAssembly, "Hardware", "BHDAD", "5137460", "Sill End Cap Right", 2, "", "End Cap", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", 1))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", oWindow.Width - 3.125))
            oInstructions.Add(New MultilevelBomInstruction("Frame Species", FrameSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", FrameInteriorFinish))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", StopInteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Color", ScreenChannelColor))
            CreatePartByLookup(oAssembly, "Wood Part", "4674", "4674", "Sash Retainer Bracket", 1, "", "Sash Retainer Bracket", sheet, oInstructions, Nothing)
            ' The interlock and its weatherstrip quantity is 1, or 2 on four-wide units.
            SillWidth = 1 : If IsFourWide Then : SillWidth = 2 : End If
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", SillWidth))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", oWindow.Height - 3.6875))
            CreatePartByLookup(oAssembly, "Vinyl Component", "B5715", "B5715", "Active Sash Interlock", SillWidth, interiorfinish, "Interlock", sheet, oInstructions, Nothing)
            oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", SillWidth))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", orderinstruct))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", FrmHeight))
            CreatePartByLookup(oAssembly, "Weatherstrip", "B5253", "5165570", "Interlock Weatherstrip", SillWidth, interiorfinish, "Interlock Weatherstrip", sheet, oInstructions, Nothing)
        End If

        ' The closing pass goes over every part. Any part still without a Cut Length gets lengths
        ' from FrameSegments and its own comp settings; the result is rotated and written by the
        ' geometry step.
        Dim compSegs As CompSegment()
        Dim frmOrient As String
        For Each oPart In oAssembly.Parts
            If oPart.Instructions.Item("Cut Length") Is Nothing Then
                compSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(FrameSegments, WoodGetFrameCompSettings(oAssembly, oPart))
                oSegments = CSSharedFunctions.RotateCompSegments(compSegs)
                WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oPart, oSegments)
                ' Cut Length is tested again because the geometry step has just run. Only
                ' three-wide, non-AFA parts that now have orientation, length and profile are
                ' adjusted. And binds before AndAlso, so the instruction tests run only when the
                ' width and hinging test passes.
                If IsThreeWide And SashLift <> "AFA" AndAlso (Not oPart.Instructions.Item("Part Orientation") Is Nothing And Not oPart.Instructions.Item("Cut Length") Is Nothing And Not oPart.Instructions.Item("Profile") Is Nothing) Then
                    frmOrient = oPart.Instructions.Item("Part Orientation").Value
                    ' Only head and sill parts are considered here; side parts keep the length the
                    ' geometry step gave them.
                    If frmOrient = "Head" OrElse frmOrient = "Sill" Then
                        Select Case oPart.Instructions.Item("Profile").Value
                            Case "B1701"
                            Case "B1712"
                            Case Else
                                ' Head and sill parts other than the nosing profiles get their
                                ' length from
                                ' ChangeHorizontalFrame_PartLengths_3WideSlidingPatioDoor, given
                                ' frame width plus 2.25; a width of 70 passes 72.25.
                                AddnlCompLen = frmWidth + 2.25
                                oPart.Instructions.Item("Cut Length").Value = ChangeHorizontalFrame_PartLengths_3WideSlidingPatioDoor(oWindow, oPart, AddnlCompLen)
                        End Select
                    End If
                End If
            End If
        Next
        For Each oCom In oAssembly.Parts
            CornerType = ""
            If Not oCom.Instructions.Item("Part Class") Is Nothing Then
                CornerType = oCom.Instructions.Item("Part Class").Value
            End If
        Next

        ' Sorting comes last because every earlier patch finds its part by its position as the
        ' last item in the list.
        oAssembly.Parts.Sort()

    End Sub
#End Region

End Class
