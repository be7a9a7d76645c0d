' Configures a gothic grille pattern fixed to a lower rectangle three lites wide: it sets those
' answers on every glass, marks the gothic joinery options valid and reports matching standard
' properties. Joinery setup then adds the springline bar offset and a minimum leg height.
Option Strict Off
Option Explicit On
Imports WeltaRia

Public Class GP1313
    Inherits GothicBasePattern

    Public Overrides Sub InitializeForPattern()
        MyBase.InitializeForPattern()

        For Each oGlass As Glass In glass
            oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer = oGlass.Questions("Lower Rectangle Pattern").Answers("Yes")
            oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers("3")
        Next
    End Sub

    Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As JoineryInfo)
        Dim oGothicJI As JoineryInfoGothic
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
        ' With Option Strict Off this assignment narrows implicitly, so the passed object must
        ' really be a JoineryInfoGothic.
        oGothicJI = JoineryI

        oGothicJI.LowerRectangleYes_NoValid = True

        oGothicJI.CustomSpecifyValid = True

        If window.WindowType = WindowTypes.GothicSemicircle Then
            ' Radius is half the width less 3, e.g. width 40 gives 17.
            oGothicJI.GothicRadius = window.Width() / 2 - 3
        End If

        SetSpringlineBarSettings(oGothicJI, SourceGlass, window)
    End Sub

    Public Overrides Sub GetStandardPatternProperties(ByVal SourceGlass As Glass, ByRef oStandardProperties As StandardsProperties)
        Dim oGothicProperties As StandardsPropertiesGothic

        MyBase.GetStandardPatternProperties(SourceGlass, oStandardProperties)

        oGothicProperties = oStandardProperties
        oGothicProperties.UseStandardPattern = True
        oGothicProperties.NumberWide = 3
    End Sub
    Private Sub SetSpringlineBarSettings(ByRef TempJI As JoineryInfoGothic, ByVal oGlass As Glass, ByVal window As AWindow)
        Select Case oGlass.GlassShape
            ' Outside-circle glass leaves the offset untouched; any other shape shifts the
            ' springline bar by half a bar thickness, e.g. thickness 1 gives -0.5.
            Case WindowTypes.GothicOutsideCircle
            Case Else
                TempJI.SpringlineBarOffset = -window.Grilleapp.BarThickness / 2
        End Select
        ' Set for every shape.
        TempJI.LowerRectangleMinimumDLOLegHeight = 6
    End Sub
End Class
