' Keeps the windows and mulls of a multi-high awning windowset in step with the set's own size,
' and holds this logic class's windowset dimension-change hooks. The sync files every window by
' its first grid cell into per-row and per-column lists. The first window of each column or row is
' the base whose call size, frame size and sticky flag later windows copy. Running X and Y totals
' add window sizes plus mull sizes while placing each mull. Stack heights split what is left after
' horizontal mulls and sticky windows among the column's non-sticky windows, and dimension changes
' pass through the Before hook, the windowset's own change logic, then the After hook.
Option Explicit On

Imports ZALDETIA.LoggingLibrary
Imports WeltaRia
Imports ZALDETIA.Protocols.QA
Imports ZALDETIA.Shared
Imports ZALDETIA.DatabaseLibrary
Imports ZALDETIA.DocGenLibrary
Imports ZALDETIA.Protocols.Hardware
Imports ZALDETIA.VisioLibrary
Imports ZALDETIA.ControlLibrary
Imports WeltaRia.Presentation
Imports System.Security.Principal
Imports ZALDETIA.EventLoggingLibrary

Partial Public Class WindowDimensionLogic
  Inherits NonCS_DimensionLogic

#Region "Public Functions"


#Region "Synch Stacks"

  Private Sub SyncWindowToWindowsetDimensions_MultiHighAwning(ByVal SourceWindowset As AWindowset)
    Dim ChangePerformed As Boolean = Not SourceWindowset.GrowSize
    ' The current answer's backend name for the tip-to-tip measurement type question is mapped to
    ' a TipToTipTypes value that picks both where tip-to-tip logic runs and which offsets it uses.
    Dim CurrentMeasurementTypeName As String = QnAHelpers.GetCurrentAnswersName(SourceWindowset, "TipToTip Measurement Type", NameTypes.BackendName)
    Dim g_lTipToTipType As TipToTipTypes = GetTipToTipType(CurrentMeasurementTypeName)
    ' Validate tip to tips
    If Not SourceWindowset.ParentWrapping Is Nothing AndAlso SourceWindowset.ParentWrapping.Count > 0 AndAlso _
      Not SourceWindowset.GrowSize Then
      ' With parent wrapping present, this early call and the one at the end cover complementary
      ' cases, so the standard tip-to-tip logic runs exactly once: here for belt or full-size
      ' types on a non-growing set, at the end for growing sets or any other type.
      If g_lTipToTipType = TipToTipTypes.BeltTT OrElse g_lTipToTipType = TipToTipTypes.FullSizeTT Then
        StandardTipToTipDimensionLogic(SourceWindowset, g_lTipToTipType)
      End If
    End If
    ' multi high awning
    Dim BaseWidth As Single
    Dim BaseHeight As Single
    Dim CurrentXPositions() As Single
    Dim CurrentYPositions() As Single
    Dim UsedRows() As Boolean
    Dim UsedColumns() As Boolean
    Dim CurrentRowWindows() As WindowList
    Dim CurrentColumnWindows() As WindowList
    Dim CurrentRowAnswers() As Answer
    Dim CurrentColumnAnswers() As Answer
    Dim currentw As AWindow

    BaseWidth = SourceWindowset.Width
    BaseHeight = SourceWindowset.Height
    ' X totals are kept per row, because widths add left to right along a row, and Y totals per
    ' column; a set 3 high and 2 wide gets row arrays of 3 entries and column arrays of 2.
    ReDim CurrentXPositions(SourceWindowset.NumberHigh - 1)
    ReDim CurrentYPositions(SourceWindowset.NumberWide - 1)
    ReDim UsedRows(SourceWindowset.NumberHigh - 1)
    ReDim UsedColumns(SourceWindowset.NumberWide - 1)
    ReDim CurrentRowWindows(SourceWindowset.NumberHigh - 1)
    ReDim CurrentColumnWindows(SourceWindowset.NumberWide - 1)
    ReDim CurrentRowAnswers(SourceWindowset.NumberHigh - 1)
    ReDim CurrentColumnAnswers(SourceWindowset.NumberWide - 1)
    Dim MaxRowsColumns As Integer = IIf(SourceWindowset.NumberHigh > SourceWindowset.NumberWide, SourceWindowset.NumberHigh, SourceWindowset.NumberWide)
    ' set initial values
    Dim RowInx As Integer
    Dim ColumnInx As Integer
    Dim l_sngCurrentWidth As Single
    Dim l_sngTargetWidth As Single
    ' The loop runs to the larger count inclusive, and the UBound checks keep each array in range.
    ' Every row starts at StartX and every column at StartY, each with an empty window list, its
    ' used flag set and no base answer.
    For RowInx = 0 To MaxRowsColumns
      If RowInx <= UBound(CurrentXPositions) Then
        CurrentXPositions(RowInx) = SourceWindowset.StartX
        CurrentRowWindows(RowInx) = New WindowList
        UsedRows(RowInx) = True
        CurrentRowAnswers(RowInx) = Nothing
      End If
      If RowInx <= UBound(CurrentYPositions) Then
        CurrentYPositions(RowInx) = SourceWindowset.StartY
        CurrentColumnWindows(RowInx) = New WindowList
        UsedColumns(RowInx) = True
        CurrentColumnAnswers(RowInx) = Nothing
      End If
    Next
    ' loop through all of the windows and collect the necessary data
    Dim RowNumber As Integer
    Dim ColumnNumber As Integer
    ' Windows with no grid positions are skipped. Only the first grid position files a window, so
    ' a window spanning several cells lands in one row list and one column list.
    For Each currentw In SourceWindowset.Windows
      If Not currentw.GridPositions Is Nothing AndAlso currentw.GridPositions.Count > 0 Then
        RowNumber = currentw.GridPositions(0).Row
        ColumnNumber = currentw.GridPositions(0).Column
        ' The Contains checks keep a window from being listed twice in the same row or column.
        If Not CurrentRowWindows(RowNumber).Contains(currentw) Then
          CurrentRowWindows(RowNumber).Add(currentw)
        End If
        If Not CurrentColumnWindows(ColumnNumber).Contains(currentw) Then
          CurrentColumnWindows(ColumnNumber).Add(currentw)
        End If
        ' The width base is the window at list position ColumnNumber in row 0, and the height base
        ' is at list position RowNumber in column 0, so both lists must already hold enough
        ' windows; SourceWindowset.Windows has to list the first row and column ahead of the cells
        ' that refer to them. The answer slot is passed ByRef, so a base window writes it and
        ' later windows in that line read it.
        ValidateSize_MultiHighAwning(ExtendedMeasurementTypes.Width, SourceWindowset, currentw, CurrentRowWindows(0).Item(ColumnNumber), CurrentColumnAnswers(ColumnNumber), RowNumber)
        ValidateSize_MultiHighAwning(ExtendedMeasurementTypes.Height, SourceWindowset, currentw, CurrentColumnWindows(0).Item(RowNumber), CurrentRowAnswers(RowNumber), ColumnNumber)
        ' And binds tighter than AndAlso, so a flag stays True only while every window seen in
        ' that line is sticky and the set is not growing. The flags are taken before the
        ' single-unit resets below clear any sticky flags.
        UsedColumns(ColumnNumber) = UsedColumns(ColumnNumber) And currentw.StickyHeight AndAlso Not SourceWindowset.GrowSize
        UsedRows(RowNumber) = UsedRows(RowNumber) And currentw.StickyWidth AndAlso Not SourceWindowset.GrowSize
        ' A single-window set frees both dimensions, a single column frees width only, and a
        ' single row frees height only.
        If SourceWindowset.Windows.Count = 1 Then
          currentw.StickyWidth = False
          currentw.StickyHeight = False
        ElseIf SourceWindowset.NumberWide = 1 Then
          currentw.StickyWidth = False
        ElseIf SourceWindowset.NumberHigh = 1 Then
          currentw.StickyHeight = False
        End If
        ' track what the appropriate value would be

        CurrentXPositions(RowNumber) += currentw.Width
        CurrentXPositions(RowNumber) += GetRightMullWidth_MultiHighAwning(SourceWindowset, currentw, CurrentXPositions(RowNumber))
        CurrentYPositions(ColumnNumber) += currentw.Height
        CurrentYPositions(ColumnNumber) += GetTopMullHeight_MultiHighAwning(SourceWindowset, currentw, CurrentYPositions(ColumnNumber))
      End If
    Next

    ' perform final checks
    For ColumnInx = 0 To MaxRowsColumns
      ' Spans are measured from the start offsets, so a row ending at StartX + 60 has a width of
      ' 60 to compare against the set's Width when the set is growing.
      If ColumnInx <= UBound(CurrentXPositions) Then
        l_sngCurrentWidth = CurrentXPositions(ColumnInx) - SourceWindowset.StartX
        If l_sngCurrentWidth > 0 AndAlso l_sngCurrentWidth <> SourceWindowset.Width AndAlso SourceWindowset.GrowSize Then
        End If
      End If
      If ColumnInx <= UBound(CurrentYPositions) Then
        l_sngTargetWidth = CurrentYPositions(ColumnInx) - SourceWindowset.StartY
        If l_sngTargetWidth > 0 AndAlso l_sngTargetWidth <> SourceWindowset.Height AndAlso SourceWindowset.GrowSize Then
        End If
      End If
    Next
    If Not SourceWindowset.ParentWrapping Is Nothing AndAlso SourceWindowset.ParentWrapping.Count > 0 Then
      If SourceWindowset.GrowSize OrElse (g_lTipToTipType <> TipToTipTypes.FullSizeTT AndAlso g_lTipToTipType <> TipToTipTypes.BeltTT) Then
        StandardTipToTipDimensionLogic(SourceWindowset, g_lTipToTipType)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Clears the sticky width on each window in the list; Nothing or an empty list is left alone.
  ''' </summary>
  Private Sub ResetStickyWidths(ByVal WindowRow As WindowList)
    If Not WindowRow Is Nothing AndAlso WindowRow.Count > 0 Then
      Dim currentw As AWindow
      For Each currentw In WindowRow
        currentw.StickyWidth = False
      Next
    End If
  End Sub
  ''' <summary>
  ''' Clears the sticky height on each window in the list; Nothing or an empty list is left alone.
  ''' </summary>
  Private Sub ResetStickyHeights(ByVal WindowColumn As WindowList)
    If Not WindowColumn Is Nothing AndAlso WindowColumn.Count > 0 Then
      Dim currentw As AWindow
      For Each currentw In WindowColumn
        currentw.StickyHeight = False
      Next
    End If
  End Sub
  ''' <summary>
  ''' Returns False with no hooks run when the named dimension is missing or already holds the
  ''' value. Otherwise the old state is cloned before the write, so all three change steps receive
  ''' both the new and old dimension, in the order Before, windowset, After.
  ''' </summary>
  Private Function UpdateDimensionalValue_MultiHighAwning(ByVal SourceWindowset As AWindowset, ByVal DimensionName As String, ByVal Value As Single) As Boolean

    Dim CurrentDimension As Dimension = SourceWindowset.Dimensions(DimensionName)
    If Not CurrentDimension Is Nothing Then
      If CurrentDimension.Value <> Value Then
        Dim OldDimension As Dimension = CurrentDimension.Clone
        CurrentDimension.Value = Value
        BeforeWindowSetDimensionChangeLogic(CurrentDimension, OldDimension, SourceWindowset)
        SourceWindowset.DimensionChangeLogic(CurrentDimension, OldDimension)
        AfterWindowSetDimensionChangeLogic(CurrentDimension, OldDimension, SourceWindowset)
        Return True
      End If
    End If
    Return False
  End Function
  ''' <summary>
  ''' Gets mull widths in a left to right format
  ''' </summary>
  Private Function GetRightMullWidth_MultiHighAwning(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal CurrentStartX As Single) As Single

    ' if there is a mull, reset its information
    Dim CurrentMull As Mull
    Dim MullWidthTotal As Single
    ' Only mulls that belong to the set count. Transoms and mullions with an answer take that
    ' answer's float value and others take their Value; each mull starts at CurrentStartX. The
    ' return is assigned rather than added, so it is the width of the last matching mull, or 0
    ' when none match.
    For Each CurrentMull In SourceWindow.RightMulls
      If SourceWindowset.mulls.Contains(CurrentMull) Then
        If (CurrentMull.MullType = MullTypes.Transom Or CurrentMull.MullType = MullTypes.Mullion) And Not CurrentMull.CurrentAnswer Is Nothing Then
          CurrentMull.Width = CurrentMull.CurrentAnswer.FloatValue
        Else


          CurrentMull.Width = CurrentMull.Value
        End If
        CurrentMull.StartX = CurrentStartX
        MullWidthTotal = CurrentMull.Width
        ' A mull with no shape, in a set that does not share vertical mulls, is stretched to the
        ' window's height and aligned to the set's top StartY.
        If CurrentMull.GetShape Is Nothing AndAlso Not WindowsetsShareVMulls(SourceWindowset) Then
          CurrentMull.Height = SourceWindow.Height
          CurrentMull.StartY = SourceWindowset.StartY
        End If
      End If
    Next
    Return MullWidthTotal
  End Function

  ''' <summary>
  ''' Mirrors the right-mull routine along Y: the height comes from the answer or Value, the mull
  ''' starts at CurrentStartY, and shapeless mulls take the window's width and the set's StartX. The
  ''' height of the last matching mull is returned, or 0 when none match.
  ''' </summary>
  Private Function GetTopMullHeight_MultiHighAwning(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal CurrentStartY As Single) As Single
    Dim CurrentMull As Mull
    Dim MullHeightTotal As Single
    For Each CurrentMull In SourceWindow.TopMulls
      If SourceWindowset.mulls.Contains(CurrentMull) Then
        If (CurrentMull.MullType = MullTypes.Transom Or CurrentMull.MullType = MullTypes.Mullion) And Not CurrentMull.CurrentAnswer Is Nothing Then
          CurrentMull.Height = CurrentMull.CurrentAnswer.FloatValue
        Else
          CurrentMull.Height = CurrentMull.Value
        End If
        CurrentMull.StartY = CurrentStartY
        MullHeightTotal = CurrentMull.Height
        If CurrentMull.GetShape Is Nothing AndAlso Not WindowsetsShareVMulls(SourceWindowset) Then
          CurrentMull.Width = SourceWindow.Width
          CurrentMull.StartX = SourceWindowset.StartX
        End If
      End If
    Next
    Return MullHeightTotal
  End Function

  ''' <summary>
  ''' Measurement picks either the Frame and Call Width pair or the Height pair. BaseIndex 0 marks
  ''' the first window in its line; its call-size answer is stored through the ByRef slot. Nothing
  ''' is done when the window has no frame dimension of that kind.
  ''' </summary>
  Private Sub ValidateSize_MultiHighAwning(ByVal Measurement As ExtendedMeasurementTypes, ByVal SourceWindowset As AWindowset, ByVal CurrentWindow As AWindow, ByVal BaseWindow As AWindow, ByRef BaseCallSize As Answer, ByVal BaseIndex As Integer)
    Dim CurrentFrameSize As Dimension = CurrentWindow.Dimensions(IIf(Measurement = ExtendedMeasurementTypes.Width, _
            "Frame Width", "Frame Height"))
    Dim CurrentCallSize As Dimension = CurrentWindow.Dimensions(IIf(Measurement = ExtendedMeasurementTypes.Width, _
            "Call Width", "Call Height"))
    Dim l_blnMakeExclusiveFromWindowset As Boolean
    If Not CurrentFrameSize Is Nothing Then
      l_blnMakeExclusiveFromWindowset = Not SourceWindowset.GrowSize
      If Not CurrentCallSize Is Nothing AndAlso CurrentCallSize.Visible Then
        If BaseIndex = 0 Then
          BaseCallSize = CurrentCallSize.CurrentAnswer
        ElseIf Not BaseCallSize Is Nothing AndAlso Not BaseCallSize Is CurrentCallSize.CurrentAnswer Then
          CurrentWindow.TrackDimensionChange(CurrentCallSize, CurrentCallSize.Answers(BaseCallSize.BackendName))
        End If
        CurrentCallSize.RequireAllUnitsInWindowSetSelected = False
        ' Only the base window's call and frame sizes stay editable; every later window in the
        ' line is locked to the base.
        CurrentCallSize.Locked = BaseIndex <> 0
        ' The frame size leaves the all-units requirement either when the set is not growing or
        ' when the call answer's backend name contains "custom" in any letter case.
        l_blnMakeExclusiveFromWindowset = l_blnMakeExclusiveFromWindowset OrElse (Not CurrentCallSize.CurrentAnswerBackendName Is Nothing AndAlso CurrentCallSize.CurrentAnswerBackendName.ToLower.Contains("custom"))
      End If
      If l_blnMakeExclusiveFromWindowset Then
        CurrentFrameSize.RequireAllUnitsInWindowSetSelected = False
        CurrentFrameSize.Locked = BaseIndex <> 0
      End If
      ' Later windows copy the base's sticky flag and frame size, so with a 36-wide base a later
      ' frame width of 34 becomes 36.
      If BaseIndex <> 0 Then

        Select Case Measurement

          Case ExtendedMeasurementTypes.Width
            CurrentWindow.StickyWidth = BaseWindow.StickyWidth
            If CurrentFrameSize.Value <> BaseWindow.Width Then
              CurrentFrameSize.Value = BaseWindow.Width
            End If
          Case ExtendedMeasurementTypes.Height
            CurrentWindow.StickyHeight = BaseWindow.StickyHeight
            If CurrentFrameSize.Value <> BaseWindow.Height Then
              CurrentFrameSize.Value = BaseWindow.Height
            End If
        End Select
      End If
    End If
  End Sub


  Public Overrides Sub IncrementHeight_SyncStack(ByVal Sourcewindowset As AWindowset, ByVal KeepWindowHeights As Boolean, ByVal oWindow As AWindow, ByRef oCurrentStartY As Single)
    ' In a single-high set that is not growing, a window whose height differs from the set's
    ' height switches the set to growing, which makes the branch below keep that window's own
    ' height.
    If CSSharedFunctions.QATranslate_IsTranslateAllowed(oWindow, 54) Then
      If Sourcewindowset.NumberHigh = 1 And Not Sourcewindowset.GrowSize And Not CommonConstants.SinglesAreEqual(Sourcewindowset.Height, oWindow.Height) Then Sourcewindowset.GrowSize = True
    End If
    ' The ByRef oCurrentStartY cursor advances by the window's height, and a non-positive height
    ' leaves it where it is.
    If Sourcewindowset.GrowSize = True Or KeepWindowHeights Then
      If oWindow.Height > 0 Then oCurrentStartY += oWindow.Height
    Else
      ' Windows.IndexOf gives the index that GetWindowHeight reads from WindowsGrid.Windows, so
      ' both lists must share the same order. The computed share is written as the frame height,
      ' answered by logic.
      Dim oWindowHeight As Single =
      GetWindowHeight(Sourcewindowset, Sourcewindowset.Windows.IndexOf(oWindow))
      If oWindowHeight > 0 Then
        oCurrentStartY += oWindowHeight
        oWindow.Dimensions.Item("Frame Height").SetValueAndAnsweredBy(oWindowHeight, AnsweredBy.PSW_Logic)
      End If
    End If
  End Sub

