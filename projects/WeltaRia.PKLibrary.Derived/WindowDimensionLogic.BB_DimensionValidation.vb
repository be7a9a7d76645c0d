' Keeps the linked dimensions of a bow or bay windowset consistent with each other. Given the
' entry mode chosen for the windowset, BB_DimensionValidation derives the missing widths,
' projection or angle from the values entered and writes them back through the setter helpers. If
' any result is not positive, it restores the earlier values. The calculators read dimensions by
' name through BB_GetDimensionValue, which yields -99 for an absent dimension, and they return -99
' or 0 on failure so that the caller's positive checks reject them. Companion routines copy
' per-window frame sizes into the windowset, rebuild overall height from window heights plus board
' addons, and set per-mode locking and visibility.
Option Strict Off
Option Explicit On
Imports WeltaRia.User
Imports TormeVex.LogicLibrary
Imports ZALDETIA.DataAccessInterface1
Imports WeltaRia
Imports WeltaRia.VSAParameters
Partial Public Class WindowDimensionLogic
	Inherits NonCS_DimensionLogic
#Region "Dimension Validation Helper Functions"


	''' <summary>
	''' Derives the dependent dimensions for the windowset's entry mode, then checks that every
	''' unlocked visible dimension is positive. On failure it rolls the windowset back to its clone
	''' and to OldDimension. It returns True only when every derived value and the final check
	''' succeed.
	''' </summary>
	Private Function BB_DimensionValidation(ByVal NewDimension As Dimension, _
											ByVal OldDimension As Dimension, _
											   ByVal Windowset As AWindowset) As Boolean
           Dim bresult As Boolean
		Dim CenterWidth As Single
		Dim sEntryType As String
		Dim FlankerWidth As Single
		Dim IndividualWidth As Single
		Dim OAWidth As Single
		Dim Angle As Single
		Dim Projection As Single
		Dim bFinalDimValidationCheck As Boolean = True
		Dim tempwindset As AWindowset
		Dim AngleOrder As Integer
		Dim CenterWidthOrder As Integer
		Dim FlankerWidthOrder As Integer
		Dim IndividualWidthOrder As Integer
		Dim OAWidthOrder As Integer
		Dim ProjectionOrder As Integer
		' The clone is taken before any setter runs, so it holds the pre-derivation values that
		' BB_ResetWindowset copies back on failure.
		tempwindset = Windowset.Clone
		'DeterMine DimensionalEntry Type
		sEntryType = BB_GetDimensionalEntryTypeAnswer(Windowset)
		' Each mode assigns step numbers 1 and 2 to the two dimensions it derives, and leaves
		' every other order variable at 0. For example, "Flanker and Center Width, Angle" computes
		' projection first and then overall width. A mode not listed leaves all orders at 0, so no
		' derivation runs.
		Select Case sEntryType
			Case "Individual Width, Angle"
                   OAWidthOrder = 1
                   ProjectionOrder = 2
			Case "Individual, Overall Width"
                   AngleOrder = 1
                   ProjectionOrder = 2
			Case "Overall Width, Angle"
                   IndividualWidthOrder = 1
                   ProjectionOrder = 2
			Case "Flanker and Center Width, Angle"
                   ProjectionOrder = 1
                   OAWidthOrder = 2
			Case "Flanker, Center, Overall Width"
                   ProjectionOrder = 2
                   AngleOrder = 1
			Case "Overall Width, Flanker Width, Angle"
                   ProjectionOrder = 2
                   CenterWidthOrder = 1
			Case "Overall Width, Projection, Angle"
                   FlankerWidthOrder = 1
                   CenterWidthOrder = 2
			Case "Overall Width, Center Width, Angle"
                   FlankerWidthOrder = 1
                   ProjectionOrder = 2
			Case "Overall, Flanker Width, Projection"
                   AngleOrder = 1
                   CenterWidthOrder = 2
           End Select
		' Select Case runs the case whose order equals the loop index. Because unassigned orders
		' stay 0 and never match 1 to 10, only the two chosen calculations run, and always in step
		' order. Indices 3 to 10 do nothing.
		For index As Integer = 1 To 10
			Select Case index
				Case IndividualWidthOrder
					IndividualWidth = BB_CalculateIndividualWidth(Windowset)
					If IndividualWidth > 0 Then
						BB_SetIndividualWidth(IndividualWidth, Windowset)
					Else
						' Clearing the flag does not stop the loop, so the second derived value is
						' still computed from whatever the first step left in place.
						bFinalDimValidationCheck = False
					End If
                   Case ProjectionOrder

                       Projection = BB_CalculateProjection(Windowset)
                       If Projection > 0 Then

                           BB_SetProjection(Projection, Windowset)
                       Else
                           bFinalDimValidationCheck = False

                       End If

                   Case OAWidthOrder

                       OAWidth = BB_CalculateOAWidth(Windowset)

                       If OAWidth > 0 Then

                           BB_SetOAWidth(OAWidth, Windowset)
                       Else
                           bFinalDimValidationCheck = False

                       End If

                   Case AngleOrder
                       Angle = BB_CalculateAngleOfDeflection(Windowset)
                       ' ProjectionOrder is 0 only in "Overall, Flanker Width, Projection". In
                       ' that mode the projection is an input, so the angle comes from projection
                       ' and flanker width instead of from the overall width.
                       If ProjectionOrder <= 0 Then
                           Angle = BB_CalculateAngleOfDeflectionFromProjection(Windowset)
                       End If

                       ' Acos and Asin return NaN for a ratio outside -1 to 1. NaN is rejected
                       ' here along with infinity and non-positive angles.
                       If Angle > 0 And Not Single.IsNaN(Angle) And Not Single.IsInfinity(Angle) Then

                           BB_SetAngle(Angle, Windowset)
                       Else
                           bFinalDimValidationCheck = False


                       End If
                   Case FlankerWidthOrder

                       FlankerWidth = BB_CalculateFlankerWidth(Windowset)
                       If FlankerWidth > 0 Then

                           BB_SetFlankerWidth(FlankerWidth, Windowset)
                       Else
                           bFinalDimValidationCheck = False

                       End If
                   Case CenterWidthOrder

                       CenterWidth = BB_CalculateCenterWidth(Windowset)
                       If CenterWidth > 0 Then

                           BB_SetCenterWidth(CenterWidth, Windowset)
                       Else
                           bFinalDimValidationCheck = False


                       End If

               End Select
		Next
		'we calculate the overall height and set it to the windowset
		BB_SetOAHeight(BB_CalculateOAHeight(Windowset), Windowset)
		'check if all the linked dims are greater than 0
		'this means they all have a value except the unusedone
		bFinalDimValidationCheck = BB_ValidateDimensionEntry(Windowset) And bFinalDimValidationCheck
		If Not bFinalDimValidationCheck Then
			'set the values back to old values
			BB_ResetWindowset(Windowset, tempwindset, OldDimension)

		End If
		Return bFinalDimValidationCheck
	End Function
	''' <summary>
	''' Returns False when any unlocked, visible dimension of type ctDimension or ctLockDim holds a
	''' value of 0 or less. Locked or hidden dimensions and other question types are ignored. A
	''' Nothing windowset or one with no dimensions returns True. Despite its name, the local flag
	''' marks that a bad value was found, which is why it is negated on return.
	''' </summary>
	Private Function BB_ValidateDimensionEntry(ByVal windowset As AWindowset) As Boolean
		Dim value As Single
		Dim bFinalDimValidationCheck As Boolean = False
		Dim Dimension As Dimension
		If Not IsNothing(windowset) Then
			'we only check for linked dimensions
			For Each Dimension In windowset.Dimensions
				If Not Dimension.Locked And Dimension.Visible Then
					Select Case Dimension.QuestionType
						Case WeltaRia.QuestionTypes.ctDimension, WeltaRia.QuestionTypes.ctLockDim
							value = Dimension.Value
							If value <= 0 Then
								bFinalDimValidationCheck = True
							End If
						Case Else


					End Select
				End If
			Next
		End If
		Return Not bFinalDimValidationCheck
	End Function
	''' <summary>
	''' Copies each ctDimension or ctLockDim value, and each ctMultipleChoice or ctComboBox answer,
	''' from OldWindowset into NewWindowset's dimension of the same BackendName. Other question
	''' types and names with no counterpart are skipped. Nothing happens if either windowset is
	''' Nothing, and the function always returns True.
	''' </summary>
	Private Function BB_ResetWindowset(ByVal NewWindowset As AWindowset, _
										   ByVal OldWindowset As AWindowset, _
										   ByVal OldDimension As Dimension) As Boolean
		Dim newWindowsetCounterpartDimension As Dimension
		If Not IsNothing(NewWindowset) AndAlso Not IsNothing(OldWindowset) Then
			'we copy the values from old windowset to new
			For Each CurrentDimension As Dimension In OldWindowset.Dimensions
				If Not IsNothing(OldDimension) Then
					' The dimension the user just edited is first overwritten in the clone with
					' OldDimension's value or answer. This means the edit itself is undone as
					' well, not only the derived values. Note that this changes OldWindowset as a
					' side effect.
					If OldDimension.BackendName = CurrentDimension.BackendName Then
						Select Case OldDimension.QuestionType
							Case WeltaRia.QuestionTypes.ctDimension, WeltaRia.QuestionTypes.ctLockDim
								CurrentDimension.Value = OldDimension.Value
							Case WeltaRia.QuestionTypes.ctMultipleChoice, WeltaRia.QuestionTypes.ctComboBox
								CurrentDimension.CurrentAnswer = OldDimension.CurrentAnswer
							Case Else


						End Select
					End If
				End If
				newWindowsetCounterpartDimension = NewWindowset.Dimensions(CurrentDimension.BackendName)
				If Not IsNothing(newWindowsetCounterpartDimension) Then
					Select Case CurrentDimension.QuestionType
						Case WeltaRia.QuestionTypes.ctDimension, WeltaRia.QuestionTypes.ctLockDim
							newWindowsetCounterpartDimension.Value = CurrentDimension.Value
						Case WeltaRia.QuestionTypes.ctMultipleChoice, WeltaRia.QuestionTypes.ctComboBox
							newWindowsetCounterpartDimension.CurrentAnswer = CurrentDimension.CurrentAnswer
						Case Else


					End Select
				End If
			Next
		End If
           Return True

       End Function

       ''' <summary>
       ''' Runs the individual, center and flanker width sync helpers in that order when the
       ''' windowset exists, and always returns True.
       ''' </summary>
       Private Function BB_SyncDimensions(ByVal Windowset As AWindowset) As Boolean
           If Not IsNothing(Windowset) Then
               BB_SyncIndividualWidth(Windowset)
               BB_SyncCenterWidth(Windowset)
               BB_SyncFlankerWidth(Windowset)

           End If
           Return True
       End Function
