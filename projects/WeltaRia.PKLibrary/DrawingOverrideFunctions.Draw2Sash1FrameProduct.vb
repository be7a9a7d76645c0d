' Computes glass and daylight-opening offsets for a two-sash transom unit and draws it through the
' "Slider" parametric. The method first reads each glass subunit's top and bottom rail and left
' and right stile answers into two-slot arrays. Slot 0 later feeds the fixed offsets and slot 1
' the operating offsets. It then picks rail, stile, mullion and frame-edge values by transom type
' (swinging or sliding), operation, series, panel style and whether stiles and rails were
' modified, and turns them into eight glass-offset parameters. The parametric draws primes and
' layers onto the window and its glass replaces the window's glass. That new glass then drives
' glass-shape reset, grille re-application and the per-subunit update at the end.
Imports WeltaRia.VSAPKLibrary

Partial Public Class DrawingOverrideFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Reads answers from SourceWindow and its glass subunits and writes back primes, layers, glass
    ''' and subunit data; nothing is returned, so every effect lands on SourceWindow.
    ''' </summary>
    Public Sub Draw2Sash1FrameProduct(ByVal SourceWindow As Window)

        ' Called first, before any rail or stile answer is read and before the new primes from the
        ' parametric are added near the end of the method.
        Call ClearAllPrimes(SourceWindow)
        ' Every HOC local is a Single that starts at 0; when neither the swinging nor the sliding
        ' transom branch runs, each stays 0 and every glass offset computed later comes out as 0 -
        ' 0.5 + 0 = -0.5.
        Dim WindowBottomRailBottomHOC As Single
        Dim WindowTopRailTopHOC As Single
        Dim InterlockSubstractionUnit As Single
        Dim StopSash As Boolean
        Dim UnitOperation As String
        Dim MullionTypeFrame As String
        Dim Openingtype As Boolean
        Dim defaultSwingDoorTransomLeftHOC As Single
        Dim TransomSwingDoorBottomHOC As Single
        Dim TransomSwingDoorLeftHOC As Single
        Dim TransomSwingDoorTopHOC As Single
        Dim OpenigSwingDoorBottomHOC As Single
        Dim OpenigSwingDoorLeftHOC As Single
        Dim OpenigSwingDoorRightHOC As Single
        Dim OpenigSwingDoorTopHOC As Single
        Dim SwingDoorCenterMullionWidth As Single
        Dim Profilename As String
        ' Both start empty and are overwritten by each glass subunit that has a stile answer, so
        ' after the loop they hold the last such subunit's text; leftStileType later decides the
        ' interlock subtraction in the transom-profile override.
        Dim rightStileType As String = ""
        Dim leftStileType As String = ""
        Dim associativeSlideRA As ArrayList
        Dim associativeSlideRB As ArrayList
        Dim associativeObj As Object
        Dim CSAGlass As Glass

        ' After the ReDim below these are two-slot arrays: the answer text and its numeric width
        ' for each sash, indexed by the subunit's position in the FindSubUnits result.
        Dim MillTopRailHeight() As String
        Dim MillBottomRailHeight() As String
        Dim MillLeftStileWidth() As String
        Dim MillRightStileWidth() As String
        Dim MillTopRailHeightValue() As Single
        Dim MillBottomRailHeightValue() As Single
        Dim MillLeftStileWidthValue() As Single
        Dim MillRightStileWidthValue() As Single
        ' Stays empty when the modify question is missing or hidden; empty and "No" both select
        ' the preset values in every branch below.
        Dim MullEstandar As String = ""
        ' Subunit position counter used as the array index; it advances for every subunit
        ' returned, with or without glass.
        Dim aux As Integer = 0
        Dim tempquestion As Dimension

        ' The "Slider" parametric gets the window's size and origin and a fixed 50/50 split ("Left
        ' Percent Glass", 0.5) before the computed offsets are added after the branches.
        Dim cgPj As Parametric = CType(DataAccess.GetParametric("Slider"), Parametric)
        cgPj.AddParameter("Frame Width", SourceWindow.Width)
        cgPj.AddParameter("Frame Height", SourceWindow.Height)
        cgPj.AddParameter("StartX", SourceWindow.StartX)
        cgPj.AddParameter("StartY", SourceWindow.StartY)
        cgPj.AddParameter("Proportion Type", "Left Percent Glass")
        cgPj.AddParameter("Proportion", 0.5F)

        'This function determines if the frame is addand if the cross is custom or standar
        tempquestion = SourceWindow.Dimensions("Modify Window Stiles and Rails")
        ' Read only when the question and its current answer are both present and visible; a
        ' hidden answer therefore behaves the same as "No".
        If Not tempquestion Is Nothing AndAlso tempquestion.Visible AndAlso Not tempquestion.CurrentAnswer Is Nothing AndAlso tempquestion.CurrentAnswer.Visible _
        Then

            MullEstandar = tempquestion.CurrentAnswer.ToString
        End If


        ' ReDim(1) gives indices 0 and 1. The string slots start as Nothing, which VB's = compares
        ' like "", so a sash whose answer was never read fails every "Standard ..." test and falls
        ' through to its numeric slot, still 0.
        ReDim MillTopRailHeight(1)
        ReDim MillBottomRailHeight(1)
        ReDim MillLeftStileWidth(1)
        ReDim MillRightStileWidth(1)
        ReDim MillTopRailHeightValue(1)
        ReDim MillBottomRailHeightValue(1)
        ReDim MillLeftStileWidthValue(1)
        ReDim MillRightStileWidthValue(1)
        ' The first subunit found under "Glass" fills slot 0 and the second slot 1; the parameters
        ' at the end use slot 0 for the fixed offsets and slot 1 for the operating offsets.
        For Each MainSash As AWindow In CommonConstants.FindSubUnits(SourceWindow, "Glass")
            ' A subunit without glass leaves its slots unchanged but still consumes an index,
            ' because aux advances outside this check.
            If MainSash.glass.Count > 0 Then
                If Not MainSash.Dimensions("Window Top Rail") Is Nothing AndAlso Not MainSash.Dimensions("Window Top Rail").CurrentAnswer Is Nothing _
                AndAlso MainSash.Dimensions("Window Top Rail").Visible Then
                    ' The text is kept for the Standard/wide comparisons below; for a non-Custom
                    ' answer its FloatValue is the width used when the text matches no standard
                    ' name.
                    MillTopRailHeight(aux) = MainSash.Dimensions("Window Top Rail").CurrentAnswer.ToString
                    If MainSash.Dimensions("Window Top Rail").CurrentAnswer.ToString <> "Custom" Then
                        MillTopRailHeightValue(aux) = MainSash.Dimensions("Window Top Rail").CurrentAnswer.FloatValue
                    Else

                        ' For a Custom answer the width comes from the Specify question; if that
                        ' is missing, unanswered or hidden the value slot stays 0 while the text
                        ' slot holds "Custom".
                        If Not MainSash.Dimensions("Specify Window Top Rail") Is Nothing AndAlso Not MainSash.Dimensions("Specify Window Top Rail").CurrentAnswer Is Nothing AndAlso MainSash.Dimensions("Specify Window Top Rail").Visible Then
                            MillTopRailHeightValue(aux) = MainSash.Dimensions("Specify Window Top Rail").CurrentAnswer.FloatValue
                        End If
                    End If
                End If
                If Not MainSash.Dimensions("Window Bottom Rail") Is Nothing AndAlso Not MainSash.Dimensions("Window Bottom Rail").CurrentAnswer Is Nothing _
                AndAlso MainSash.Dimensions("Window Bottom Rail").Visible Then
                    MillBottomRailHeight(aux) = MainSash.Dimensions("Window Bottom Rail").CurrentAnswer.ToString
                    ' Same text-then-width pattern as the top rail; Custom again falls back to the
                    ' Specify question or leaves 0.
                    If MainSash.Dimensions("Window Bottom Rail").CurrentAnswer.ToString <> "Custom" Then
                        MillBottomRailHeightValue(aux) = MainSash.Dimensions("Window Bottom Rail").CurrentAnswer.FloatValue
                    Else
                        If Not MainSash.Dimensions("Specify Window Bottom Rail") Is Nothing AndAlso Not MainSash.Dimensions("Specify Window Bottom Rail").CurrentAnswer Is Nothing AndAlso MainSash.Dimensions("Specify Window Bottom Rail").Visible _
                        Then
                            MillBottomRailHeightValue(aux) = MainSash.Dimensions("Specify Window Bottom Rail").CurrentAnswer.FloatValue
                        End If
                    End If
                End If
                ' Unlike the rails, the stile text is copied into leftStileType before the Visible
                ' check, so a hidden stile question still sets it while leaving the arrays
                ' untouched.
                If Not MainSash.Dimensions("Window Left Stile") Is Nothing AndAlso Not MainSash.Dimensions("Window Left Stile").CurrentAnswer Is Nothing Then
                    leftStileType = MainSash.Dimensions("Window Left Stile").CurrentAnswer.ToString
                    If (MainSash.Dimensions("Window Left Stile").Visible) Then
                        MillLeftStileWidth(aux) = MainSash.Dimensions("Window Left Stile").CurrentAnswer.ToString
                        If MainSash.Dimensions("Window Left Stile").CurrentAnswer.ToString <> "Custom" Then
                            MillLeftStileWidthValue(aux) = MainSash.Dimensions("Window Left Stile").CurrentAnswer.FloatValue
                        Else
                            If Not MainSash.Dimensions("Specify Window Left Stile") Is Nothing AndAlso Not MainSash.Dimensions("Specify Window Left Stile").CurrentAnswer Is Nothing AndAlso MainSash.Dimensions("Specify Window Left Stile").Visible _
                            Then
                                MillLeftStileWidthValue(aux) = MainSash.Dimensions("Specify Window Left Stile").CurrentAnswer.FloatValue
                            End If
                        End If
                    End If
                End If

                ' Mirrors the left stile: rightStileType is set even when the question is hidden,
                ' the arrays only when it is visible.
                If Not MainSash.Dimensions("Window Right Stile") Is Nothing AndAlso Not MainSash.Dimensions("Window Right Stile").CurrentAnswer Is Nothing Then
                    rightStileType = MainSash.Dimensions("Window Right Stile").CurrentAnswer.ToString
                    If MainSash.Dimensions("Window Right Stile").Visible Then
                        MillRightStileWidth(aux) = MainSash.Dimensions("Window Right Stile").CurrentAnswer.ToString
                        If MainSash.Dimensions("Window Right Stile").CurrentAnswer.ToString <> "Custom" Then
                            MillRightStileWidthValue(aux) = MainSash.Dimensions("Window Right Stile").CurrentAnswer.FloatValue
                        Else
                            If Not MainSash.Dimensions("Specify Window Right Stile") Is Nothing AndAlso Not MainSash.Dimensions("Specify Window Right Stile").CurrentAnswer Is Nothing AndAlso MainSash.Dimensions("Specify Window Right Stile").Visible _
                            Then
                                MillRightStileWidthValue(aux) = MainSash.Dimensions("Specify Window Right Stile").CurrentAnswer.FloatValue
                            End If
                        End If
                    End If
                End If
            End If
            ' Incremented for every subunit so array positions stay aligned with the order
            ' FindSubUnits returns.
            aux = aux + 1
        Next

        ' Back-end values from the Unit group: Panel Style picks wide versus regular preset
        ' stiles, and Operation picks the Outswing region versus the jamb liner region.
        MullionTypeFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style")
        UnitOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
        'Area designed for the linner part of the code
        Openingtype = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        StopSash = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)


        Profilename = ""
        ' Profilename stays empty unless the Profile question exists and is visible; empty skips
        ' the transom-profile override later in the swinging branch.
        If Not SourceWindow.QuestionGroups("Unit") Is Nothing AndAlso Not SourceWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing AndAlso SourceWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
            Profilename = SourceWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
        End If
        'Se debe de manejar por operacion para Outswing.
        If Openingtype Then
            ' Outswing selects frame edges of 1.125 or 1.1875; every other operation goes to the
            ' jamb liner region with 0.8125.
            If UnitOperation = "Outswing" Then
                If SourceWindow.SeriesName = "Heritage Series" Or SourceWindow.SeriesName = "Ultra Series" Then
                    If SourceWindow.SeriesName = "Heritage Series" Then
                        ' defaultSwingDoorTransomLeftHOC is the edge added to sill and head
                        ' offsets, while TransomSwingDoorLeftHOC, set below, is added to side
                        ' offsets; the two can differ, as with Heritage wide stiles (1.125 versus
                        ' 1.1875).
                        defaultSwingDoorTransomLeftHOC = 1.125
                    Else
                        defaultSwingDoorTransomLeftHOC = 1.1875
                    End If

