' A grille pattern on a rectangular base that sets every glass to a two-by-two grid by default and
' fills in joinery settings. Joinery setup applies the base settings first, then fixes the style,
' division and reference values. When GAI is 20 it switches to a light-speed division whose
' offsets depend on the bar size.
Imports WeltaRia
Imports ZALDETIA.BasePatternLibrary
Imports ZALDETIA.PatternLibrary
Imports System.Drawing

Public Class GP1325
    Inherits RectangleBasePattern

    Public Sub New()
    End Sub

    Public Overrides Sub InitializeForPattern()
        MyBase.InitializeForPattern()
        For Each gl As WeltaRia.Glass In Me.glass
            gl.Questions("Number Wide").CurrentAnswer = gl.Questions("Number Wide").Answers("2")
            gl.Questions("Number High").CurrentAnswer = gl.Questions("Number High").Answers("2")

        Next
    End Sub

    Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceGlass As WeltaRia.Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
        ' The conversion requires the caller to pass a JoineryInfoRectangle; any other type fails
        ' at runtime.
        Dim JI As JoineryInfoRectangle = JoineryI
        Dim BarSize As String = PatternLibrary.GetQuestionCurrentBackEndValue(Me.Grilleapp.Questions("Bar Size"), True, "")
        JI.PatternType = PatternTypes.Style1
        JI.AllDOsSame = False
        JI.DivisionType = DivisionType.None
        JI.DivisionStartPoint = DivisionStartPointEnum.LeftTop
        JI.OctagonDivision = OctagonDivisionType.None
        JI.WideHighReference = WideHighReference.Side
        ' Unless GAI is 20, the division stays None.
        If Me.Grilleapp.GAI = 20 Then
            Dim centerDO As Single = 5 / 16
            Dim LightSpeedOffset As Single
            If BarSize = "7/8""" Then
                LightSpeedOffset = 0.25
            Else
                LightSpeedOffset = 0.25 + ((Me.Grilleapp.BarThickness - 1.125) / 2)
                centerDO = 7 / 16
            End If
            ' Both offsets are set to the same negative center value: -5/16 for 7/8" bars and
            ' -7/16 for any other bar size.
            JI.LightSpeedHeightOffset = -centerDO
            JI.LightSpeedWidthOffset = JI.LightSpeedHeightOffset
            JI.DivisionType = DivisionType.GrilleAppLightSpeed
        End If

    End Sub

End Class