#End Region
	''' <summary>
	''' Pushes each call-size window's frame width into the windowset's individual width for a bow,
	''' or into flanker or center width by window location for a bay. When a window has a frame
	''' height, overall height is recalculated. With several such windows, the last one processed
	''' sets the value. Comparing against bresult, which is True, just tests the style flag.
	''' </summary>
	Private Function BB_SyncCallSizeValues(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal Windowset As AWindowset) As Boolean
		Dim dim3 As Dimension
		Dim Window As AWindow
		Dim Window2 As AWindow
		Dim HeightAddon As Single
		Dim dim2 As AWindow
		Dim bresult As Boolean = True
		If bresult = BB_IsBow(Windowset) Then
			For Each Window In Windowset.Windows
				If BB_UsingCallSizeDims(Window) Then
					dim3 = Window.Dimensions("Frame Width")
					If Not dim3 Is Nothing Then
						BB_SetIndividualWidth(dim3.Value, Windowset)
					End If
					dim3 = Window.Dimensions("Frame Height")
					If Not dim3 Is Nothing Then
						BB_SetOAHeight(BB_CalculateOAHeight(Windowset), Windowset)
					End If

				End If
			Next
		ElseIf bresult = BB_IsBay(Windowset) Then
			For Each Window2 In Windowset.Windows
				If BB_UsingCallSizeDims(Window2) Then
					Select Case Window2.WindowLocation
						Case StandardWindowLocations.LeftFlanker, StandardWindowLocations.RightFlanker
							dim3 = Window2.Dimensions("Frame Width")
							If Not dim3 Is Nothing Then
								BB_SetFlankerWidth(dim3.Value, Windowset)
							End If
						Case StandardWindowLocations.Center, StandardWindowLocations.LeftCenter, StandardWindowLocations.RightCenter
							dim3 = Window2.Dimensions("Frame Width")
							If Not dim3 Is Nothing Then
								BB_SetCenterWidth(dim3.Value, Windowset)
							End If
					End Select
					dim3 = Window2.Dimensions("Frame Height")
					If Not dim3 Is Nothing Then
						BB_SetOAHeight(BB_CalculateOAHeight(Windowset), Windowset)
					End If

				End If
			Next
		End If
		' This step runs for every window, whatever the style, so each window's height becomes the
		' windowset height minus the board addon. For example, a windowset height of 60 with a
		' 0.75 addon gives windows of 59.25.
		For Each dim2 In Windowset.Windows
			HeightAddon = BB_GetHeightAddon(Windowset)
			dim2.Height = Windowset.Height - HeightAddon
		Next
		Return True
	End Function

	''' <summary>
	''' The single-window overload, which acts only when NewDimension is present and positive. A bow
	''' takes individual width from the window's own Frame Width. A bay takes flanker or center
	''' width from NewDimension's value, but only when the window has a Frame Width dimension. A
	''' height change rebuilds overall height from all windows' heights. Always returns True.
	''' </summary>
	Private Function BB_SyncCallSizeValues(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal Window As AWindow) As Boolean
		Dim tempDim As Dimension
		Dim tempWindowset As Windowset = Window.ParentWindowset
		If Not NewDimension Is Nothing AndAlso NewDimension.Value > 0 Then
			Select Case NewDimension.BackendName
				Case "Frame Width", "Call Width"
					Dim bTag As Boolean = True
					If bTag = BB_IsBow(Window) Then
						tempDim = Window.Dimensions("Frame Width")
						If Not tempDim Is Nothing Then
							BB_SetIndividualWidth(tempDim.Value, tempWindowset)
						End If
					ElseIf bTag = BB_IsBay(Window) Then
						Select Case Window.WindowLocation
							Case StandardWindowLocations.LeftFlanker, StandardWindowLocations.RightFlanker
								tempDim = Window.Dimensions("Frame Width")
								If Not tempDim Is Nothing Then
									BB_SetFlankerWidth(NewDimension.Value, tempWindowset)
								End If
							Case StandardWindowLocations.Center, StandardWindowLocations.LeftCenter, StandardWindowLocations.RightCenter
								tempDim = Window.Dimensions("Frame Width")
								If Not tempDim Is Nothing Then
									BB_SetCenterWidth(NewDimension.Value, tempWindowset)
								End If
						End Select
					End If
				Case "Frame Height", "Call Height"
					tempDim = Window.Dimensions("Frame Height")
					If Not tempDim Is Nothing Then
						BB_SetOAHeight(BB_CalculateOAHeight(tempWindowset), tempWindowset)
					End If
			End Select
		End If

		Return True
	End Function

	''' <summary>
	''' For bow and bay windowsets, if "Angle Of Deflection" has an answer whose FloatValue is
	''' positive, that angle is copied into the custom angle and the custom angle is hidden.
	''' Otherwise the custom angle is shown. The angle stays 0 when the dimension or its answer is
	''' missing.
	''' </summary>
	Private Sub BB_ApplyCustomAngleVisibility(ByVal windowset As AWindowset)
           Dim angle As Single
           If BB_IsBowBay(windowset) Then
			Dim dim3 As Dimension = windowset.Dimensions("Angle Of Deflection")
			If Not dim3 Is Nothing Then
				If Not dim3.CurrentAnswer Is Nothing Then
					angle = dim3.CurrentAnswer.FloatValue
				End If

			End If
			'hide the custom angle of deflection if the angle of deflection has an answer
			dim3 = windowset.Dimensions("Custom Angle of Deflection")
			If Not dim3 Is Nothing Then
				If angle > 0 Then
					dim3.Value = angle
					dim3.Visible = False
				Else
					dim3.Visible = True
				End If
			End If
		End If
	End Sub


	Private Sub BB_WindowDimensionLocking(ByVal window As AWindow, ByVal windowset As AWindowset)
		Dim DimensionSelectionOptions As String
		DimensionSelectionOptions = BB_GetDimensionalEntryTypeAnswer(windowset)
		For Each Dimension As Dimension In window.Dimensions
			' Select Case in Visual Basic does not fall through, so the empty mode cases lock
			' nothing. Only "Overall Width, Angle" locks Frame Width on every window. The two
			' flanker-driven modes lock Frame Width only on center-position windows. Nothing here
			' ever unlocks a dimension.
			Select Case DimensionSelectionOptions
				Case "Individual Width, Angle"
				Case "Individual, Overall Width"
				Case "Overall Width, Angle"
					Select Case Dimension.BackendName
						Case "Frame Width"
							Dimension.Locked = True
					End Select
				Case "Flanker and Center Width, Angle"
				Case "Flanker, Center, Overall Width"
				Case "Overall Width, Projection, Angle"
				Case "Overall Width, Center Width, Angle"
				Case "Overall, Flanker Width, Projection", "Overall Width, Flanker Width, Angle"
					Select Case window.WindowLocation
						Case StandardWindowLocations.Center, StandardWindowLocations.LeftCenter, StandardWindowLocations.RightCenter
							Select Case Dimension.BackendName
								Case "Frame Width"
									Dimension.Locked = True
							End Select
						Case Else
					End Select
			End Select
			' Opening sizes are hidden in every mode, including entry modes that match no case
			' above.
			Select Case Dimension.BackendName
				Case "Opening Width", "Opening Height"
					Dimension.Visible = False
			End Select
		Next
           windowset.AlwaysMirrorMulls = True
           window.AllwaysMirror = True
       End Sub

       ''' <summary>
       ''' Center width is overall width without its two end addons, minus the horizontal span of
       ''' both flankers, shared by the NumberWide - 2 center windows. For example, overall 100,
       ''' addons of 1, flanker 20, Cos(Angle) of 0.5 and 3 wide give (98 - 20) / 1 = 78. The
       ''' function returns -99 unless overall width, flanker width and angle are all positive.
       ''' </summary>
       Private Function BB_CalculateCenterWidth(ByVal Windowset As AWindowset) As Single
           'get angle of deflection
           Dim OAWidth As Single
           Dim result As Single = -99
           Dim sEntryType As String
           Dim FlankerWidth As Single
           OAWidth = BB_GetOAWidth(Windowset)
		Dim Angle As Single = BB_GetAngleofDeflection(Windowset, True)
           sEntryType = BB_GetDimensionalEntryTypeAnswer(Windowset)
           'get flanker width
           If sEntryType = "Overall Width, Projection, Angle" Then
               ' In this mode the flanker width is computed from projection and angle rather than
               ' read from its stored dimension.
               FlankerWidth = BB_CalculateFlankerWidth(Windowset)
           Else
               FlankerWidth = BB_GetFlankerWidth(Windowset)

           End If
           If OAWidth > 0 And FlankerWidth > 0 And Angle > 0 Then
               ' Take off the two end-spaces from OAWidth
               OAWidth = OAWidth - 2 * BB_GetOAWidthHorizontalAddons(Windowset)
               result = (OAWidth - 2 * (FlankerWidth * Math.Cos(Angle))) / (Windowset.NumberWide - 2)
           End If
           Return result
       End Function
	''' <summary>
	''' Supports only two entry modes and returns -99 in every other mode. The parameter is typed
	''' Object, so the helper calls bind late under Option Strict Off.
	''' </summary>
	Private Function BB_CalculateFlankerWidth(ByVal windowset As Object) As Single
           Dim Angle As Single
           Dim OAWidth As Single
           Dim CenterWidth As Single
           Dim Projection As Single
           Dim ProjectionAddon As Single
           Dim result As Single = -99
           Angle = BB_GetAngleofDeflection(windowset, True)
           Projection = BB_GetProjection(windowset)

           'get values if They exist
		Select Case BB_GetDimensionalEntryTypeAnswer(windowset)
			Case "Overall Width, Center Width, Angle"
				OAWidth = BB_GetOAWidth(windowset)
				CenterWidth = BB_GetCenterWidth(windowset)
				Dim widthAddon As Single = 2 * BB_GetOAWidthHorizontalAddons(windowset)
				' For example, overall 100, addons of 1, center 58 and Cos(Angle) of 0.5 give (100
				' - 2 - 58) / 1 = 40.
				result = (OAWidth - widthAddon - CenterWidth) / (2 * Math.Cos(Angle))
			Case "Overall Width, Projection, Angle"
				' modified to incorporate the UD and DH addons
				ProjectionAddon = BB_GetProjectionAddons(windowset)
				' For example, a projection of 12 with addons of 2 and Sin(Angle) of 0.5 gives a
				' flanker width of 20. No guard is applied to the inputs, so a missing projection
				' read as -99 gives a negative result.
				result = (Projection - ProjectionAddon) / Math.Sin(Angle)
		End Select
           Return result
       End Function

       ''' <summary>
       ''' For a bay, projection is the flanker width times Sin(Angle); the local named CenterWidth
       ''' holds the flanker width. For a bow, projection comes from BB_CalculateBowBasedDistance on
       ''' the individual width. When outside frames touch, the width is first shrunk by twice the
       ''' frame depth times Tan(Angle / 2), and that depth's share is added back along the edge
       ''' angle afterwards.
       ''' </summary>
       Private Function BB_CalculateProjection(ByVal windowset As AWindowset) As Single
           Dim result As Single
           Dim Angle As Single
           Dim CenterWidth As Single
           Dim IndividualWidth As Single
           Angle = BB_GetAngleofDeflection(windowset, True)
           result = -99
           'Get values if They exist
           If BB_IsBay(windowset) Then
               CenterWidth = BB_GetFlankerWidth(windowset)
               If CenterWidth > 0 And Angle > 0 Then
                   result = CenterWidth * Math.Sin(Angle)
               End If
           ElseIf BB_IsBow(windowset) Then
               IndividualWidth = BB_GetIndividualWidth(windowset)
			Dim IndividualFrameDepth As Single
               ' This is the depth of the oustside frames: making the angle tangent to the outside of the frames
               If IndividualWidth > 0 And Angle > 0 Then
                   IndividualFrameDepth = 0
                   If BB_DoOutsideFramesTouch(windowset) Then
                       'For a rough approximation, take the Angle from the onSide of wondow to the teeth.
                       'mullspacing * Sin(Angle/2)... Each outsideFrame is this wide.
                       'There's a triangle formed here (onSide of window)... We want the AngleOFDeflection or edge of three
                       'taken from the center of this triangle, perpendicular to the onSide of window
                       IndividualFrameDepth = BB_ReturnFrameDepth(windowset) * Math.Tan(Angle / 2)
                       IndividualWidth = IndividualWidth - (2 * IndividualFrameDepth)
                   End If
                   result = BB_CalculateBowBasedDistance(windowset, IndividualWidth, True)
                   ' IndividualFrameDepth stays 0 when the frames do not touch, so this second
                   ' check only decides whether the edge term is added.
                   If BB_DoOutsideFramesTouch(windowset) Then
                       ' We then add the flankDistance to the frame projection
                       result = result + (IndividualFrameDepth * Math.Sin(BB_GetEdgeAngle(windowset, True)))

                   End If
               End If
           End If
           ' modified to incorporate th DH and UD addons
           Return result + BB_GetProjectionAddons(windowset)
       End Function

       Private Function BB_CalculateAngleOfDeflection(ByVal windowset As AWindowset) As Single
           Dim result As Single
           Dim OAWidth As Single
           Dim FlankerWidth As Single
           Dim CenterWidth As Single
           OAWidth = BB_GetOAWidth(windowset)
           FlankerWidth = BB_GetFlankerWidth(windowset)
           CenterWidth = BB_GetCenterWidth(windowset)
           result = -99
           ' All three widths must be positive, otherwise the -99 sentinel is returned and the
           ' validation step fails.
           If CenterWidth > 0 And OAWidth > 0 And FlankerWidth > 0 Then
               Dim tmpAngle As Single = BB_GetAngleofDeflection(windowset, True)
               ' Angle from the law of cosines shape of a bay, returned in degrees, with the
               ' horizontal addons taken off; for example overall 100, center 50 and flanker 50 give
               ' Acos(0.5), which is 60 degrees. A ratio outside -1 to 1 gives NaN, which the
               ' caller rejects.
               tmpAngle = Math.Acos((OAWidth - 2 * BB_GetOAWidthHorizontalAddons(windowset) - CenterWidth) / (2 * FlankerWidth))
               result = tmpAngle * (180 / Math.PI)
           End If
           Return result
       End Function

       ''' <summary>
       ''' Gives the angle in degrees as Asin(projection / flanker width). For example, a projection
       ''' of 10 and a flanker of 20 give 30 degrees. It returns 0 when any width is not positive,
       ''' and NaN when the projection exceeds the flanker width; the caller rejects both.
       ''' </summary>
       Private Function BB_CalculateAngleOfDeflectionFromProjection(ByVal windowset As AWindowset) As Single
           Dim ProjectionAngle As Single
           Dim OAWidth As Single
           Dim FlankerWidth As Single
           Dim CenterWidth As Single
           OAWidth = BB_GetOAWidth(windowset)
           FlankerWidth = BB_GetFlankerWidth(windowset)
           CenterWidth = BB_GetCenterWidth(windowset)
           If CenterWidth > 0 And OAWidth > 0 And FlankerWidth > 0 Then
               Dim Projection As Single = BB_GetProjection(windowset)
               ProjectionAngle = Math.Asin(Projection / FlankerWidth)
               ProjectionAngle = ProjectionAngle * (180 / Math.PI)
           End If
           Return ProjectionAngle
       End Function

       ''' <summary>
       ''' Starts from 0, so a windowset that is neither bay nor bow returns only the doubled
       ''' horizontal addons.
       ''' </summary>
       Private Function BB_CalculateOAWidth(ByVal Windowset As AWindowset) As Single
           Dim Angle As Single
           Dim result As Single
           Dim FlankerWidth As Single
           Dim CenterWidth As Single
           Dim IndividualWidth As Single
           Angle = BB_GetAngleofDeflection(Windowset, True)
           result = 0
           'get flanker width
           If BB_IsBay(Windowset) Then
               FlankerWidth = BB_GetFlankerWidth(Windowset)
               CenterWidth = BB_GetCenterWidth(Windowset)
               ' Both flankers contribute their horizontal span, and each center window
               ' contributes its full width. For example, a flanker of 20 with Cos(Angle) of 0.5,
               ' a center of 30 and 3 wide give 20 + 30 = 50 before addons.
               result = 2.0 * FlankerWidth * Math.Cos(Angle) + _
                        CenterWidth * (Windowset.NumberWide - 2)

           ElseIf BB_IsBow(Windowset) Then
               IndividualWidth = BB_GetIndividualWidth(Windowset)


               Dim CounterAngle As Single
               Dim ImaginaryLineLength As Single
               Dim WindowCounter As Integer
               Dim IntCenter As Integer
               Dim WindowsWide As Integer
               Dim IsEvenNumber As Boolean

               ' An odd count starts with half the flat middle window and turns the next window by
               ' the full angle. An even count has no flat window, so the first window on each
               ' side turns by half the angle.
               IsEvenNumber = BB_IsEvenWide(Windowset)
               CounterAngle = Angle
               If IsEvenNumber Then
                   CounterAngle = Angle / 2
               End If

               If Not IsEvenNumber Then
                   ImaginaryLineLength = IndividualWidth / 2
               End If
               'Center WindowCounter is reached
               IntCenter = BB_GetBowMiddleIndex(Windowset)
               'The last WindowCounter reached
               WindowsWide = Windowset.Windows.Count - 1

               ' Sums the horizontal span of the windows from the middle index to the last one,
               ' with each window turned one more angle step than the previous. For example, with
               ' an odd count and middle index 1 of 3, the sum is W/2 + W·Cos(Angle) +
               ' W·Cos(2·Angle). This half-width is then doubled for the whole bow.
               For WindowCounter = IntCenter To WindowsWide
                   If WindowCounter = WindowsWide Then
                       ' Because the teeth also touch the frame... there's an extra projection on the outsids of the frame
                       ImaginaryLineLength = ImaginaryLineLength + IndividualWidth * Math.Cos(CounterAngle)
                   Else
                       ImaginaryLineLength = ImaginaryLineLength + IndividualWidth * Math.Cos(CounterAngle)
                   End If
                   CounterAngle = CounterAngle + Angle
               Next WindowCounter

               result = (ImaginaryLineLength) * 2
           End If
           result = result + 2 * BB_GetOAWidthHorizontalAddons(Windowset)
           Return result
       End Function

       ''' <summary>
       ''' The tallest window plus the board addon gives the overall height. For example, heights of
       ''' 48 and 60 with a 0.75 addon give 60.75. A Nothing windowset returns Single.MinValue.
       ''' </summary>
       Private Function BB_CalculateOAHeight(ByVal windowset As AWindowset) As Single
           Dim window As AWindow
           Dim max As Single = Single.MinValue
           If Not windowset Is Nothing Then
               For Each window In windowset.Windows
                   max = Math.Max(window.Height, max)
               Next
               max = max + BB_GetHeightAddon(windowset)

           End If
           Return max
       End Function

       ''' <summary>
       ''' Inverts the bow sum in BB_CalculateOAWidth. intpart adds up the same cosine factors,
       ''' including the 0.5 for an odd count's middle window, and the overall width without addons
       ''' is divided by twice that factor. For example, 80 over a factor of 2.0 gives 20. The
       ''' result stays 0 when overall width is not positive, which the caller rejects.
       ''' </summary>
       Private Function BB_CalculateIndividualWidth(ByVal windowset As AWindowset) As Single
           Dim isEven As Boolean
           Dim centerWindow As Integer
           Dim lastWindow As Integer
           Dim myWidth As Single
           Dim NonAddonOAWidth As Single
           Dim addWidth As Single = 0.0
           Dim intpart As Single
           Dim CounterAngle As Single
           ' Window searching index
           Dim Index As Integer
           Dim Angle As Single
           Angle = BB_GetAngleofDeflection(windowset, True)
           NonAddonOAWidth = BB_GetOAWidth(windowset)
           ' addWidth is the horizontal addons on both sides of the windowset
           addWidth = 2 * BB_GetOAWidthHorizontalAddons(windowset)
           isEven = BB_IsEvenWide(windowset)
           CounterAngle = Angle
           If isEven Then CounterAngle = Angle / 2
           If Not isEven Then intpart = 0.5
           centerWindow = BB_GetBowMiddleIndex(windowset)
           lastWindow = windowset.Windows.Count - 1
           'loop to the last window
           For Index = centerWindow To lastWindow
               intpart = intpart + Math.Cos(CounterAngle)
               CounterAngle = CounterAngle + Angle
           Next Index
           If NonAddonOAWidth > 0 Then myWidth = (NonAddonOAWidth - addWidth) / (intpart * 2)

           Return myWidth
       End Function

