' Builds the sub-assemblies of one window's multilevel bill of materials and attaches them to that
' window's "Unit" BOM entry. The product name picks which candidate assemblies (frame, sashes,
' panels, screens, astragals, kits and others) are tried. Each candidate is kept only when
' ValidateAssembly returns True, and kept candidates are gathered in a local list in creation
' order. A second pass over that list adds a "Screen" part to screen assemblies where finish rules
' allow. It also tags frames of common-frame products with their frame group before moving every
' kept assembly under the Unit BOM, and a last pass runs the product-grouping instruction on each
' of them.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.PKLibrary
Imports ZALDETIA.UserLibrary
Imports ZALDETIA.Interface.CSharp
Imports PARADIGM_BASE_CLASS = WeltaRia.Window
Partial Public Class BillOfMaterials
	Inherits GeneratedScript_BillOfMaterials

#Region " BOM Method "
	''' <summary>
	''' Expects oWindow.MultiLevelBOM to be populated already, because the Unit entry found there is
	''' the parent that every kept assembly is added to; CreateGlassAssemblies and
	''' CreateStormWindowCombinationAssemblies are called partway through and see the list as it
	''' stands at that moment.
	''' </summary>
	Private Sub CreateWindowBOMAssemblies(ByVal oWindow As AWindow)

		' The product name chosen here, possibly renamed below, is both the Select Case key and
		' the name handed to every ValidateAssembly call, so validation rules are looked up under
		' the remapped name.
		Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
		' Serves as the loop variable of both product-grouping loops, the one on the early-exit
		' path and the one at the end.
		Dim current As MultilevelBom = Nothing
		Dim bIsOtherShape As Boolean = CSSharedFunctions.CC_IsOtherShape(oWindow)
		' Read once before the loops; it decides whether Frame assemblies take the frame-group
		' path in the attach loop instead of being added to the Unit BOM directly.
		Dim bIsCommonFrameProduct As Boolean = CSSharedFunctions.CC_IsCommonFrameProduct(oWindow)
		Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
		' Collects only the assemblies that passed validation, in the order they were created;
		' that order is the order they are screened, tagged and added to UnitBOM later.
		Dim m_lBOM As New MultilevelBomList
		Dim Assembly As MultilevelBom
		' Stays Nothing unless an entry named exactly "Unit" exists; every assembly built below is
		' attached to this object.
		Dim UnitBOM As MultilevelBom = Nothing
		'Find unit level BOM
		For i As Integer = 0 To oWindow.MultiLevelBOM.Count - 1
			' The loop does not stop at the first match, so when several entries are named "Unit"
			' the last one is used.
			If oWindow.MultiLevelBOM(i).Name = "Unit" Then UnitBOM = oWindow.MultiLevelBOM(i)
		Next

		' Without a Unit parent nothing can be attached, so the method only applies the
		' product-grouping instruction to the entries already present and returns; no candidates
		' and no Job Box are built on this path.
		If UnitBOM Is Nothing Then

			'ProductGrouping
			For Each current In oWindow.MultiLevelBOM
				AddIsSubUnitIncludedAssemblyInstruction(oWindow, current)

			Next current
			Exit Sub
		End If

		' Sliding doors of these two series are renamed so they reach the patio case further down
		' instead of the generic sliding-door case; for example series "Forgent Series" with
		' "DoubleSlidingDoor" becomes "Forgent Sliding Patio". Doors of any other series keep
		' their original name.
		If (oWindow.SeriesName = "Forgent Series") AndAlso ((sProductName = "Sliding Door") Or (sProductName = "SingleSlidingDoor") Or (sProductName = "DoubleSlidingDoor") Or (sProductName = "TripleSlidingDoor") Or (sProductName = "QuadSlidingDoor")) Then
			sProductName = "Forgent Sliding Patio"
		ElseIf (oWindow.SeriesName = "Teutonic Series") AndAlso ((sProductName = "Sliding Door") Or (sProductName = "SingleSlidingDoor") Or (sProductName = "DoubleSlidingDoor") Or (sProductName = "TripleSlidingDoor") Or (sProductName = "QuadSlidingDoor")) Then
			sProductName = "Teutonic Sliding Patio"
		End If

		' The first Case whose list contains the name is the one that runs. A name that matches no
		' Case adds no assemblies here, but execution still reaches the Job Box step after End
		' Select.
		Select Case sProductName
			Case "Screen"
				' Every candidate is created with a quantity of 1 and named the same as the
				' assembly name passed to ValidateAssembly; a candidate that fails validation is
				' simply discarded and never reaches UnitBOM.
				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If


			' Single-sash swing and tilt products try one frame, one sash and one screen.
			Case "Casement", "Awnings", "Inswing Casement", "Tilt-Turn", _
				  "Basement", "Hopper"
				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If

				Dim BOMSash As New MultilevelBom("Sash", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSash, "Sash") Then
					m_lBOM.Add(BOMSash)
				End If

				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If

			Case "Casement/Awning Corner Units"
				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If

			' Direct-set products try only a frame. Leaving the Select on a failed frame does not
			' skip the Job Box step, which runs after End Select either way.
			Case "Direct Set", "Direct Set Corner Units", "Double Hung Direct Set", "Casement/Awning Direct Set"
				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				Else
					Exit Select
				End If

			' Hung and sash-kit products try separate top and bottom sashes plus jambliner, storm
			' combination and accessory pack assemblies.
			Case "Double Hung", "Single Hung", "Pocket Window", "Sash Kits", "Double Hung-Replacement : 3 1/4"" Frame"
				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If

				Dim BOMSashTop As New MultilevelBom("Sash - Top", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashTop, "Sash - Top") Then
					m_lBOM.Add(BOMSashTop)
				End If

				Dim BOMSashBottom As New MultilevelBom("Sash - Bottom", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashBottom, "Sash - Bottom") Then
					m_lBOM.Add(BOMSashBottom)
				End If

				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If

				Dim BOMJBL As New MultilevelBom("Jambliner", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMJBL, "Jambliner") Then
					m_lBOM.Add(BOMJBL)
				End If

				Dim BOMSWC As New MultilevelBom("Storm Window Combination", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSWC, "Storm Window Combination") Then
					m_lBOM.Add(BOMSWC)
					' The storm combination is filled only after it has been validated and added,
					' so the nested assemblies end up on the object already held in the list.
					CreateStormWindowCombinationAssemblies(oWindow, BOMSWC)
				End If


				Dim BOMApack As New MultilevelBom("Accessory Pack", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMApack, "Accessory Pack") Then
					m_lBOM.Add(BOMApack)
				End If


			' Both a single "Screen" and left/right screens are tried here; which of them survive
			' depends only on ValidateAssembly.
			Case "French Casement", "Inswing French Casement"
				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If

				'Sash - Left
				Dim BOMSashLeft As New MultilevelBom("Sash - Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashLeft, "Sash - Left") Then
					m_lBOM.Add(BOMSashLeft)
				End If

				Dim BOMSashRight As New MultilevelBom("Sash - Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashRight, "Sash - Right") Then
					m_lBOM.Add(BOMSashRight)
				End If

				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If

				Dim BOMScreenLeft As New MultilevelBom("Screen - Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenLeft, "Screen - Left") Then
					m_lBOM.Add(BOMScreenLeft)
				End If

				Dim BOMScreenRight As New MultilevelBom("Screen - Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenRight, "Screen - Right") Then
					m_lBOM.Add(BOMScreenRight)
				End If

			Case "Casement/Awning Picture", "Casement/Awning Picture Sash Set", "Casement/Awning Transom", "Double/Single Hung Studio", _
				  "Double/Single Hung Transom", "Double Hung Studio", "Double Hung Studio Sash Set", "Double Hung Transom", _
				  "Single Hung Studio", "Single Hung Transom", "Swinging Door Transom", _
				  "Tilt-Turn Transom", "Tilt-Turn Picture", "Sliding Door Transom", "Double Hung Studio-Replacement : 3 1/4"" Frame", _
				  "Double Hung Transom-Replacement : 3 1/4"" Frame", "Fixed"

				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If

				' The back-end value of this question decides how many sash assemblies are tried;
				' an empty or unrecognised value falls into the single-sash branch.
				Dim sNumSash As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash In Transom Frame", True, "")
				' Evaluates to an empty string when the Unit group or the Profile question is
				' missing, and also when the question exists but is hidden, so a hidden profile
				' never triggers the astragal branches below.
				Dim sConfig As String = If(oWindow.QuestionGroups("Unit") Is Nothing, String.Empty, If(oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing, String.Empty, If(oWindow.QuestionGroups("Unit").Questions("Profile").Visible, oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString(), "")))

				' Any value other than the three multi-sash strings, including an empty string,
				' yields one assembly named "Sash" rather than numbered sashes.
				If sNumSash <> "2 Sash in 1 Frame" And sNumSash <> "3 Sash in 1 Frame" And sNumSash <> "4 Sash in 1 Frame" Then
					Dim BOMSash As New MultilevelBom("Sash", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash, "Sash") Then
						m_lBOM.Add(BOMSash)
					End If
				ElseIf sNumSash = "2 Sash in 1 Frame" Then
					Dim BOMSash1 As New MultilevelBom("Sash 1", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash1, "Sash 1") Then
						m_lBOM.Add(BOMSash1)
					End If

					Dim BOMSash2 As New MultilevelBom("Sash 2", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash2, "Sash 2") Then
						m_lBOM.Add(BOMSash2)
					End If
					' With profile "UID134" or "UID214" one astragal is tried between each pair of
					' adjacent sashes: 2 sashes give Astragal 1, 3 give Astragals 1–2, 4 give
					' Astragals 1–3.
					If sConfig = "UID134" Or sConfig = "UID214" Then
						Dim BOMAstragal1 As New MultilevelBom("Astragal 1", 1.0F)
						If ValidateAssembly(oWindow, sProductName, BOMAstragal1, "Astragal 1") Then
							m_lBOM.Add(BOMAstragal1)
						End If
					End If

				ElseIf sNumSash = "3 Sash in 1 Frame" Then
					Dim BOMSash1 As New MultilevelBom("Sash 1", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash1, "Sash 1") Then
						m_lBOM.Add(BOMSash1)
					End If
					Dim BOMSash2 As New MultilevelBom("Sash 2", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash2, "Sash 2") Then
						m_lBOM.Add(BOMSash2)
					End If
					Dim BOMSash3 As New MultilevelBom("Sash 3", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash3, "Sash 3") Then
						m_lBOM.Add(BOMSash3)
					End If

					If sConfig = "UID134" Or sConfig = "UID214" Then
						Dim BOMAstragal1 As New MultilevelBom("Astragal 1", 1.0F)
						If ValidateAssembly(oWindow, sProductName, BOMAstragal1, "Astragal 1") Then
							m_lBOM.Add(BOMAstragal1)
						End If

						Dim BOMAstragal2 As New MultilevelBom("Astragal 2", 1.0F)
						If ValidateAssembly(oWindow, sProductName, BOMAstragal2, "Astragal 2") Then
							m_lBOM.Add(BOMAstragal2)
						End If
					End If

				ElseIf sNumSash = "4 Sash in 1 Frame" Then
					Dim BOMSash1 As New MultilevelBom("Sash 1", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash1, "Sash 1") Then
						m_lBOM.Add(BOMSash1)
					End If
					Dim BOMSash2 As New MultilevelBom("Sash 2", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash2, "Sash 2") Then
						m_lBOM.Add(BOMSash2)
					End If
					Dim BOMSash3 As New MultilevelBom("Sash 3", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash3, "Sash 3") Then
						m_lBOM.Add(BOMSash3)
					End If
					Dim BOMSash4 As New MultilevelBom("Sash 4", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash4, "Sash 4") Then
						m_lBOM.Add(BOMSash4)
					End If

					If sConfig = "UID134" Or sConfig = "UID214" Then
						Dim BOMAstragal1 As New MultilevelBom("Astragal 1", 1.0F)
						If ValidateAssembly(oWindow, sProductName, BOMAstragal1, "Astragal 1") Then
							m_lBOM.Add(BOMAstragal1)
						End If

						Dim BOMAstragal2 As New MultilevelBom("Astragal 2", 1.0F)
						If ValidateAssembly(oWindow, sProductName, BOMAstragal2, "Astragal 2") Then
							m_lBOM.Add(BOMAstragal2)
						End If

						Dim BOMAstragal3 As New MultilevelBom("Astragal 3", 1.0F)
						If ValidateAssembly(oWindow, sProductName, BOMAstragal3, "Astragal 3") Then
							m_lBOM.Add(BOMAstragal3)
						End If
					End If

				End If
				' Runs after all frame, sash and astragal candidates of this case are in the list,
				' with both the Unit BOM and the local list passed in.
				CreateGlassAssemblies(oWindow, UnitBOM, m_lBOM)


			Case "Double Hung Studio-Replacement : 1 7/16"" Sash"
				Dim BOMSash As New MultilevelBom("Sash", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSash, "Sash") Then
					m_lBOM.Add(BOMSash)
				End If


			' Two-sash sliders try left and right sashes, a screen, a storm combination and the
			' track assembly.
			Case "Sliders", "Double Slider", "Single Slider", "Double Slider-Replacement : 3 1/4"" Frame", "Sliding Window", "Single Sliding Window", "Double Sliding Window"
				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If

				'Sash - Left
				Dim BOMSashLeft As New MultilevelBom("Sash - Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashLeft, "Sash - Left") Then
					m_lBOM.Add(BOMSashLeft)
				End If

				Dim BOMSashRight As New MultilevelBom("Sash - Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashRight, "Sash - Right") Then
					m_lBOM.Add(BOMSashRight)
				End If

				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If


				Dim BOMSWC As New MultilevelBom("Storm Window Combination", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSWC, "Storm Window Combination") Then
					m_lBOM.Add(BOMSWC)
					CreateStormWindowCombinationAssemblies(oWindow, BOMSWC)
				End If

				Dim BOMWindowTracks As New MultilevelBom("Slider Window Tracks", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMWindowTracks, "Slider Window Tracks") Then
					m_lBOM.Add(BOMWindowTracks)
				End If
			' Three-position sliders add a center sash and left/right flanker screens to the
			' two-sash set.
			Case "Triple Sliders", "Picture Sliders", "Triple Sliders-Replacement : 3 1/4"" Frame", "Triple Sliding Window"

				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If

				'Sash - Left
				Dim BOMSashLeft As New MultilevelBom("Sash - Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashLeft, "Sash - Left") Then
					m_lBOM.Add(BOMSashLeft)
				End If

				Dim BOMSashCenter As New MultilevelBom("Sash - Center", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashCenter, "Sash - Center") Then
					m_lBOM.Add(BOMSashCenter)
				End If

				Dim BOMSashRight As New MultilevelBom("Sash - Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashRight, "Sash - Right") Then
					m_lBOM.Add(BOMSashRight)
				End If

				Dim BOMScreenFlankerLeft As New MultilevelBom("Screen - Flanker Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenFlankerLeft, "Screen - Flanker Left") Then
					m_lBOM.Add(BOMScreenFlankerLeft)
				End If

				Dim BOMScreenFlankerRight As New MultilevelBom("Screen - Flanker Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenFlankerRight, "Screen - Flanker Right") Then
					m_lBOM.Add(BOMScreenFlankerRight)
				End If

				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If

				Dim BOMSWC As New MultilevelBom("Storm Window Combination", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSWC, "Storm Window Combination") Then
					m_lBOM.Add(BOMSWC)
					CreateStormWindowCombinationAssemblies(oWindow, BOMSWC)
				End If

				Dim BOMWindowTracks As New MultilevelBom("Slider Window Tracks", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMWindowTracks, "Slider Window Tracks") Then
					m_lBOM.Add(BOMWindowTracks)
				End If

			' Unlike the two- and three-sash slider cases, no storm combination or track assembly
			' is tried here.
			Case "Quad Sliding Window"

				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If
				'Sash - Left
				Dim BOMSashLeft As New MultilevelBom("Sash - Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashLeft, "Sash - Left") Then
					m_lBOM.Add(BOMSashLeft)
				End If

				Dim BOMSashCenterLeft As New MultilevelBom("Sash - Center/Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashCenterLeft, "Sash - Center/Left") Then
					m_lBOM.Add(BOMSashCenterLeft)
				End If

				Dim BOMSashCenterRight As New MultilevelBom("Sash - Center/Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashCenterRight, "Sash - Center/Right") Then
					m_lBOM.Add(BOMSashCenterRight)
				End If

				Dim BOMSashRight As New MultilevelBom("Sash - Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMSashRight, "Sash - Right") Then
					m_lBOM.Add(BOMSashRight)
				End If

				Dim BOMScreenFlankerLeft As New MultilevelBom("Screen - Flanker Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenFlankerLeft, "Screen - Flanker Left") Then
					m_lBOM.Add(BOMScreenFlankerLeft)
				End If

				Dim BOMScreenFlankerRight As New MultilevelBom("Screen - Flanker Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenFlankerRight, "Screen - Flanker Right") Then
					m_lBOM.Add(BOMScreenFlankerRight)
				End If

				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If

			' Reached only by sliding doors whose series was not remapped above.
			Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"

				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If
				Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

				' The hinging value only changes the order in which the two screens are tried: a
				' value containing "FAAFR" tries the astragal screen first, any other value tries
				' the plain screen first. The order carries through to the order of addition under
				' UnitBOM.
				If sHinging.Contains("FAAFR") Then
					Dim BOMScreenLeftAS As New MultilevelBom("Screen - w/Astragal", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMScreenLeftAS, "Screen - w/Astragal") Then
						m_lBOM.Add(BOMScreenLeftAS)
					End If
					Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
						m_lBOM.Add(BOMScreen)
					End If
				Else
					Dim BOMScreenRightAS As New MultilevelBom("Screen", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMScreenRightAS, "Screen") Then
						m_lBOM.Add(BOMScreenRightAS)
					End If
					Dim BOMScreenRight As New MultilevelBom("Screen - w/Astragal", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMScreenRight, "Screen - w/Astragal") Then
						m_lBOM.Add(BOMScreenRight)
					End If
				End If

				Dim BOMScreenFlankerLeft As New MultilevelBom("Screen - Flanker Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenFlankerLeft, "Screen - Flanker Left") Then
					m_lBOM.Add(BOMScreenFlankerLeft)
				End If

				Dim BOMScreenFlankerRight As New MultilevelBom("Screen - Flanker Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenFlankerRight, "Screen - Flanker Right") Then
					m_lBOM.Add(BOMScreenFlankerRight)
				End If

				' Products without stile-and-rail overlap try up to six positional sashes and get
				' no glass call in this case; overlap products try up to four numbered panels and
				' then call CreateGlassAssemblies.
				If CSSharedFunctions.IsStileAndRailOverlapProduct(oWindow) = False Then
					Dim BOMSash As New MultilevelBom("Sash", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSash, "Sash") Then
						m_lBOM.Add(BOMSash)
					End If

					Dim BOMSashLeft As New MultilevelBom("Sash - Left", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSashLeft, "Sash - Left") Then
						m_lBOM.Add(BOMSashLeft)
					End If

					Dim BOMSashCenterLeft As New MultilevelBom("Sash - Center/Left", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSashCenterLeft, "Sash - Center/Left") Then
						m_lBOM.Add(BOMSashCenterLeft)
					End If

					Dim BOMSashCenter As New MultilevelBom("Sash - Center", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSashCenter, "Sash - Center") Then
						m_lBOM.Add(BOMSashCenter)
					End If

					Dim BOMSashCenterRight As New MultilevelBom("Sash - Center/Right", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSashCenterRight, "Sash - Center/Right") Then
						m_lBOM.Add(BOMSashCenterRight)
					End If

					Dim BOMSashRight As New MultilevelBom("Sash - Right", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMSashRight, "Sash - Right") Then
						m_lBOM.Add(BOMSashRight)
					End If
				Else
					Dim BOMPanel1 As New MultilevelBom("Panel 1", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMPanel1, "Panel 1") Then
						m_lBOM.Add(BOMPanel1)
					End If

					Dim BOMPanel2 As New MultilevelBom("Panel 2", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMPanel2, "Panel 2") Then
						m_lBOM.Add(BOMPanel2)
					End If

					Dim BOMPanel3 As New MultilevelBom("Panel 3", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMPanel3, "Panel 3") Then
						m_lBOM.Add(BOMPanel3)
					End If

					Dim BOMPanel4 As New MultilevelBom("Panel 4", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMPanel4, "Panel 4") Then
						m_lBOM.Add(BOMPanel4)
					End If
					CreateGlassAssemblies(oWindow, UnitBOM, m_lBOM)
				End If

				Dim BOMAK As New MultilevelBom("Automation Kit", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMAK, "Automation Kit") Then
					m_lBOM.Add(BOMAK)
				End If

			' Swinging and pivot doors try up to four panels, two screens, three astragals and
			' four construction panels, then the glass assemblies, which therefore see all of
			' these in the list.
			Case "Exterior Swinging Door", "Commercial Swinging Door", "Pivot Door"

				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If
				'Panel 1
				Dim BOMPanel1 As New MultilevelBom("Panel 1", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel1, "Panel 1") Then
					m_lBOM.Add(BOMPanel1)
				End If

				'Panel 2
				Dim BOMPanel2 As New MultilevelBom("Panel 2", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel2, "Panel 2") Then
					m_lBOM.Add(BOMPanel2)
				End If

				'Panel 3
				Dim BOMPanel3 As New MultilevelBom("Panel 3", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel3, "Panel 3") Then
					m_lBOM.Add(BOMPanel3)
				End If

				'Panel 4
				Dim BOMPanel4 As New MultilevelBom("Panel 4", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel4, "Panel 4") Then
					m_lBOM.Add(BOMPanel4)
				End If

				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If

				Dim BOMScreenWAstragal As New MultilevelBom("Screen - w/Astragal", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenWAstragal, "Screen - w/Astragal") Then
					m_lBOM.Add(BOMScreenWAstragal)
				End If

				Dim BOMAstragal1 As New MultilevelBom("Astragal 1", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMAstragal1, "Astragal 1") Then
					m_lBOM.Add(BOMAstragal1)
				End If

				Dim BOMAstragal2 As New MultilevelBom("Astragal 2", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMAstragal2, "Astragal 2") Then
					m_lBOM.Add(BOMAstragal2)
				End If

				Dim BOMAstragal3 As New MultilevelBom("Astragal 3", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMAstragal3, "Astragal 3") Then
					m_lBOM.Add(BOMAstragal3)
				End If

				Dim BOMConstPanel1 As New MultilevelBom("Construction Panel 1", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMConstPanel1, "Construction Panel 1") Then
					m_lBOM.Add(BOMConstPanel1)
				End If

				Dim BOMConstPanel2 As New MultilevelBom("Construction Panel 2", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMConstPanel2, "Construction Panel 2") Then
					m_lBOM.Add(BOMConstPanel2)
				End If

				Dim BOMConstPanel3 As New MultilevelBom("Construction Panel 3", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMConstPanel3, "Construction Panel 3") Then
					m_lBOM.Add(BOMConstPanel3)
				End If

				Dim BOMConstPanel4 As New MultilevelBom("Construction Panel 4", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMConstPanel4, "Construction Panel 4") Then
					m_lBOM.Add(BOMConstPanel4)
				End If

				CreateGlassAssemblies(oWindow, UnitBOM, m_lBOM)

				' "Pivot Door" gets its hardware kit in this branch, after the glass call.
				If sProductName = "Pivot Door" Then
					Dim BOMPivotKit As New MultilevelBom("Pivot Hardware Kit", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMPivotKit, "Pivot Hardware Kit") Then
						m_lBOM.Add(BOMPivotKit)
					End If
				End If

			' Folding and multi-slide products try up to sixteen numbered panels; ValidateAssembly
			' decides how many of them are kept.
			Case "Folding Door", "Folding Window", "Lift and Slide Door", "Multi Slide Door"
				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If

				Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
					m_lBOM.Add(BOMScreen)
				End If

				Dim BOMScreenLeft As New MultilevelBom("Screen - Left", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenLeft, "Screen - Left") Then
					m_lBOM.Add(BOMScreenLeft)
				End If

				Dim BOMScreenRight As New MultilevelBom("Screen - Right", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMScreenRight, "Screen - Right") Then
					m_lBOM.Add(BOMScreenRight)
				End If

				'Panel 1
				Dim BOMPanel1 As New MultilevelBom("Panel 1", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel1, "Panel 1") Then
					m_lBOM.Add(BOMPanel1)
				End If

				'Panel 2
				Dim BOMPanel2 As New MultilevelBom("Panel 2", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel2, "Panel 2") Then
					m_lBOM.Add(BOMPanel2)
				End If

				'Panel 3
				Dim BOMPanel3 As New MultilevelBom("Panel 3", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel3, "Panel 3") Then
					m_lBOM.Add(BOMPanel3)
				End If
				'Panel 4
				Dim BOMPanel4 As New MultilevelBom("Panel 4", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel4, "Panel 4") Then
					m_lBOM.Add(BOMPanel4)
				End If

				'Panel 5
				Dim BOMPanel5 As New MultilevelBom("Panel 5", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel5, "Panel 5") Then
					m_lBOM.Add(BOMPanel5)
				End If
				'Panel 6
				Dim BOMPanel6 As New MultilevelBom("Panel 6", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel6, "Panel 6") Then
					m_lBOM.Add(BOMPanel6)
				End If

				'Panel 7
				Dim BOMPanel7 As New MultilevelBom("Panel 7", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel7, "Panel 7") Then
					m_lBOM.Add(BOMPanel7)
				End If

				'Panel 8
				Dim BOMPanel8 As New MultilevelBom("Panel 8", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel8, "Panel 8") Then
					m_lBOM.Add(BOMPanel8)
				End If
				'Panel 9
				Dim BOMPanel9 As New MultilevelBom("Panel 9", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel9, "Panel 9") Then
					m_lBOM.Add(BOMPanel9)
				End If

				'Panel 10
				Dim BOMPanel10 As New MultilevelBom("Panel 10", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel10, "Panel 10") Then
					m_lBOM.Add(BOMPanel10)
				End If

				'Panel 11
				Dim BOMPanel11 As New MultilevelBom("Panel 11", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel11, "Panel 11") Then
					m_lBOM.Add(BOMPanel11)
				End If
				'Panel 12
				Dim BOMPanel12 As New MultilevelBom("Panel 12", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel12, "Panel 12") Then
					m_lBOM.Add(BOMPanel12)
				End If

				'Panel 13
				Dim BOMPanel13 As New MultilevelBom("Panel 13", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel13, "Panel 13") Then
					m_lBOM.Add(BOMPanel13)
				End If

				'Panel 14
				Dim BOMPanel14 As New MultilevelBom("Panel 14", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel14, "Panel 14") Then
					m_lBOM.Add(BOMPanel14)
				End If
				'Panel 15
				Dim BOMPanel15 As New MultilevelBom("Panel 15", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel15, "Panel 15") Then
					m_lBOM.Add(BOMPanel15)
				End If

				'Panel 16
				Dim BOMPanel16 As New MultilevelBom("Panel 16", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel16, "Panel 16") Then
					m_lBOM.Add(BOMPanel16)
				End If

				' Glass is built after all panel candidates are in the list but before the
				' accessory pack, astragal and automation kit are added.
				CreateGlassAssemblies(oWindow, UnitBOM, m_lBOM)

				Dim BOMApack As New MultilevelBom("Accessory Pack", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMApack, "Accessory Pack") Then
					m_lBOM.Add(BOMApack)
				End If

				Dim BOMAstragal As New MultilevelBom("Astragal", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMAstragal, "Astragal") Then
					m_lBOM.Add(BOMAstragal)
				End If

				Dim BOMAK As New MultilevelBom("Automation Kit", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMAK, "Automation Kit") Then
					m_lBOM.Add(BOMAK)
				End If
			Case "Pivot Door"
				Dim BOMPivotKit As New MultilevelBom("Pivot Hardware Kit", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPivotKit, "Pivot Hardware Kit") Then
					m_lBOM.Add(BOMPivotKit)
				End If

			' The two renamed patio products share this case with tilt-slide, swinging and
			' entrance doors: up to four panels, then screens that depend on product and hinging.
			Case "Tilt-Slide Door", "Swinging Door", "Entrance Door", "Forgent Sliding Patio", "Teutonic Sliding Patio"
				Dim BOMFrame As New MultilevelBom("Frame", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMFrame, "Frame") Then
					m_lBOM.Add(BOMFrame)
				End If
				'Panel 1
				Dim BOMPanel1 As New MultilevelBom("Panel 1", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel1, "Panel 1") Then
					m_lBOM.Add(BOMPanel1)
				End If

				'Panel 2
				Dim BOMPanel2 As New MultilevelBom("Panel 2", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel2, "Panel 2") Then
					m_lBOM.Add(BOMPanel2)
				End If

				'Panel 3
				Dim BOMPanel3 As New MultilevelBom("Panel 3", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel3, "Panel 3") Then
					m_lBOM.Add(BOMPanel3)
				End If

				'Panel 4
				Dim BOMPanel4 As New MultilevelBom("Panel 4", 1.0F)
				If ValidateAssembly(oWindow, sProductName, BOMPanel4, "Panel 4") Then
					m_lBOM.Add(BOMPanel4)
				End If

				If sProductName = "Forgent Sliding Patio" Or sProductName = "Teutonic Sliding Patio" Then
					Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
					' Only the exact values "FAAFL" and "FAAFR" get the pair of screens, and
					' within that pair "FAAFR" tries the astragal screen first. Any other hinging
					' value, and every non-patio product in this case, tries just one plain
					' screen.
					If sHinging = "FAAFL" Or sHinging = "FAAFR" Then
						If sHinging.Contains("FAAFR") Then
							Dim BOMScreenLeftAS As New MultilevelBom("Screen - w/Astragal", 1.0F)
							If ValidateAssembly(oWindow, sProductName, BOMScreenLeftAS, "Screen - w/Astragal") Then
								m_lBOM.Add(BOMScreenLeftAS)
							End If
							Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
							If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
								m_lBOM.Add(BOMScreen)
							End If
						Else
							Dim BOMScreenRightAS As New MultilevelBom("Screen", 1.0F)
							If ValidateAssembly(oWindow, sProductName, BOMScreenRightAS, "Screen") Then
								m_lBOM.Add(BOMScreenRightAS)
							End If
							Dim BOMScreenRight As New MultilevelBom("Screen - w/Astragal", 1.0F)
							If ValidateAssembly(oWindow, sProductName, BOMScreenRight, "Screen - w/Astragal") Then
								m_lBOM.Add(BOMScreenRight)
							End If
						End If
					Else
						Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
						If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
							m_lBOM.Add(BOMScreen)
						End If
					End If
				Else
					Dim BOMScreen As New MultilevelBom("Screen", 1.0F)
					If ValidateAssembly(oWindow, sProductName, BOMScreen, "Screen") Then
						m_lBOM.Add(BOMScreen)
					End If
				End If
			End Select
		' Tried for every product that gets past the Unit check, including names that matched no
		' Case.
		Dim BOMJB As New MultilevelBom("Job Box", 1.0F)
		If ValidateAssembly(oWindow, sProductName, BOMJB, "Job Box") Then
			m_lBOM.Add(BOMJB)
		End If

		' Each kept assembly is handled in list order; Frame assemblies of common-frame products
		' can be skipped by Continue For, and every other assembly ends up in UnitBOM.
		For Each Assembly In m_lBOM
			' Contains matches every screen variant, for example "Screen - Left", "Screen -
			' w/Astragal" and "Screen - Flanker Right". Screens of sliding doors for which
			' CC_IsRoyalPlastSlidingDoor returns True never get the part.
			If Assembly.Name.Contains("Screen") And Not CSSharedFunctions.CC_IsRoyalPlastSlidingDoor(oWindow) Then
				Dim bAddFinish As Boolean = True
				Dim sScreenColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True, "")
				Dim sScreenFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish", True, "")
				Dim bIsWoodScreen As Boolean = CSSharedFunctions.CC_IsWoodScreen(oWindow)
				Dim bIsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
				Dim bIsGeo As Boolean = CSSharedFunctions.CC_IsGeometric(oWindow)

				If sScreenColor = "" Then sScreenColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish Color", True, "")
				If sScreenColor = "" Then sScreenColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Color", True, "")
				If sScreenColor = "" Then sScreenColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True, "")
				' An empty screen finish falls back to the interior frame finish only for wood
				' screens; for other screens it stays empty, which only matters to the first
				' clause of the finish test below, and that clause already requires a wood screen.
				If sScreenFinish = "" And bIsWoodScreen Then sScreenFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")

				' The back-end value of the Screen question is the default screen type; the
				' stand-alone component check below can replace it.
				Dim sScreen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

				' For stand-alone component-part screens the type comes from the component product
				' text instead, tested in the order Retractable, Swinging Screen, Half Screen; the
				' first match wins and no match keeps the value read above.
				If CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(oWindow) Then
					Dim sComponentProduct As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")
					If sComponentProduct.Contains("Retractable") Then
						sScreen = "Retractable Screen"
					ElseIf sComponentProduct.Contains("Swinging Screen") Then
						sScreen = "Swinging Screen"
					ElseIf sComponentProduct.Contains("Half Screen") Then
						sScreen = "Half Screen"
					End If

				End If

				' The part is withheld when the screen is wood, not "Unfinished" and neither
				' retractable nor swinging, or when the unit is radius-head or geometric and the
				' screen is not a half screen. For example a wood screen finished "Unfinished" on
				' a rectangular unit keeps the part, while a geometric unit with a full screen
				' loses it.
				If (bIsWoodScreen And (sScreenFinish <> "Unfinished") And (sScreen <> "Retractable Screen") And (sScreen <> "Swinging Screen")) Or ((bIsRadiusHead Or (bIsGeo)) And sScreen <> "Half Screen") Then
					bAddFinish = False
				End If

				If bAddFinish Then
					' One "Screen" part of quantity 1 is added to each qualifying screen assembly,
					' so a unit with three screen assemblies gets three such parts, one per
					' assembly.
					Dim partScreen As New MultilevelBomPart("Screen", 1.0F)
					Assembly.Parts.Add(partScreen)
				End If

			End If

			' Non-Frame assemblies, and every assembly of a product that is not common-frame, take
			' the Else branch and are added to UnitBOM unchanged.
			If bIsCommonFrameProduct And Assembly.Name = "Frame" Then
				Dim cFrameGroups As FrameGroupCollection = CSSharedFunctions.GetCommonFrameGroups(oWindow)

				' With no frame groups the Frame assembly is not added to UnitBOM at all, although
				' it stays in the list and still receives the product-grouping instruction at the
				' end.
				If cFrameGroups Is Nothing OrElse cFrameGroups.Count <= 0 Then Continue For

				' iFrameIndex is the 1-based position of the group that contains this window, and
				' 0 when none does.
				Dim iNumFrames As Integer = 0
				Dim iFrameIndex As Integer = 0

				For Each cFrameGroup As FrameGroup In cFrameGroups
					iNumFrames += 1

					For Each iCurrentUnit As AWindow In cFrameGroup.WIDs
						' The inner Exit For leaves only the WIDs loop, so the outer loop keeps
						' counting; if the window belongs to several groups the last one found
						' wins. For example with groups A, B, C and the window in B, iFrameIndex
						' becomes 2 and group index 1 is used.
						If iCurrentUnit Is oWindow Then
							iFrameIndex = iNumFrames
							Exit For
						End If
					Next
				Next

				' Gives up on the Frame, again without adding it to UnitBOM, when the window is in
				' no group or the group's first unit has no BOM entries.
				If iFrameIndex = 0 OrElse cFrameGroups(iFrameIndex - 1) Is Nothing OrElse cFrameGroups(iFrameIndex - 1).WIDs(0) Is Nothing OrElse cFrameGroups(iFrameIndex - 1).WIDs(0).MultiLevelBOM Is Nothing OrElse cFrameGroups(iFrameIndex - 1).WIDs(0).MultiLevelBOM.Count <= 0 Then Continue For

				' The Frame is added before its instructions are written, so the instructions go
				' onto the object already held by the Unit BOM.
				UnitBOM.Add(Assembly)

				Dim sUnitLocIDs As String = String.Empty
				' Joins the visual indicators of every unit in the group with "|"; units "A1" and
				' "A2" give "A1|A2|", and the trailing pipe is stripped on the next line to leave
				' "A1|A2".
				For Each cUnit As AWindow In cFrameGroups(iFrameIndex - 1).WIDs
					sUnitLocIDs = sUnitLocIDs & cUnit.VisualIndicator & "|"
				Next
				If sUnitLocIDs.EndsWith("|") Then sUnitLocIDs = sUnitLocIDs.Remove(sUnitLocIDs.Length - 1, 1)

				Call AddNewAssembyInstruction(Assembly, "Unit Location ID", sUnitLocIDs)

				Dim sFrameGroup As String = cFrameGroups(iFrameIndex - 1).GroupName
				Call AddNewAssembyInstruction(Assembly, "Group Name", sFrameGroup)
				' The group name goes on the Unit BOM as well as on the Frame, so every unit of
				' the same group carries the same group label.
				Call AddNewAssembyInstruction(UnitBOM, "Group Name", sFrameGroup)
			Else
				UnitBOM.Add(Assembly)
			End If

		Next Assembly
		'ProductGrouping
		For Each current In m_lBOM
			AddIsSubUnitIncludedAssemblyInstruction(oWindow, current)

		Next current
	End Sub
#End Region
End Class
