' Builds the frame bill-of-materials parts for one door or window unit by walking the segments
' passed in, after CSSharedFunctions.RotateCompSegments, and adding jamb, interior stop and
' interior weatherstrip parts for each one. The one exception is an exterior door's sill segment,
' which instead gets a bronze sill package or no parts at all. Question answers, the assembly's
' species and finish instructions, and the mulls on each side are read first, and they then drive
' the part numbers and offsets picked per segment. Each part comes from filling one shared
' CompSettings object through CreatePartGeoBOM_GetCompSettings and then passing it, with one
' shared instruction list, to CreatePartGeoBOM_CreatePart, so those two calls must stay paired and
' in that order. The assembly's parts are sorted once, after every segment is done.
Imports System.Math
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

   ''' <summary>
   ''' Adds parts to oAssembly. Reassigning oSegs to the rotated result changes only this method's
   ''' ByVal copy of the reference, never the caller's variable.
   ''' </summary>
   Private Sub CreateBOMParts_VivanteExteriorDoor_Frame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)
      ' This common object supplies Windows(0), which every CreatePart call below receives in
      ' place of oWindow.
      Dim oVSACommon As VSACommon = oWindow.ParentCommon
      Dim oCompSettings As CompSettings
      Dim bIsExteriorDoor As Boolean
      Dim sProductSequenceCode As String
      Dim sPartNumber As String
      Dim sExtPartNumber As String
      Dim sWExteriorColor As String
      Dim oInstructions As MultilevelBomInstructionList
      Dim sWOrientation As String
      Dim sSashInstallDir As String

      Dim oMullList As MullList

      Dim sAnodStrlDW As String
      Dim sAntiStrlDW As String
      Dim sSymbolName As String
      Dim sJambDepth As String
      Dim oHeadSegment As CompSegment
      Dim oSillSegment As CompSegment
      Dim iHeadSegPos As Integer
      Dim i As Integer
      Dim iSillSegPos As Integer
      Dim fWsOverallHtFrac As Single
      Dim fWsOverallWdFrac As Single
      Dim fOverallHtFrac As Single
      Dim oCurrentSeg As CompSegment
      Dim sCurrentSegOrient As String
      Dim sSeg1Orient As String
      Dim sSeg2Orient As String
      Dim fBottomHeightFrac As Single
      Dim fBottomWidthFrac As Single
      Dim fTopHeightFrac As Single
      Dim fTopWidthFrac As Single
      Dim fLeftHeightFrac As Single
      Dim fLeftWidthFrac As Single
      Dim fRightHeightFrac As Single
      Dim fRightWidthFrac As Single
      Dim fWidthFrac As Single
      Dim fHeightFrac As Single
      Dim fOffsetHorizFrac As Single
      Dim fOffsetVertFrac As Single

      Dim sFrameSpecies As String
      Dim iPanelsWide As Single
      Dim sExteriorSpecies As String
      Dim sExteriorColor As String
      Dim sFinishType As String
      Dim sInteriorSpecies As String
      Dim sInteriorColor As String
      Dim sDoorSill As String
      Dim sStopDetail As String
      Dim sExtFrameEleType As String
      Dim sDesc As String

      If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
         iPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
      End If

      sSashInstallDir = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
      sWOrientation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True, "")
      sSymbolName = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True, "")
      ' When the Architectural Detail Package answer is "Specify" or "Custom", sSymbolName comes
      ' from the Interior Stops Architectural Detail question instead. Either way it is later
      ' matched against "Traditional" and "Cosmopolitan" to pick the interior stop, and any other
      ' value gives a stop with no part number and a zero height offset.
      If sWOrientation = "Specify" Or sWOrientation = "Custom" Then
         sWOrientation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Exterior Sticking Architectural Detail", True, "")
         sSymbolName = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Interior Stops Architectural Detail", True, "")
      End If

      sJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
      fWsOverallHtFrac = CommonConstants.Frac2Num(sJambDepth)

      ' Decides, for each segment, whether a "Sill" segment gets frame parts or goes to the door
      ' sill branch.
      bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)

      ' This one list is created once and never cleared, and the same list is handed to every
      ' CreatePart call. Each Add below, in every segment, appends to it, so each part receives
      ' every instruction added before it, not only its own.
      oInstructions = New MultilevelBomInstructionList
      sProductSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
      ' Called before the reads below, which take Frame Species, Interior Species, Exterior
      ' Species, Exterior Color and Finish Type from oAssembly.Instructions. Those reads therefore
      ' see whatever this call adds.
      AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
      sFrameSpecies = GetInstructionValues(oAssembly.Instructions("Frame Species"))
      sInteriorSpecies = GetInstructionValues(oAssembly.Instructions("Interior Species"))
      sExteriorSpecies = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
      sExteriorColor = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
      sFinishType = GetInstructionValues(oAssembly.Instructions("Finish Type"))
      ' Colors come from the frame's species and finish description rather than from the assembly
      ' instructions. The jamb's color instruction later joins the two as interior/exterior.
      sInteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).ColorFinish
      sWExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).ColorFinish

      '************************************************************************
      ' Determine if the Unit has a Mull Adapter or a Sash Mull.
      '************************************************************************
      Dim oIsMullAdapter As Boolean = False
      ' The scan covers mulls on all four sides, and the two flags are independent. A unit with
      ' both a mull adapter and a sash mull has both flags set, and the stop's "Flag for Mull"
      ' instruction then prefers the adapter.
      Dim oIsSashMull As Boolean = False
      oMullList = New MullList
      oMullList.AddRange(oWindow.TopMulls)
      oMullList.AddRange(oWindow.BottomMulls)
      oMullList.AddRange(oWindow.LeftMulls)
      oMullList.AddRange(oWindow.RightMulls)
      For Each oMorS As Mull In oMullList
         If oMorS.MullType = MullTypes.MullAdapter Then
            oIsMullAdapter = True
         End If

         If oMorS.MullType = MullTypes.SashMull Then
            oIsSashMull = True
         End If
      Next
      ' These values feed the jamb part numbers. Only the left, top and right sides are scanned
      ' here; bottom mulls affect only the two flags above. Each b...IsMullAdapter flag becomes
      ' true for any mull whose type is not NoMull, whether it is an adapter or not.
      Dim bLeftIsMullAdapter As Boolean = False
      Dim bTopIsMullAdapter As Boolean = False
      Dim bRightIsMullAdapter As Boolean = False
      Dim leftEle As String = ""
      Dim topEle As String = ""
      Dim rightEle As String = ""
      Dim sLeftEleType As String = ""
      Dim sTopEleType As String = ""
      Dim sRightEleType As String = ""

      ' Once a side's flag is set it stays set, so every later mull on that side also overwrites
      ' the type name, and the last one read wins. For example, with left mulls of type NoMull and
      ' then a standard mull, the first is skipped and the second's backend name is kept.
      For Each leftMull As Mull In oWindow.LeftMulls
         If leftMull.MullType <> MullTypes.NoMull Then
            bLeftIsMullAdapter = True
         End If

         If bLeftIsMullAdapter Then
            sLeftEleType = leftMull.SelectedMullOption.BackendName
         End If

         ' Neighbour text joins, with no separator, the ShortDescription of every window beyond
         ' every mull on that side, NoMull mulls included. It stays empty only when no such window
         ' exists, and the later "Casement" test is a substring search over the joined text.
         For Each leftWindow As AWindow In leftMull.LeftWindows
            leftEle += leftWindow.ShortDescription
         Next
      Next

      For Each topMull As Mull In oWindow.TopMulls
         If topMull.MullType <> MullTypes.NoMull Then
            bTopIsMullAdapter = True
         End If

         If bTopIsMullAdapter Then
            sTopEleType = topMull.SelectedMullOption.BackendName
         End If

         For Each topWindow As AWindow In topMull.TopWindows
            topEle += topWindow.ShortDescription
         Next
      Next

      For Each rightMull As Mull In oWindow.RightMulls
         If rightMull.MullType <> MullTypes.NoMull Then
            bRightIsMullAdapter = True
         End If

         If bRightIsMullAdapter Then
            sRightEleType = rightMull.SelectedMullOption.BackendName
         End If

         For Each rightwindow As AWindow In rightMull.RightWindows
            rightEle += rightwindow.ShortDescription
         Next
      Next

      ' The rotated array is what the loop walks, and every CreatePart call receives it whole,
      ' alongside the current segment.
      oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

      sExtFrameEleType = ""
      sPartNumber = ""
      sExtPartNumber = ""
      sDesc = ""

      oCompSettings = New CompSettings
      fBottomWidthFrac = 0
      fBottomHeightFrac = 0

      ' An empty segment array skips the loop, so only the final sort runs.
      For i = 0 To oSegs.Length - 1
         oCurrentSeg = oSegs(i)   'Current segment
         ' This text form is compared below with "Sill", "Head", "LeftSide" and "RightSide".
         ' Renaming those orientation values would change which parts are made, without any error
         ' being raised.
         sCurrentSegOrient = oCurrentSeg.Orientation.ToString

         'Get the previous segment from the current seg
         iSillSegPos = i - 1
         If iSillSegPos < 0 Then iSillSegPos = oSegs.Length - 1
         oSillSegment = oSegs(iSillSegPos)
         sSeg1Orient = oSillSegment.Orientation.ToString

         'Get the next segment from the current
         iHeadSegPos = i + 1
         If iHeadSegPos > oSegs.Length - 1 Then iHeadSegPos = 0
         oHeadSegment = oSegs(iHeadSegPos)
         sSeg2Orient = oHeadSegment.Orientation.ToString

         fWsOverallWdFrac = 0
         fOverallHtFrac = 0
         fWidthFrac = 0
         fHeightFrac = 0
         fTopHeightFrac = 0
         fBottomWidthFrac = 0
         fTopWidthFrac = 0
         fLeftHeightFrac = 0
         fOffsetHorizFrac = 0
         fOffsetVertFrac = 0

         '------------------------------------------------------------------
         ' If it is a Exterior Door, then the Door Anodized Exterior Sill is used and no frame is needed.
         '------------------------------------------------------------------
         If Not (bIsExteriorDoor And sCurrentSegOrient = "Sill") Then

            'Jamb Size
            sExtFrameEleType = "Jamb"
            ' This branch runs for every segment except an exterior door's sill, so a unit that is
            ' not an exterior door gets jamb, stop and weatherstrip parts on its sill as well. The
            ' part number is reset first so that a description matching none of the tests below
            ' produces a part with an empty number rather than one carried over from the previous
            ' segment.
            sPartNumber = ""
            sDesc = CSSharedFunctions.BOM_CreatePartDescription(sExtFrameEleType, "", "", sCurrentSegOrient, False)
            ' These tests depend on the exact text from BOM_CreatePartDescription. No neighbour
            ' gives 7200, whatever the mull type. A neighbour with a type not listed leaves
            ' sPartNumber empty.
            If sDesc = "Jamb Left Side" Then
               ' On each side the empty-neighbour test comes first, so a side whose mulls have no
               ' windows beyond them gets 7200 whatever the mull type. As a worked case, a left
               ' mull whose option is "Standard Mull", next to a window whose ShortDescription
               ' contains "Casement", gives 7229; a non-casement neighbour gives 7201.
               If leftEle = "" Then
                  sPartNumber = "7200"  'Five 10ths Standard Jamb with no mulls
               ElseIf sLeftEleType = "Standard Mull" Then
                  If leftEle.Contains("Casement") Then  'Five 10ths Casement Jamb with 1 1/2 in set mull for a casement
                     sPartNumber = "7229"
                  Else
                     sPartNumber = "7201"  'Five 10ths Jamb with Standard Mull Fin
                  End If
               ElseIf sLeftEleType = "Reinforced Mull" Then
                  sPartNumber = "7202"  'Five 10ths Jamb with Reinforced Mull Fin
               ElseIf sLeftEleType = "Steel Stiffener" Or sLeftEleType = "Spread Mull" Then
                  sPartNumber = "7200"
               End If
            ElseIf sDesc = "Jamb Head" Then
               ' The head applies the same rules as the left side, using the top neighbours and
               ' the top mull type.
               If topEle = "" Then
                  sPartNumber = "7200"  'Five 10ths Standard Jamb with no mulls
               ElseIf sTopEleType = "Standard Mull" Then
                  If topEle.Contains("Casement") Then  'Five 10ths Casement Jamb with 1 1/2 in set mull for a casement
                     sPartNumber = "7229"
                  Else
                     sPartNumber = "7201"  'Five 10ths Jamb with Standard Mull Fin
                  End If
               ElseIf sTopEleType = "Reinforced Mull" Then
                  sPartNumber = "7202"  'Five 10ths Jamb with Reinforced Mull Fin
               ElseIf sTopEleType = "Steel Stiffener" Or sTopEleType = "Spread Mull" Then
                  sPartNumber = "7200"
               End If
            ElseIf sDesc = "Jamb Right Side" Then
               ' The right side applies the same rules, using the right neighbours and the right
               ' mull type.
               If rightEle = "" Then
                  sPartNumber = "7200"  'Five 10ths Standard Jamb with no mulls
               ElseIf sRightEleType = "Standard Mull" Then
                  If rightEle.Contains("Casement") Then  'Five 10ths Casement Jamb with 1 1/2 in set mull for a casement
                     sPartNumber = "7229"
                  Else
                     sPartNumber = "7201"  'Five 10ths Jamb with Standard Mull Fin
                  End If
               ElseIf sRightEleType = "Reinforced Mull" Then
                  sPartNumber = "7202"  'Five 10ths Jamb with Reinforced Mull Fin
               ElseIf sRightEleType = "Steel Stiffener" Or sRightEleType = "Spread Mull" Then
                  sPartNumber = "7200"
               End If
            End If

            sStopDetail = sInteriorColor
            sAnodStrlDW = sWExteriorColor
            sAntiStrlDW = sInteriorColor
            ' This ends as the interior color, a slash, then the exterior color; for example
            ' "White" and "Bronze" give "White/Bronze". It becomes the jamb's Color instruction.
            sAntiStrlDW = sAntiStrlDW & "/" & sWExteriorColor
            sAnodStrlDW = sWExteriorColor
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Color", sAntiStrlDW))
            ' Fixed jamb offsets of -1.4375 (-1 7/16) and -1.75 (-1 3/4) fill the offset slots,
            ' with "SD" codes in the string slots. They are written into oCompSettings, which the
            ' next call reads.
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, _
                                                                -1.4375F, -1.75F, 0.0F, -1.75F, _
                                                                "", "", "", _
                                                                "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", oCompSettings)

            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDesc, sPartNumber, "Wood Part", sExtFrameEleType, 0.0F, oCompSettings, oVSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructions)

            'Put the Interior Stop against the wall
            sExtFrameEleType = "Interior Stop"
            ' The stop's horizontal offset is fixed at -1.765625 (-1 49/64) and its vertical
            ' offset at -2.0625 (-2 1/16). fHeightFrac is reset to 0 so that an unmatched
            ' sSymbolName leaves the height at zero rather than the previous segment's value.
            sPartNumber = ""
            fHeightFrac = 0
            fOffsetVertFrac = -2.0625
            fOffsetHorizFrac = -1.765625
            sDesc = CSSharedFunctions.BOM_CreatePartDescription(sExtFrameEleType, sInteriorSpecies, "", sCurrentSegOrient, False)
            ' "Traditional" sets a height of -2.59375 (-2 19/32) and part 7104 when the finish
            ' type is "S", otherwise 7119. "Cosmopolitan" sets -3.015625 (-3 1/64) and part 7105
            ' or 7126. Any finish type other than exactly "S", "SS" included, takes the second
            ' number.
            If sSymbolName = "Traditional" Then
               fHeightFrac = -2.59375
               If sFinishType = "S" Then
                  sPartNumber = "7104"
               Else
                  sPartNumber = "7119"
               End If
            ElseIf sSymbolName = "Cosmopolitan" Then
               fHeightFrac = -3.015625
               If sFinishType = "S" Then
                  sPartNumber = "7105"
               Else
                  sPartNumber = "7126"
               End If

            End If

            ' The adapter is checked first, so "Field" wins when both flags are set, and no flag
            ' instruction is added when neither is set. Because the list is shared, this flag is
            ' appended again for every segment.
            If oIsMullAdapter Then
               oInstructions.Add(New MultilevelBomInstruction("Flag for Mull", "Field"))
            ElseIf oIsSashMull Then
               oInstructions.Add(New MultilevelBomInstruction("Flag for Mull", "Factory"))
            End If

            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies))
            ' The stop is interior only, so its exterior species is sent as "-" and its color is
            ' the interior color alone.
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColor))
            ' fHeightFrac fills two of the offset slots and the stop's horizontal and vertical
            ' offsets fill two others. Unlike the jamb, no string codes are passed.
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, _
                                               fOffsetHorizFrac, fHeightFrac, fOffsetVertFrac, fHeightFrac, _
                                                 "", "", "", _
                                                 "", "", "", "", "", "", "", "", "", "", "", oCompSettings)

            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDesc, sPartNumber, "Wood Part", sExtFrameEleType, 0.0F, oCompSettings, oVSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructions)

            'Interior Frame Weatherstrip B5068 not used for Aluminum to Aluminum or Wood to Wood
            If Not (sFinishType = "S" Or sFinishType = "SS") Then
               ' The weatherstrip is made only when the finish type is neither "S" nor "SS". Every
               ' orientation uses part B5068, and only the element type name changes. An
               ' orientation other than the four listed keeps the generic "Interior Frame
               ' Weatherstrip" name.
               sPartNumber = "B5068"
               sExtFrameEleType = "Interior Frame Weatherstrip"
               If sCurrentSegOrient = "Head" Then
                  sExtFrameEleType = "Head Interior Frame Weatherstrip"

               ElseIf sCurrentSegOrient = "Sill" Then
                  sExtFrameEleType = "Sill Interior Frame Weatherstrip"
               ElseIf sCurrentSegOrient = "LeftSide" Then
                  sExtFrameEleType = "Left Interior Frame Weatherstrip"
               ElseIf sCurrentSegOrient = "RightSide" Then
                  sExtFrameEleType = "Right Interior Frame Weatherstrip"
               End If
               sDesc = CSSharedFunctions.BOM_CreatePartDescription(sExtFrameEleType, "", "", sCurrentSegOrient, False)

               oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
               oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Frame Weatherstrip"))
               ' All four offsets are -2.21875 (-2 7/32), so the weatherstrip is placed the same
               ' way on every segment.
               CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, _
                                                                  -2.21875F, -2.21875F, -2.21875F, -2.21875F, _
                                                                  "", "", "", _
                                                                  "", "", "", _
                                                                  "", "", "", "", "", "", "", "", oCompSettings)

               ' Part type "Weatherstrip" separates this part from the "Wood Part" jamb and stop
               ' made for the same segment.
               CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDesc, sPartNumber, "Weatherstrip", sExtFrameEleType, 0.0F, oCompSettings, oVSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructions)
            End If
            '----------------------------------------------------------------------------------------------------------------------
            '   end of Jambs
            '----------------------------------------------------------------------------------------------------------------------
         Else
            ' This is a Door Bottom Sill part
            sDoorSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")

            ' The Door Sill answer is read from the wrapping once for each exterior door sill
            ' segment. Only exactly "Bronze" adds parts. Any other answer, including the empty
            ' default, leaves this segment with no parts at all, since the jamb, stop and
            ' weatherstrip branch was skipped.
            If sDoorSill = "Bronze" Then
               'Anodized Exterior Sill
               sPartNumber = "7211"
               ' Five sill parts follow. Each is tagged Parent Assembly "Sill" and uses the same
               ' "SL" code pattern, and only the last two carry nonzero offsets.
               sExtFrameEleType = "Interior Sill Cover"

               'Get description and add instructions
               sDesc = CSSharedFunctions.BOM_CreatePartDescription(sExtFrameEleType, "", "", sCurrentSegOrient, False)
               oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
               ' This Color instruction stays in the shared list, so the four sill parts that
               ' follow receive it as well.
               oInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColor))
               CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, _
                                                                   0.0F, 0.0F, 0.0F, 0.0F, _
                                                                   "", "", "", _
                                                                   "", "", "", _
                                                                   "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)

               CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDesc, sPartNumber, "Wood Part", sExtFrameEleType, 0.0F, oCompSettings, oVSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructions)
               'Fiberglass Weatherboard
               sExtPartNumber = "6865000"
               ' The extrusion part numbers go in sExtPartNumber and the others in sPartNumber.
               ' The two variables simply alternate, and each is passed straight to CreatePart.
               sExtFrameEleType = "Fiberglass Sill Base Extrusion"
               sDesc = CSSharedFunctions.BOM_CreatePartDescription(sExtFrameEleType, "", "", sCurrentSegOrient, False)
               oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
               CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, _
                                                                  0.0F, 0.0F, 0.0F, 0.0F, _
                                                                  "", "", "", _
                                                                  "", "", "", _
                                                                  "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
               CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDesc, sExtPartNumber, "Fiberglass Extrusion", sExtFrameEleType, 0.0F, oCompSettings, oVSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructions)

               'Add a part to show the number of estimated breaks needed to make the exterior brake formed cover
               sPartNumber = "PE021"
               ' Part type "In House Bronze Part" separates this count part from the bought
               ' "Bronze Extrusion" parts below.
               sExtFrameEleType = "Brake Formed Exterior Bronze Sill Cover"
               sDesc = CSSharedFunctions.BOM_CreatePartDescription(sExtFrameEleType, "", "", sCurrentSegOrient, False)
               oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
               CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, _
                                                                   0.0F, 0.0F, 0.0F, 0.0F, _
                                                                   "", "", "", _
                                                                   "", "", "", _
                                                                   "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
               CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDesc, sPartNumber, "In House Bronze Part", sExtFrameEleType, 0.0F, oCompSettings, oVSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructions)

               'Bronze Drip Cap
               sExtPartNumber = "6850064"
               sExtFrameEleType = "Bronze Sill Cover"
               sDesc = CSSharedFunctions.BOM_CreatePartDescription(sExtFrameEleType, "", "", sCurrentSegOrient, False)
               oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
               ' The bronze sill cover is offset -1.75 (-1 3/4) in two slots.
               CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, _
                                                                   0.0F, -1.75F, 0.0F, -1.75F, _
                                                                   "", "", "", _
                                                                   "", "", "", _
                                                                   "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
               CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDesc, sExtPartNumber, "Bronze Extrusion", sExtFrameEleType, 0.0F, oCompSettings, oVSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructions)

               sExtPartNumber = "6850063"
               sExtFrameEleType = "Bronze Sill Drip"
               sDesc = CSSharedFunctions.BOM_CreatePartDescription(sExtFrameEleType, "", "", sCurrentSegOrient, False)
               oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
               ' The drip is offset -2.0625 (-2 1/16), which is 0.3125 (5/16) beyond the sill
               ' cover above.
               CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, _
                                                                   0.0F, -2.0625F, 0.0F, -2.0625F, _
                                                                   "", "", "", _
                                                                   "", "", "", _
                                                                   "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
               CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDesc, sExtPartNumber, "Bronze Extrusion", sExtFrameEleType, 0.0F, oCompSettings, oVSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructions)
            Else
               'Do not add an exterior sill detail
            End If
         End If

      Next

      ' Sorting after the loop means the final part order comes from the parts list's sort, not
      ' from the order in which segments and parts were created.
      oAssembly.Parts.Sort()
   End Sub

End Class
