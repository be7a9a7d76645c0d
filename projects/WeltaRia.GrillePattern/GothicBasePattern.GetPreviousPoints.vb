' Builds and checks the previous grille bars of a gothic pattern. GetPreviousPoints turns selected
' connection points inside the glass's DO range into Center bars. GetCustomPreviousBars passes a
' copy of such a list to the overridable CustomizePreviousBars hook and keeps the original when
' the hook returns nothing usable. ValidatePreviousGrilleBars checks bar spacing against
' MinDistance, and GetMaxNum counts how many sections fit in a length.
Option Explicit On
Option Strict On

Imports WeltaRia
Imports WeltaRia.PatternToolKit
Imports WeltaRia.CADToolKit
Imports WeltaRia.piToolKit
Imports WeltaRia.sysToolKit
Imports WeltaRia.BindInToolKit
Imports System
Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Only DrawStartX and DrawEndX are set on each bar, and points that are Nothing are skipped.
    ''' </summary>
    Public Overridable Function GetPreviousPoints(ByVal oGlass As Glass) As GrilleBarList
        Dim gbCenter As GrilleBar
        Dim gbList As GrilleBarList
        Dim iConnectionPoints As Point
        gbList = New GrilleBarList
        For Each iConnectionPoints In Me.SelectedConnectionPoints
            If Not (iConnectionPoints Is Nothing) Then
                ' Both bounds are exclusive. With DOStartX 10 and DOWidth 50, points at X 10 and X
                ' 60 get no bar, but a point at X 30 does.
                If iConnectionPoints.X > oGlass.DOStartX And iConnectionPoints.X < (oGlass.DOStartX + _
                    oGlass.DOWidth) Then
                    gbCenter = New grillebar
                    With gbCenter
                        .DrawStartX = iConnectionPoints.X
                        .DrawEndX = iConnectionPoints.X
                        .GrilleBarType = GrilleBarTypes.Center
                    End With
                    gbList.Add(gbCenter)
                End If
            End If
        Next
        Return gbList
    End Function


    ''' <summary>
    ''' The hook gets a new list holding the same bars, so adding or removing entries does not
    ''' change PrevGBList itself.
    ''' </summary>
    Private Function GetCustomPreviousBars(ByVal oGlass As WeltaRia.Glass, ByVal PrevGBList As WeltaRia.GrilleBarList, ByVal JoineryI As JoineryInfoGothic) As WeltaRia.GrilleBarList
        Dim newPrevGBList As GrilleBarList
        Dim CustomizedPrevGBList As GrilleBarList
        newPrevGBList = Nothing
        CustomizedPrevGBList = New GrilleBarList
        If PrevGBList.Count > 0 Then
            CustomizedPrevGBList.AddRange(PrevGBList)
            newPrevGBList = CustomizePreviousBars(oGlass, window, CustomizedPrevGBList, JoineryI)
            If Not IsNothing(newPrevGBList) Then
                If newPrevGBList.Count > 0 Then
                    GetCustomPreviousBars = newPrevGBList
                End If
            End If
        End If
        ' The return value is still Nothing if the input was empty or the hook returned Nothing or
        ' an empty list, so PrevGBList is returned in those cases.
        If IsNothing(GetCustomPreviousBars) Then
            GetCustomPreviousBars = PrevGBList
        End If
    End Function

    ''' <summary>
    ''' The default returns Nothing, so the uncustomized list is kept.
    ''' </summary>
    Public Overridable Function CustomizePreviousBars(ByVal oGlass As WeltaRia.Glass, ByVal window As WeltaRia.AWindow, ByVal DefaultPrevGBs As WeltaRia.GrilleBarList, ByVal JoineryI As JoineryInfo) As WeltaRia.GrilleBarList
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True only when every pair of bars is at least MinDistance apart. An empty list
    ''' returns False and leaves NumWideHigh unchanged.
    ''' </summary>
    Public Overridable Function ValidatePreviousGrilleBars(ByVal oGlass As WeltaRia.Glass, ByVal oGBs As WeltaRia.GrilleBarList, ByRef NumWideHigh As Integer, Optional ByRef NumRad As Integer = Nothing) As Boolean
        Dim BarThickness As Single
        Dim MinDistance As Single
        Dim DOHeight As Single
        Dim DOStartY As Single
        Dim DOWidth As Single
        Dim DOStartX As Single
        Dim JoineryI As JoineryInfoGothic
        Dim gbi As WeltaRia.GrilleBar
        Dim gbj As WeltaRia.GrilleBar
        MinDistance = Me.Grilleapp.MinDistance
        JoineryI = GetJoineryTypeForPatternGothic(oGlass)
        If oGBs.Count > 0 Then
            BarThickness = Me.Grilleapp.BarThickness
            ValidatePreviousGrilleBars = True
            ' The first bar's type sets the axis for the whole list. Center bars are compared by
            ' DrawStartY, and any other type by DrawStartX.
            If oGBs(0).GrilleBarType = GrilleBarTypes.Center Then
                GetDOHeight(oGlass, Me.window, DOStartY, DOHeight, JoineryI)
                For Each gbi In oGBs
                    Dim GBStartY As Single = gbi.DrawStartY
                    If (Me.window.WindowType = WindowTypes.SingleHung) Then
                        ' For single-hung windows, a bar's start minus half the bar thickness must
                        ' also stay MinDistance clear of both DOStartY and DOStartY + DOHeight.
                        If (GBStartY - DOStartY - (BarThickness * 1 / 2) < MinDistance) Or (DOStartY + DOHeight - GBStartY - (BarThickness * 1 / 2) < MinDistance) Then
                            ValidatePreviousGrilleBars = False
                        End If
                    End If
                    For Each gbj In oGBs
                        If (gbj IsNot gbi) Then
                            If (Math.Abs(GBStartY - gbj.DrawStartY) < MinDistance) Then
                                ValidatePreviousGrilleBars = False
                                Exit For
                            End If
                        End If
                    Next
                    If (ValidatePreviousGrilleBars = False) Then
                        Exit For
                    End If
                Next
            Else
                GetDOWidth(oGlass, Me.window, DOStartX, DOWidth, JoineryI)

                For Each gbi In oGBs
                    Dim GBStartX As Single = gbi.DrawStartX
                    For Each gbj In oGBs
                        If (gbj IsNot gbi) Then
                            If (Math.Abs(GBStartX - gbj.DrawStartX) < MinDistance) Then
                                ValidatePreviousGrilleBars = False
                                Exit For
                            End If
                        End If
                    Next
                    If (ValidatePreviousGrilleBars = False) Then
                        Exit For
                    End If
                Next
                If (ValidatePreviousGrilleBars) Then
                    ' N bars make N + 1 sections. This value is only written here, after the
                    ' X-axis check passes.
                    NumWideHigh = oGBs.Count + 1
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' CInt rounds to the nearest integer, so the first estimate can be one too many and is then
    ''' checked. With DOLength 104, MinLength 10 and thickness 1, 105 / 11 ≈ 9.55 rounds to 10. Then
    ''' (104 − 9) / 10 = 9.5, which is under 10, so the result is 9.
    ''' </summary>
    Private Function GetMaxNum(ByVal DOLength As Single, ByVal MinLength As Single) As Integer
        Dim BarThickness As Single
        Dim MaxNum As Integer
        BarThickness = Me.Grilleapp.BarThickness
        MaxNum = CInt((DOLength + BarThickness) / (MinLength + BarThickness))
        If ((DOLength - (BarThickness * (MaxNum - 1))) / MaxNum) < MinLength Then
            MaxNum = MaxNum - 1
        End If
        Return MaxNum
    End Function

End Class