#Region "Get Dimension helper functions"

	Private Function BB_GetProjection(ByVal windowset As AWindowset) As Single
           Return Me.BB_GetDimensionValue(windowset, "Projection")
       End Function

       Private Function BB_GetIndividualWidth(ByVal windowset As AWindowset) As Single
           Return Me.BB_GetDimensionValue(windowset, "Individual Frame Width")
       End Function

       Private Function BB_GetCenterWidth(ByVal windowset As AWindowset) As Single
           Return Me.BB_GetDimensionValue(windowset, "Center Frame Width")
       End Function

       Private Function BB_GetFlankerWidth(ByVal windowset As AWindowset) As Single
           Return Me.BB_GetDimensionValue(windowset, "Flanker Frame Width")
       End Function

	Private Function BB_GetOAWidth(ByVal windowset As AWindowset) As Single
		Return BB_GetDimensionValue(windowset, "Overall Frame Width")
	End Function

       ''' <summary>
       ''' Returns -99 when the windowset is Nothing or has no dimension of that name, so callers
       ''' that test for a positive value treat a missing dimension as unusable.
       ''' </summary>
       Private Function BB_GetDimensionValue(ByRef windowset As AWindowset, ByRef sDimensionName As String) As Single
           If Not windowset Is Nothing AndAlso Not windowset.Dimensions.Item(sDimensionName) Is Nothing Then
               Return windowset.Dimensions.GetDimensionValue(sDimensionName)
           End If
           Return -99
       End Function

