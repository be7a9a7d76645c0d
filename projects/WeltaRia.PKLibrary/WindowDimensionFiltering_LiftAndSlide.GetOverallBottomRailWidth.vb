' Works out the bottom rail and left stile widths of a lift-and-slide panel from the answers on
' its glass sub-units, and prepares the panel's stile-and-rail drawing elements with fill images,
' draw layers and a sliding-direction arrow. Both width functions climb to the top-level window,
' check whether it is a corner section and read the product name, then start from a series default
' that the first recognised "Specify ..." answer on a Glass sub-unit replaces.
' UpdateOverlappingStilesAndRails scales each element's layer order by a per-type base times the
' caller's DrawOrder. It then hands the slab to AddADPOperationArrow, which adds, replaces or
' removes the "Arrow" adorner using the same DrawOrder factor.
Imports WeltaRia.VSGlobalDelegates
Imports System.Runtime.InteropServices

Imports WeltaRia
Imports WeltaRia.VSACommon


Partial Public Class WindowDimensionFiltering_LiftAndSlide
	Inherits WeltaRia.VSAPKLibrary


#Region "Custom Codes"
#Region "Bottom Rail and Stile size Code Bodies"
       ''' <summary>
       ''' Returns 0 for any product other than "Multi Slide Door". Otherwise VistaLuxe starts at 5
       ''' and every other series at 7.5625. The Glass sub-units are checked in order, and only an
       ''' answer matching one of the listed strings ends the search. Unmatched answers, including
       ''' empty ones outside corner sections, move on to the next sub-unit and leave the default in
       ''' place. For example, "12 5/8"" on the first Glass sub-unit returns 12.625.
       ''' </summary>
       Public Function GetOverallBottomRailWidth(ByVal SourcePanel As AWindow) As Single
           'Declare and initialize variables
           Dim BottomRailSize As Single = 0
           ' Holds the product name returned by CustomString, not a corner kind; the corner test
           ' is kept in PartType.
           Dim CornerType As String
           Dim PartType As Boolean

           'Get Parent Window
           Dim ParentWindow As Window = SourcePanel

           ' Walks up until ParentWindow is Nothing, so the series name and corner check come from
           ' the outermost window, not from SourcePanel.
           Do While ParentWindow.ParentWindow IsNot Nothing
               ParentWindow = ParentWindow.ParentWindow
           Loop

           'Check for a corner section
           PartType = CC_IsCornerSection(ParentWindow)
           'Get Product name 
           CornerType = CustomString("ReturnWindowProductName", Nothing, SourcePanel)

           'Switch Product name
           Select Case CornerType
               Case Is = "Multi Slide Door"
                   'Switch Series name
                   Select Case ParentWindow.SeriesName
                       Case Is = "VistaLuxe"

                           BottomRailSize = 5
                           ' Each Glass sub-unit is read in the order FindSubUnits yields them;
                           ' the first recognised answer wins, even if later sub-units differ.
                           For Each subSubUnit As AWindow In FindSubUnits(SourcePanel, "Glass")
                               Dim Answer As String = GetQuestionCurrentBackEndValue(subSubUnit, "Unit", "Specify Bottom Rail", True)
                               Select Case Answer
                                   Case Is = "Standard Bottom Rail (5"")"
                                       BottomRailSize = 5
                                       Exit For
                                   Case Is = "10"""
                                       ' The "10"" answer maps to 10.625, not 10.
                                       BottomRailSize = 10.625
                                       Exit For
                                   Case Is = "Custom Bottom Rail"
                                       Dim QG As QuestionGroup = subSubUnit.QuestionGroups.Item("Unit")  ' Default is Unit
                                       If QG IsNot Nothing Then
                                           Dim pQuestion As Question = QG.Questions.Item("Custom Bottom Rail")
                                           ' The custom value is used only when the question
                                           ' exists, is visible and is above zero. A hidden or
                                           ' zero custom value keeps the default, yet Exit For
                                           ' still stops the search, so later sub-units are never
                                           ' consulted.
                                           If pQuestion IsNot Nothing AndAlso pQuestion.Visible AndAlso pQuestion.CurrentFloatValue > 0 Then
                                               BottomRailSize = pQuestion.CurrentFloatValue
                                           End If
                                       End If
                                       Exit For
                               End Select
                           Next
                       Case Else
                           BottomRailSize = 7.5625

                           For Each subSubUnit As AWindow In FindSubUnits(SourcePanel, "Glass")
                               Dim Answer As String = GetQuestionCurrentBackEndValue(subSubUnit, "Unit", "Specify Bottom Rail", True)
                               ' For a corner section an empty answer is treated as "4 9/16"", so
                               ' a corner with no answer gets 4.53125 instead of the 7.5625
                               ' default.
                               If Answer = "" And (PartType) Then
                                   Answer = "4 9/16"""
                               End If
                               Select Case Answer
                                   Case Is = "4 9/16"""
                                       BottomRailSize = 4.53125
                                       Exit For
                                   Case Is = "6"""
                                       BottomRailSize = 6
                                       Exit For
                                   Case Is = "Standard Bottom Rail (7 9/16"")"
                                       BottomRailSize = 7.5625
                                       Exit For
                                   Case Is = "12 5/8"""
                                       BottomRailSize = 12.625
                                       Exit For
                                   ' Uses the same custom-value rule as the VistaLuxe branch: a
                                   ' hidden, missing or non-positive value leaves 7.5625 and still
                                   ' ends the loop.
                                   Case Is = "Custom Bottom Rail"
                                       Dim QG As QuestionGroup = subSubUnit.QuestionGroups.Item("Unit")  ' Default is Unit
                                       If QG IsNot Nothing Then
                                           Dim pQuestion As Question = QG.Questions.Item("Custom Bottom Rail")
                                           If pQuestion IsNot Nothing AndAlso pQuestion.Visible AndAlso pQuestion.CurrentFloatValue > 0 Then
                                               BottomRailSize = pQuestion.CurrentFloatValue
                                           End If
                                       End If
                                       Exit For
                               End Select
                           Next

                   End Select


           End Select

           Return BottomRailSize
       End Function

       ''' <summary>
       ''' Mirrors GetOverallBottomRailWidth, but reads the "Specify Left Stile" answers. VistaLuxe
       ''' defaults to 3 and other series to 4.53125, and any product other than "Multi Slide Door"
       ''' returns 0. For example, a non-VistaLuxe corner section with an empty answer is treated as
       ''' "3"", which returns 2.828125.
       ''' </summary>
       Public Function GetOverallStileWidth(ByVal SourcePanel As AWindow) As Single
           'Declare and initialize variables
           Dim StileSize As Single = 0
           Dim CornerType As String
           Dim PartType As Boolean

           'Get Parent Window
           Dim ParentWindow As Window = SourcePanel

           ' Same climb to the root window as in the bottom-rail function.
           Do While ParentWindow.ParentWindow IsNot Nothing
               ParentWindow = ParentWindow.ParentWindow
           Loop

           'Check for a corner section
           PartType = CC_IsCornerSection(ParentWindow)

           'Get Product name 
           CornerType = CustomString("ReturnWindowProductName", Nothing, SourcePanel)

           'Switch Product name
           Select Case CornerType
               Case Is = "Multi Slide Door"
                   'Switch Series name
                   Select Case ParentWindow.SeriesName
                       Case Is = "VistaLuxe"
                           StileSize = 3


                           For Each subSubUnit As AWindow In FindSubUnits(SourcePanel, "Glass")
                               Dim Answer As String = GetQuestionCurrentBackEndValue(subSubUnit, "Unit", "Specify Left Stile", True)
                               Select Case Answer
                                   Case Is = "Standard Left Stile (3"")"
                                       StileSize = 3
                                       Exit For
                                   ' In VistaLuxe, "5"" maps directly to 5.
                                   Case Is = "5"""
                                       StileSize = 5
                                       Exit For
                                   Case Is = "Custom Left Stile"
                                       Dim QG As QuestionGroup = subSubUnit.QuestionGroups.Item("Unit")  ' Default is Unit
                                       If QG IsNot Nothing Then
                                           Dim pQuestion As Question = QG.Questions.Item("Custom Left Stile")
                                           If pQuestion IsNot Nothing AndAlso pQuestion.Visible AndAlso pQuestion.CurrentFloatValue > 0 Then
                                               StileSize = pQuestion.CurrentFloatValue
                                           End If
                                       End If
                                       Exit For
                               End Select

                           Next
                       Case Else
                           StileSize = 4.53125
                           For Each subSubUnit As AWindow In FindSubUnits(SourcePanel, "Glass")
                               Dim Answer As String = GetQuestionCurrentBackEndValue(subSubUnit, "Unit", "Specify Left Stile", True)
                               ' The empty-answer fallback applies only to corner sections; a
                               ' non-corner empty answer matches no case, and the loop moves to
                               ' the next sub-unit.
                               If Answer = "" And (PartType) Then
                                   Answer = "3"""
                               End If
                               Select Case Answer
                                   Case Is = "3"""
                                       StileSize = 2.828125
                                       Exit For
                                   Case Is = "Standard Left Stile (4 9/16"")"
                                       StileSize = 4.53125
                                       Exit For
                                   Case Is = "6"""
                                       StileSize = 6
                                       Exit For
                                   Case Is = "Custom Left Stile"
                                       Dim QG As QuestionGroup = subSubUnit.QuestionGroups.Item("Unit")  ' Default is Unit
                                       If QG IsNot Nothing Then
                                           Dim pQuestion As Question = QG.Questions.Item("Custom Left Stile")
                                           ' The custom stile value needs the question to be
                                           ' visible and positive; otherwise the series default
                                           ' stays, and the loop still exits here.
                                           If pQuestion IsNot Nothing AndAlso pQuestion.Visible AndAlso pQuestion.CurrentFloatValue > 0 Then
                                               StileSize = pQuestion.CurrentFloatValue
                                           End If
                                       End If
                                       Exit For
                               End Select
                           Next
                   End Select


           End Select

           Return StileSize
       End Function
#End Region
       ''' <summary>
       ''' This subroutine will fill the stiles and rails of the slab with the overlap image and set their draw order
       ''' </summary>
       ''' <param name="SourceSlab"></param>
       ''' <param name="DrawOrder"></param>
       ''' <remarks></remarks>
       Private Sub UpdateOverlappingStilesAndRails(ByVal SourceSlab As AWindow, ByVal DrawOrder As Integer)
           ' A Nothing slab leaves everything untouched, including any existing arrow adorner.
           If SourceSlab IsNot Nothing Then
               'Get the parent window
               Dim SourceWindow As AWindow = GetParentWindow(SourceSlab)
               ' The panel style is read from the parent window, not the slab.
               Dim PanelStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
               Dim IsPanelStyleComplex As Boolean = True
               ' Only styles beginning with "Custom Panel Style" switch off child parametric
               ' drawing; every other style draws children.
               If PanelStyle.StartsWith("Custom Panel Style") Then
                   IsPanelStyleComplex = False
               End If
               'Get the STileAndRailSlab
               Dim StileAndRailADP As StileAndRailSlab = TryCast(SourceSlab.ADP, StileAndRailSlab)
               'Get all of the children from the Stile and Rail slab
               If StileAndRailADP IsNot Nothing Then
                   ' The slab itself is appended as the last element, so it gets the same
                   ' draw-order and child-drawing settings as its children.
                   Dim pChildren() As AAdvacnedDrawingParametric = StileAndRailADP.GetAllChildADPs
                   ReDim Preserve pChildren(pChildren.Length)
                   pChildren(pChildren.Length - 1) = StileAndRailADP
                   ' Layer order is the per-type base times DrawOrder. With DrawOrder 2, a stile
                   ' gets 220, mantons 210 and a rail 200, so stiles stay above rails at any
                   ' positive factor.
                   For Each pSubChild As AAdvacnedDrawingParametric In pChildren
                       'Make sure that all of the picture components are on a higher draw layer than the background image
                       pSubChild.DrawingSettings.LayerDrawOrder = GetStileAndRailDrawOrder(pSubChild) * DrawOrder
                       ' Set before the type filter below, so even the elements skipped by
                       ' Continue For get the child-drawing flag.
                       pSubChild.DrawChildrenParametrics = IsPanelStyleComplex
                       ' Rails, stiles, slab groups and mantons keep their existing image
                       ' settings; only layer order and child drawing change for them.
                       If pSubChild.Type = AdvancedDrawingParametricTypes.Rail OrElse pSubChild.Type = AdvancedDrawingParametricTypes.Stile OrElse pSubChild.Type = AdvancedDrawingParametricTypes.SlabGroup OrElse pSubChild.Type = AdvancedDrawingParametricTypes.Mantons Then
                           'Don't do anything to it
                           Continue For
                       ElseIf pSubChild.Type = AdvancedDrawingParametricTypes.Panel AndAlso (pSubChild.DrawingSettings.LayerName = "Glass Panel" OrElse pSubChild.DrawingSettings.LayerName = "Wood Panel" OrElse pSubChild.DrawingSettings.LayerName = "Daylight Opening") Then
                           'Don't do anything, this is taken care of elsewhere
                           Continue For
                       ElseIf pSubChild.Type <> AdvancedDrawingParametricTypes.Panel Then
                           ' Any non-panel type not excluded above, such as a traverse, sash
                           ' pocket or slab, is filled with the overlap image. Panels on other
                           ' layer names match no branch and are left unchanged.
                           pSubChild.DrawingSettings.DrawImage = True
                           'Make sure that the ADP is assigned an image if it is not a MDP Panel or DOP
                           pSubChild.DrawingSettings.ImagePath = "\\QA\Milenix\Images\General\OverlapStileFill.jpg"

                       End If
                   Next

                   'Add the arrow ADP if the StileAndRailADP is a slab that will be operated
                   AddADPOperationArrow(SourceSlab, StileAndRailADP, DrawOrder)

               End If
           End If
       End Sub

       ''' <summary>
       ''' Gives the base layer order for each element type before it is multiplied by DrawOrder.
       ''' Nothing and any unlisted type get 100. Stile and SashPocket get 110 and Mantons 105,
       ''' which places them above the 100-level rails, panels and slabs.
       ''' </summary>
       Private Function GetStileAndRailDrawOrder(ByVal SourceADP As AAdvacnedDrawingParametric) As Integer
           Dim pReturnValue As Integer = 100
           If SourceADP IsNot Nothing Then
               Select Case SourceADP.Type
                   Case AdvancedDrawingParametricTypes.Mantons
                       pReturnValue = 105
                   Case AdvancedDrawingParametricTypes.SlabGroup
                       pReturnValue = 100
                   Case AdvancedDrawingParametricTypes.Rail
                       pReturnValue = 100
                   Case AdvancedDrawingParametricTypes.Stile
                       pReturnValue = 110
                   Case AdvancedDrawingParametricTypes.SashPocket
                       pReturnValue = 110
                   Case AdvancedDrawingParametricTypes.Panel
                       pReturnValue = 100
                   Case AdvancedDrawingParametricTypes.Traverse
                       pReturnValue = 100
                   Case AdvancedDrawingParametricTypes.Slab
                       pReturnValue = 100
               End Select
           End If
           Return pReturnValue
       End Function

       ''' <summary>
       ''' Does nothing unless both arguments are set. The direction from GetArrowDirection decides
       ''' the outcome. None removes any existing "Arrow" adorner. Any other direction builds a new
       ''' adorner and stores it under "Arrow".
       ''' </summary>
       Private Sub AddADPOperationArrow(ByVal SourceSubUnit As AWindow, ByVal SourceSlabADP As AAdvacnedDrawingParametric, ByVal DrawOrder As Integer)
           If SourceSubUnit IsNot Nothing AndAlso SourceSlabADP IsNot Nothing Then
               'Add the arrow ADP if the StileAndRailADP is a slab that will be operated
               Dim ArrowDirection As SlidingOperationAdorner.SlidingDirections = GetArrowDirection(SourceSubUnit)
               Dim ArrowADP As SlidingOperationAdorner = Nothing
               If ArrowDirection <> SlidingOperationAdorner.SlidingDirections.None Then
                   ArrowADP = New SlidingOperationAdorner(SourceSlabADP, ArrowDirection)
                   'Set the width of the arrow ADP
                   ArrowADP.Width = SourceSlabADP.Width / 4
                   ArrowADP.Height = SourceSlabADP.Height / 10
                   ArrowADP.DrawingSettings.DrawImage = True
                   'Set the background image for the arrow ADP 
                   ArrowADP.DrawingSettings.ImagePath = "\\QA\Milenix\Images\General\OverlapStileFill.jpg"
                   ' Scales the adorner's own initial layer order by the same DrawOrder factor
                   ' used for the stiles and rails, so its position relative to them holds when
                   ' the caller changes the factor.
                   ArrowADP.DrawingSettings.LayerDrawOrder = ArrowADP.DrawingSettings.LayerDrawOrder * DrawOrder
                   'Recalculate the arrow ADP 
                   ArrowADP.Recalculate()
               ElseIf SourceSlabADP.Adorners.ContainsKey("Arrow") Then
                   'Remove the arrow
                   SourceSlabADP.Adorners.Remove("Arrow")
               End If

               If ArrowADP IsNot Nothing Then
                   ' Checking the key first lets a new arrow overwrite an earlier one instead of
                   ' being added a second time, so the slab holds at most one "Arrow" entry.
                   If SourceSlabADP.Adorners.ContainsKey("Arrow") Then
                       SourceSlabADP.Adorners("Arrow") = ArrowADP
                   Else
                       SourceSlabADP.Adorners.Add("Arrow", ArrowADP)
                   End If
               End If
           End If
       End Sub
#End Region

#Region "Custom Code Enumerations"

	''' <summary>
	''' Values are fixed explicitly, and 0 is the not-specified case, so stored numbers keep their
	''' meaning if members are reordered.
	''' </summary>
	Public Enum CSConnectorTypes
		NotSpecified = 0
		SideBySide = 1
		FemaleCentermeet = 2
		MaleCentermeet = 3
		Female90 = 4
		Male90 = 5
	End Enum

#End Region
End Class
