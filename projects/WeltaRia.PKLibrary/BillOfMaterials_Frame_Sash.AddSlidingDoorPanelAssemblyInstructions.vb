' Builds part of the bill of materials for sliding patio doors: per-panel assembly instructions,
' rail and stile widths, and frame offset settings. The panel routine reads the parent window's
' hinging code and takes the character for its own panel. From the number of glass panels it then
' decides which stiles are the meeting, lock and astragal stiles and adds them as named
' instructions. The width function starts from defaults chosen by panel style and sash material,
' then lets visible "Unit" questions on the glass override them. The offset function turns a
' member orientation and profile code into a CompSettings of overlaps, thickness and corner
' construction.
Imports System.Math

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Adds the named instructions for one sliding door panel to oPanelAssembly. iPanelNumber is
    ''' 1-based and indexes the hinging code, so it must be at least 1 and no larger than the code's
    ''' length or Substring throws. Each location instruction is written only when a rule below sets
    ''' it; a door with one glass panel, or more than four, gets none.
    ''' </summary>
    Private Sub AddSlidingDoorPanelAssemblyInstructions(ByVal oGlass As WeltaRia.AWindow, ByVal oPanelAssembly As TormeVex.MultilevelBom, _
                                                        ByVal iPanelNumber As Integer)


        ' Unit-level answers (OSM, hinging, finish) are read from the parent window, not from this
        ' panel's own glass.
        Dim parWindow As WeltaRia.AWindow = GetParentWindow(oGlass)

        'Add the Species Finish BOM
        Call AddSpeciesFinishAssemblyInstructions_DoorPanels(oGlass, oPanelAssembly)

        'panel label
        AddNewAssembyInstruction(oPanelAssembly, "Panel Label", "Panel " & iPanelNumber)

        'Assembly OSM dimensions
        Dim fAsmOSMWidth As Single = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", parWindow.ParentCommon, parWindow)
        Dim fAsmOSMHeight As Single = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", parWindow.ParentCommon, parWindow)
        ' Both values come from custom calculations on the parent window only, so every panel of
        ' the same window gets the same OSM width and height.
        AddNewAssembyInstruction(oPanelAssembly, "Panel OSM Width", fAsmOSMWidth)
        AddNewAssembyInstruction(oPanelAssembly, "Panel OSM Height", fAsmOSMHeight)

        'hinging
        Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(parWindow, "Unit", "Hinging", True)
        ' Takes this panel's character from the hinging code, e.g. code "AFA" with panel 2 gives
        ' "F", which becomes "Fixed". A character other than A, F or S passes through unchanged.
        Dim str As String = strHinging.Substring(iPanelNumber - 1, 1)
        If str = "A" Then str = "Active"
        If str = "F" Then str = "Fixed"
        If str = "S" Then str = "Stat"
        AddNewAssembyInstruction(oPanelAssembly, "Panel Hinging", str)

        'lock stile and meeting stile location
        Dim strLock As String = "N/A"
        Dim strMeeting As String = "N/A"
        Dim strAstragal As String = "N/A"
        ' With a single panel all three locations stay "N/A", so nothing is written below.
        If parWindow.glass.Count <> 1 Then
            ' Two panels: the meeting stile faces the other panel, and only an Active panel gets a
            ' lock stile, on its outer side.
            If parWindow.glass.Count = 2 Then
                If iPanelNumber = 1 Then
                    strMeeting = "Right Stile"
                    If str = "Active" Then strLock = "Left Stile"
                ElseIf iPanelNumber = 2 Then
                    strMeeting = "Left Stile"
                    If str = "Active" Then strLock = "Right Stile"
                End If
            ElseIf parWindow.glass.Count = 3 Then
                ' Three panels: a Stat panel gets no location at all. Which side meets depends on
                ' whether the code starts with "S": for "SAA", panel 2 meets on its right and
                ' panel 3 on its left, while panel 1 is skipped.
                If str <> "Stat" Then
                    If iPanelNumber = 1 Then
                        If strHinging.StartsWith("S") = False Then
                            strMeeting = "Right Stile"
                            If str = "Active" Then strLock = "Left Stile"
                        End If
                    ElseIf iPanelNumber = 2 Then
                        If strHinging.StartsWith("S") = False Then
                            strMeeting = "Left Stile"
                            If str = "Active" Then strLock = "Right Stile"
                            ' With "AFA" the middle Fixed panel meets both outer panels, so both
                            ' stiles are listed; it gets no lock because it is not Active.
                            If strHinging = "AFA" Then strMeeting = "Left Stile / Right Stile"
                        ElseIf strHinging.StartsWith("S") = True Then
                            strMeeting = "Right Stile"
                            If str = "Active" Then strLock = "Left Stile"
                        End If
                    ElseIf iPanelNumber = 3 Then
                        If strHinging.StartsWith("S") = True Then
                            strMeeting = "Left Stile"
                            If str = "Active" Then strLock = "Right Stile"
                        ElseIf strHinging = "AFA" Then
                            strMeeting = "Left Stile"
                            strLock = "Right Stile"
                        End If
                    End If
                End If
            ElseIf parWindow.glass.Count = 4 Then
                ' Four panels: this panel's hinging character is not used. Panels 1 and 4 get only
                ' a meeting stile. The inner panels 2 and 3 choose astragal or lock by the last
                ' character of the whole code.
                If iPanelNumber = 1 Then
                    strMeeting = "Right Stile"
                ElseIf iPanelNumber = 2 Then
                    strMeeting = "Left Stile"
                    ' If the code ends in "R", panel 2's right stile is the astragal and panel 3
                    ' gets a left lock. An ending of "L" swaps these. Any other ending gives both
                    ' inner panels a lock stile.
                    If strHinging.EndsWith("R") = True Then
                        strAstragal = "Right Stile"
                    Else
                        strLock = "Right Stile"
                    End If
                ElseIf iPanelNumber = 3 Then
                    strMeeting = "Right Stile"
                    If strHinging.EndsWith("L") = True Then
                        strAstragal = "Left Stile"
                    Else
                        strLock = "Left Stile"
                    End If
                ElseIf iPanelNumber = 4 Then
                    strMeeting = "Left Stile"
                End If
            End If
        End If
        ' "N/A" marks a location that no rule set, so it is never written as an instruction.
        If strLock <> "N/A" Then AddNewAssembyInstruction(oPanelAssembly, "Lock Stile Location", strLock)
        If strMeeting <> "N/A" Then AddNewAssembyInstruction(oPanelAssembly, "Meeting Stile Location", strMeeting)
        If strAstragal <> "N/A" Then AddNewAssembyInstruction(oPanelAssembly, "Astragal Location", strAstragal)

        'rectangular finish
        Dim strFinType As String = ""
        ' Runs after the species-finish step above, and only when the assembly has no "Exterior
        ' Finish" instruction by this point.
        If oPanelAssembly.Instructions("Exterior Finish") Is Nothing Then
            strFinType = CSSharedFunctions.GetQuestionCurrentBackEndValue(parWindow, "Species-Finish-Color", "Exterior Finish Type", True)
            ' An empty exterior finish type falls back to the exterior sash finish answer.
            If strFinType = "" Then strFinType = CSSharedFunctions.GetQuestionCurrentBackEndValue(parWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
            ' Only a value containing "70% Fluoropolymer" or exactly "Anodized" is recorded; any
            ' other value, including empty, adds nothing.
            If strFinType.Contains("70% Fluoropolymer") = True Or strFinType = "Anodized" Then AddNewAssembyInstruction(oPanelAssembly, "Finish Type", strFinType)
        End If
    End Sub

    ''' <summary>
    ''' Returns the width of a panel rail or stile for the orientation "Head", "Sill", "LeftSide" or
    ''' "RightSide"; any other string returns 0. Panel style and sash material come from oWindow,
    ''' while overrides come from the visible questions in the "Unit" group of oGlass.
    ''' </summary>
    Private Function GetStileRailWidthsFromQA_SlidingPatioDoors(ByVal oWindow As WeltaRia.AWindow, ByVal oGlass As WeltaRia.Window, _
                                                                ByVal strOrientaion As String) As Single
        Dim fRailWidth As Single = 0
        Dim strPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        Dim strMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)

        Select Case strOrientaion
            Case "Head"
                fRailWidth = 2.828125
                ' Wide Stiles replaces the default. Extruded sashes get 4.6875 - 0.03125 = 4.65625
                ' and others get 4.625.
                If strPanelStyle = "Wide Stiles" Then
                    If strMaterial = "Extruded" Then
                        fRailWidth = 4.6875 - 0.03125
                    Else
                        fRailWidth = 4.625
                    End If
                End If
                If Not oGlass.QuestionGroups("Unit") Is Nothing Then
                    ' Questions are scanned in order and each match overwrites the width, so the
                    ' last matching visible question wins. A Float "Custom Top Rail" is used only
                    ' when greater than 0. A "Specify Top Rail" radio answer is used only when its
                    ' text lacks "Custom", which leaves custom sizes to the Float question.
                    For Each objQstn As WeltaRia.Question In oGlass.QuestionGroups("Unit").Questions.VisibleQuestions
                        If objQstn.QuestionType = WeltaRia.QuestionTypes.Float AndAlso objQstn.CurrentFloatValue > 0 Then
                            If objQstn.DisplayName = "Custom Top Rail" Then fRailWidth = objQstn.CurrentFloatValue
                        ElseIf objQstn.QuestionType = WeltaRia.QuestionTypes.RadioButtonGroup AndAlso Not objQstn.CurrentAnswer Is Nothing Then
                            If objQstn.CurrentAnswer.DisplayName.Contains("Custom") = False Then
                                If objQstn.DisplayName = "Specify Top Rail" Then
                                    Dim strValue As String = objQstn.CurrentAnswer.DisplayName
                                    ' Maps the listed answer texts to widths, e.g. "7 9/16"" gives
                                    ' 7.5625; an unlisted answer leaves the width as it was.
                                    If strValue = "4 9/16""" Or strValue = "Wide Stile (4 9/16"")" Then
                                        fRailWidth = 4.625
                                    ElseIf strValue = "7 9/16""" Then
                                        fRailWidth = 7.5625
                                    ElseIf strValue = "12 5/8""" Then
                                        fRailWidth = 12.625
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Case "Sill"
                fRailWidth = 2.828125
                ' Unlike the head, Wide Stiles sets the sill to 7.5625 whatever the sash material.
                If strPanelStyle = "Wide Stiles" Then fRailWidth = 7.5625
                If Not oGlass.QuestionGroups("Unit") Is Nothing Then
                    For Each objQstn As WeltaRia.Question In oGlass.QuestionGroups("Unit").Questions.VisibleQuestions
                        ' Same override rules as the head, using the bottom rail questions.
                        If objQstn.QuestionType = WeltaRia.QuestionTypes.Float AndAlso objQstn.CurrentFloatValue > 0 Then
                            If objQstn.DisplayName = "Custom Bottom Rail" Then fRailWidth = objQstn.CurrentFloatValue
                        ElseIf objQstn.QuestionType = WeltaRia.QuestionTypes.RadioButtonGroup AndAlso Not objQstn.CurrentAnswer Is Nothing Then
                            If objQstn.CurrentAnswer.DisplayName.Contains("Custom") = False Then
                                If objQstn.DisplayName = "Specify Bottom Rail" Then
                                    Dim strValue As String = objQstn.CurrentAnswer.DisplayName
                                    If strValue = "4 9/16""" Or strValue = "Wide Stile (4 9/16"")" Then
                                        fRailWidth = 4.625
                                    ElseIf strValue = "7 9/16""" Then
                                        fRailWidth = 7.5625
                                    ElseIf strValue = "12 5/8""" Then
                                        fRailWidth = 12.625
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Case "LeftSide", "RightSide"
                fRailWidth = 2.984375
                ' Extruded adds 0.015625, giving 3.0. Wide Stiles is checked afterwards and sets
                ' 4.625 for either material.
                If strMaterial = "Extruded" Then fRailWidth = 2.984375 + 0.015625
                If strPanelStyle = "Wide Stiles" Then fRailWidth = 4.625
                If Not oGlass.QuestionGroups("Unit") Is Nothing Then
                    For Each objQstn As WeltaRia.Question In oGlass.QuestionGroups("Unit").Questions.VisibleQuestions
                        If objQstn.QuestionType = WeltaRia.QuestionTypes.Float AndAlso objQstn.CurrentFloatValue > 0 Then
                            ' Left and right questions both feed this one value, so a "Custom
                            ' Right Stile" can set the width returned for "LeftSide" too; the
                            ' later question in the list wins.
                            If objQstn.DisplayName = "Custom Left Stile" Or objQstn.DisplayName = "Custom Right Stile" Then fRailWidth = objQstn.CurrentFloatValue
                        ElseIf objQstn.QuestionType = WeltaRia.QuestionTypes.RadioButtonGroup AndAlso Not objQstn.CurrentAnswer Is Nothing Then
                            If objQstn.CurrentAnswer.DisplayName.Contains("Custom") = False Then
                                If objQstn.DisplayName = "Specify Left Stile" Or objQstn.DisplayName = "Specify Right Stile" Then
                                    Dim strValue As String = objQstn.CurrentAnswer.DisplayName
                                    If strValue = "4 9/16""" Or strValue = "Wide Stile (4 9/16"")" Then
                                        fRailWidth = 4.625
                                    ElseIf strValue = "7 9/16""" Then
                                        fRailWidth = 7.5625
                                    ElseIf strValue = "12 5/8""" Then
                                        fRailWidth = 12.625
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
        End Select

        Return fRailWidth
    End Function

    ''' <summary>
    ''' Builds frame construction settings for a sliding patio door member named by strOrientaion
    ''' with profile code strProfile. Head profiles set negative side overlaps, side profiles set
    ''' negative head and sill overlaps, and the single sill profile sets side overlaps with
    ''' lap-side construction. An unmatched profile keeps thickness 0, Miter at both corners, and
    ''' whatever overlap values a new CompSettings starts with.
    ''' </summary>
    Private Function GetOffsets_Frame_SlidingPatioDoor(ByVal Common As WeltaRia.VSACommon, ByVal strOrientaion As String, _
                                                       ByVal strProfile As String) As CompSettings
        Dim settings As New CompSettings               'create an instance of CompSettings - holds all the needed values

        Dim strSeries As String = Common.Windows(0).SeriesName
        Dim dblThickness As Single = 0
        Dim strHead As String = "Miter"
        Dim strSill As String = "Miter"
        ' Panel Automation is read from the first window in Common, so Common.Windows must hold at
        ' least one window.
        Dim strPanelAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Panel Automation", True)

        Select Case strOrientaion
            Case "Head"
                Select Case strProfile
                    Case "2661", "2522"
                        dblThickness = 0.8125
                        settings.SillO = 0
                        settings.HeadO = 0
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "2653", "2524"
                        dblThickness = 0.8125
                        settings.SillO = 0
                        settings.HeadO = 0
                        settings.LeftSideO = -0.0625 '1/16"
                        settings.RightSideO = -0.0625 '1/16"
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "2656", "2520"
                        dblThickness = 0.8125
                        settings.SillO = 0
                        settings.HeadO = 0
                        settings.LeftSideO = -0.125
                        settings.RightSideO = -0.125
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "4598"
                        dblThickness = 0.8125
                        settings.SillO = 0
                        settings.HeadO = 0
                        settings.LeftSideO = -1.5625 ' 1 9/16"
                        settings.RightSideO = -1.5625 ' 1 9/16"
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "4601", "BU134"
                        dblThickness = 0.8125
                        settings.SillO = 0
                        settings.HeadO = 0
                        If strProfile = "4601" Then
                            settings.LeftSideO = -1.5625 ' 1 9/16"
                            settings.RightSideO = -1.5625 ' 1 9/16"
                        End If
                        If strProfile = "BU134" Then
                            ' BU134 is the only profile that depends on automation. A "No" or
                            ' empty answer gives the usual -1.5625 overlap, and any other answer
                            ' gives -3.
                            If strPanelAutomation = "No" Or strPanelAutomation = "" Then
                                settings.LeftSideO = -1.5625 ' 1 9/16"
                                settings.RightSideO = -1.5625 ' 1 9/16"
                            Else
                                settings.LeftSideO = -3 ' 3 inches for automation
                                settings.RightSideO = -3 ' 3 inches for automation
                            End If
                        End If
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "B5033" '13025
                        dblThickness = 0.8125
                        settings.SillO = 0
                        settings.HeadO = 0
                        ' As heads, B5033 and B1025 use slightly different side overlaps, but as
                        ' sides they share the same -0.59375 head and sill overlap.
                        settings.LeftSideO = -1.390625
                        settings.RightSideO = -1.390625
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "B1025"
                        dblThickness = 0.8125
                        settings.SillO = 0
                        settings.HeadO = 0
                        settings.LeftSideO = -1.4140625
                        settings.RightSideO = -1.4140625
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                End Select
            Case "LeftSide", "RightSide"
                Select Case strProfile
                    Case "2678", "2521"
                        dblThickness = 1.0625
                        settings.SillO = -0.5625 ' 9/16"
                        settings.HeadO = -0.5625 ' 9/16"
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "2676", "2523"
                        dblThickness = 1.0625
                        settings.SillO = -0.5 ' 1/2" from new CAD drawing of ProvidaSlide
                        settings.HeadO = -0.5 ' 1/2" from new CAD drawing of ProvidaSlide
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "2674", "2519"
                        dblThickness = 1.0625
                        settings.SillO = -0.5625 ' 9/16"
                        settings.HeadO = -0.5625 ' 9/16"
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "2666"
                        dblThickness = 1.0625
                        settings.SillO = -1.28125 '-1 9/32"
                        settings.HeadO = -1.28125 '-1 9/32"
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "4531"
                        dblThickness = 0.5
                        settings.SillO = -1.578125
                        settings.HeadO = -1.578125
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "4532"
                        dblThickness = 0.625
                        settings.SillO = -1.078125
                        settings.HeadO = -1.078125
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "4599"
                        dblThickness = 1.0625
                        settings.SillO = -0.40625
                        settings.HeadO = -0.40625
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "B5033" 'part of 13025
                        dblThickness = 0.8125
                        settings.SillO = -0.59375 '-19/32"
                        settings.HeadO = -0.59375 '-19/32"
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                    Case "B1025"
                        dblThickness = 0.8125
                        settings.SillO = -0.59375 '-19/32"
                        settings.HeadO = -0.59375 '-19/32"
                        settings.LeftSideO = 0
                        settings.RightSideO = 0
                        strHead = "LapHeadThrough"
                        strSill = "LapSillThrough"
                End Select
            Case "Sill"
                Select Case strProfile
                    Case "2685", "2525"
                        dblThickness = 0.75
                        settings.SillO = 0
                        settings.HeadO = 0
                        settings.LeftSideO = -1.0625 '-1 1/16"
                        settings.RightSideO = -1.0625 '-1 1/16"
                        ' This sill profile is the only case that uses lap-side construction for
                        ' both the head and sill corners.
                        strHead = "LapSideThrough"
                        strSill = "LapSideThrough"
                    ' An empty profile matches here and changes nothing, so it ends with the same
                    ' defaults as an unmatched profile.
                    Case ""
                End Select
        End Select

        '****************************** VERSION 11 ********************************
        '*** changed specialized overlap property to props taking specified value instead of boolean
        Select Case strOrientaion
            Case "Head"
                ' Thickness is stored only on the member named by strOrientaion, on both sides for
                ' a side. The other thickness properties keep their defaults.
                settings.HeadT = dblThickness
            Case "Sill"
                settings.SillT = dblThickness
            ' The spaced names are accepted here but match no profile case above, so for them the
            ' stored thickness is 0.
            Case "Left Side", "LeftSide", "Right Side", "RightSide"
                settings.LeftSideT = dblThickness
                settings.RightSideT = dblThickness
        End Select

        'translate from string values to enumerations
        Select Case strHead
            Case "LapHeadThrough"
                settings.RectHead = WeltaRia.PKLibrary.ConstructionType.LapHeadThrough
            Case "LapSillThrough"
                settings.RectHead = WeltaRia.PKLibrary.ConstructionType.LapSillThrough
            Case "LapSideThrough"
                settings.RectHead = WeltaRia.PKLibrary.ConstructionType.LapSideThrough
            Case "Miter"
                settings.RectHead = WeltaRia.PKLibrary.ConstructionType.Miter
            Case Else
                settings.RectHead = WeltaRia.PKLibrary.ConstructionType.Miter
        End Select
        Select Case strSill
            Case "LapHeadThrough"
                settings.RectSill = WeltaRia.PKLibrary.ConstructionType.LapHeadThrough
            Case "LapSillThrough"
                settings.RectSill = WeltaRia.PKLibrary.ConstructionType.LapSillThrough
            Case "LapSideThrough"
                settings.RectSill = WeltaRia.PKLibrary.ConstructionType.LapSideThrough
            Case "Miter"
                settings.RectSill = WeltaRia.PKLibrary.ConstructionType.Miter
            Case Else
                settings.RectSill = WeltaRia.PKLibrary.ConstructionType.Miter
        End Select

        Return settings
    End Function
End Class