#End Region

#Region "Get FrameType helper functions"
	' This routine is used to return the height addon for head/seatboards
       Public Overridable Function BB_GetHeightAddon(ByVal windowset As AWindowset) As Single
           Dim HeightAddon As Single = 0.0
           Dim WindowSeries As String
           Dim Wrapping As AVSAWrapping
           Dim WindowsetdbString As String
           Dim IsWalkOut, HasHeadBoard, HasSeatBoard As Boolean
           If windowset.Windows.Count > 0 Then
               WindowSeries = windowset.Windows(0).SeriesName
               IsWalkOut = BB_ReturnIsWalkOut(windowset)
               HasHeadBoard = CC_IsDoubleHungBay(windowset.Windows(0))
               HasSeatBoard = CC_IsSingleHungBay(windowset.Windows(0))

               ' A windowset that is not walk-out gets an addon only for the Latitude series or
               ' when the CC_ bay checks on the first window are true.
               If Not IsWalkOut And ((WindowSeries = "Latitude Series") Or HasHeadBoard Or HasSeatBoard) Then
                   Wrapping = windowset.Windows(0).ParentWrapping
                   If Not Wrapping Is Nothing Then
                       WindowsetdbString = GetQuestionCurrentBackEndValue(Wrapping, "Casing-Jambs-Trim", "Head and Seat Board", True, "")
                       If WindowsetdbString.Contains("Head") And Not WindowsetdbString.Contains("No Head") Then
                           HeightAddon = HeightAddon + 0.75
                       End If
                       If (WindowSeries = "Latitude Series") AndAlso (WindowsetdbString.Contains("Seat") And Not WindowsetdbString.Contains("No Seat")) Then
                           HeightAddon = HeightAddon + 0.75
                       End If
                   End If
               End If
           End If
           Return HeightAddon
       End Function
