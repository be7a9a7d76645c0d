' Works out where a glass sits within its window, flattens multilevel BOM trees, derives lite
' counts from combined grille CNC geometry, and checks radius grille bars against standard hub
' sizes. The position helpers rank a glass by sorting the StartX or StartY values of all glasses
' in its window and matching the glass against that order. The lite-count path combines a window's
' grille bars into segments and builds a GlassGrilleCNC per glass. It then either copies the
' counts into a LiteCountStuff or writes them into each glass's lite-count questions.
' TDLLitesFromCNC reuses the same setup to turn TDL lites into glass sizes, and ValidateHubSize
' adds AutoFix limitations to a window when its radius bars fall short of the standard hub values.
Imports WeltaRia
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes

Partial Public Class GrilleAppQuestionFiltering_Grids
  Inherits WeltaRia.VSAPKLibrary


#Region " Lite Count Info "

  ''' <summary>
  ''' Ranks oGlass by comparing its StartX or StartY with the sorted starting coordinates of every
  ''' glass in the window, so an index says how many glasses start before this one on that axis.
  ''' When glasses share a coordinate, the first sorted index with that value wins, so they all get
  ''' the same location. A window with no glass, no parent window set, or no matching coordinate
  ''' returns Location.Left.
  ''' </summary>
  Public Function GetGlassLocation(ByVal Window As Window, ByVal oGlass As WeltaRia.Glass) As Location
    'Returns the relative position of oGlass based on Glass index within Window

    Dim iGlass As Integer
    ' Sized Count - 1, so a window with no glass gives empty arrays, UBound is -1 and the loop
    ' below never runs.
    Dim glassX(Window.glass.Count - 1) As Single
    Dim glassY(Window.glass.Count - 1) As Single
    For iGlass = 0 To Window.glass.Count - 1
      glassX(iGlass) = Window.glass.Item(iGlass).StartX
      glassY(iGlass) = Window.glass.Item(iGlass).StartY
    Next
    If Window.glass.Count > 1 Then
      ' Each axis is sorted on its own, so after this glassX(i) and glassY(i) no longer need to
      ' belong to the same glass.
      Array.Sort(glassX)
      Array.Sort(glassY)
    End If
    GetGlassLocation = Location.Left 'Default Position
    If Not Window.ParentWindowset Is Nothing Then
      For iGlass = 0 To UBound(glassY)
        ' Descriptions containing "Hung" or "P over P" rank glasses vertically by StartY; every
        ' other window ranks them horizontally by StartX. The test gives the same result on every
        ' pass.
        If InStr(Window.ShortDescription, "Hung") > 0 Or InStr(Window.ShortDescription, "P over P") > 0 Then
          'Hung or Double Hung
          If glassY(iGlass) = oGlass.StartY Then
            ' Trace for two glasses with StartY 0 and 30: the glass at 0 is index 0 and gets
            ' Bottom; the one at 30 is index 1, which is also UBound, and gets Top. With three
            ' glasses, both index 1 and index 2 fail that two-glass test and get Middle.
            If iGlass = 0 Then
              Return Location.Bottom
            ElseIf iGlass = 1 And iGlass = UBound(glassY) Then
              Return Location.Top
            Else
              Return Location.Middle
            End If
          End If
        Else
          ' Maps the sorted X index and the glass count to a location: a single glass is Left;
          ' with more, index 0 is LeftCenter; index 1 is Center, Middle or MiddleX for 2, 3 or 4
          ' glasses; index 2 is Center for 3 or MiddleX_Right for 4; index 3 is always Center.
          If glassX(iGlass) = oGlass.StartX Then
            Select Case iGlass
              Case 0  'Left
                Select Case Window.glass.Count
                  Case 1  'Left
                    Return Location.Left
                  Case Else 'Left,Right
                    Return Location.LeftCenter
                End Select
              Case 1  'Left,Right
                Select Case Window.glass.Count
                  Case 2  'Left,Right
                    Return Location.Center
                  Case 3  'Left, Center, Right
                    Return Location.Middle
                  Case 4  'Left, Center From Left, Center From Right, Right
                    Return Location.MiddleX
                End Select
              Case 2  'Left, Center From Left, Center From Right, Right OR Left, Center, Right
                Select Case Window.glass.Count
                  Case 3  'Left, Center From Left, Right
                    Return Location.Center
                  Case 4   'Left, Center From Left, Center From Right, Right
                    Return Location.MiddleX_Right
                End Select
              Case 3  'Left, Center From Left, Center From Right, Right
                Return Location.Center
            End Select
            ' Reached only when the index and count pair has no case above, such as index 1 of
            ' five glasses; the loop stops and the Left default is returned.
            Exit For
          End If
        End If
      Next iGlass
    End If
  End Function
  ''' <summary>
  ''' Same ranking as GetGlassLocation but returns a label. Horizontally the labels run Glass1 to
  ''' Glass4 from the smallest StartX; vertically they run from the largest StartY down. Returns an
  ''' empty string when there is no parent window set, no match, or no case for the index and count.
  ''' </summary>
  Public Function GetGlassLocationPosition(ByVal Window As Window, ByVal oGlass As WeltaRia.Glass) As String
    'Returns the relative position of oGlass based on Glass index within Window

    Dim iGlass As Integer
    Dim glassX(Window.glass.Count - 1) As Single
    Dim glassY(Window.glass.Count - 1) As Single
    GetGlassLocationPosition = ""
    For iGlass = 0 To Window.glass.Count - 1
      glassX(iGlass) = Window.glass.Item(iGlass).StartX
      glassY(iGlass) = Window.glass.Item(iGlass).StartY
    Next
    If Window.glass.Count > 1 Then
      Array.Sort(glassX)
      Array.Sort(glassY)
    End If
    GetGlassLocationPosition = "" 'Default Position
    If Not Window.ParentWindowset Is Nothing Then
      For iGlass = 0 To UBound(glassY)
        If InStr(Window.ShortDescription, "Hung") > 0 Or InStr(Window.ShortDescription, "P over P") > 0 Then
          'Hung or Double Hung
          If glassY(iGlass) = oGlass.StartY Then
            ' Trace for three stacked glasses with StartY 0, 20 and 40: 0 is index 0 and gets
            ' Glass3, 20 gets Glass2, and 40 is UBound and gets Glass1. A lone glass is index 0
            ' with no matching count case, so the loop exits and the empty default stays.
            If iGlass = 0 Then
              Select Case Window.glass.Count
                Case 2
                  Return "Glass2"
                Case 3
                  Return "Glass3"
              End Select
              Exit For
            ElseIf iGlass = UBound(glassY) Then
              Return "Glass1"
            Else
              Return "Glass2"
            End If
          End If
        Else
          ' Horizontal labels follow the sorted X index: index 0 to 3 give Glass1 to Glass4. With
          ' five or more glasses, indexes 1, 2 and 4 onward have no case and return the empty
          ' string.
          If glassX(iGlass) = oGlass.StartX Then
            Select Case iGlass
              Case 0  'Left
                Select Case Window.glass.Count
                  Case 1  'Left
                    Return "Glass1"
                  Case Else 'Left,Right
                    Return "Glass1"
                End Select
              Case 1  'Left,Right
                Select Case Window.glass.Count
                  Case 2  'Left,Right
                    Return "Glass2"
                  Case 3  'Left, Center, Right
                    Return "Glass2"
                  Case 4  'Left, Center From Left, Center From Right, Right
                    Return "Glass2"
                End Select
              Case 2  'Left, Center From Left, Center From Right, Right OR Left, Center, Right
                Select Case Window.glass.Count
                  Case 3  'Left, Center From Left, Right
                    Return "Glass3"
                  Case 4   'Left, Center From Left, Center From Right, Right
                    Return "Glass3"
                End Select
              Case 3  'Left, Center From Left, Center From Right, Right
                Return "Glass4"
            End Select
            Exit For
          End If
        End If
      Next iGlass
    End If
  End Function
  ''' <summary>
  ''' The three short overloads pass Nothing for whichever source is not given; all flattening
  ''' happens in the two-argument form.
  ''' </summary>
  Private Shared Function CreateMLBList() As TormeVex.MultilevelBomList
    Return CreateMLBList(Nothing, Nothing)
  End Function
  Private Shared Function CreateMLBList(ByVal oW As WeltaRia.AWindow) As TormeVex.MultilevelBomList
    Return CreateMLBList(oW, Nothing)
  End Function
  Private Shared Function CreateMLBList(ByRef oC As WeltaRia.VSACommon) As TormeVex.MultilevelBomList
    Return CreateMLBList(Nothing, oC)
  End Function

  ''' <summary>
  ''' Flattens a multilevel BOM breadth-first. The roots of oW, or of oC when oW is Nothing, come
  ''' first; then every child of the current level is appended before the next level is visited. oW
  ''' wins when both are given, and a node reached through several parents is added once for each.
  ''' </summary>
  Private Shared Function CreateMLBList(ByVal oW As WeltaRia.AWindow, ByRef oC As WeltaRia.VSACommon) As TormeVex.MultilevelBomList
    Dim blnMLBListHasItems As Boolean
    Dim oMLBList_Root As New TormeVex.MultilevelBomList
    Dim oMLBList_Iterating As New TormeVex.MultilevelBomList
    Dim oMLBList_Temp As TormeVex.MultilevelBomList
    Dim oMLB_Root As TormeVex.MultilevelBom
    Dim oMLB_NodeChildren As TormeVex.MultilevelBom

    If Not IsNothing(oW) Then
      If oW.MultiLevelBOM.Count > 0 Then
        For Each oMLB_Root In oW.MultiLevelBOM
          oMLBList_Root.Add(oMLB_Root)
          oMLBList_Iterating.Add(oMLB_Root)
        Next
      End If
    Else
      ' An exception while reading oC, for example when it is Nothing, is caught. Roots already
      ' added stay in the lists and the remaining roots are skipped.
      Try
        If oC.MultiLevelBOM.Count > 0 Then
          For Each oMLB_Root In oC.MultiLevelBOM
            oMLBList_Root.Add(oMLB_Root)
            oMLBList_Iterating.Add(oMLB_Root)
          Next
        End If
      Catch
      End Try
    End If

    blnMLBListHasItems = True

    ' Each pass replaces the working level with the children of the current one. The loop ends on
    ' the first level with no children, so it relies on the tree holding no cycles.
    Do While blnMLBListHasItems

      oMLBList_Temp = New TormeVex.MultilevelBomList
      For Each oMLB_Root In oMLBList_Iterating
        If oMLB_Root.Count > 0 Then
          For Each oMLB_NodeChildren In oMLB_Root
            oMLBList_Temp.Add(oMLB_NodeChildren)
            oMLBList_Root.Add(oMLB_NodeChildren)
          Next
        End If
      Next oMLB_Root

      If oMLBList_Temp.Count = 0 Then
        blnMLBListHasItems = False
      Else
        oMLBList_Iterating = oMLBList_Temp
      End If

    Loop
    Return oMLBList_Root
  End Function
  ''' <summary>
  ''' Returns False, the Boolean default, when oWG is Nothing, since the function then ends without
  ''' a Return.
  ''' </summary>
  Public Function calcGrilleLites(ByVal oWG As WeltaRia.AWindowGroup) As Boolean
    If Not IsNothing(oWG) Then
      Return CalcLitesFromCNC(oWG)
    End If
  End Function
  ''' <summary>
  ''' Both wrappers forward to DoCalcLitesFromCNC; the one without offsets passes a new
  ''' OffsetSettings.
  ''' </summary>
  Private Sub CalcLitesFromCNCWithOffsets(ByVal oSubUnit As Window, ByRef LiteCountInfo As GrilleAppQuestionFiltering_Grids.LiteCountStuff, Offsets As OffsetSettings)
    Call DoCalcLitesFromCNC(oSubUnit, LiteCountInfo, Offsets)
  End Sub

  Private Sub CalcLitesFromCNC(ByVal oSubUnit As Window, ByRef LiteCountInfo As GrilleAppQuestionFiltering_Grids.LiteCountStuff)
    Call DoCalcLitesFromCNC(oSubUnit, LiteCountInfo, New OffsetSettings)
  End Sub

  ''' <summary>
  ''' Builds the CNC grille geometry for the first glass of oSubUnit and copies its lite counts into
  ''' LiteCountInfo. The grille bars are read from the topmost window, reached by following
  ''' ParentWindow. LiteCountInfo is ByRef, so the caller sees the assigned fields; they are left
  ''' unchanged when no bar qualifies or the glass has no questions.
  ''' </summary>
  Private Sub DoCalcLitesFromCNC(ByVal oSubUnit As Window, ByRef LiteCountInfo As GrilleAppQuestionFiltering_Grids.LiteCountStuff, Offsets As OffsetSettings)
    '****Get the CNC Segment Info so the Lite Count can be figured.

    Dim GrilleBarCol As GrilleBarList
    Dim GBR As New GrilleBarRemoval(ParadigmPlusAppConfig)
    Dim oW As Window = oSubUnit
    While Not oW.ParentWindow Is Nothing
      oW = oW.ParentWindow
    End While

    GrilleBarCol = New GrilleBarList
    If Not oW.Grillepattern Is Nothing Then
      For Each oGrilleBar As WeltaRia.GrilleBar In oW.Grillepattern.GrilleBars
        ' Custom path bars and bars with no segments are left out of the combination.
        If oGrilleBar.GrilleBarType <> GrilleBarTypes.Custom_Paths Then
          If oGrilleBar.GrilleBarSegments.Count > 0 Then
            GrilleBarCol.Add(oGrilleBar)
          End If
        End If
      Next
    End If
    If Not GrilleBarCol Is Nothing Then
      Dim oGCNC As GrilleAppQuestionFiltering_Grids.GlassGrilleCNC
      If GrilleBarCol.Count > 0 Then
        Dim oSegList As SegmentList
        oSegList = GBR.CombineGrilleBars(GrilleBarCol, "Grille")
        Dim iGlass = oSubUnit.glass(0)
        oGCNC = New GrilleAppQuestionFiltering_Grids.GlassGrilleCNC(oW, iGlass, oSegList, Offsets)
        If iGlass.Questions.Count > 0 Then
          ' The A count takes the rectangle lites and the B count takes the polygon lites; radius
          ' lites are not copied here.
          LiteCountInfo.iTotalNumberLites = oGCNC.TotalLiteCount
          LiteCountInfo.iNumberALites = oGCNC.RectangelLiteCount
          LiteCountInfo.iNumberBLites = oGCNC.PolygonLiteCount
          LiteCountInfo.oGlassGrilleCNC = oGCNC
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Uses the same topmost-window grille setup as DoCalcLitesFromCNC, without offsets, and returns
  ''' one Glass per TDL lite found for the first glass of oSubUnit. Width comes from the first CNC
  ''' segment of each TDL lite and height from the second, so each TDL lite needs at least two
  ''' segments. The list is empty when the pattern has no qualifying bars.
  ''' </summary>
  Public Function TDLLitesFromCNC(ByVal oSubUnit As Window) As GlassList
    'Need to see if the Direct Lite CNC for a TDL lite is returned.

    Dim oLiteList As New GlassList
    Dim GBR As New GrilleBarRemoval(ParadigmPlusAppConfig)
    Dim oW As Window = oSubUnit
    While Not oW.ParentWindow Is Nothing
      oW = oW.ParentWindow
    End While

    Dim GrilleBarCol As New GrilleBarList
    If Not oW.Grillepattern Is Nothing Then
      For Each oGrilleBar As WeltaRia.GrilleBar In oW.Grillepattern.GrilleBars
        If oGrilleBar.GrilleBarType <> GrilleBarTypes.Custom_Paths Then
          If oGrilleBar.GrilleBarSegments.Count > 0 Then
            GrilleBarCol.Add(oGrilleBar)
          End If
        End If
      Next
    End If

    Dim oGCNC As GrilleAppQuestionFiltering_Grids.GlassGrilleCNC
    If Not GrilleBarCol Is Nothing Then
      If GrilleBarCol.Count > 0 Then
        Dim oSegList As SegmentList
        oSegList = GBR.CombineGrilleBars(GrilleBarCol, "Grille")
        Dim iGlass = oSubUnit.glass(0)
        oGCNC = New GrilleAppQuestionFiltering_Grids.GlassGrilleCNC(oW, iGlass, oSegList)
        'Turn the TDLLites into windows. Should only return one

        For iNumTDL = 0 To oGCNC.TDLLites.Count - 1
          ' oWin is the same object as oSubUnit. Each pass overwrites its Width and Height and
          ' adds a glass of that size to the list.
          Dim oWin As Window = oSubUnit
          'take the Window and modify the Height, Width and LiteCount. leave the rest.
          oWin.Width = oGCNC.TDLLites.Item(iNumTDL).CNCSegments.Item(0).Length
          oWin.Height = oGCNC.TDLLites.Item(iNumTDL).CNCSegments.Item(1).Length
          oLiteList.Add(New Glass With {.Width = oWin.Width, .Height = oWin.Height})
        Next

      End If
    End If
    Return oLiteList
  End Function
  ''' <summary>
  ''' Sets the lite-count questions of every glass in the window group from the combined grille CNC.
  ''' Windows of all window sets are gathered first; then the prime containers from
  ''' owg.CombineGrilleBars are searched for "Combined Grille" layers, which are matched against
  ''' each window. Only windows whose grille pattern GPI is 1 or 1301 take part. Returns True
  ''' whenever the bars combine, even if no question was set.
  ''' </summary>
  Private Function CalcLitesFromCNC(ByVal owg As AWindowGroup) As Boolean
    Dim oPCs As ArrayList
    Dim oLC As LayerContainer
    Dim oglassGrilleColl As New System.Collections.Generic.List(Of GrilleAppQuestionFiltering_Grids.GlassGrilleCNC)
    Dim oGlassGrille As GrilleAppQuestionFiltering_Grids.GlassGrilleCNC
    Dim oGlass As Glass
    Dim oGrillePattern As AGrillePattern
    Dim Question As Question
    Dim overallItem As AWindow
    Dim oWS As New Windowset
    Dim oWList As New WindowList

    If Not IsNothing(owg) Then
      For Each oWS In owg.WindowSets
        oWList.AddRange(oWS.Windows)
      Next
    End If

    '*****Now create the segments.

    Dim oEx As Exception
    Try
      ' A failure here ends the calculation, no question is changed and False is returned.
      oPCs = owg.CombineGrilleBars(False)
    Catch oEx
      Return False
    End Try

    WriteServerLog("BeginCNC", True)
    If Not IsNothing(oPCs) Then
      'Per Prime Loop
      WriteServerLog("SegsIsSomething")
      For Each PC As Primes.PrimeContainer In oPCs
        For Each oLC In PC.oLayers
          If oLC.sLayerName = "Combined Grille" Then
            WriteServerLog("CombinedLayer")
            If Not IsNothing(oLC) Then
              'All the units in windowgroup
              For Each overallItem In oWList
                oGrillePattern = overallItem.Grillepattern
                If Not IsNothing(oGrillePattern) Then
                  Select Case oGrillePattern.GPI
                    Case 1, 1301
                      WriteServerLog("GPI1")
                      'Grille Exists. Should probably get the lite count from the CNC code to figure out amounts of lites.
                      'Get the TDL Lites first. TDL Lites have a lite count of zero, but have to show up in the material list.
                      For Each oGlass In overallItem.glass
                        WriteServerLog("GetCNCPerGlass")
                        ' Built from the window, the glass and the combined layer, and kept only
                        ' when it has CNC segments. With several prime containers or layers of
                        ' that name, the same glass can be kept more than once, and the last one
                        ' kept sets its questions in the second pass.
                        oGlassGrille = New GrilleAppQuestionFiltering_Grids.GlassGrilleCNC(overallItem, oGlass, oLC)
                        '*****Now get the CNC?
                        If Not IsNothing(oGlassGrille) Then
                          If oGlassGrille.CNCSegments.Count > 0 Then
                            WriteServerLog("CNCSegsCount = " & oGlassGrille.CNCSegments.Count)
                            WriteServerLog("DLOSegsCount = " & oGlassGrille.SplitDLOSegments.Count)
                            WriteServerLog("AllCNCSegCount=" & oGlassGrille.AllCNCSegments.Count)
                            WriteServerLog("AllDLOSegCount=" & oGlassGrille.AllDLOSegments.Count)
                            WriteServerLog("TDLLiteCount =" & oGlassGrille.TDLLites.Count)
                            WriteServerLog("CNCEndcapCount=" & oGlassGrille.CNCEndCapSegments.Count)
                            'Need to see if it will save the CNC data in it.
                            Dim GlassShape As WeltaRia.WindowTypes = oGlass.GlassShape
                            WriteServerLog("AddPerGlass")
                            oglassGrilleColl.Add(oGlassGrille)
                          End If
                        End If
                      Next oGlass
                  End Select
                End If
              Next overallItem
            End If
          End If
        Next
      Next PC
    End If
    ' Second pass: glasses whose total lite count is zero keep their current answers.
    For Each oGlassGrille In oglassGrilleColl
      oGlass = oGlassGrille.oGlass
      If Not IsNothing(oGlass) Then
        WriteServerLog("TotalLites=" & oGlassGrille.TotalLiteCount)
        WriteServerLog("Rectlites = " & oGlassGrille.RectangelLiteCount)
        WriteServerLog("Radlite=" & oGlassGrille.RadiusLiteCount)
        WriteServerLog("polylites=" & oGlassGrille.PolygonLiteCount)
        If oGlassGrille.TotalLiteCount > 0 Then
          WriteServerLog("LiteCount>0")
          Question = oGlass.Questions.Item("Number of Lites")
          If Not IsNothing(Question) Then
            WriteServerLog("SetTotalLites=" & oGlassGrille.TotalLiteCount)
            Question.CurrentFloatValue = oGlassGrille.TotalLiteCount
            ' The text compare makes this test case-insensitive. When the working path contains
            ' ":\test", the question is shown and locked; the three blocks behave alike.
            If InStr(DataAccess.WorkingPath, ":\test", CompareMethod.Text) > 0 Then
              Question.Visible = True
              Question.Locked = True
            End If
          End If
          Question = oGlass.Questions.Item("Number of Rectangle Lites")
          If Not IsNothing(Question) Then
            ' Polygon lites are counted as rectangle lites here: with 6 rectangle, 2 polygon and 1
            ' radius lite, this question gets 8 and the radius question gets 1.
            Question.CurrentFloatValue = oGlassGrille.RectangelLiteCount + oGlassGrille.PolygonLiteCount
            If InStr(DataAccess.WorkingPath, ":\test", CompareMethod.Text) > 0 Then
              Question.Visible = True
              Question.Locked = True
            End If
          End If
          Question = oGlass.Questions.Item("Number of Radius Lites")
          If Not IsNothing(Question) Then
            Question.CurrentFloatValue = oGlassGrille.RadiusLiteCount
            If InStr(DataAccess.WorkingPath, ":\test", CompareMethod.Text) > 0 Then
              Question.Visible = True
              Question.Locked = True
            End If
          End If
        End If
      End If
    Next

    WriteServerLog("EndCNC")
    Return True

  End Function
  Private Shared Sub WriteServerLog(ByVal text As String, Optional ByVal WriteStack As Boolean = False)
  End Sub
  ''' <summary>
  ''' Keeps only stack frames that mention WeltaRia, one per line. The trailing space
  ''' means the result is never an empty string.
  ''' </summary>
  Private Shared Function GetStackTrace() As String
    Dim st2 As New System.Diagnostics.StackTrace
    Dim s2 As String = st2.ToString()
    ' Frames in the trace text start with "at ", so splitting on it gives one piece per frame plus
    ' whatever precedes the first frame; only pieces naming WeltaRia pass the filter below.
    Dim arr As String() = Split(s2, "at ")
    GetStackTrace = ""
    If arr.Length > 0 Then
      For i = 0 To arr.Length - 1
        If InStr(arr(i), "WeltaRia") > 0 Then
          GetStackTrace &= arr(i).Trim() + vbCrLf
        End If
      Next
    End If

    GetStackTrace += " "
  End Function

  ''' <summary>
  ''' Adds AutoFix limitations to ow when radius grille bars are smaller than the standard hub
  ''' values. The check runs only when ow and oGlass are both given and at least one answer clears
  ''' the flag: a Grille Division Type of "Custom Specify", or a "Yes" to bringing vertical or
  ''' horizontal bars through. Only bars of type Radius whose radius BOM type is also Radius are
  ''' checked.
  ''' </summary>
  Private Sub ValidateHubSize(ow As AWindow, oGlass As Glass, gbBOM() As GrilleBarBom)
    Dim bOverallQualifies As Boolean
    Dim GBBOM_RadiusBars As New System.Collections.Generic.List(Of GrilleAppQuestionFiltering_Grids.GrilleBarBom)
    Dim Limitation As Limitations = Nothing
    ' Tolerance of 1/32: a bar falls short only when the standard value exceeds it by more than
    ' 0.03125. With a standard width of 1.0, a bar of 0.96 differs by 0.04 and is flagged; a bar
    ' of 0.97 differs by 0.03 and passes.
    Dim MaxDifference As Single = 0.03125F
    bOverallQualifies = True

    If Not (ow Is Nothing Or oGlass Is Nothing) Then

      Dim Question As Question = Nothing
      Question = oGlass.Questions.Item("Grille Division Type")
      If Not (Question Is Nothing) AndAlso Not (Question.CurrentAnswer Is Nothing) Then
        Select Case (Question.CurrentAnswer.BackendName)
          Case "Custom Specify"
            bOverallQualifies = False
          Case Else
        End Select
      End If

      Question = oGlass.Questions.Item("Bring Vertical Bars Through")
      If Not (Question Is Nothing) AndAlso Not (Question.CurrentAnswer Is Nothing) Then
        Select Case (Question.CurrentAnswer.BackendName)
          Case "Yes"
            bOverallQualifies = False
          Case Else
        End Select
      End If

      Question = oGlass.Questions.Item("Bring Horizontal Bars Through")
      If Not (Question Is Nothing) AndAlso Not (Question.CurrentAnswer Is Nothing) Then
        Select Case (Question.CurrentAnswer.BackendName)
          Case "Yes"
            bOverallQualifies = False
          Case Else
        End Select
      End If

    End If

    If (bOverallQualifies = False) Then

      If Not (gbBOM Is Nothing) Then
        For Each gbBar As GrilleBarBom In gbBOM
          Select Case (gbBar.BarType)
            Case GrilleBarTypes.Radius
              Select Case (gbBar.BarType_Radius)
                Case RadiusGrilleBarBOMType.Radius
                  GBBOM_RadiusBars.Add(gbBar)
                Case Else
              End Select
            Case Else
          End Select
        Next
      End If

      If Not (GBBOM_RadiusBars Is Nothing) AndAlso (GBBOM_RadiusBars.Count > 0) AndAlso Not (ow Is Nothing) Then

        ' The standard hub values are computed once for the window and glass. Each bar gets a
        ' fresh HubValues, which is passed with the standard setting to GetRadiusBarProperties
        ' before its fields are compared.
        Dim StdHubSetting As HubSettings = New HubSettings(ow, oGlass)
        SetStandardHubSettings(ow, StdHubSetting)

        For Each gbBOM_RadBar As GrilleBarBom In GBBOM_RadiusBars

          Dim oBarProps As HubValues = New HubValues()
          GetRadiusBarProperties(gbBOM_RadBar, ow, oGlass, oBarProps, StdHubSetting)

          With StdHubSetting

            ' A standard value of zero or less turns that check off. Each failing property adds
            ' its own limitation, so several bars short on the same value add repeated entries,
            ' each pointing at the window's grille pattern.
            If .HubValues.CenterToCenterHubWidth > 0 Then
              If ((.HubValues.CenterToCenterHubWidth - oBarProps.CenterToCenterHubWidth) > MaxDifference) Then
                Limitation = New Limitations
                With Limitation
                  .LimitationLevel = LimitationLevels.AutoFix
                  .LimitationType = LimitationTypes.NumericMinMax
                  ' Chr(34) appends a double-quote character after the standard value in the
                  ' message.
                  .Message = "Radius bar width must be >= " & StdHubSetting.HubValues.CenterToCenterHubWidth & Chr(34) & "."
                  .ReferenceToSource = ow.Grillepattern
                End With
                Call ow.LimitationErrors.Add(Limitation)
              End If
            End If

            If .HubValues.HubHeight > 0 Then
              If ((.HubValues.HubHeight - oBarProps.HubHeight) > MaxDifference) Then
                Limitation = New Limitations
                With Limitation
                  .LimitationLevel = LimitationLevels.AutoFix
                  .LimitationType = LimitationTypes.NumericMinMax
                  .Message = "Radius bar height must be >= " & StdHubSetting.HubValues.HubHeight & Chr(34) & "."
                  .ReferenceToSource = ow.Grillepattern
                End With
                Call ow.LimitationErrors.Add(Limitation)
              End If
            End If

            ' Radius checks apply only when the bar has two positive radii that differ; a bar with
            ' equal radii is checked on width and height alone.
            If oBarProps.MajorRadius > 0 Then
              If oBarProps.MinorRadius > 0 Then
                If oBarProps.MajorRadius <> oBarProps.MinorRadius Then

                  If .HubValues.MajorRadius > 0 Then
                    If ((.HubValues.MajorRadius - oBarProps.MajorRadius) > MaxDifference) Then
                      Limitation = New Limitations
                      With Limitation
                        .LimitationLevel = LimitationLevels.AutoFix
                        .LimitationType = LimitationTypes.NumericMinMax
                        .Message = "Radius bar major radius must be >= " & StdHubSetting.HubValues.MajorRadius & Chr(34) & "."
                        .ReferenceToSource = ow.Grillepattern
                      End With
                      Call ow.LimitationErrors.Add(Limitation)
                    End If
                  End If

                  If .HubValues.MinorRadius > 0 Then
                    If ((.HubValues.MinorRadius - oBarProps.MinorRadius) > MaxDifference) Then
                      Limitation = New Limitations
                      With Limitation
                        .LimitationLevel = LimitationLevels.AutoFix
                        .LimitationType = LimitationTypes.NumericMinMax
                        .Message = "Radius bar minor radius must be >= " & StdHubSetting.HubValues.MinorRadius & Chr(34) & "."
                        .ReferenceToSource = ow.Grillepattern
                      End With
                      Call ow.LimitationErrors.Add(Limitation)
                    End If
                  End If

                End If
              End If
            End If

          End With

        Next

      End If

    End If


  End Sub

#End Region '*****Lite Count Info

End Class
