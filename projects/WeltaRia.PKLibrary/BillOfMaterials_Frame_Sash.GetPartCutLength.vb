' Computes bill-of-materials values for a window's frame and sash parts from attribute lookup
' tables and configurator answers. GetPartLength first resolves a profile code through
' GetPartProfile (group 214). For most profiles it reads one stock length from group 215. For
' profile 6100 it calls GetPartCutLength, which adds a group 213 offset to a box or glass
' dimension, and then picks the shortest group 215 stock length that covers that cut.
' CalculatePartValue turns a part's Quantity, Cut Length and Part Length instructions into a
' fractional quantity, and GetSashWeights estimates top or bottom sash weight from glass area and
' series-specific formulas.
Imports System.Math
Imports TormeVex
Imports ZALDETIA.Wex
Imports ZALDETIA.WindowClasses
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
	Inherits VSAPKLibrary

#Region "*** Manually Maintained Functions of the PK Library ***"

#Region "    *** PartCutLength & PartProfile & support functions ***"
       ''' <summary>
       ''' Returns a cut length as text. A base dimension, named by the first comma entry of the
       ''' group 213 Attr3 value, is added to an offset that PK_LookupAttribute finds by
       ''' series-product, part description and a variant key built below. Returns "0" when the
       ''' offset lookup comes back empty. The function declares no return type, so callers such as
       ''' GetPartLength convert the result themselves.
       ''' </summary>
       Private Function GetPartCutLength(ByRef oWindow As Window, ByVal FunctionName As String, ByVal strPartDescription As String, ByVal strAssemblyDescription As String)
           Dim IDXPartTable As String = "0" : Dim PartCutLength As String = "0"
           Dim strLookupTable As String, strRetrieveValue As String, strSeriesProduct As String
           Dim strHardwareTable As String, arrHardwareTable() As String
           Dim strHardwareDescription As String, intAddSubOffset As Single = 0, intBaseLength As Single
           Dim blnDoubleHung, blnSingleHung, blnTripleSlider, blnPictureSlider, blnDoubleSlider, blnSlidingDoor As Boolean
           Dim strProductName, strProductTree As String, blnOneWide, blnThreeWide, blnFourWide, blnTwoWide As Boolean
           Dim intWidth, intHeight, intPartWidth, intPartHeight As Single
           Dim strSeriesName As String, strSashClass As String, strModel As String, strHinging As String
           blnDoubleHung = CC_IsDoubleHung(oWindow) : blnSingleHung = CC_IsSingleHung(oWindow)
           blnTripleSlider = CC_IsTripleSlider(oWindow) : blnPictureSlider = CC_IsPictureSlider(oWindow) : blnDoubleSlider = CC_IsDoubleSlider(oWindow)
           strProductName = CustomString("ReturnWindowProductName", Nothing, oWindow)
           blnSlidingDoor = CC_IsSlidingDoor(oWindow)
           blnOneWide = CC_IsOneWide(oWindow) : blnTwoWide = CC_IsTwoWide(oWindow) : blnThreeWide = CC_IsThreeWide(oWindow) : blnFourWide = CC_IsFourWide(oWindow)

           strProductTree = CustomString("ReturnProductTreeName", Nothing, oWindow)

           intWidth = oWindow.Width : intHeight = oWindow.Height : intPartWidth = 0 : intPartHeight = 0

           ' Picks which glass pane supplies GlassWidth and GlassHeight. Outer or single sashes
           ' and the frame use pane 0, and later panes depend on unit type. Any description not
           ' matched here leaves both part dimensions at 0.
           Select Case strAssemblyDescription
               Case "Sash", "Sash - Left", "Sash - Top", "Frame"
                   intPartWidth = oWindow.Glass(0).Width : intPartHeight = oWindow.Glass(0).Height
               Case "Sash - Bottom", "Sash - Right", "Sash - Center", "Sash - Center/Left", "Sash - Center/Right"
                   ' Triple and picture sliders are tested before sliding doors, so a unit flagged
                   ' as both takes the slider branch. For sliders only Center (pane 1) and Right
                   ' (pane 2) are mapped; Bottom, Center/Left and Center/Right leave the part size
                   ' at 0.
                   If blnTripleSlider = False And blnPictureSlider = False And blnSlidingDoor = False Then
                       intPartWidth = oWindow.Glass(1).Width : intPartHeight = oWindow.Glass(1).Height
                   ElseIf blnTripleSlider = True Or blnPictureSlider = True Then
                       If strAssemblyDescription = "Sash - Center" Then
                           intPartWidth = oWindow.Glass(1).Width : intPartHeight = oWindow.Glass(1).Height
                       ElseIf strAssemblyDescription = "Sash - Right" Then
                           intPartWidth = oWindow.Glass(2).Width : intPartHeight = oWindow.Glass(2).Height
                       End If
                   ElseIf blnSlidingDoor = True Then
                       ' For sliding doors, Right is pane 1 in a two-wide unit, pane 2 in a
                       ' three-wide unit and pane 3 otherwise, e.g. four-wide. The inner panels
                       ' Center/Left and Center/Right are panes 1 and 2.
                       If strAssemblyDescription = "Sash - Center/Left" Or (strAssemblyDescription = "Sash - Right" And blnTwoWide = True) Then
                           intPartWidth = oWindow.Glass(1).Width : intPartHeight = oWindow.Glass(1).Height
                       ElseIf strAssemblyDescription = "Sash - Center/Right" Or (strAssemblyDescription = "Sash - Right" And blnThreeWide = True) Then
                           intPartWidth = oWindow.Glass(2).Width : intPartHeight = oWindow.Glass(2).Height
                       ElseIf strAssemblyDescription = "Sash - Right" Then
                           intPartWidth = oWindow.Glass(3).Width : intPartHeight = oWindow.Glass(3).Height
                       End If
                   End If
           End Select
           strSeriesName = oWindow.SeriesName.ToString()
           ' These answers select variant keys below: Performance drives the -Hipro suffix, Model
           ' drives the Rplcmt suffix, and Hinging (AF or FA) decides the interlock role.
           strSashClass = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
           strModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
           strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
           strSeriesProduct = strSeriesName & "-" & strProductName
           strHardwareDescription = strPartDescription
           PartCutLength = "-"
           intBaseLength = 0
           strRetrieveValue = "-"

           ' Quotes in the series-product and part names are doubled so they stay inside the SQL
           ' string literals. Attr3 holds a comma list whose first entry names the base dimension,
           ' and the whole value is the default variant key for the offset lookup.
           strLookupTable = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 213" & _
                           " AND Attr1 = '" & Replace(strSeriesName & "-" & strProductName, "'", "''") & "'" & _
                           " AND Attr2 = '" & Replace(strPartDescription, "'", "''") & "'"
           strRetrieveValue = DataLookupAttr(strLookupTable, "Attr3")
           ' E.g. an Attr3 of "BoxWidth,X" yields strHardwareTable "BoxWidth" and keeps
           ' "BoxWidth,X" as the key.
           arrHardwareTable = Split(strRetrieveValue, ",")
           strHardwareTable = Trim(arrHardwareTable(0))
           PartCutLength = strRetrieveValue

           ' For "Sash GB" parts the key gains "Rplcmt" for the replacement-frame model, added
           ' only if it is not already present. It then gains "-Hipro" for either high-performance
           ' class, e.g. "BoxWidth" becomes "BoxWidthRplcmt-Hipro".
           If strPartDescription.Contains("Sash GB") Then
               If strModel = "Replacement : 3 1/4"" Frame" And (PartCutLength.Contains("Rplcmt") = False) Then PartCutLength &= "Rplcmt"
               If strSashClass = "High Performance" Or strSashClass = "High Performance - Not Rated" Then
                   PartCutLength &= "-Hipro"
               End If
           End If


           ' Interlock parts on sliding doors replace the key with the base dimension plus
           ' ",Active" or ",Fixed". In two-wide units AF makes the left panel active and FA the
           ' right one. In four-wide units the center panels are Active and the outer ones Fixed.
           ' Three-wide units and all other cases keep the unmodified Attr3 key.
           If blnSlidingDoor And _
                   (strPartDescription = "Sash Interlock" Or strPartDescription = "Sash Interlock Top" Or strPartDescription = "Sash Interlock Bottom") Then
               If blnTwoWide And strAssemblyDescription = "Sash - Left" And strHinging = "AF" Then
                   PartCutLength = strHardwareTable & ",Active"
               ElseIf blnTwoWide And strAssemblyDescription = "Sash - Left" And strHinging = "FA" Then
                   PartCutLength = strHardwareTable & ",Fixed"
               ElseIf blnTwoWide And strAssemblyDescription = "Sash - Right" And strHinging = "FA" Then
                   PartCutLength = strHardwareTable & ",Active"
               ElseIf blnTwoWide And strAssemblyDescription = "Sash - Right" And strHinging = "AF" Then
                   PartCutLength = strHardwareTable & ",Fixed"
               ElseIf blnFourWide And (strAssemblyDescription = "Sash - Center/Left" Or strAssemblyDescription = "Sash - Center/Right") Then
                   PartCutLength = strHardwareTable & ",Active"
               ElseIf blnFourWide And (strAssemblyDescription = "Sash - Left" Or strAssemblyDescription = "Sash - Right") Then
                   PartCutLength = strHardwareTable & ",Fixed"
               End If
           End If

           ' Double-hung rail re-bar uses a key of "GlassWidth," plus the assembly, e.g.
           ' "GlassWidth,Sash - Top", which overrides any earlier key. The base dimension still
           ' comes from the first Attr3 entry.
           If blnDoubleHung = True And strPartDescription = "Sash Rail Re-Bar" Then
               PartCutLength = "GlassWidth," & strAssemblyDescription
           End If
           ' A non-empty offset must convert with CSng; a non-numeric value raises a conversion
           ' error.
           strLookupTable = PK_LookupAttribute(oWindow, "213", strSeriesProduct, strHardwareDescription, PartCutLength)
           If strLookupTable = "" Then Return "0"
           intAddSubOffset = CSng(strLookupTable)

           ' The base is the whole-unit width or height, or the pane size chosen above. Any other
           ' first entry leaves the base at 0, so the result is the offset alone.
           If strHardwareTable = "BoxWidth" Then
               intBaseLength = intWidth
           ElseIf strHardwareTable = "BoxHeight" Then
               intBaseLength = intHeight
           ElseIf strHardwareTable = "GlassWidth" Then
               intBaseLength = intPartWidth
           ElseIf strHardwareTable = "GlassHeight" Then
               intBaseLength = intPartHeight
           End If

           ' E.g. BoxWidth with a 36-wide window and an offset of -1.5 gives "34.5".
           IDXPartTable = CStr(intBaseLength + intAddSubOffset)
           Return IDXPartTable

       End Function


	''' <summary>
	''' Returns the profile code from group 214, keyed by series-product and part description with
	''' "-" as the third key, or "0" when nothing matches. GetPartLength uses this code to choose
	''' how stock length is found.
	''' </summary>
	Private Function GetPartProfile(ByRef oWindow As Window, ByVal FunctionName As String, ByVal strPartDescription As String, ByVal strAssemblyDescription As String)
		Dim PartProfile As String = "-"
		Dim strHardwareDescription As String, strAddSubOffset As String
		Dim strRetrieveValue As String
		Dim strHardwareTable As String
		Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
		Dim strLookupTable As String, strRetrieveValue1 As String, strRetrieveValue2 As String, strRetrieveValue3 As String
		Dim blnDoubleHung As Boolean, blnSingleHung As Boolean, blnTripleSlider As Boolean, blnDoubleSlider As Boolean, blnPictureSlider As Boolean
		blnDoubleHung = CC_IsDoubleHung(oWindow) : blnSingleHung = CC_IsSingleHung(oWindow) : blnTripleSlider = CC_IsTripleSlider(oWindow)
		blnDoubleSlider = CC_IsDoubleSlider(oWindow) : blnPictureSlider = CC_IsPictureSlider(oWindow)

		Dim strSeriesName As String, strProductTree As String, strProductName As String = ""
		' The product name starts from the product type, unlike the ReturnWindowProductName used
		' in GetPartCutLength. Picture sliders become "PictureSlider", and trees naming Transom,
		' Studio or Picture use the tree name itself, so group 214 rows must carry these names.
		strProductName = oWindow.ProductType.ToString
		strProductTree = CustomString("ReturnProductTreeName", Nothing, oWindow)
		If blnPictureSlider = True Then
			strProductName = "PictureSlider"
		ElseIf (strProductTree.Contains("Transom") Or strProductTree.Contains("Studio") Or strProductTree.Contains("Picture")) Then
			strProductName = strProductTree
		End If
		strSeriesName = oWindow.SeriesName.ToString

		' Primary Prepasted Lookup
		strRetrieveValue1 = strSeriesName & "-" & strProductName
		strRetrieveValue2 = strPartDescription
		strRetrieveValue3 = "-"
		PartProfile = PK_LookupAttribute(oWindow, "214", strRetrieveValue1, strRetrieveValue2, strRetrieveValue3)
		If PartProfile = "" Then PartProfile = "0"
		Return PartProfile
	End Function
	''' <summary>
	''' Returns the stock part length as text for frame, sash, Jmblnr, mull cover, balance cover and
	''' rail filler parts; any other description returns "0". Profile 6100 gets a best fit against
	''' the computed cut length, and other profiles take a single group 215 value.
	''' </summary>
	Private Function GetPartLength(ByRef oWindow As Window, ByVal FunctionName As String, ByVal strPartDescription As String, ByVal strAssemblyDescription As String)
		Dim strPartLength As String = "0"
		Dim strPartProfile As String, strCutLength As String

		strPartProfile = GetPartProfile(oWindow, FunctionName, strPartDescription, strAssemblyDescription)
		Dim LatSash As Boolean = False
		Select Case strPartProfile
			Case "6100"
				LatSash = True
		End Select

		If strPartDescription.StartsWith("Frame") Or strPartDescription.StartsWith("Sash") Or strPartDescription.StartsWith("Jmblnr") _
															 Or strPartDescription.Contains("Mull Cover") Or strPartDescription.Contains("Balance Cover") _
															 Or strPartDescription.Contains("Rail Filler") Then
			If LatSash = False Then
				' Reads a single group 215 Attr2 value for the profile, including profile "0" when
				' GetPartProfile found nothing. The result is returned without conversion.
				strCutLength = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & strPartProfile & "'"
				strPartLength = DataLookupAttr(strCutLength, "Attr2")
			ElseIf LatSash = True Then

				' The text result of GetPartCutLength converts to Single here.
				Dim ProfileCutLength As Single = GetPartCutLength(oWindow, FunctionName, strPartDescription, strAssemblyDescription)
				' 999 is the starting ceiling, and it is also the answer when no stock length
				' reaches the cut length.
				Dim BestFitProfileLength As Single = 999
				Dim GroupID As String = "215"
				strCutLength = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = " & GroupID & _
							   " AND Attr1 = '" & strPartProfile & "'"
				Dim AttrDS As DataTable = Nothing : FillAttributeDataset(strCutLength, AttrDS)

				' Keeps the shortest stock length that is not below the cut length. E.g. a cut of
				' 70.5 with rows 72, 96 and 144 yields 72; a cut of 150 with the same rows yields
				' 999. Because And does not short-circuit, both CSng conversions run, and a
				' non-numeric Attr2 raises a conversion error.
				For Each row As DataRow In AttrDS.Rows
					Dim PartLength As String = " "

					If row IsNot Nothing Then 'determines min part length
						PartLength = CStr(row("Attr2"))
						If CSng(PartLength) >= ProfileCutLength And CSng(PartLength) < BestFitProfileLength Then BestFitProfileLength = CSng(PartLength)
					End If

				Next row

				strPartLength = CStr(BestFitProfileLength)
			End If
		End If

		Return strPartLength
	End Function
#End Region


#Region "    *** CalculatePieces & support functions ***"

	''' <summary>
	''' Converts a part's quantity into the share of stock it uses: Quantity × Cut Length / Part
	''' Length. Returns "0" if any of the three instructions is missing or non-numeric.
	''' </summary>
	Private Function CalculatePartValue(oPart As CommonLibrary.MultilevelBomPart) As String
           ' Taken from CC to calculate part quantity rather than reference a lookup table

           Dim PartCutLength As String
           Dim strPartCutLength As String
           Dim strCutLength As String, spPartQuantity As Single, spPartLength As Single, spCutLength As Single
           Dim strPartQuantity As String, strPartLength As String

		' The presence checks must come first, because the numeric test reads .Value from each
		' instruction.
		If oPart.Instructions("Part Length") Is Nothing Or _
		 oPart.Instructions("Cut Length") Is Nothing Or _
		 oPart.Instructions("Quantity") Is Nothing Then Return "0"

           If Not (IsNumeric(oPart.Instructions("Part Length").Value) And _
            IsNumeric(oPart.Instructions("Cut Length").Value) And _
            IsNumeric(oPart.Instructions("Quantity").Value)) Then Return "0"

           PartCutLength = "0" : spPartQuantity = 0

           spPartQuantity = CSng(oPart.Instructions("Quantity").Value)
           spCutLength = CSng(oPart.Instructions("Cut Length").Value)
           spPartLength = CSng(oPart.Instructions("Part Length").Value)

           ' E.g. quantity 2, cut 48 and part length 192 give 0.5. A zero Part Length raises no
           ' error under Single division; it gives a non-finite value, which CStr turns into text.
           spPartQuantity = (spCutLength / spPartLength) * spPartQuantity
           PartCutLength = CStr(spPartQuantity)

           Return PartCutLength

       End Function
#End Region

#Region "      *** Sash Weights ***"
       ''' <summary>
       ''' Returns an estimated weight for "Top Sash Weight" or "Bottom Sash Weight" as glass weight
       ''' plus sash frame weight. Any other function name, an unexpected sub-unit name, or a series
       ''' other than Latitude or Windquest returns 0.
       ''' </summary>
       Private Function GetSashWeights(ByVal oWindow As Window, ByVal strFunctionName As String) As Single
           Dim strSeriesName As String = oWindow.SeriesName.ToString()
           Dim strGlass As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
           ' When Glass is "Other", the Other Glass answer is used for the Therma and HK Lowe 270
           ' tests.
           If strGlass = "Other" Then
               strGlass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Other Glass", True, "")
           End If
           Dim strNeatCoating As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Preserve / Neat+ Coating", True, "")
           Dim strSashClass As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
           Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
           Dim blnReplacement As Boolean = If(strHinging = "Replacement : 3 1/4"" Frame", True, False)
           Dim blnDoubleHung, blnSingleHung, blnTripleSlider, blnDoubleSlider, blnPictureSlider As Boolean
           Dim strProductName As String, strProductTree As String
           blnDoubleHung = CC_IsDoubleHung(oWindow) : blnSingleHung = CC_IsSingleHung(oWindow) : blnTripleSlider = CC_IsTripleSlider(oWindow)
           blnDoubleSlider = CC_IsDoubleSlider(oWindow) : blnPictureSlider = CC_IsPictureSlider(oWindow)
           strProductName = oWindow.ProductType.ToString
           strProductTree = CustomString("ReturnProductTreeName", Nothing, oWindow)
           If blnPictureSlider = True Then
               strProductName = "PictureSlider"
           ElseIf (strProductTree.Contains("Transom") Or strProductTree.Contains("Studio") Or strProductTree.Contains("Picture")) Then
               strProductName = strProductTree
           End If
           Dim intPartArea As Single, PartWidth As Single, PartHeight As Single
           Dim SashWeight As Single, GlassWeight As Single
           Dim windowWidth As Single, windowHeight As Single, strGlassType As String
           Dim strTempered As String
           Dim strPrivacy As String, blnTempered As Boolean, blnPrivacy As Boolean, blnObscure As Boolean, blnSpacer As Boolean
           windowWidth = oWindow.Width : windowHeight = oWindow.Height
           ' Top reads sub-unit 0 and bottom reads sub-unit 1; each returns 0 unless that sub-unit
           ' carries the expected name.
           Select Case strFunctionName
               Case "Top Sash Weight"
                   If oWindow.SubUnits(0).SubUnitName <> "Upper Glass" Then Return 0

                   PartWidth = oWindow.SubUnits(0).Width
                   PartHeight = oWindow.SubUnits(0).Height
                   ' Area is width × height / 144, e.g. 30 × 48 gives 10, and it selects the glass
                   ' weight tier.
                   intPartArea = PartWidth * PartHeight / 144

                   strGlassType = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Glass Type", True, "")
                   strTempered = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Tempered", True, "")
                   blnTempered = strTempered.Contains("Yes")
                   strPrivacy = GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Obscure / Opaque Glass", True, "")

                   ' Latitude glass rate is chosen by the first matching tier:
                   ' laminated-and-tempered or Therma above area 24 at 5.85; laminated or Therma
                   ' above 15 up to 24 at 4.05; tempered, Pattern 62, obscure pattern or any area
                   ' above 9 at 3.26; else 2.44. E.g. plain glass of area 10 gives 32.6, and of
                   ' area 8 gives 19.52 unless the next test matches.
                   If strSeriesName = "Latitude Series" Then
                       If ((strGlassType.Contains("Laminated") And strTempered = "Yes") Or strGlass.Contains("Therma")) And intPartArea > 24 Then
                           GlassWeight = intPartArea * 5.85
                       ElseIf (strGlassType.Contains("Laminated") Or strGlass.Contains("Therma")) And intPartArea > 15 And intPartArea <= 24 Then
                           GlassWeight = intPartArea * 4.05
                       ElseIf strTempered = "Yes" Or strGlassType = "Pattern 62" Or strPrivacy = "Pattern (Obscure)" Or intPartArea > 9 Then
                           GlassWeight = intPartArea * 3.26
                       ElseIf (strGlass.Contains("HK Lowe 270") And strNeatCoating = "Glass Preserve with Neat+ Coating" Or strGlass.Contains("Therma")) And intPartArea < 15 Then
                           GlassWeight = intPartArea * 3.26
                       Else
                           GlassWeight = intPartArea * 2.44
                       End If

                       ' Sash frame weight grows with width plus height; e.g. standard performance
                       ' at 30 by 24 gives 58.5 × 0.056 + 29.5 × 0.02 = 3.866. Any other
                       ' performance class leaves SashWeight at 0.
                       If strSashClass = "Standard Performance" Then
                           SashWeight = ((PartWidth + PartHeight + 4.5) * 0.056) _
                                   + ((PartWidth - 0.5) * 0.02)
                       ElseIf strSashClass = "High Performance" Or strSashClass = "High Performance - Not Rated" Then
                           SashWeight = ((PartWidth + PartHeight + 4.5) * 0.059) _
                                   + ((PartHeight + 0.25) * 0.1264) _
                                   + ((PartWidth + 2.063) * 0.0496)
                       End If
                   ElseIf strSeriesName = "Windquest Series" Then
                       ' Windquest uses the 5.24 rate for Impact or Hurricane Zone classes, and
                       ' the glass weight is passed through GeneralMath.Round with 0.01 and
                       ' Nearest.
                       If strSashClass.StartsWith("Impact") Or strSashClass.Contains("Hurricane Zone") Then
                           GlassWeight = GeneralMath.Round(intPartArea * 5.24, 0.01F, GeneralMath.RoundDirection.Nearest)
                       Else
                           GlassWeight = GeneralMath.Round(intPartArea * 3.2, 0.01F, GeneralMath.RoundDirection.Nearest)
                       End If

                       ' The Windquest top sash weight uses the whole window's width and half its
                       ' height, not the sub-unit size. It sums member lengths times per-length
                       ' rates and is then passed to GeneralMath.Round with 0 and Up.
                       SashWeight = (windowWidth - 3.799 + 0.25) * 1 * 0.024501666666666665
                       SashWeight = SashWeight + (windowHeight / 2 - 0.75 + 0.25) * 2 * 0.024501666666666665
                       SashWeight = SashWeight + (windowWidth - 3.799 + 0.25) * 1 * 0.0269475
                       SashWeight = SashWeight + (windowWidth - 5.374) * 1 * 0.006491666666666667
                       SashWeight = SashWeight + (windowHeight / 2 - 3.687) * 2 * 0.006491666666666667
                       SashWeight = SashWeight + (windowWidth - 5.374) * 1 * 0.008554166666666667
                       SashWeight = SashWeight + (windowWidth - 4.193) * 2 * 0.032298737
                       SashWeight = SashWeight + (windowHeight - 2.472) / 2 * 2 * 0.032298737
                       SashWeight = GeneralMath.Round(SashWeight, 0, GeneralMath.RoundDirection.Up)

                   End If
                   GetSashWeights = GlassWeight + SashWeight

               Case "Bottom Sash Weight"
                   If oWindow.SubUnits(1).SubUnitName <> "Lower Glass" Then Return 0
                   PartWidth = oWindow.SubUnits(1).Width
                   PartHeight = oWindow.SubUnits(1).Height

                   intPartArea = PartWidth * PartHeight / 144

                   strGlassType = GetQuestionCurrentBackEndValue(oWindow.SubUnits(1), "Glass", "Glass Type", True, "")

                   strTempered = GetQuestionCurrentBackEndValue(oWindow.SubUnits(1), "Glass", "Tempered", True, "")
                   strPrivacy = GetQuestionCurrentBackEndValue(oWindow.SubUnits(1), "Glass", "Obscure / Opaque Glass", True, "")

                   If strSeriesName = "Latitude Series" Then
                       If ((strGlassType.Contains("Laminated") And strTempered = "Yes") Or strGlass.Contains("Therma")) And intPartArea > 24 Then
                           GlassWeight = intPartArea * 5.85
                       ElseIf (strGlassType.Contains("Laminated") Or strGlass.Contains("Therma")) And intPartArea > 15 And intPartArea <= 24 Then
                           GlassWeight = intPartArea * 4.05
                       ElseIf strTempered = "Yes" Or strGlassType = "Pattern 62" Or strPrivacy = "Pattern (Obscure)" Or intPartArea > 9 Then
                           GlassWeight = intPartArea * 3.26
                       ElseIf (strGlass.Contains("HK Lowe 270") And strNeatCoating = "Glass Preserve with Neat+ Coating" Or strGlass.Contains("Therma")) And intPartArea < 15 Then
                           GlassWeight = intPartArea * 3.26
                       Else
                           GlassWeight = intPartArea * 2.44
                       End If

                       ' Bottom Latitude sash weight also depends on double- versus single-hung; a
                       ' unit that is neither gets glass weight only.
                       If strSashClass = "Standard Performance" And blnDoubleHung Then
                           SashWeight = ((PartWidth + PartHeight + 4.5) * 0.056) _
                                   + ((PartWidth - 0.5) * 0.02)
                       ElseIf strSashClass = "Standard Performance" And blnSingleHung Then
                           SashWeight = ((PartWidth + PartHeight + 4.5) * 0.04) _
                                   + ((PartWidth - 0.5) * 0.02)
                       ElseIf (strSashClass = "High Performance" Or strSashClass = "High Performance - Not Rated") And blnDoubleHung Then
                           SashWeight = ((PartWidth + PartHeight + 4.5) * 0.059) _
                                   + ((PartHeight + 0.25) * 0.1264) _
                                   + ((PartWidth + 2.063) * 0.0496)
                       ElseIf (strSashClass = "High Performance" Or strSashClass = "High Performance - Not Rated") And blnSingleHung Then
                           SashWeight = ((PartWidth + PartHeight + 4.5) * 0.0416) _
                                   + ((PartHeight + 0.25) * 0.1264) _
                                   + ((PartWidth + 2.063) * 0.0496)
                       End If
                   ElseIf strSeriesName = "Windquest Series" Then
                       ' Windquest bottom glass area is recomputed from the window size. E.g. a 36
                       ' by 60 double-hung gives 31.512 × 27.3305 / 144 ≈ 5.98, or about 19.50 of
                       ' non-impact glass. A unit that is neither double- nor single-hung keeps
                       ' the sub-unit area.
                       If blnDoubleHung Then
                           intPartArea = (windowWidth - 4.488) * ((windowHeight - 5.339) / 2) / 144
                       ElseIf blnSingleHung Then
                           intPartArea = (windowWidth - 4.488) * ((windowHeight - 4.75) / 2) / 144
                       End If

                       If strSashClass.StartsWith("Impact") Or strSashClass.Contains("Hurricane Zone") Then
                           GlassWeight = intPartArea * 5.24
                       Else
                           GlassWeight = intPartArea * 3.26
                       End If
                       ' Double- and single-hung units return here with the sum of glass and sash,
                       ' passed through GeneralMath.Round with 1 and Up.
                       If blnDoubleHung = True Then
                           SashWeight = (windowWidth - 2.677) * 1 * 0.024501666666666665
                           SashWeight = SashWeight + (windowHeight / 2 - 0.75 + 0.25) * 2 * 0.024501666666666665
                           SashWeight = SashWeight + (windowWidth - 2.677 + 0.25) * 1 * 0.02883166666666667
                           SashWeight = SashWeight + (windowWidth - 4.252) * 1 * 0.006491666666666667
                           SashWeight = SashWeight + (windowHeight / 2 - 3.687) * 2 * 0.006491666666666667
                           SashWeight = SashWeight + (windowWidth - 4.252) * 1 * 0.008554166666666667
                           SashWeight = SashWeight + (windowWidth - 3.071) * 1 * 0.032298737
                           SashWeight = SashWeight + (windowWidth - 3.071) * 1 * 0.032689899
                           SashWeight = SashWeight + (windowHeight - 2.472) / 2 * 2 * 0.032298737
                           SashWeight = GeneralMath.Round(GlassWeight + SashWeight, 1, GeneralMath.RoundDirection.Up)
                           Return SashWeight

                       ElseIf blnSingleHung = True Then
                           SashWeight = (windowWidth - 2.677) * 0.024501666666666665
                           SashWeight = SashWeight + (windowHeight / 2 - 0.563 + 0.25) * 2 * 0.024501666666666665
                           SashWeight = SashWeight + (windowWidth - 2.677 + 0.25) * 0.02883166666666667
                           SashWeight = SashWeight + (windowWidth - 4.252) * 0.006491666666666667
                           SashWeight = SashWeight + (windowHeight / 2 - 3.413) * 2 * 0.006491666666666667
                           SashWeight = SashWeight + (windowWidth - 4.252) * 0.008554166666666667
                           SashWeight = SashWeight + (windowWidth - 3.071) * 0.03229873741299204
                           SashWeight = SashWeight + (windowHeight - 2.188) / 2 * 2 * 0.03229873741299204
                           SashWeight = SashWeight + (windowWidth - 3.071) * 0.032689898592734155
                           SashWeight = GeneralMath.Round(GlassWeight + SashWeight, 1, GeneralMath.RoundDirection.Up)
                           Return SashWeight

                       End If
                   End If

                   ' Only Latitude units, Windquest units that are neither double- nor single-hung
                   ' (glass only), and other series (0) reach this line.
                   GetSashWeights = GlassWeight + SashWeight

           End Select

           ' For an unmatched function name the implicit return variable is never set, so 0 is
           ' returned.
           Return GetSashWeights

       End Function
#End Region

#End Region

End Class