#End Region

#End Region

#Region "Linked Windows Resizing"
  ''' <summary>
  ''' The window's top-most cell picks the column whose stack is measured. A sticky-height window
  ''' keeps its own height; otherwise the share is the set height minus horizontal mull heights and
  ''' sticky heights, divided among the non-sticky windows in that column.
  ''' </summary>
  Private Function GetWindowHeight(ByVal SourceWindowSet As AWindowset, ByVal UnitNumber As Integer) As Single
    Dim l_IncludesColumn As Boolean
    Dim CurrentMulls As MullList
    Dim TotalWindows As Integer = 0
    Dim VMullHeight As Single = 0
    Dim TotalHeight As Single
    Dim VMullWidth As Single = 0
    Dim StickyHeight As Single = 0
    Dim CurrentWindowHeight As Single = 0

    Dim currentw As AWindow
    ' Starting from a large sentinel lets the first grid position found always count as the
    ' top-most.
    Dim StartingRow As Integer = 99999999
    Dim StartingColumn As Integer = 99999999
    CurrentMulls = New MullList
    l_IncludesColumn = False
    currentw = SourceWindowSet.WindowsGrid.Windows(UnitNumber)
    With currentw
      For Each CurrentPosition As GridPosition In .GridPositions
        If CurrentPosition.Row < StartingRow Then
          StartingRow = CurrentPosition.Row
          StartingColumn = CurrentPosition.Column
        End If
      Next
    End With

    If currentw.StickyHeight Then
      ' we will need to know how mulls are handled
      CurrentWindowHeight = currentw.Height
    Else
      ' calculate the number of windows in the stack
      For Each AWin As AWindow In SourceWindowSet.WindowsGrid.Windows
        l_IncludesColumn = False
        For Each GP As GridPosition In AWin.GridPositions
          If GP.Column = StartingColumn Then l_IncludesColumn = True
        Next

        If l_IncludesColumn Then
          ' A mull between two stacked windows is both one window's bottom mull and the other's
          ' top mull, but the loop below walks the set's mull list, so each mull is counted once.
          ' Example: height 100, two 2-high mulls, one 30-high sticky window and two others give
          ' (100 - 4 - 30) / 2 = 33.
          CurrentMulls.AddRange(AWin.TopMulls)
          CurrentMulls.AddRange(AWin.BottomMulls)
          If Not AWin.StickyHeight Then
            TotalWindows += 1
          Else
            StickyHeight += AWin.Height
          End If
        End If
      Next
      If SourceWindowSet.ProductConfiguration = ProductConfigurations.Multi_High_Awning Then
        ' calculate the height of the stack
        Dim MullList As New MullList
        MullList = SourceWindowSet.mulls
        For Each CurrentMull As Mull In MullList
          If CurrentMull.MullOrientation = MullOrientations.Horizontal Then
            If CurrentMulls.Contains(CurrentMull) OrElse CurrentMulls.Contains(CurrentMull) Then
              If Not CurrentMull.CurrentAnswer Is Nothing Then
                VMullHeight += CurrentMull.CurrentAnswer.FloatValue
              Else
                VMullHeight += CurrentMull.Value
              End If
            End If
          End If
        Next
      End If
      TotalHeight = SourceWindowSet.Height - VMullHeight - StickyHeight
      CurrentWindowHeight = TotalHeight / TotalWindows
    End If
    Return CurrentWindowHeight
  End Function

  ''' <summary>
  ''' And binds tighter than Or, so a width change always resets the radius while a height change
  ''' resets it only when the radius is not positive. The radius becomes twice the width, and a
  ''' non-positive short side is set to height - (r - sqrt(r² - w²)); width 10 and height 20 give r
  ''' 20 and a short side of about 17.32.
  ''' </summary>
  Public Overrides Sub DimensionChangeLogicQuarterEyebrowAboveSpringline(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal windowset As AWindowset)

    Dim rdm As Dimension = windowset.Dimensions("Overall Frame Radius")
    If rdm IsNot Nothing AndAlso (NewDimension.BackendName = "Overall Frame Width" _
       Or NewDimension.BackendName = "Overall Frame Height" _
       And (rdm.Value <= 0)) AndAlso rdm IsNot Nothing Then
      rdm.Value = windowset.Width * 2
      If windowset.Width > 0 And windowset.Height > 0 Then
        Dim shortSide As Dimension = windowset.Dimensions("Overall Frame Short Side")

        If shortSide IsNot Nothing AndAlso shortSide.Value <= 0 Then
          shortSide.Value = CSng(windowset.Height - (rdm.Value - Math.Sqrt(Math.Pow(rdm.Value, 2) _
            - Math.Pow(windowset.Width, 2))))
        End If

      End If
    End If

    If NewDimension IsNot Nothing Then
      Select Case NewDimension.BackendName
        ' A short side at or above the frame height is reverted to its old value. Without a
        ' Standard Radius dimension, the radius is raised to the minimum for the width and the
        ' height minus the short side, and the radius is validated in every case. Other dimensions
        ' go to the base logic.
        Case "Overall Frame Short Side"
          Dim l_sngShortSide As Single = 0

          ' Make sure Short Side stays below the frame height
          If Not windowset.Dimensions("Overall Frame Height") Is Nothing Then
            If windowset.Dimensions("Overall Frame Short Side").Value >= windowset.Dimensions("Overall Frame Height").Value Then
              NewDimension.Value = OldDimension.Value
            End If
          End If

          If Not IsNothing(windowset.Dimensions("Standard Radius")) Then
            Dim l_sngTempRadius = windowset.Dimensions("Standard Radius").Value
            If l_sngTempRadius > 0 Then
              ' do nothing
            End If
          ElseIf windowset.Dimensions("Overall Frame Short Side").Value > 0 Then
            'We need to keep the radius at least the minimum for the short side
            l_sngShortSide = windowset.Dimensions("Overall Frame Height").Value - windowset.Dimensions("Overall Frame Short Side").Value
            Dim l_sngTempRadius = CalcMinRadius(windowset.Dimensions("Overall Frame Width").Value, l_sngShortSide)
            If windowset.Dimensions("Overall Frame Radius").Value < l_sngTempRadius Then
              windowset.Dimensions("Overall Frame Radius").Value = l_sngTempRadius
            End If
          End If
          ValidateRadiusQuarterEyebrowAboveSpringline(windowset)
        Case Else
          MyBase.DimensionChangeLogicQuarterEyebrowAboveSpringline(NewDimension, OldDimension, windowset)
      End Select
    Else
      MyBase.DimensionChangeLogicQuarterEyebrowAboveSpringline(NewDimension, OldDimension, windowset)
    End If

  End Sub

#Region "BeforeWindowSetDimensionChangeLogic"
  Public Overrides Sub BeforeWindowSetDimensionChangeLogic(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal windowset As AWindowset)
    ' For bow or bay sets, changes to the width family return before any later step or base call,
    ' and a change to the overall height only syncs call sizes.
    If (BB_IsBowBay(windowset)) Then
      Select Case NewDimension.BackendName
        Case "Flanker Frame Width"
          Exit Sub
        Case "Center Frame Width"
          Exit Sub
        Case "Individual Frame Width"
          Exit Sub
        Case "Overall Frame Width"
          Exit Sub
        Case "TipToTip Width"
          Exit Sub
        Case "Overall Frame Height"
          BB_SyncCallSizeValues(NewDimension, OldDimension, windowset)
          Exit Sub
      End Select
    End If
    ' A brickmould tip-to-tip width drives the frame width back down by the side offsets, for
    ' example 50 with 1.5 on each side gives 47. Other measurement types leave the frame width
    ' unchanged here.
    If NewDimension.BackendName = "TipToTip Width" Then
      Dim frameWidth As Dimension = windowset.Dimensions("Overall Frame Width")
      Dim offset As OffsetSettings = Nothing
      If windowset.Dimensions("TipToTip Measurement Type") IsNot Nothing Then
        If windowset.Dimensions("TipToTip Measurement Type").CurrentAnswer IsNot Nothing Then
          If windowset.Dimensions("TipToTip Measurement Type").CurrentAnswer.BackendName = "Brickmould" Then
            offset = GetTipToTipOffsets(windowset, TipToTipTypes.BrickMouldTT)
          End If
        End If
      End If

      If frameWidth IsNot Nothing AndAlso offset IsNot Nothing Then
          frameWidth.Value = CSng(NewDimension.Value - (offset.LeftSideOffset + offset.RightSideOffset))
          windowset.TrackDimensionChange(frameWidth, frameWidth.Value)
      End If
    End If


    ' Changing the measurement type on a non-growing set rebuilds both tip-to-tip sizes as the
    ' frame size plus that type's offsets.
    If NewDimension.BackendName = "TipToTip Measurement Type" And Not windowset.GrowSize Then
      Dim measurementType As TipToTipTypes = GetTipToTipType(NewDimension.CurrentAnswer.BackendName)
      Dim offset As OffsetSettings = GetTipToTipOffsets(windowset, measurementType)
      QnAHelpers.SetDimensionValue(windowset, "TipToTip Width", CSng(windowset.Dimensions.GetDimensionValue("Overall Frame Width") + offset.LeftSideOffset + offset.RightSideOffset))
      QnAHelpers.SetDimensionValue(windowset, "TipToTip Height", CSng(windowset.Dimensions.GetDimensionValue("Overall Frame Height") + offset.BottomOffset + offset.TopOffset))
    End If

    ' GrowSize is captured before the radius validation and base logic and restored afterwards, so
    ' neither can leave the set's grow mode changed.
    Dim grow As Boolean = windowset.GrowSize
    ValidateDLORadiusDimensions(NewDimension, OldDimension, windowset)
    MyBase.BeforeWindowSetDimensionChangeLogic(NewDimension, OldDimension, windowset)
    If windowset.GrowSize <> grow Then windowset.GrowSize = grow
  End Sub
#End Region
#Region "AfterWindowSetDimensionChangeLogic"
  ''' <summary>
  ''' Adds nothing beyond the base step; it is the last of the three calls made for each changed
  ''' windowset dimension.
  ''' </summary>
  Public Overrides Sub AfterWindowSetDimensionChangeLogic(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal windowset As AWindowset)
    MyBase.AfterWindowSetDimensionChangeLogic(NewDimension, OldDimension, windowset)
  End Sub
#End Region


#End Region
End Class
