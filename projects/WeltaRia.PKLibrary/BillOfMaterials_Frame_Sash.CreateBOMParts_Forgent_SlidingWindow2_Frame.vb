' Builds the frame portion of a sliding-window bill of materials and then regroups the parts it
' produced. It first reads the window's colour, model, hinging, screen and unit-type answers. It
' then walks every frame segment in rotated order and, for each orientation, adds parts to
' oAssembly. Some parts are geometric, through the CompSettings and CreatePart pair. The others go
' through CreatePartByLookup, each with a list of name/value instructions. Last, for complete
' units and frame-only orders, every part whose description lacks "Frame" is copied into one of
' three child assemblies, and the original is tagged with a shared removal instruction.
Imports System.Math
Imports ZALDETIA.Services
Imports ZALDETIA.Data
Imports ZALDETIA.Utility
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.Interface
Imports WeltaRia.Interface.LIB
Imports PK200
Imports System.Drawing
Imports System.Security.Cryptography

Partial Public Class BillOfMaterials_Frame_Sash
   Inherits VSAPKLibrary

   ''' <summary>
   ''' Adds frame parts for oWindow into oAssembly, one pass per entry of oSegs. oSegs is ByVal, so
   ''' reassigning it below to the rotated array leaves the caller's variable pointing at its own
   ''' array.
   ''' </summary>
   Private Sub CreateBOMParts_Forgent_SlidingWindow2_Frame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)
      ' vsa.Windows(0) is later passed to every geometric part creation. That is the parent's
      ' first window, which is not necessarily oWindow.
      Dim vsa As VSACommon = CType(oWindow.ParentCommon, VSACommon)
      Dim cs As CompSettings
      Dim lstInstructions As CommonLibrary.MultilevelBomInstructionList
      Dim mlBOM As CommonLibrary.MultilevelBom
      Dim mullList As ParadigmPlus.MullList
      Dim oMull As ParadigmPlus.Mull
      Dim kcoFrameSpeciesFinishColor_Exterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
      Dim kcoFrameSpeciesFinishColor_Interior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
      Dim oSMG As MullHelpers.SubMullGroup
      Dim bMullerPresent As Boolean
      Dim bTMullerPresent As Boolean
      Dim bRadiusHead As Boolean

      mlBOM = oWindow.MultiLevelBOM.Item("Unit")
      oSMG = MullHelpers.GetSMGFromWindow(oWindow)
      Dim dCutLength As Single
      Dim dQty, dFrameWidth, dFrameHeight As Single
      Dim sPartNumber As String
      Dim sPartCode As String
      Dim sPartDesc As String
      Dim sPartOrientation As String
      Dim sPartLocation As String
      Dim sPartSpeciesColor As String
      Dim sPartColorFrame As String
      Dim sPartSpeciesColorFrame As String
      Dim sFactory As String = ""
      Dim sFlg As String
      Dim sBaseColor As String = ""
      Dim sFrameExteriorColor As String
      Dim sFrameExteriorFinish As String
      Dim sFrameExteriorBaseColor As String
      Dim sFrameInteriorColor As String
      Dim sFrameInteriorFinish As String
      Dim sPartSpeciesColorSP59 As String
      Dim sProductName As String
      Dim sUnitType As String
      Dim sUnitConfiguration As String
      Dim sPerformance As String
      Dim sHinging As String
      Dim sScreenType As String
      Dim sFrameJambDepth As String
      Dim sSpecialOrientation As String
      Dim sPartNumberSpecies As String
      Dim dMullwidth As Single
      Dim dGlassThickness As Single
      Dim dLeaderLength As Object
      Dim dHingeLL As Single
      Dim dCenterToCenter As Single
      Dim dPivotTopToCenter As Single
      Dim dHingeUL As Single
      Dim sSlopeSill As String
      Dim dTrimOverlapWidth As Single
      Dim dTrimOverlapHeight As Single
      Dim dTrimWidthAndHeight As Single
      Dim dTrimSetBack As Single
      Dim dTrimLeftOverlap As Single
      Dim dTrimRightOverlap As Single
      Dim oPartPrefinishColor As Object
      Dim dOverlap As Single
      Dim dPivotFrameDimension As Single
      Dim oRemoveAssemblyInstruction As CommonLibrary.MultilevelBomInstruction
      Dim sTempString As String

      'Get the value from color question 
      kcoFrameSpeciesFinishColor_Interior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
      ' Both interior and exterior frame colour records are needed because each
      ' CreateBOMParts_ForgentColor_LookUp call below takes the pair.
      kcoFrameSpeciesFinishColor_Exterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)

      ' These lines fetch the same exterior and interior descriptions again, each time to read a
      ' single field. The code keeps the base colour, finish and colour as separate strings, so
      ' each part can be tagged with just the piece it needs.
      sFrameExteriorBaseColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).BaseColor
      sFrameExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
      sFrameExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color
      sFrameInteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
      sFrameInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
      sProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
      ' The model answer decides between the Glastra/Wood and the other sill riser and cover
      ' branches through a substring test, so any model value containing "Glastra/Wood" qualifies.
      sUnitConfiguration = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
      sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
      ' The hinging answer is compared with exactly "AF" on the left side and "FA" on the right
      ' side to decide which jamb gets the exterior and interior finishing strips.
      sHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
      sFlg = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
      sTempString = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True, "")
      dGlassThickness = CommonConstants.Frac2Num(sTempString)
      ' Jamb depth is read from the window's ParentWrapping rather than from the window itself.
      sFrameJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
      sPartNumberSpecies = ""
      ' The screen answer matters only for the plain sliding window: the screen receiver block
      ' runs for it only when this equals "Half Screen".
      sScreenType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
      ' Unit type gates the screen receiver and, after the loop, the regrouping into child
      ' assemblies. Only "Complete Unit" and "Frame Only" are regrouped.
      sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
      bRadiusHead = CC_IsRadiusHead(oWindow)

      ' This single list is created once and is never cleared in this method. Every later part
      ' call therefore receives a list that still holds the instructions appended for all earlier
      ' parts and segments.
      lstInstructions = New CommonLibrary.MultilevelBomInstructionList

      ' This sequence code is passed unchanged as an argument to every CreatePartByLookup call in
      ' the loop.
      sSlopeSill = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

      ' Frame height feeds the fixed side deductions below. For example, a height of 48 gives
      ' finishing strips of 48 - 2.34375 = 45.65625 and a sash stop of 48 - 2.75 = 45.25.
      dFrameHeight = oWindow.Height
      dFrameWidth = oWindow.Width

      'Decide if there is at least one Meeting Rail or T-Bar
      bMullerPresent = False
      bTMullerPresent = False
      ' Mulls from all four sides are gathered into one list, so the scan does not care which side
      ' a mull is attached to.
      mullList = New MullList
      mullList.AddRange(oWindow.TopMulls)
      mullList.AddRange(oWindow.BottomMulls)
      mullList.AddRange(oWindow.LeftMulls)
      mullList.AddRange(oWindow.RightMulls)
      For Each oMull In mullList
         If oMull.MullType = MullTypes.Meeting_Rail_Mull Then
            bMullerPresent = True
         End If
         If oMull.MullType = MullTypes.T_Bar Then
            bTMullerPresent = True
         End If
      Next

      ' All later orientation tests and the previous/next neighbour lookups work on the rotated
      ' segment order, not the order the caller passed in.
      oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

      sPartNumber = ""
      sPartCode = ""
      sPartLocation = ""
      sPartDesc = ""
      ' One CompSettings instance is created here and handed to every geometric call in the loop,
      ' across all segments.
      cs = New CompSettings
      dCutLength = 0
      dQty = 0

      ' The three pattern strings ask the lookup for different colour compositions of the same
      ' exterior/interior pair. The frame profile, the slope sill and finishing-free parts, and
      ' the sill riser and sash stop each use one of them.
      sPartSpeciesColor = CreateBOMParts_ForgentColor_LookUp(kcoFrameSpeciesFinishColor_Exterior, kcoFrameSpeciesFinishColor_Interior, "Film | Base Color | Film")
      sPartColorFrame = CreateBOMParts_ForgentColor_LookUp(kcoFrameSpeciesFinishColor_Exterior, kcoFrameSpeciesFinishColor_Interior, "Film | Base Color | No Film")
      sPartSpeciesColorFrame = CreateBOMParts_ForgentColor_LookUp(kcoFrameSpeciesFinishColor_Exterior, kcoFrameSpeciesFinishColor_Interior, "Base Color | Film")
      ' The cover colour joins interior colour and finish with one space. An interior colour "X"
      ' with finish "Y" gives "X Y", and an empty finish leaves a trailing space.
      sPartSpeciesColorSP59 = sFrameInteriorColor & " " & sFrameInteriorFinish

      ' When oSegs is empty the loop body never runs and no parts are created here, but the
      ' regrouping after the loop still runs over whatever oAssembly already holds.
      For iSeg As Integer = 0 To oSegs.Length - 1
         Dim oSeg As CompSegment
         Dim sPartOrientation_Prev As String
         Dim sPartOrientation_Next As String
         Dim oSeg_Next As CompSegment
         Dim iSeg_Next As Integer
         Dim oSeg_Prev As CompSegment
         Dim iSeg_Prev As Integer

         oSeg = oSegs(iSeg)
         ' The enum member name is what every later comparison tests. The recognised names are
         ' "Head", "Sill", "LeftSide" and "RightSide", and any other orientation matches none of
         ' the part branches except the frame profile.
         sPartOrientation = CType(oSeg.Orientation, WeltaRia.PKLibrary.Orientation).ToString

         ' The neighbour indices wrap around the array. With four segments, index 0 gets previous
         ' 3 and next 1, and index 3 gets next 0. With a single segment, both neighbours are the
         ' segment itself.
         iSeg_Prev = iSeg - 1
         If iSeg_Prev < 0 Then iSeg_Prev = oSegs.Length - 1
         oSeg_Prev = oSegs(iSeg_Prev)
         sPartOrientation_Prev = CType(oSeg_Prev.Orientation, WeltaRia.PKLibrary.Orientation).ToString

         iSeg_Next = iSeg + 1
         If iSeg_Next > oSegs.Length - 1 Then iSeg_Next = 0
         oSeg_Next = oSegs(iSeg_Next)
         sPartOrientation_Next = CType(oSeg_Next.Orientation, WeltaRia.PKLibrary.Orientation).ToString

         ' These dimension variables are reset at the top of every segment so that values from the
         ' previous side cannot carry into this one.
         dTrimOverlapWidth = 0
         dTrimOverlapHeight = 0
         dTrimWidthAndHeight = 0
         dTrimSetBack = 0
         dTrimLeftOverlap = 0
         dTrimRightOverlap = 0
         dMullwidth = 0
         dHingeUL = 0
         dHingeLL = 0
         dCenterToCenter = 0
         dPivotTopToCenter = 0
         ' dLeaderLength is an Object holding the integer 5, so CSng is needed below to turn it
         ' into the Single 5.0.
         dLeaderLength = 5
         dOverlap = 0
         dPivotFrameDimension = 0

         ' The leader length goes into dOverlap on the left side and into dPivotFrameDimension on
         ' the right side. Head, sill and any other orientation leave both at 0.
         If sPartOrientation = "LeftSide" Then
            dOverlap = CSng(dLeaderLength)
            dPivotFrameDimension = 0
         ElseIf sPartOrientation = "RightSide" Then
            dOverlap = 0
            dPivotFrameDimension = CSng(dLeaderLength)
         Else
            dOverlap = 0
            dPivotFrameDimension = 0
         End If

         sSpecialOrientation = ""

         ' sSpecialOrientation becomes the "Orientation" instruction of every part on this
         ' segment. Head and sill map to "Horizontal", the sides to "Vertical", and any other
         ' orientation stays empty.
         Select Case sPartOrientation
            Case "Head", "Sill"
               sSpecialOrientation = "Horizontal"
            Case "LeftSide", "RightSide"
               sSpecialOrientation = "Vertical"
         End Select

         ' Profile
         sPartNumber = "Frame"
         ' The frame profile is the only part created for every segment regardless of orientation,
         ' because it comes from the segment geometry rather than from a lookup.
         sPartCode = "MW061"
         ' 20060419
         sPartDesc = BOM_CreatePartDescription(sPartNumber, "", sPartSpeciesColor, sPartOrientation, False)
         lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
         lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPartSpeciesColor))
         lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
         ' The same value is given for all four sides in both groups of numeric arguments, so the
         ' settings filled into cs do not vary with orientation.
         CreatePartGeoBOM_GetCompSettings(1.295, 1.295, 1.295, 1.295, 0.125, 0.125, 0.125, 0.125, "", "", "", "", "", "", "", "", "", "", "", "", "", "", cs)
         CreatePartGeoBOM_CreatePart(sPartDesc, sPartCode, "Vinyl Extrusion", sPartNumber, 0, cs, vsa.Windows(0), oAssembly, oSegs, oSeg, lstInstructions)

         ' Slope Sill
         sPartNumber = "Slope Sill"
         ' The slope sill is made for the head, the sill and the right side on every sliding
         ' window, and for the left side only on the triple sliding window. The two branches below
         ' have identical bodies.
         sPartCode = "MW015"
         ' 20060419
         sPartDesc = BOM_CreatePartDescription(sPartNumber, "", sPartColorFrame, sPartOrientation, False)
         ' Each branch sets dQty to 1 before use. Later parts on the right side rely on this,
         ' because they read dQty without setting it.
         If sPartOrientation = "Sill" Or sPartOrientation = "Head" Then
            dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
            dQty = 1
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPartColorFrame))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, sPartColorFrame, sPartNumber, sSlopeSill, lstInstructions, Nothing)
         ElseIf sPartOrientation = "RightSide" Or (CC_IsForgentTripleSlidingWindow(oWindow) And sPartOrientation = "LeftSide") Then
            dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
            dQty = 1
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPartColorFrame))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, sPartColorFrame, sPartNumber, sSlopeSill, lstInstructions, Nothing)
         End If
         ' Prefinish
         sPartCode = "MW022"
         ' The default is code MW022 in the interior base colour. An interior colour containing
         ' "Midnight" switches to MW114 in Black; otherwise one containing "Bronze" switches to
         ' MW114 in Bronze. Contains is case-sensitive, and "Midnight" is tested first, so a name
         ' containing both words gets Black.
         oPartPrefinishColor = kcoFrameSpeciesFinishColor_Interior.BaseColor
         If kcoFrameSpeciesFinishColor_Interior.Color.Contains("Midnight") Then
            oPartPrefinishColor = "Black"
            sPartCode = "MW114"
         ElseIf kcoFrameSpeciesFinishColor_Interior.Color.Contains("Bronze") Then
            oPartPrefinishColor = "Bronze"
            sPartCode = "MW114"
         End If
         ' Conditionally create Prefinish
         '-------------------------------
         lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
         ' The head gets a short and a long interior strip, and the sill gets only the short one.
         ' Their cut lengths come from the shared cut-length routine, keyed by the prefinish part
         ' code and the part number.
         If sPartOrientation = "Head" Then
            sPartNumber = "Finishing Strip Short"
            dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
            dQty = 1
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oPartPrefinishColor)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", CStr(oPartPrefinishColor), sPartOrientation, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, CStr(oPartPrefinishColor), sPartNumber, sSlopeSill, lstInstructions, Nothing)
            sPartNumber = "Finishing Strip Long"
            dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
            dQty = 1
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oPartPrefinishColor)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", CStr(oPartPrefinishColor), sPartOrientation, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, CStr(oPartPrefinishColor), sPartNumber, sSlopeSill, lstInstructions, Nothing)
         ElseIf sPartOrientation = "Sill" Then
            sPartNumber = "Finishing Strip Short"
            dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
            dQty = 1
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oPartPrefinishColor)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", CStr(oPartPrefinishColor), sPartOrientation, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, CStr(oPartPrefinishColor), sPartNumber, sSlopeSill, lstInstructions, Nothing)
         ElseIf sPartOrientation = "LeftSide" And sHinging = "AF" Then
            sPartNumber = "Finishing Strip Exterior"
            dCutLength = CSng(dFrameHeight - 2.34375)
            dQty = 1
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oPartPrefinishColor)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Exterior"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", CStr(oPartPrefinishColor), sPartOrientation, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, CStr(oPartPrefinishColor), sPartNumber, sSlopeSill, lstInstructions, Nothing)
            ' Insert Coil Stock "Finishing Strip"
            sPartNumber = "Finishing Strip Interior"
            ' dQty is not reset for the interior strip, so it keeps the 1 set for the exterior
            ' strip just above.
            dCutLength = CSng(dFrameHeight - 2.34375)
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oPartPrefinishColor)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", CStr(oPartPrefinishColor), sPartOrientation, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, CStr(oPartPrefinishColor), sPartNumber, sSlopeSill, lstInstructions, Nothing)
            ' 20050111 Exterior Hinging
         ElseIf sPartOrientation = "RightSide" And sHinging = "FA" Then
            sPartNumber = "Finishing Strip Exterior"
            dCutLength = CSng(dFrameHeight - 2.34375)
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oPartPrefinishColor)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Exterior"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", CStr(oPartPrefinishColor), sPartOrientation, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, CStr(oPartPrefinishColor), sPartNumber, sSlopeSill, lstInstructions, Nothing)
            ' Insert Coil Stock "Finishing Strip"
            sPartNumber = "Finishing Strip Interior"
            dCutLength = CSng(dFrameHeight - 2.34375)
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oPartPrefinishColor)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", CStr(oPartPrefinishColor), sPartOrientation, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, CStr(oPartPrefinishColor), sPartNumber, sSlopeSill, lstInstructions, Nothing)
         End If

         ' The sill riser comes in two variants. Glastra/Wood models use MW010 in the exterior
         ' base colour; all other models use MW011 in the "Base Color | Film" lookup colour. Both
         ' are made for the same orientations as the slope sill, minus the head.
         If sUnitConfiguration.Contains("Glastra/Wood") Then
            sPartNumber = "Sill Riser"
            sPartCode = "MW010"
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", sFrameExteriorBaseColor, sPartOrientation, False)
            If sPartOrientation = "Sill" Then
               dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
               dQty = 1
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
               CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, sFrameExteriorBaseColor, sPartNumber, sSlopeSill, lstInstructions, Nothing)
            ElseIf sPartOrientation = "RightSide" Or (CC_IsForgentTripleSlidingWindow(oWindow) And sPartOrientation = "LeftSide") Then
               dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
               dQty = 1
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
               CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, sFrameExteriorBaseColor, sPartNumber, sSlopeSill, lstInstructions, Nothing)
            End If
         Else
            ' Code and part number are set before the description, so the description built on the
            ' next line reflects this variant.
            sPartCode = "MW011"
            sPartNumber = "Sill Riser"
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", sPartSpeciesColorFrame, sPartOrientation, False)
            If sPartOrientation = "Sill" Then
               dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
               dQty = 1
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPartSpeciesColorFrame))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
               CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, sPartSpeciesColorFrame, sPartNumber, sSlopeSill, lstInstructions, Nothing)
            ElseIf sPartOrientation = "RightSide" Or (CC_IsForgentTripleSlidingWindow(oWindow) And sPartOrientation = "LeftSide") Then
               dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
               dQty = 1
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPartSpeciesColorFrame))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
               CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, sPartSpeciesColorFrame, sPartNumber, sSlopeSill, lstInstructions, Nothing)
            End If
         End If

         ' Sash Support
         If sPartOrientation = "RightSide" Then
            ' The sash support goes only on the right side. It is an aluminium piece with a fixed
            ' cut length of 3 (CSng("3")), quantity 1 and an empty colour. Its description uses
            ' sBaseColor, which stays the empty string it was given at declaration.
            sPartNumber = "Sash Support"
            sPartCode = "MW031"
            ' 20060419
            sPartDesc = BOM_CreatePartDescription(sPartNumber, "", sBaseColor, sPartOrientation, False)
            dCutLength = CSng("3")
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", ""))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(1)))
            lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
            CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartCode, sPartCode, sPartDesc, 1, "", sPartNumber, sSlopeSill, lstInstructions, Nothing)
            ' Sash Stop
            If Not CC_IsForgentTripleSlidingWindow(oWindow) Then
               sPartNumber = "Sash Stop"
               sPartCode = "MW045"
               dCutLength = CSng(dFrameHeight - 2.75)
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPartSpeciesColorFrame))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
               ' 20060419
               sPartDesc = BOM_CreatePartDescription(sPartNumber, "", sPartSpeciesColorFrame, sPartOrientation, False)
               CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartCode, sPartCode, sPartDesc, dQty, sPartSpeciesColorFrame, sPartNumber, sSlopeSill, lstInstructions, Nothing)
            End If
         End If

         ' Only Glastra/Wood models get the wood cover. It is always Pine species and uses the
         ' interior colour-and-finish string. Like the sill riser, it is made on the sill, on the
         ' right side, and on the left side of the triple sliding window.
         If sUnitConfiguration.Contains("Glastra/Wood") Then
            sPartNumber = "Cover"
            sPartCode = "4419"

            ' Added 20091225
            sPartNumberSpecies = "Pine"

            If sPartOrientation = "Sill" Then
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPartSpeciesColorSP59))
               ' Added 20091225
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Species", sPartNumberSpecies))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))

               ' 20060419
               ' Added 20091225
               sPartDesc = BOM_CreatePartDescription(sPartNumber, sPartNumberSpecies, sPartSpeciesColorSP59, sPartOrientation, False)

               ' On the sill the sixth and eighth numeric arguments carry -(1.285 + 0.012) =
               ' -1.297 and the fifth and seventh are 0. "HD" and "SL" are passed in the twelfth
               ' and nineteenth string slots.
               CreatePartGeoBOM_GetCompSettings(0.515, 0.515, 0.515, 0.515, 0,
                  -(1.285 + 0.012), 0, -(1.285 + 0.012), "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", cs)
               CreatePartGeoBOM_CreatePart(sPartDesc, sPartCode, "Wood Part",
                 sPartNumber, 0, cs, vsa.Windows(0), oAssembly, oSegs, oSeg, lstInstructions)
            ElseIf sPartOrientation = "RightSide" Or (sPartOrientation = "LeftSide" And CC_IsForgentTripleSlidingWindow(oWindow)) Then
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPartSpeciesColorSP59))
               ' Added 20091225
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Species", sPartNumberSpecies))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))

               ' 20060419
               ' Added 20091225
               sPartDesc = BOM_CreatePartDescription(sPartNumber, sPartNumberSpecies, sPartSpeciesColorSP59, sPartOrientation, False)

               ' On the sides the offsets move to the fifth and seventh arguments as -(1.285 -
               ' 0.05) = -1.235, with the sixth and eighth at 0. This call is written with the
               ' CSSharedFunctions qualifier, while the sill call above is not.
               CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.515, 0.515, 0.515, 0.515, -(1.285 - 0.05), 0, -(1.285 - 0.05), 0, "", "", "", _
                                 "HD", "", "", "", "", "", "", "SL", "", "", "", cs)
               CreatePartGeoBOM_CreatePart(sPartDesc, sPartCode, "Wood Part",
                 sPartNumber, 0, cs, vsa.Windows(0), oAssembly, oSegs, oSeg, lstInstructions)
            End If
         End If

         ' Screen Receiver
         If CC_IsForgentTripleSlidingWindow(oWindow) Or (CC_IsForgentSlidingWindow(oWindow) And sScreenType = "Half Screen") Then
            ' The triple sliding window gets two Pine locator jigs, created once while processing
            ' its left side. An empty orientation is passed to the cut-length routine, so the jig
            ' length does not depend on the segment.
            If CC_IsForgentTripleSlidingWindow(oWindow) AndAlso sPartOrientation = "LeftSide" Then
               'Locator Jig
               sPartNumber = "Locator Jig"
               sPartCode = "4419"

               dQty = 2
               ' Unlike the neighbouring cut-length calls, this result is assigned without an
               ' explicit CSng.
               dCutLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, "", sPartNumber)
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
               sPartDesc = BOM_CreatePartDescription(sPartNumber, "", "", "", False)
               CreatePartByLookup(oAssembly, "Wood Part", sPartCode, sPartCode, sPartDesc, dQty, "", sPartNumber, sSlopeSill, lstInstructions, Nothing)
            End If

            ' A screen receiver is made only for complete units. The triple sliding window gets
            ' one on each side; the half-screen sliding window gets one on the left side only.
            ' Because And and Or do not short-circuit, both window-type checks run for every
            ' segment.
            If (sUnitType = "Complete Unit") AndAlso ((CC_IsForgentTripleSlidingWindow(oWindow) And (sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide")) Or _
            (CC_IsForgentSlidingWindow(oWindow) And sPartOrientation = "LeftSide")) Then
               ' Screen Receiver
               sPartNumber = "Screen Receiver"
               sPartCode = "MW116"
               dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartCode, sPartOrientation, sPartNumber))
               dQty = 1
               ' The exterior colour reaches the part only through the Color instruction and the
               ' description; the colour argument of CreatePartByLookup is passed as an empty
               ' string.
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorColor))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dQty)))
               lstInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sSpecialOrientation))
               ' 20060419
               sPartDesc = BOM_CreatePartDescription(sPartNumber, "", sFrameExteriorColor, sPartOrientation, False)
               CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartCode, sPartCode, sPartDesc, dQty, "", sPartNumber, sSlopeSill, lstInstructions, Nothing)
            End If
         End If
      Next

      ' A single instruction instance with a fixed marker value is created once and attached to
      ' every original part that gets regrouped below.
      oRemoveAssemblyInstruction = New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

      'BEGIN CREATING ASSEMBLIES ---------------------------------------------------------------
      If (sUnitType = "Complete Unit" Or sUnitType = "Frame Only") Then
         ' Three child assemblies are prepared: general cut parts, finishing strips and screen
         ' receivers. Only the cut-parts group carries the window's VisualIndicator as its unit
         ' location.
         Dim mlDropped As New CommonLibrary.MultilevelBom("Frame Cut Parts", 1)
         Dim mlFinisingStripAssemmbly As New CommonLibrary.MultilevelBom("Finishing Strip", 1)
         Dim mlScreenReceiverAss As New CommonLibrary.MultilevelBom("Screen Receiver", 1)
         Dim oPart As CommonLibrary.MultilevelBomPart, oNewPart As CommonLibrary.MultilevelBomPart
         AddNewAssembyInstruction(mlDropped, "Unit Location ID", oWindow.VisualIndicator)
         ' Every part in oAssembly is visited, including any that were already there before this
         ' method ran, not only those created in the loop above.
         For Each oPart In oAssembly.Parts
            ' A part whose description contains "Frame" anywhere is left in place untouched and is
            ' neither copied nor tagged.
            If oPart.Description.Contains("Frame") = False Then
               ' This fresh part is replaced in each branch by the object returned from
               ' CopyBOMParts.
               oNewPart = New CommonLibrary.MultilevelBomPart

               ' The routing depends only on description substrings. Without "Finishing Strip" or
               ' "Screen Receiver" a part goes to cut parts; with "Finishing Strip" but not
               ' "Screen Receiver" it goes to finishing strips; any part mentioning "Screen
               ' Receiver" goes to the screen receiver group, whatever else it contains.
               If oPart.Description.Contains("Finishing Strip") = False And oPart.Description.Contains("Screen Receiver") = False Then
                  oNewPart = CopyBOMParts(oNewPart, oPart)
                  mlDropped.Parts.Add(oNewPart)
                  ' The original is tagged with the shared removal marker, and the copy is tagged
                  ' with BOM_AddAssemblyForPart set to CStr(True), which is "True". This pairing
                  ' repeats in every branch.
                  oPart.Instructions.Add(oRemoveAssemblyInstruction)
                  oNewPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", CStr(True)))
               ElseIf oPart.Description.Contains("Finishing Strip") And oPart.Description.Contains("Screen Receiver") = False Then
                  oNewPart = CopyBOMParts(oNewPart, oPart)
                  mlFinisingStripAssemmbly.Parts.Add(oNewPart)
                  oPart.Instructions.Add(oRemoveAssemblyInstruction)
                  oNewPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", CStr(True)))
               Else
                  oNewPart = CopyBOMParts(oNewPart, oPart)
                  mlScreenReceiverAss.Parts.Add(oNewPart)
                  oPart.Instructions.Add(oRemoveAssemblyInstruction)
                  oNewPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", CStr(True)))
               End If

            End If
         Next
         ' Groups are attached only after the loop over oAssembly.Parts has finished, and only
         ' when they received at least one part, so empty child assemblies never appear.
         If mlDropped.Parts.Count > 0 Then oAssembly.Add(mlDropped)
         If mlFinisingStripAssemmbly.Parts.Count > 0 Then oAssembly.Add(mlFinisingStripAssemmbly)
         If mlScreenReceiverAss.Parts.Count > 0 Then oAssembly.Add(mlScreenReceiverAss)
      End If
   End Sub

End Class