#Region "Swing Transom, Swing"
                    ' Preset path: all four stiles share one value chosen by Panel Style and
                    ' series, and the per-sash arrays are ignored.
                    If MullEstandar = "No" Or MullEstandar = "" Then
                        ' Example, Heritage with wide stiles: Fixed Side = 4.53125 - 0.5 + 1.1875
                        ' = 5.21875, and Fixed Interlock = 4.53125 - 0.5 + 1.0625 / 2 = 4.5625.
                        If MullionTypeFrame = "Wide Stiles" Then
                            TransomSwingDoorLeftHOC = 1.1875
                            OpenigSwingDoorTopHOC = 4.53125
                            OpenigSwingDoorBottomHOC = 4.53125
                            OpenigSwingDoorRightHOC = 4.53125
                            OpenigSwingDoorLeftHOC = 4.53125

                            If SourceWindow.SeriesName = "Heritage Series" Then
                                SwingDoorCenterMullionWidth = 1.0625
                            Else
                                SwingDoorCenterMullionWidth = 1
                            End If
                        Else
                            'Nuevo criterio 3/17/2017
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                ' Regular stiles take the same value as the rails and no center
                                ' mullion, so each interlock offset is just stile - 0.5 (Heritage:
                                ' 2.4375 - 0.5 = 1.9375).
                                TransomSwingDoorLeftHOC = 1.125
                                OpenigSwingDoorTopHOC = 2.4375
                                OpenigSwingDoorBottomHOC = 2.4375
                                OpenigSwingDoorRightHOC = 2.4375
                                OpenigSwingDoorLeftHOC = 2.4375
                            Else
                                TransomSwingDoorLeftHOC = 1.1875
                                OpenigSwingDoorTopHOC = 2.625
                                OpenigSwingDoorBottomHOC = 2.625
                                OpenigSwingDoorRightHOC = 2.625
                                OpenigSwingDoorLeftHOC = 2.625
                            End If
                            SwingDoorCenterMullionWidth = 0
                        End If
                        ' Preset rails depend only on series here, not on Panel Style.
                        If SourceWindow.SeriesName = "Heritage Series" Then
                            WindowTopRailTopHOC = 2.4375
                            WindowBottomRailBottomHOC = 2.4375
                            TransomSwingDoorTopHOC = 2.4375
                            TransomSwingDoorBottomHOC = 2.4375

                        Else
                            WindowTopRailTopHOC = 2.625
                            WindowBottomRailBottomHOC = 2.625
                            TransomSwingDoorTopHOC = 2.625
                            TransomSwingDoorBottomHOC = 2.625
                        End If

                    Else
                        ' Modified path: each rail and stile is resolved per sash; a "Standard
                        ' ..." answer takes the series preset and any other answer takes the
                        ' stored width (0 if none was read).
                        If MillTopRailHeight(0) = "Standard Top Rail" Then

                            If SourceWindow.SeriesName = "Heritage Series" Then
                                WindowTopRailTopHOC = 2.4375
                            Else
                                WindowTopRailTopHOC = 2.625
                            End If

                        Else
                            WindowTopRailTopHOC = MillTopRailHeightValue(0)
                        End If

                        ' Slot 1's top rail fills TransomSwingDoorTopHOC, which feeds the
                        ' operating head offset.
                        If MillTopRailHeight(1) = "Standard Top Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                TransomSwingDoorTopHOC = 2.4375
                            Else
                                TransomSwingDoorTopHOC = 2.625
                            End If
                        Else
                            TransomSwingDoorTopHOC = MillTopRailHeightValue(1)
                        End If
                        ' Slot 0's bottom rail feeds the fixed sill and slot 1's, next, feeds the
                        ' operating sill.
                        If MillBottomRailHeight(0) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                WindowBottomRailBottomHOC = 2.4375
                            Else
                                WindowBottomRailBottomHOC = 2.625
                            End If
                        Else
                            WindowBottomRailBottomHOC = MillBottomRailHeightValue(0)
                        End If
                        If MillBottomRailHeight(1) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                TransomSwingDoorBottomHOC = 2.4375
                            Else
                                TransomSwingDoorBottomHOC = 2.625
                            End If
                        Else
                            TransomSwingDoorBottomHOC = MillBottomRailHeightValue(1)
                        End If
                        'Change to Stiles Left to Right
                        If MillLeftStileWidth(0) = "Standard Left Regular Stile" Or MillLeftStileWidth(0) = "Standard Left Stile" Then

                            ' Sash 0's left stile goes into OpenigSwingDoorTopHOC, which feeds the
                            ' fixed side offset; "Standard Left Regular Stile" and "Standard Left
                            ' Stile" are treated alike.
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                OpenigSwingDoorTopHOC = 2.4375
                            Else
                                OpenigSwingDoorTopHOC = 2.625
                            End If
                        ElseIf MillLeftStileWidth(0) = "Standard Left Wide Stile" Then
                            OpenigSwingDoorTopHOC = 4.53125
                        Else
                            OpenigSwingDoorTopHOC = MillLeftStileWidthValue(0)
                        End If
                        ' Sash 0's right stile fills OpenigSwingDoorBottomHOC (fixed interlock)
                        ' and is the only answer here that also sets the side edge and the center
                        ' mullion; sash 1's stiles never change the mullion.
                        If MillRightStileWidth(0) = "Standard Right Regular Stile" Or MillRightStileWidth(0) = "Standard Right Stile" Then

                            If SourceWindow.SeriesName = "Heritage Series" Then
                                OpenigSwingDoorBottomHOC = 2.4375
                                TransomSwingDoorLeftHOC = 1.125
                            Else
                                OpenigSwingDoorBottomHOC = 2.625
                                TransomSwingDoorLeftHOC = 1.1875
                            End If
                            SwingDoorCenterMullionWidth = 0
                        ElseIf MillRightStileWidth(0) = "Standard Right Wide Stile" Then
                            ' A wide right stile uses edge 1.1875 even for Heritage, plus a
                            ' mullion of 1.0625 (Heritage) or 1, half of which is added to both
                            ' interlock offsets.
                            OpenigSwingDoorBottomHOC = 4.53125
                            TransomSwingDoorLeftHOC = 1.1875
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                SwingDoorCenterMullionWidth = 1.0625
                            Else
                                SwingDoorCenterMullionWidth = 1
                            End If

                        Else
                            ' Custom or unrecognised answers use the stored width and no mullion.
                            OpenigSwingDoorBottomHOC = MillRightStileWidthValue(0)
                            SwingDoorCenterMullionWidth = 0
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                TransomSwingDoorLeftHOC = 1.125
                            Else
                                TransomSwingDoorLeftHOC = 1.1875
                            End If
                        End If

                        ' Sash 1's left stile goes to OpenigSwingDoorRightHOC (operating
                        ' interlock) and its right stile to OpenigSwingDoorLeftHOC (operating
                        ' side), the mirror of sash 0.
                        If MillLeftStileWidth(1) = "Standard Left Regular Stile" Or MillLeftStileWidth(1) = "Standard Left Stile" Then

                            If SourceWindow.SeriesName = "Heritage Series" Then
                                OpenigSwingDoorRightHOC = 2.4375
                            Else
                                OpenigSwingDoorRightHOC = 2.625
                            End If
                        ElseIf MillLeftStileWidth(1) = "Standard Left Wide Stile" Then
                            OpenigSwingDoorRightHOC = 4.53125
                        Else
                            OpenigSwingDoorRightHOC = MillLeftStileWidthValue(1)
                        End If
                        If MillRightStileWidth(1) = "Standard Right Regular Stile" Or MillRightStileWidth(1) = "Standard Right Stile" Then

                            If SourceWindow.SeriesName = "Heritage Series" Then
                                OpenigSwingDoorLeftHOC = 2.4375
                            Else
                                OpenigSwingDoorLeftHOC = 2.625
                            End If
                        ElseIf MillRightStileWidth(1) = "Standard Right Wide Stile" Then
                            OpenigSwingDoorLeftHOC = 4.53125
                        Else
                            OpenigSwingDoorLeftHOC = MillRightStileWidthValue(1)
                        End If
                    End If

#End Region

                Else
                    ' Outswing units of any other series get fixed values regardless of
                    ' MullEstandar or sash answers. Each sill, head and side offset becomes 2.4375
                    ' - 0.5 + 1.125 = 3.0625 and each interlock 1.9375.
                    TransomSwingDoorLeftHOC = 1.125
                    defaultSwingDoorTransomLeftHOC = 1.125
                    OpenigSwingDoorTopHOC = 2.4375
                    OpenigSwingDoorBottomHOC = 2.4375
                    OpenigSwingDoorRightHOC = 2.4375
                    OpenigSwingDoorLeftHOC = 2.4375
                    WindowTopRailTopHOC = 2.4375
                    WindowBottomRailBottomHOC = 2.4375
                    TransomSwingDoorTopHOC = 2.4375
                    TransomSwingDoorBottomHOC = 2.4375
                    SwingDoorCenterMullionWidth = 0
                End If


            Else

#Region "Swing Transom, JambLiner"

                ' In the jamb liner region one edge value, 0.8125, is used for sill, head and side
                ' alike.
                TransomSwingDoorLeftHOC = 0.8125
                defaultSwingDoorTransomLeftHOC = 0.8125
                If MullEstandar = "No" Or MullEstandar = "" Then
                    ' Wide preset stiles bring a 0.8125 mullion, adding 0.40625 to each interlock
                    ' offset.
                    If MullionTypeFrame = "Wide Stiles" Then
                        OpenigSwingDoorTopHOC = 4.53125
                        OpenigSwingDoorBottomHOC = 4.53125
                        OpenigSwingDoorRightHOC = 4.53125
                        OpenigSwingDoorLeftHOC = 4.53125
                        SwingDoorCenterMullionWidth = 0.8125
                    Else
                        OpenigSwingDoorTopHOC = 2.4375
                        OpenigSwingDoorBottomHOC = 2.4375
                        OpenigSwingDoorRightHOC = 2.4375
                        OpenigSwingDoorLeftHOC = 2.4375
                        SwingDoorCenterMullionWidth = 0
                    End If
                    ' Ultra rails default to 2.625 and drop to 2.4375 only when Panel Style is
                    ' exactly "Regular Stiles"; other series always use 2.4375.
                    If SourceWindow.SeriesName = "Ultra Series" Then
                        WindowTopRailTopHOC = 2.625
                        WindowBottomRailBottomHOC = 2.625
                        TransomSwingDoorTopHOC = 2.625
                        TransomSwingDoorBottomHOC = 2.625
                        If MullionTypeFrame = "Regular Stiles" Then
                            WindowTopRailTopHOC = 2.4375
                            WindowBottomRailBottomHOC = 2.4375
                            TransomSwingDoorTopHOC = 2.4375
                            TransomSwingDoorBottomHOC = 2.4375
                        End If

                    Else
                        WindowTopRailTopHOC = 2.4375
                        WindowBottomRailBottomHOC = 2.4375
                        TransomSwingDoorTopHOC = 2.4375
                        TransomSwingDoorBottomHOC = 2.4375
                    End If

                Else
                    ' Standard rails start at 2.4375 here, and the stile checks below may raise a
                    ' sash's standard rails to 2.625, so these rail assignments must stay ahead of
                    ' the stile block.
                    If MillTopRailHeight(0) = "Standard Top Rail" Then

                        WindowTopRailTopHOC = 2.4375
                    Else
                        WindowTopRailTopHOC = MillTopRailHeightValue(0)
                    End If
                    If MillTopRailHeight(1) = "Standard Top Rail" Then

                        TransomSwingDoorTopHOC = 2.4375
                    Else
                        TransomSwingDoorTopHOC = MillTopRailHeightValue(1)
                    End If
                    If MillBottomRailHeight(0) = "Standard Bottom Rail" Then
                        WindowBottomRailBottomHOC = 2.4375
                    Else
                        WindowBottomRailBottomHOC = MillBottomRailHeightValue(0)
                    End If
                    If MillBottomRailHeight(1) = "Standard Bottom Rail" Then
                        TransomSwingDoorBottomHOC = 2.4375
                    Else
                        TransomSwingDoorBottomHOC = MillBottomRailHeightValue(1)
                    End If                        'Change to Stiles Left to Right
                    If MillLeftStileWidth(0) = "Standard Left Regular Stile" Or MillLeftStileWidth(0) = "Standard Left Stile" Then

                        OpenigSwingDoorTopHOC = 2.4375
                    ElseIf MillLeftStileWidth(0) = "Standard Left Wide Stile" Then
                        ' For Ultra, a wide left stile on sash 0 lifts that sash's standard rails,
                        ' not its custom ones, to 2.625.
                        OpenigSwingDoorTopHOC = 4.53125
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If MillTopRailHeight(0) = "Standard Top Rail" Then
                                WindowTopRailTopHOC = 2.625
                            End If
                            If MillBottomRailHeight(0) = "Standard Bottom Rail" Then
                                WindowBottomRailBottomHOC = 2.625
                            End If
                        End If
                    Else
                        OpenigSwingDoorTopHOC = MillLeftStileWidthValue(0)
                    End If
                    If MillRightStileWidth(0) = "Standard Right Regular Stile" Or MillRightStileWidth(0) = "Standard Right Stile" Then

                        OpenigSwingDoorBottomHOC = 2.4375
                        SwingDoorCenterMullionWidth = 0
                    ElseIf MillRightStileWidth(0) = "Standard Right Wide Stile" Then
                        ' Only a wide right stile on sash 0 gives a mullion here (0.8125); every
                        ' other answer sets it to 0.
                        OpenigSwingDoorBottomHOC = 4.53125
                        SwingDoorCenterMullionWidth = 0.8125

                    Else
                        OpenigSwingDoorBottomHOC = MillRightStileWidthValue(0)
                        SwingDoorCenterMullionWidth = 0
                    End If


                    ' Sash 1's left stile sets the operating interlock value with no mullion
                    ' change.
                    If MillLeftStileWidth(1) = "Standard Left Regular Stile" Or MillLeftStileWidth(1) = "Standard Left Stile" Then

                        OpenigSwingDoorRightHOC = 2.4375

                    ElseIf MillLeftStileWidth(1) = "Standard Left Wide Stile" Then
                        OpenigSwingDoorRightHOC = 4.53125

                    Else
                        OpenigSwingDoorRightHOC = MillLeftStileWidthValue(1)
                    End If
                    If MillRightStileWidth(1) = "Standard Right Regular Stile" Or MillRightStileWidth(1) = "Standard Right Stile" Then

                        OpenigSwingDoorLeftHOC = 2.4375

                    ElseIf MillRightStileWidth(1) = "Standard Right Wide Stile" Then
                        ' Mirror of the sash 0 rule: for Ultra, a wide right stile on sash 1 lifts
                        ' sash 1's standard rails to 2.625.
                        OpenigSwingDoorLeftHOC = 4.53125
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If MillTopRailHeight(1) = "Standard Top Rail" Then
                                TransomSwingDoorTopHOC = 2.625
                            End If
                            If MillBottomRailHeight(1) = "Standard Bottom Rail" Then
                                TransomSwingDoorBottomHOC = 2.625
                            End If
                        End If

                    Else
                        OpenigSwingDoorLeftHOC = MillRightStileWidthValue(1)

                    End If
                End If

#End Region

            End If

            'Override Transom Offsets with Transom Override
            If Not Profilename = "" Then
                'Transom If
                If CSSharedFunctions.CC_RunTransomProfiles(SourceWindow) AndAlso (Profilename = "UID134" Or Profilename = "URID134" Or Profilename = "UID214" Or Profilename = "URID214") Then
                    ' Runs after the Outswing or jamb liner choice for the four listed profiles
                    ' when CC_RunTransomProfiles returns True, replacing the earlier edges (0.875)
                    ' and mullion (0.8125); the rails and stiles are then recomputed below.
                    defaultSwingDoorTransomLeftHOC = 0.875
                    TransomSwingDoorLeftHOC = 0.875
                    SwingDoorCenterMullionWidth = 0.8125


                    ' Subtracted only from the custom widths that feed the two interlock offsets
                    ' (sash 0's right stile, sash 1's left stile): 0.15625 when leftStileType is
                    ' the literal 3" answer, otherwise 0.0625.
                    InterlockSubstractionUnit = 0.0625
                    If leftStileType = "3""" Then
                        InterlockSubstractionUnit = 0.15625
                    End If
                    ' In this override the answers "Regular Stiles" and "Wide Stiles" also take
                    ' the preset path, and "Wide Stiles" from either Panel Style or the modify
                    ' question selects wide stiles.
                    If MullEstandar = "No" Or MullEstandar = "" Or MullEstandar = "Regular Stiles" Or MullEstandar = "Wide Stiles" Then
                        If MullionTypeFrame = "Wide Stiles" Or MullEstandar = "Wide Stiles" Then
                            OpenigSwingDoorTopHOC = 4.53125
                            OpenigSwingDoorBottomHOC = 4.53125
                            OpenigSwingDoorRightHOC = 4.53125
                            OpenigSwingDoorLeftHOC = 4.53125
                        Else
                            OpenigSwingDoorTopHOC = 2.625
                            OpenigSwingDoorBottomHOC = 2.625
                            OpenigSwingDoorRightHOC = 2.625
                            OpenigSwingDoorLeftHOC = 2.625
                        End If

                        ' Preset rails are 2.625 for every series in this override.
                        WindowTopRailTopHOC = 2.625
                        WindowBottomRailBottomHOC = 2.625
                        TransomSwingDoorTopHOC = 2.625
                        TransomSwingDoorBottomHOC = 2.625

                    Else
                        ' Standard answers use 2.625 instead of the series presets used earlier.
                        If MillTopRailHeight(0) = "Standard Top Rail" Then

                            WindowTopRailTopHOC = 2.625
                        Else
                            WindowTopRailTopHOC = MillTopRailHeightValue(0)
                        End If
                        If MillTopRailHeight(1) = "Standard Top Rail" Then

                            TransomSwingDoorTopHOC = 2.625
                        Else
                            TransomSwingDoorTopHOC = MillTopRailHeightValue(1)
                        End If
                        If MillBottomRailHeight(0) = "Standard Bottom Rail" Then

                            WindowBottomRailBottomHOC = 2.625
                        Else
                            WindowBottomRailBottomHOC = MillBottomRailHeightValue(0)
                        End If
                        If MillBottomRailHeight(1) = "Standard Bottom Rail" Then

                            TransomSwingDoorBottomHOC = 2.625
                        Else
                            TransomSwingDoorBottomHOC = MillBottomRailHeightValue(1)
                        End If
                        'Change to Stiles Left to Right
                        If MillLeftStileWidth(0) = "Standard Left Regular Stile" Or MillLeftStileWidth(0) = "Standard Left Stile" Then

                            OpenigSwingDoorTopHOC = 2.625
                        ElseIf MillLeftStileWidth(0) = "Standard Left Wide Stile" Then
                            OpenigSwingDoorTopHOC = 4.53125

                        Else
                            OpenigSwingDoorTopHOC = MillLeftStileWidthValue(0)
                        End If
                        ' The mullion stays 0.8125 whatever this stile is, unlike the Outswing and
                        ' jamb liner paths.
                        If MillRightStileWidth(0) = "Standard Right Regular Stile" Or MillRightStileWidth(0) = "Standard Right Stile" Then

                            OpenigSwingDoorBottomHOC = 2.625

                        ElseIf MillRightStileWidth(0) = "Standard Right Wide Stile" Then
                            OpenigSwingDoorBottomHOC = 4.53125

                        Else
                            ' Example: custom width 3 with leftStileType 3": 3 - 0.15625 =
                            ' 2.84375, and Fixed Interlock = 2.84375 - 0.5 + 0.8125 / 2 = 2.75.
                            OpenigSwingDoorBottomHOC = MillRightStileWidthValue(0) - InterlockSubstractionUnit
                        End If

                        If MillLeftStileWidth(1) = "Standard Left Regular Stile" Or MillLeftStileWidth(1) = "Standard Left Stile" Then

                            OpenigSwingDoorRightHOC = 2.625
                        ElseIf MillLeftStileWidth(1) = "Standard Left Wide Stile" Then
                            OpenigSwingDoorRightHOC = 4.53125
                        Else
                            OpenigSwingDoorRightHOC = MillLeftStileWidthValue(1) - InterlockSubstractionUnit
                        End If

                        If MillRightStileWidth(1) = "Standard Right Regular Stile" Or MillRightStileWidth(1) = "Standard Right Stile" Then

                            OpenigSwingDoorLeftHOC = 2.625
                        ElseIf MillRightStileWidth(1) = "Standard Right Wide Stile" Then

                            OpenigSwingDoorLeftHOC = 4.53125
                        Else
                            ' Side-facing stiles (sash 0 left, sash 1 right) keep their width
                            ' unchanged because they feed side offsets, not interlocks.
                            OpenigSwingDoorLeftHOC = MillRightStileWidthValue(1)
                        End If
                    End If

                End If
            End If
        ElseIf StopSash Then
            ' Sliding transom branch: only three base values vary (rail, regular stile, wide
            ' stile), picked by series first and Sash Material second.
            Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")


            SwingDoorCenterMullionWidth = 0
            defaultSwingDoorTransomLeftHOC = 1.125
            TransomSwingDoorLeftHOC = 1.125
            ' Defaults for other series and materials; WindowTopRailBottomHOC supplies every
            ' standard rail and WindowBottomRailTopHOC every standard regular stile, and the two
            ' are equal in each case below.
            Dim WindowTopRailBottomHOC As Single = 2.984375
            Dim WindowBottomRailTopHOC As Single = 2.984375
            Dim SliderWidth As Single = 4.625
            ' VistaLuxe takes precedence over Extruded because of the ElseIf, so a VistaLuxe unit
            ' with extruded sash still uses 3.125 and 5.125.
            If SourceWindow.SeriesName = "VistaLuxe Collection" Then

                defaultSwingDoorTransomLeftHOC = 1.1875
                TransomSwingDoorLeftHOC = 1.1875
                WindowTopRailBottomHOC = 3.125
                WindowBottomRailTopHOC = 3.125
                SliderWidth = 5.125
            ElseIf SashMaterial = "Extruded" Then
                defaultSwingDoorTransomLeftHOC = 1.1875
                TransomSwingDoorLeftHOC = 1.1875
                WindowTopRailBottomHOC = 2.625
                WindowBottomRailTopHOC = 2.625
                SliderWidth = 4.53125
            End If

            ' Example, default series with regular stiles: Fixed Sill = 2.984375 - 0.5 + 1.125 =
            ' 3.609375, and Fixed Interlock = 2.984375 - 0.5 + 0 = 2.484375.
            If MullEstandar = "No" Or MullEstandar = "" Then
                If MullionTypeFrame = "Wide Stiles" Then
                    OpenigSwingDoorTopHOC = SliderWidth
                    OpenigSwingDoorBottomHOC = SliderWidth
                    OpenigSwingDoorRightHOC = SliderWidth
                    OpenigSwingDoorLeftHOC = SliderWidth
                Else
                    ' Regular preset stiles share the rail value of the chosen series or material.
                    OpenigSwingDoorTopHOC = WindowBottomRailTopHOC
                    OpenigSwingDoorBottomHOC = WindowBottomRailTopHOC
                    OpenigSwingDoorRightHOC = WindowBottomRailTopHOC
                    OpenigSwingDoorLeftHOC = WindowBottomRailTopHOC
                End If
                ' Rails are never wide here; all four take the single rail value.
                WindowTopRailTopHOC = WindowTopRailBottomHOC
                WindowBottomRailBottomHOC = WindowTopRailBottomHOC
                TransomSwingDoorTopHOC = WindowTopRailBottomHOC
                TransomSwingDoorBottomHOC = WindowTopRailBottomHOC
            Else
                ' Same per-sash resolution as the swinging paths, with this branch's base values
                ' in place of the series presets; no interlock subtraction applies and the mullion
                ' stays 0.
                If MillTopRailHeight(0) = "Standard Top Rail" Then
                    WindowTopRailTopHOC = WindowTopRailBottomHOC
                Else
                    WindowTopRailTopHOC = MillTopRailHeightValue(0)
                End If
                If MillTopRailHeight(1) = "Standard Top Rail" Then
                    TransomSwingDoorTopHOC = WindowTopRailBottomHOC
                Else
                    TransomSwingDoorTopHOC = MillTopRailHeightValue(1)
                End If
                If MillBottomRailHeight(0) = "Standard Bottom Rail" Then
                    WindowBottomRailBottomHOC = WindowTopRailBottomHOC
                Else
                    WindowBottomRailBottomHOC = MillBottomRailHeightValue(0)
                End If
                If MillBottomRailHeight(1) = "Standard Bottom Rail" Then
                    TransomSwingDoorBottomHOC = WindowTopRailBottomHOC
                Else
                    TransomSwingDoorBottomHOC = MillBottomRailHeightValue(1)
                End If                    'Change to Stiles Left to Right
                If MillLeftStileWidth(0) = "Standard Left Regular Stile" Or MillLeftStileWidth(0) = "Standard Left Stile" Then
                    OpenigSwingDoorTopHOC = WindowBottomRailTopHOC
                ElseIf MillLeftStileWidth(0) = "Standard Left Wide Stile" Then
                    OpenigSwingDoorTopHOC = SliderWidth
                Else
                    OpenigSwingDoorTopHOC = MillLeftStileWidthValue(0)
                End If
                If MillRightStileWidth(0) = "Standard Right Regular Stile" Or MillRightStileWidth(0) = "Standard Right Stile" Then
                    OpenigSwingDoorBottomHOC = WindowBottomRailTopHOC
                ElseIf MillRightStileWidth(0) = "Standard Right Wide Stile" Then
                    OpenigSwingDoorBottomHOC = SliderWidth
                Else
                    OpenigSwingDoorBottomHOC = MillRightStileWidthValue(0)
                End If
                If MillLeftStileWidth(1) = "Standard Left Regular Stile" Or MillLeftStileWidth(1) = "Standard Left Stile" Then
                    OpenigSwingDoorRightHOC = WindowBottomRailTopHOC
                ElseIf MillLeftStileWidth(1) = "Standard Left Wide Stile" Then
                    OpenigSwingDoorRightHOC = SliderWidth
                Else
                    OpenigSwingDoorRightHOC = MillLeftStileWidthValue(1)
                End If
                If MillRightStileWidth(1) = "Standard Right Regular Stile" Or MillRightStileWidth(1) = "Standard Right Stile" Then
                    OpenigSwingDoorLeftHOC = WindowBottomRailTopHOC
                ElseIf MillRightStileWidth(1) = "Standard Right Wide Stile" Then
                    OpenigSwingDoorLeftHOC = SliderWidth
                Else
                    OpenigSwingDoorLeftHOC = MillRightStileWidthValue(1)
                End If

            End If

        End If

        ' Each glass offset is a rail or stile value less 0.5 plus an edge: sill and head add
        ' defaultSwingDoorTransomLeftHOC, sides add TransomSwingDoorLeftHOC. The fixed offsets use
        ' the sash 0 values.
        cgPj.AddParameter("Glass Fixed Sill Offset", CSng(WindowBottomRailBottomHOC - 0.5 + defaultSwingDoorTransomLeftHOC))
        cgPj.AddParameter("Glass Fixed Side Offset", CSng(OpenigSwingDoorTopHOC - 0.5 + TransomSwingDoorLeftHOC))
        ' Interlock offsets add half the center mullion instead of a frame edge.
        cgPj.AddParameter("Glass Fixed Interlock Offset", CSng(OpenigSwingDoorBottomHOC - 0.5 + (SwingDoorCenterMullionWidth / 2)))
        cgPj.AddParameter("Glass Fixed Head Offset", CSng(WindowTopRailTopHOC - 0.5 + defaultSwingDoorTransomLeftHOC))

        ' The operating offsets use sash 1's values: rails from the TransomSwingDoor pair, side
        ' from OpenigSwingDoorLeftHOC, and interlock from OpenigSwingDoorRightHOC.
        cgPj.AddParameter("Glass Operating Sill Offset", CSng(TransomSwingDoorBottomHOC - 0.5 + defaultSwingDoorTransomLeftHOC))
        cgPj.AddParameter("Glass Operating Side Offset", CSng(OpenigSwingDoorLeftHOC - 0.5 + TransomSwingDoorLeftHOC))
        cgPj.AddParameter("Glass Operating Interlock Offset", CSng(OpenigSwingDoorRightHOC - 0.5 + (SwingDoorCenterMullionWidth / 2)))
        cgPj.AddParameter("Glass Operating Head Offset", CSng(TransomSwingDoorTopHOC - 0.5 + defaultSwingDoorTransomLeftHOC))


        ' Every daylight opening offset from glass is a constant 0.5, the same amount taken off
        ' each glass offset above.
        cgPj.AddParameter("Daylight Opening Fixed Sill Offset from Glass", 0.5F)
        cgPj.AddParameter("Daylight Opening Fixed Side Offset from Glass", 0.5F)
        cgPj.AddParameter("Daylight Opening Fixed Interlock Offset from Glass", 0.5F)
        cgPj.AddParameter("Daylight Opening Fixed Head Offset from Glass", 0.5F)

        cgPj.AddParameter("Daylight Opening Operating Sill Offset from Glass", 0.5F)
        cgPj.AddParameter("Daylight Opening Operating Side Offset from Glass", 0.5F)
        cgPj.AddParameter("Daylight Opening Operating Interlock Offset from Glass", 0.5F)
        cgPj.AddParameter("Daylight Opening Operating Head Offset from Glass", 0.5F)

        ' Operation is always passed as "OO", whatever UnitOperation holds.
        cgPj.AddParameter("Operation", "OO")

        If Not IsNothing(cgPj) AndAlso Not IsNothing(cgPj) Then

            ' A fresh list handed to DrawMeLayers; whatever it holds afterwards is added to the
            ' window as layers, while the returned list is added as primes.
            associativeSlideRA = New ArrayList

            ' The window's glass is reused only when there are exactly two pieces; any other count
            ' gives the parametric an empty GlassList.
            If SourceWindow.glass.Count = 2 Then

                cgPj.glass = SourceWindow.glass
            Else
                cgPj.glass = New GlassList
            End If

            associativeSlideRB = cgPj.DrawMeLayers(associativeSlideRA)

            For Each associativeObj In associativeSlideRB
                SourceWindow.oPC.AddPrime(associativeObj)
            Next

            For Each associativeObj In associativeSlideRA
                SourceWindow.oPC.AddLayer(associativeObj) 'aqui se siguen creando las operaciones del pftj 
            Next

            ' The parametric's glass replaces the window's glass, so the grille and subunit steps
            ' below work on the newly drawn glass.
            SourceWindow.glass = cgPj.glass

            '***************************************************************
            '*    Change glass shape for fixed panels on 2 sash 1 frame    *
            '***************************************************************

            Dim twoSashOneFrame As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Sash in Transom Frame")
            ' twoSashOneFrame is an Object, so this is a late-bound comparison with the back-end
            ' value; on a match every glass piece is switched to WindowTypes.userDefined.
            If twoSashOneFrame = "2 Sash in 1 Frame" Then
                For Each CSAGlass In SourceWindow.glass
                    CSAGlass.GlassShape = WindowTypes.userDefined
                Next
            End If


        End If

        '*************************************************************************************************
        '*   Start of the InsertGrillePattern functionality                                              *
        '*                                                                                               *
        '*************************************************************************************************
        If Not SourceWindow.Grillepattern Is Nothing AndAlso SourceWindow.glass.Count <> SourceWindow.Grillepattern.glass.Count Then
            ' Runs only when a grille pattern exists and its glass count differs from the
            ' window's; the pattern is rebound to the new glass, applied through the window's
            ' GrilleEngine and then drawn.
            SourceWindow.Grillepattern.glass = SourceWindow.glass
            SourceWindow.GrilleEngine.ApplyGrillePatternToWindow(SourceWindow, SourceWindow.Grillepattern)
            SourceWindow.Grillepattern.DrawMe()
        End If
        '*************************************************************************************************
        '*   End of the InsertGrillePattern functionality                                                *
        '*************************************************************************************************

#Region "Code added to update subunits from glass and create new segments of code called"

        ' Copies each glass into the subunit at the same index, but only when subunit and glass
        ' counts match; on a mismatch no subunit is updated.
        If Not SourceWindow.glass Is Nothing Then
            For i As Integer = 0 To SourceWindow.glass.Count - 1
                If SourceWindow.SubUnits.Count = SourceWindow.glass.Count Then
                    SharedLibrary.UpdateSubUnitFromGlass(SourceWindow.SubUnits(i), SourceWindow.glass(i))
                End If
            Next


        End If
#End Region

    End Sub

End Class
