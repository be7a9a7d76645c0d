Imports WeltaRia.VSAPKLibrary
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    '**********************************************************************************************************
    'The following is a database set up guide for the BOM Part Definitions ONLY for this Rule.....
    'NOTE:  There may be other changes needed to the BOM Part Definitions for Products that use this Rule but
    'you will need to refer to Rule 1030 (or Rule 1026 if you are using this rule as a shared rule) in conjunction
    'with this one to get the complete database changes needed as there may be different information in those rules
    '
    'For Vinyl (no Trim Instructions mapped):
    '------------------------------------------------------------------   
    'Assembly Definitions: "Sash - Bottom" -> map each of the PartDefs
    'Part Definitions: "SashPart" -> require the parts to be mapped as above, set the SashPart Def's GeoBomPartID = "SashPart"
    'Part Definitions: "SashCheckRail" -> require the parts to be mapped as above, set the SashPart Def's
    'GeoBomPartID = "SashCheckRail"
    'Part Definitions: "SashMeetingStiles" -> require the parts to be mapped as above, set the SashPart Def's
    'GeoBomPartID = "SashMeetingStile<Active/Inactive>"
    '------------------------------------------------------------------ 
    '------------------------------------------------------------------ 
    'Part Definitions: "HeadFrame", "LeftSideFrame", etc.. -> require the parts to be mapped as above, set the Frame
    'Part Def's GeoBomPartID = "Frame"
    'Part Definitions: "GlazingBeadTop", "GlazingBeadBottom", "GlazingBeadRightSide", or "GlazingBeadLeftSide" ->
    'require the parts to be mapped, set the GlazingBead Part Defs GeoBomPartID = "GlazingBead"
    '------------------------------------------------------------------ 
    '**********************************************************************************************************

    Private Function VinylGetCompSettings_Frame(ByRef oWindow As AWindow, _
                                                 ByVal strAssemblyDescription As String, _
                                                 ByVal strPartDescription As String) As CompSettings


        ' Builds frame part thickness and offset settings from table "239". Non-frame parts return
        ' a CompSettings with only its defaults.
        Dim sWindowTypeCode As String
        Dim sProdCode As String
        Dim bIsDoubleHung As Boolean
        Dim bIsSlider As Boolean
        Dim sCodePath As String
        Dim sPerformance As String
        Dim sFrameHead As String
        Dim sFrameSill As String
        Dim sFrameLeftSide As String
        Dim sFrameRightSide As String
        Dim sLookupName As String
        Dim sGeoBomAssembly As String
        Dim sGeoBomPart As String
        Dim bIsRadiusHead As Boolean
        Dim sReverseOp As String
        Dim oOffsets As OffsetSettings
        Dim oSLSash As Window
        Dim oSRSash As Window

        'Set up intances for methods that require them
        Dim oCompSettings As New CompSettings

        'Set up variables used in this subroutine 
        sProdCode = oWindow.ProductType.ToString
        sWindowTypeCode = oWindow.SeriesName.ToString
        sCodePath = CustomString("ReturnWindowProductName", Nothing, oWindow)

        'Set up Sash Type booleans
        bIsDoubleHung = CC_IsDoubleHung(oWindow)
        bIsSlider = CC_IsSingleSlider(oWindow)

        'Set up current value for Performance Question
        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

        'Set up search string for the PKBase (576) table based on Series and the Frame Supplier DB
        sLookupName = oWindow.SeriesName.ToString & "-" & sCodePath

        'Check if the window is a Radius Head
        bIsRadiusHead = CC_IsRadiusHead(oWindow)

        'Determine if the Performance setting is something other than the standard vinyl products and if
        'this is a glazing bead instruction listing
        If sPerformance.Contains("Energy Performance") And strPartDescription.Contains("GlazingBead") Then
            ' Only glazing bead parts get the suffix, e.g. "Latitude Series-Single Hung" becomes
            ' "Latitude Series-Single Hung-EP".
            sLookupName = sLookupName & "-EP"
        End If

        'Set up search parameter for the PK Spec table
        sGeoBomAssembly = strAssemblyDescription
        sGeoBomPart = strPartDescription

        sFrameHead = "0"
        sFrameSill = "0"
        sFrameLeftSide = "0"
        sFrameRightSide = "0"

        'If Frame Parts
        If InStr(strPartDescription, "Frame") > 0 Then

            ' Offsets start at zero. Only the sill cover and door filler branch below sets side
            ' offsets.
            oCompSettings.HeadO = CSng(0)
            oCompSettings.LeftSideO = CSng(0)
            oCompSettings.RightSideO = CSng(0)
            oCompSettings.SillO = CSng(0)

            ' Each side is a separate key in table "239", e.g. part "HeadFrame" looks up
            ' "HeadFrame-Head", "HeadFrame-LeftSide" and so on.
            sFrameHead = PK_LookupAttribute(oWindow, "239", sLookupName, sGeoBomAssembly, sGeoBomPart & "-Head")
            sFrameLeftSide = PK_LookupAttribute(oWindow, "239", sLookupName, sGeoBomAssembly, sGeoBomPart & "-LeftSide")
            sFrameRightSide = PK_LookupAttribute(oWindow, "239", sLookupName, sGeoBomAssembly, sGeoBomPart & "-RightSide")
            sFrameSill = PK_LookupAttribute(oWindow, "239", sLookupName, sGeoBomAssembly, sGeoBomPart & "-Sill")

            ' Non-numeric or empty lookup results leave that thickness at the CompSettings
            ' default.
            If IsNumeric(sFrameHead) Then
                oCompSettings.HeadT = CSng(sFrameHead)
            End If
            If IsNumeric(sFrameLeftSide) Then
                oCompSettings.LeftSideT = CSng(sFrameLeftSide)
            End If
            If IsNumeric(sFrameRightSide) Then
                oCompSettings.RightSideT = CSng(sFrameRightSide)
            End If
            If IsNumeric(sFrameSill) Then
                oCompSettings.SillT = CSng(sFrameSill)
            End If

            ' Every frame part gets the "No" members for all shape extension settings, whatever
            ' the window shape.
            oCompSettings.RectHead = CCInfo.NoExtHead

            oCompSettings.RectSill = CCInfo.NoExtSill

            oCompSettings.RadExtEyeSide = CCInfo.NoExtEyeSide

            oCompSettings.RadEyeSill = CCInfo.NoEyeSill

            oCompSettings.RadQEyeTSide = CCInfo.NoQEyeTSide

            oCompSettings.RadGothicHead = CCInfo.NoGothicHead


            oCompSettings.PolyTrapSSide = CCInfo.NoTrapSSide

            oCompSettings.PolyTrapTSide = CCInfo.NoTrapTSide

            oCompSettings.PolyClipHead = CCInfo.NoClipHead

            oCompSettings.PolyPointHead = CCInfo.NoPointHead
            oCompSettings.PolyPointSill = CCInfo.NoPointSill

            'If Windquest/Picture Sling Window and is frame sill cover part type
            If sWindowTypeCode = "Windquest Series" And bIsSlider And strPartDescription = "FrameSillCover" _
            Or sProdCode = "DoubleSlidingDoor" And (strPartDescription = "FixedPanelFrameAdapter" Or strPartDescription = "FixedPanelFrameFiller" Or strPartDescription = "FixedPanelWoodFrameFiller") Then

                'Get Reverse Operation Answer
                sReverseOp = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True, "")

                'Set up the offsets
                If sReverseOp = "No" Then
                    ' SubUnits item 0 is treated as the left sash. Only the exact answer "No"
                    ' picks it.
                    oSLSash = CType(CType(oWindow.SubUnits, WindowList).Item(0), Window)
                    oOffsets = GetFrametoGlassOffsets(oWindow, oSLSash, "Sash - Left")
                Else
                    ' Any answer other than "No", including the empty default, uses item 1 as the
                    ' right sash, so SubUnits must hold at least two entries here.
                    oSRSash = CType(CType(oWindow.SubUnits, WindowList).Item(1), Window)
                    oOffsets = GetFrametoGlassOffsets(oWindow, oSRSash, "Sash - Right")
                End If

                'Set the offset amounts
                oCompSettings.LeftSideO = CSng(oOffsets.LeftSideOffset)
                ' Only the side offsets come from the sash. Head and sill offsets stay at the 0
                ' set above.
                oCompSettings.RightSideO = CSng(oOffsets.RightSideOffset)

                'Get the thickness amounts unique
                sFrameLeftSide = PK_LookupAttribute(oWindow, "239", sLookupName, sGeoBomAssembly, _
                                                    sGeoBomPart & "-LeftSide")
                sFrameRightSide = PK_LookupAttribute(oWindow, "239", sLookupName, sGeoBomAssembly, _
                                                     sGeoBomPart & "-RightSide")

                If IsNumeric(sFrameLeftSide) Then
                    oCompSettings.LeftSideT = CSng(sFrameLeftSide)
                End If
                If IsNumeric(sFrameRightSide) Then
                    oCompSettings.RightSideT = CSng(sFrameRightSide)
                End If

            End If

        End If

        'Return the structure
        Return oCompSettings

    End Function

    ''' <summary>
    ''' Builds sash and glazing bead settings from the parent window's answers. Other part types
    ''' return defaults only.
    ''' </summary>
    Private Function VinylGetCompSettings_Glass(ByRef oGlass As AWindow, _
                                                 ByVal strAssemblyDescription As String, _
                                                 ByVal strPartDescription As String) As CompSettings


        Dim sProdCode As String
        Dim sWindowTypeCode As String
        Dim bIsDoubleHung As Boolean
        Dim bIsImpact As Boolean
        Dim sCodePath As String
        Dim sPerformance As String
        Dim sGlassThick As String
        Dim sFrameHead As String
        Dim sFrameSill As String
        Dim sFrameLeftSide As String
        Dim sFrameRightSide As String
        Dim sLookupName As String
        Dim sGeoBomAssembly As String
        Dim sGeoBomPart As String
        Dim sGlassType As String
        Dim sAdd As String
        Dim sSplit As String
        Dim sSashSplit As String
        Dim bIsReplacement As Boolean

        'Set up intances for methods that require them
        Dim oCompSettings As New CompSettings


        'Set up variables used in this subroutine 
        sProdCode = oGlass.ParentWindow.ProductType.ToString
        sWindowTypeCode = oGlass.ParentWindow.SeriesName.ToString
        sCodePath = CustomString("ReturnWindowProductName", Nothing, oGlass.ParentWindow)

        'Set up Sash Type booleans
        bIsDoubleHung = CC_IsDoubleHung(oGlass.ParentWindow)
        bIsImpact = CC_IsImpact(oGlass.ParentWindow)

        'Set up current value for Performance Question
        sPerformance = GetQuestionCurrentBackEndValue(oGlass.ParentWindow, "Performance", "Performance", True, "")

        sGlassThick = GetQuestionCurrentBackEndValue(oGlass.ParentWindow, "Glass", "Glass Thickness", True, "")

        'Set up search string for the PKBase (576) table based on Series and the Frame Supplier DB
        sLookupName = oGlass.ParentWindow.SeriesName.ToString & "-" & sCodePath

        ' Same rule as the frame settings: only glazing bead parts get the "-EP" lookup name.
        If sPerformance.Contains("Energy Performance") And strPartDescription.Contains("GlazingBead") Then
            sLookupName = sLookupName & "-EP"
        End If

        'Set up search parameter for the PK Spec table
        sAdd = ""

        If strPartDescription.StartsWith("GlazingBead") And bIsImpact Then
            'Determine the Glass Type
            sGlassType = GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Type", True, "")
            If sGlassType.StartsWith("Lami46") Then
                sAdd = "-Lami46"
            End If
        End If

        sSplit = ""

        'Determine if the window is single glazed
        If sGlassThick = "Single Glazed" And _
        oGlass.ParentWindow.SeriesName = "Latitude Series" _
        And strPartDescription.Contains("GlazingBead") Then
            Select Case sCodePath
                Case "Single Hung", "Single Slider", "Picture Sliders", "Single Hung Transom", "Single Hung Studio"
                    sSplit = "-SingleGlazed"

                    'If this is a Picture Slider
                    If sCodePath = "Picture Sliders" Then
                        sSashSplit = ""

                        ' If the Sash Split dimension or its answer is missing, the suffix stays
                        ' "-SingleGlazed".
                        If Not oGlass.ParentWindow.Dimensions("Sash Split") Is Nothing Then
                            If Not oGlass.ParentWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing Then
                                sSashSplit = oGlass.ParentWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.ToString

                                If sSashSplit = "1/4 - 1/2 - 1/4" Then
                                    sSplit = sSplit & "-1/4"
                                End If
                            End If
                        End If
                    End If
            End Select
        End If

        ' Suffixes are appended in a fixed order. Example: "Sash - Left" for a Latitude single
        ' glazed Picture Sliders with a 1/4 - 1/2 - 1/4 split gives "Sash -
        ' Left-SingleGlazed-1/4".
        sGeoBomAssembly = strAssemblyDescription & sAdd & sSplit
        sGeoBomPart = strPartDescription

        sFrameHead = "0"
        sFrameSill = "0"
        sFrameLeftSide = "0"
        sFrameRightSide = "0"


        'If Sash or Glazing Bead
        If strPartDescription.Contains("Sash") Or strPartDescription.Contains("GlazingBead") Then

            oCompSettings.HeadO = CSng(0)
            oCompSettings.SillO = CSng(0)
            oCompSettings.LeftSideO = CSng(0)
            oCompSettings.RightSideO = CSng(0)

            ' Lookup runs unless the part is a glazing bead on a shape other than wtRadiusRight.
            ' The ElseIf below is the exact complement, so one branch always runs and the initial
            ' "0" values are always overwritten.
            If Not (Not oGlass.Shape = WindowTypes.wtRadiusRight And strPartDescription.Contains("GlazingBead")) Then
                sFrameHead = PK_LookupAttribute(oGlass.ParentWindow, "239", sLookupName, sGeoBomAssembly, sGeoBomPart & "-Head")
                sFrameLeftSide = PK_LookupAttribute(oGlass.ParentWindow, "239", sLookupName, sGeoBomAssembly, sGeoBomPart & "-LeftSide")
                sFrameRightSide = PK_LookupAttribute(oGlass.ParentWindow, "239", sLookupName, sGeoBomAssembly, sGeoBomPart & "-RightSide")
                sFrameSill = PK_LookupAttribute(oGlass.ParentWindow, "239", sLookupName, sGeoBomAssembly, sGeoBomPart & "-Sill")
            ElseIf Not oGlass.Shape = WindowTypes.wtRadiusRight And strPartDescription.Contains("GlazingBead") Then
                ' Non-radius glazing bead gets the same fixed thickness on all four sides instead
                ' of a table value. The number is stored as text and parsed back by CSng below.
                sFrameHead = 0.71875
                sFrameLeftSide = 0.71875
                sFrameRightSide = 0.71875
                sFrameSill = 0.71875
            End If

            If IsNumeric(sFrameHead) Then
                oCompSettings.HeadT = CSng(sFrameHead)
            End If
            If IsNumeric(sFrameLeftSide) Then
                oCompSettings.LeftSideT = CSng(sFrameLeftSide)
            End If
            If IsNumeric(sFrameRightSide) Then
                oCompSettings.RightSideT = CSng(sFrameRightSide)
            End If
            If IsNumeric(sFrameSill) Then
                oCompSettings.SillT = CSng(sFrameSill)
            End If

            bIsReplacement = False

            If sWindowTypeCode = "Latitude Series" And bIsDoubleHung Then
                bIsReplacement = True
            Else
                bIsReplacement = False
            End If

            'If Sash or  Glazing Bead
            If strPartDescription.Contains("GlazingBead") And bIsReplacement = True Then

            ElseIf strPartDescription.Contains("Sash") Then

                oCompSettings.RectHead = CCInfo.NoExtHead

                oCompSettings.RectSill = CCInfo.NoExtSill

            End If

            oCompSettings.RadExtEyeSide = CCInfo.NoExtEyeSide

            oCompSettings.RadEyeSill = CCInfo.NoEyeSill

            oCompSettings.RadQEyeTSide = CCInfo.NoQEyeTSide

            oCompSettings.RadGothicHead = CCInfo.NoGothicHead


            oCompSettings.PolyTrapSSide = CCInfo.NoTrapSSide

            oCompSettings.PolyTrapTSide = CCInfo.NoTrapTSide

            oCompSettings.PolyClipHead = CCInfo.NoClipHead

            oCompSettings.PolyPointHead = CCInfo.NoPointHead
            oCompSettings.PolyPointSill = CCInfo.NoPointSill


        End If

        'Return the structure
        Return oCompSettings

    End Function

    ''' <summary>
    ''' Maps a part type and orientation to the GeoBom part ID. Sash parts become check rail or
    ''' meeting stile IDs only for vinyl units.
    ''' </summary>
    Private Function VinylGetPartIDLookupDesc(ByVal owindow As AWindow, _
                                              ByVal strPartTypeDescription As String, _
                                              ByVal Orientaion As String, _
                                              ByVal strAssemblyDescription As String) As String

        Dim bIsSingleSlider As Boolean
        Dim bIsPictureSlider As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim sProductName As String
        Dim sReverseOp As String
        Dim bIsVinyl As Boolean
        Dim sResult As String = ""

        'Determine the Window Type
        sProductName = CustomString("ReturnWindowProductName", Nothing, owindow)

        'Set up Sash Type booleans
        bIsSingleSlider = CC_IsSingleSlider(owindow)
        bIsPictureSlider = CC_IsPictureSlider(owindow)
        bIsDoubleSlider = CC_IsDoubleSlider(owindow)
        bIsTripleSlider = CC_IsTripleSlider(owindow)
        bIsVinyl = CC_IsVinyl(owindow)

        'Get Reverse Operation
        sReverseOp = GetQuestionCurrentBackEndValue(owindow, "Unit", "Reverse Operation", True, "")

        ' Unknown part types return an empty string.
        Select Case strPartTypeDescription

            Case "SashPart"
                sResult = "SashPart"

                Select Case Orientaion
                    Case "Head"
                        ' Check rail on the head only for a bottom sash of vinyl double or single
                        ' hung. The product name contains a literal quote, written as "" in the
                        ' string.
                        If bIsVinyl And (sProductName = "Double Hung" Or sProductName = "Single Hung" Or sProductName = "Double Hung-Replacement : 3 1/4"" Frame") And strAssemblyDescription = "Sash - Bottom" Then
                            sResult = "SashCheckRail"
                        End If
                    Case "Sill"
                        ' Check rail on the sill only for a top sash of vinyl double hung; single
                        ' hung is not listed.
                        If bIsVinyl And (sProductName = "Double Hung" Or sProductName = "Double Hung-Replacement : 3 1/4"" Frame") And strAssemblyDescription = "Sash - Top" Then
                            sResult = "SashCheckRail"
                        End If
                    Case "LeftSide"
                        ' Single and double sliders depend on Reverse Operation. Only "Yes" and
                        ' "No" change the result; any other answer keeps "SashPart". Slider flags
                        ' are tested before picture and triple, so the first match wins.
                        If bIsVinyl And (bIsSingleSlider Or bIsDoubleSlider) Then

                            If sReverseOp = "No" And strAssemblyDescription = "Sash - Right" Then
                                sResult = "SashMeetingStileInactive"
                            ElseIf sReverseOp = "Yes" And strAssemblyDescription = "Sash - Right" Then
                                sResult = "SashMeetingStileActive"
                            End If
                        ElseIf bIsVinyl And (bIsPictureSlider Or bIsTripleSlider) Then
                            If strAssemblyDescription = "Sash - Right" Then
                                sResult = "SashMeetingStileActive"
                            ElseIf strAssemblyDescription = "Sash - Center" Then
                                sResult = "SashMeetingStileInactive"
                            End If

                        End If

                    Case "RightSide"
                        If bIsVinyl And (bIsSingleSlider Or bIsDoubleSlider) Then
                            If sReverseOp = "No" And strAssemblyDescription = "Sash - Left" Then
                                sResult = "SashMeetingStileActive"

                            ElseIf sReverseOp = "Yes" And strAssemblyDescription = "Sash - Left" Then
                                sResult = "SashMeetingStileInactive"
                            End If
                        ElseIf bIsVinyl And (bIsPictureSlider Or bIsTripleSlider) Then
                            If strAssemblyDescription = "Sash - Left" Then
                                sResult = "SashMeetingStileActive"

                            ElseIf strAssemblyDescription = "Sash - Center" Then
                                sResult = "SashMeetingStileInactive"
                            End If
                        End If

                End Select
            Case "Frame"
                sResult = "Frame"
            Case "GlazingBead"
                sResult = "GlazingBead"
        End Select

        Return sResult
    End Function

    ''' <summary>
    ''' Adds formula, orientation, profile, coating, laminate and rounding instructions to a part.
    ''' The order matters because later steps read instructions added earlier.
    ''' </summary>
    Private Sub VinylPopulateGeoBomInstructionValues(ByVal oWindow As AWindow, ByVal oPart As TormeVex.MultilevelBomPart, _
     ByVal oAssembly As TormeVex.MultilevelBom, ByVal segment As CompSegment)

        'get a list of sub assembly that need instructions calculated
        Dim oInstructionLst As List(Of CSSharedFunctions.GeoBomInstruction) = CSSharedFunctions.BOM_GetGeoBomPartInstructions(oPart)

        'for each sub assembly instruction item
        Dim sFormulaResult As String
        For Each geoBomInstruction As CSSharedFunctions.GeoBomInstruction In oInstructionLst

            'invoke the anonymous method created to get the value (passing in the appropriate segment)
            sFormulaResult = geoBomInstruction.Formula.Invoke(segment)

            ' A result of Nothing or the exact text "0" adds no instruction; "0.0" would still be
            ' added. Cut Angle is also dropped on wtRadiusRight windows.
            If Not sFormulaResult Is Nothing AndAlso ((sFormulaResult IsNot String.Empty) AndAlso Not _
                (sFormulaResult = "0") AndAlso Not (geoBomInstruction.Name.Contains("Cut Angle") And oWindow.Shape = WindowTypes.wtRadiusRight)) Then
                '^for radius window's cut length calculated above we dont include the cut angle instruction

                'add the instruction to the part
                AddBomPartInstruction(oPart, oAssembly, geoBomInstruction.Name, geoBomInstruction.DefaultValue)
                ' The part is added with the default value first, then overwritten with the
                ' formula result.
                oPart.Instructions(geoBomInstruction.Name).Value = sFormulaResult

                'add the fractional cut length instruction
                If geoBomInstruction.Name = "Cut Length" And IsNumeric(oPart.Instructions(geoBomInstruction.Name).Value) Then
                    AddBomFractionalInstruction(oPart, oAssembly, "Cut Length (Fractional Inches)", oPart.Instructions(geoBomInstruction.Name).Value)
                End If

            End If

        Next

        'add the orientation instruction
        AddPartOrientaionInstruction(oPart, segment)

        'adjust cutlengths for saw complications if necessary
        AdjustCutLengthsForNotchSaw(oWindow, oPart)

        'add the original profile instruction back in since it is used for the Part ID
        AddBomPartInstruction(oPart, oAssembly, "Profile", VinylGetPartInstructionInfo(oWindow, _
                                                        oPart, oAssembly, "Profile"))

        'add the original part length instruction back in since it is used for the Part ID
        AddBomPartInstruction(oPart, oAssembly, "Part Length", VinylGetPartInstructionInfo(oWindow, _
                                                       oPart, oAssembly, "Part Length"))

        ''add the original color instruction back
        AddBomPartInstruction(oPart, oAssembly, "Color", VinylGetPartInstructionInfo(oWindow, _
                                                        oPart, oAssembly, "Color"))

        'add the original quantity instruction back
        AddBomPartInstruction(oPart, oAssembly, "Quantity", VinylGetPartInstructionInfo(oWindow, _
                                                          oPart, oAssembly, "Quantity"))

        'add exterior coating instruction
        Dim sIntAns As String
        Dim sLaminateIntColorAns As String

        ' Glazing Bead does NOT need to be painted for the 'Windquest Series'
        If Not (oPart.Description.Contains("Glazing Bead") And oWindow.SeriesName = "Windquest Series") _
        And GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating", True, "") <> "No" Then
            AddBomPartInstruction(oPart, oAssembly, "Exterior Coating Color", _
                                                           VinylGetPartInstructionInfo(oWindow, oPart, oAssembly, "Exterior Coating Color"))
        End If

        ''Set up the Laminate

        sIntAns = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
        sLaminateIntColorAns = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True, "")

        'Determine the part id - this drives the "base" part description and various name/label fields
        oPart.ID = VinylGetPartInstructionInfo(oWindow, oPart, oAssembly, "Part Code")

        'Check if a Laminate is needed
        If VinylCheckforLaminatedParts(oPart.Instructions("Profile").Value, "215") And sIntAns = "Interior Laminate" Then
            'Exclude Stock Components
            If Not oPart.Description.Contains("Frame Sill Track") And Not oPart.Description.Contains("Frame Filler Exterior") And Not (oPart.Description.Contains("Frame Filler Interior") And sLaminateIntColorAns = "White Ash Laminate") Then
                If oPart.ID.EndsWith("0C") Or _
                oPart.ID.EndsWith("0D") Or _
                oPart.ID.EndsWith("0L") Or _
                oPart.ID.EndsWith("0W") Then

                    ''add laminate color instruction
                    AddBomPartInstruction(oPart, oAssembly, "Interior Color", _
                                                                   VinylGetPartInstructionInfo(oWindow, oPart, oAssembly, "Interior Laminate"))

                End If
            End If

        End If

        ''handle the glazing bead rounding instructions
        Dim dCutLength As Single
        Dim sOrientation As String

        If oPart.Description.Contains("Glazing Bead") Then
            'get the cut length value of this part
            dCutLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
            dCutLength = Round(dCutLength, 0.0625, GeneralMath.RoundDirection.Up)

            'add a Rounded value in to the part
            AddNewPartInstruction(oPart, "Cut Length (Rounded)", _
                              CStr(dCutLength))

            sOrientation = GetInstructionValues(oPart.Instructions("Part Orientation"))

            ' Orientations other than Horizontal and Vertical pass through unabbreviated.
            Select Case sOrientation
                Case "Horizontal"
                    sOrientation = "H"
                Case "Vertical"
                    sOrientation = "V"
            End Select

            AddNewPartInstruction(oPart, "Orientation Abbreviation", sOrientation)

        End If

        'Handle situations where ODP needs to be calculated
        If Not oPart.Instructions("Part Length") Is Nothing And Not oPart.Instructions("Cut Length") Is Nothing Then

            If IsNumeric(oPart.Instructions("Part Length").Value) And IsNumeric(oPart.Instructions("Cut Length").Value) Then
                oPart.Value = VinylGetPartInstructionInfo(oWindow, oPart, oAssembly, "Part Value")
            End If

        End If

    End Sub

End Class
'Page Break

'VB .NET rule end
