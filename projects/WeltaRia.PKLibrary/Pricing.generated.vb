Imports ZALDETIA.ComponentLibrary.ApexConstants
Imports WeltaRia.PKLibrary.PerfTelCodes
Imports WeltaRia.PKLibrary.ScheduleDefaultFormulas
Imports WeltaRia.PKLibrary.DefaultFormulas
Imports WeltaRia.PKLibrary.ApexPricingEngine
Imports WeltaRia.PKLibrary.GWCurves

Partial Public Class Pricing : Inherits GeneratedScript_Pricing

#Region " Internal Classes/Variables/Enums for Performance Criteria "
    ''' <summary>
    ''' Structure to hold pricing summary
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure PerformanceSummary
    ''' <summary>
    ''' Gets a description of the criteria being summed
    ''' </summary>
    ''' <remarks></remarks>
        Public Description As String

    ''' <summary>
    ''' Gets a summarize count of the number of rated products
    ''' </summary>
    ''' <remarks></remarks>
        Public Count As Integer

    ''' <summary>
    ''' Gets the name of the Performance criteria being summed
    ''' </summary>
    ''' <remarks></remarks>
        Public Name As String

        ''' <summary>
        ''' Gets the summed value of the Performance criteria
        ''' </summary>
        ''' <remarks></remarks>
        Public Value As Single
    End Structure
#End Region

#Region " Range Validations "

    Private Sub AddGlassLiteCountQuestion(ByRef oG As Glass, ByVal strQName As String)
        ' The question is added only when missing, so repeated calls do not duplicate it.
        If oG.Questions(strQName) Is Nothing Then
            Dim oQ As New Question("Pricing Only: " & strQName, QuestionTypes.Numeric, False, False, False)
            oQ.BackendName = strQName
            oG.Questions.Add(oQ)
        End If
    End Sub

    ''' <summary>
    ''' Determines if any window items are inaccurately flagged as a box/faux simulated
    ''' divided light and inadvertently placed out side of the
    ''' glass area of the window.  If so, the grille layout is reapplied.
    ''' </summary>
    ''' <param name="common">The window component</param>
    ''' <remarks>
    ''' This method should only be called after standards have been applied when the
    ''' peformance method has begun or is in an appropriate scope.
    ''' </remarks>
    Private Sub ValidateGrillesInGlass(ByVal common As AVSACommon)

        For Each w As Window In m_Common.Windows
            'Grille pattern is always applied to the whole project (i.e. fixed and operating sashes)
            Select Case w.BaseProductType
                Case ProductTypes.TransSash, ProductTypes.TwoPanelSheerSash
                    If Not w.Grillepattern Is Nothing AndAlso w.Grillepattern.GrilleBars.Count > 0 Then

                        Dim bOutOfGlass As Boolean = False
                        Dim rGB As GrilleBar = Nothing
                        'Use each glass item in the Window
                        For Each g As Glass In w.Glass
                            Dim nX, nY As Single
                            'Does the current GrilleBar's Center Line touch or pass through the glass area?
                            For Each rGB In w.Grillepattern.GrilleBars
                                ' Vertical bars drawn bottom-to-top have their start and end Y
                                ' swapped on the bar itself. The change stays on the pattern even
                                ' if no layout is reapplied. The vertical check below relies on
                                ' start Y being the smaller value.
                                If rGB.GrilleBarType = GrilleBarTypes.Vertical AndAlso rGB.DrawStartY > rGB.DrawEndY Then
                                    'Mirror validation only
                                    Dim nSwap As Single = rGB.DrawStartY
                                    rGB.DrawStartY = rGB.DrawEndY
                                    rGB.DrawEndY = nSwap
                                End If

                                ' A trapezoid diagonal bar with any draw coordinate exactly 0 uses
                                ' its stored centre instead of the draw midpoint.
                                If w.WindowType = WindowTypes.trapezoid And rGB.GrilleBarType = GrilleBarTypes.Diagonal And _
                                    (rGB.DrawStartX = 0.0F Or rGB.DrawStartY = 0.0F Or rGB.DrawEndX = 0.0F Or rGB.DrawEndY = 0.0F) Then
                                    nX = rGB.CenterX
                                    nY = rGB.CenterY
                                Else
                                    ' Midpoint of the drawn bar, for example start 10 and end 30
                                    ' give 20.
                                    nX = rGB.DrawStartX + (rGB.DrawEndX - rGB.DrawStartX) / 2.0F
                                    nY = rGB.DrawStartY + (rGB.DrawEndY - rGB.DrawStartY) / 2.0F
                                End If

                                'Try to prevent a grill bar lying on the end edge of the glass from being flagged as outside
                                If nX + 0.03125F >= g.DOStartX And nX - 0.03125F <= g.DOStartX + g.DOWidth And _
                                nY + 0.03125F >= g.DOStartY And nY - 0.03125F <= g.DOStartY + g.DOHeight Then
                                    'This center point is in the glass area check for a grill bar 
                                    'That also steps outside the glass boundary.
                                    Select Case rGB.GrilleBarType
                                        ' Diamond bars are never flagged as outside the glass.
                                        Case GrilleBarTypes.Diamond 'Trapezoid or Diamond specific bars

                                        Case GrilleBarTypes.Horizontal
                                            ' Horizontal bars are not swapped, so this assumes
                                            ' DrawStartX is already the left end. With glass at X
                                            ' 10 and width 20, a bar from 9.95 to 30 is flagged
                                            ' because it starts more than 0.03125 left of 10.
                                            If rGB.DrawStartX - g.DOStartX + 0.03125F < 0 OrElse _
                                                rGB.DrawEndX - (g.DOStartX + g.DOWidth) - 0.03125F > 0 Then
                                                'Outside the width of the glass
                                                bOutOfGlass = True
                                                ' This leaves only the bar loop. The glass loop is
                                                ' left by the check after it.
                                                Exit For
                                            End If
                                        Case GrilleBarTypes.Vertical
                                            If rGB.DrawStartY - g.DOStartY + 0.03125F < 0 OrElse _
                                                rGB.DrawEndY - (g.DOStartY + g.DOHeight) - 0.03125F > 0 Then
                                                'Outside the height of the glass
                                                bOutOfGlass = True
                                                Exit For
                                            End If
                                    End Select
                                End If
                            Next
                            If bOutOfGlass Then Exit For
                        Next

                        ' The layout is reapplied once per window, on the first bar found outside
                        ' any glass.
                        If bOutOfGlass Then w.Grillepattern.ApplyLayout() 'Restacks the grilles
                    End If
            End Select
        Next w
    End Sub

#End Region

End Class