#End Region

#Region "Dimension Set Value helper functions"


	Private Function BB_SetIndividualWidth(ByVal Value As Single, ByVal windowset As AWindowset) As Boolean
		Return BB_SetDimensionValue(windowset, "Individual Frame Width", Value)
	End Function

	Private Function BB_SetFlankerWidth(ByVal Value As Single, ByVal windowset As AWindowset) As Boolean
		Return BB_SetDimensionValue(windowset, "Flanker Frame Width", Value)
	End Function
	Private Function BB_SetCenterWidth(ByVal Value As Single, ByVal windowset As AWindowset) As Boolean
		Return BB_SetDimensionValue(windowset, "Center Frame Width", Value)
	End Function
	''' <summary>
	''' The derived angle is stored in the custom angle dimension, the same one
	''' BB_ApplyCustomAngleVisibility fills and hides when a standard angle is answered.
	''' </summary>
	Private Function BB_SetAngle(ByVal Value As Single, ByVal windowset As AWindowset) As Boolean
		Return BB_SetDimensionValue(windowset, "Custom Angle of Deflection", Value)

	End Function
	Private Function BB_SetProjection(ByVal Value As Single, ByVal windowset As AWindowset) As Boolean
		Return BB_SetDimensionValue(windowset, "Projection", Value)
	End Function
	Private Function BB_SetOAWidth(ByVal Value As Single, ByVal windowset As AWindowset) As Boolean
		Return BB_SetDimensionValue(windowset, "Overall Frame Width", Value)
	End Function
	''' <summary>
	''' Used both after validation and after call-size changes, always with the value from
	''' BB_CalculateOAHeight.
	''' </summary>
	Private Function BB_SetOAHeight(ByVal Value As Single, ByVal windowset As AWindowset) As Boolean
		Return BB_SetDimensionValue(windowset, "Overall Frame Height", Value)
	End Function

#End Region


   End Class 'WindowDimensionLogic
