' Caches the Glass and Performance questions of the current window and their current answers. Each
' init routine does nothing when no window is set. It then looks questions up by name in the
' window's own group and searches the parent window for any still missing. Finally it stores each
' found question's current backend answer name in the matching answer field.
Option Strict Off
Option Explicit On

Imports System
Imports ZALDETIA.Pricing
Imports WeltaRia.JIT
Imports WeltaRia.Data
Imports WeltaRia.Utility

'----------------------------------------
'START GENERATED PRICING CODE
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    ''' <summary>
    ''' Cache element for all the neccessary quesitons/answers in a window
    ''' </summary>
    ''' <remarks></remarks>
    Partial Private Class WindowInfo_PB8

#Region "Glass"
        <JitInPKCaching()> _
         Private Overloads Sub InitQuestions3()
            ' With no window, every cached question and answer field keeps its earlier value.
            If oWindow Is Nothing Then Exit Sub
            Group22_Glass = oWindow.QuestionGroups("Glass")
            ' A missing group leaves the question fields unchanged here, and the parent search
            ' below may still fill them.
            If Not Group22_Glass Is Nothing Then
                Q23_Glass_Glass = Group22_Glass.Questions("Glass")
                Q92_Glass_GlazingBead = Group22_Glass.Questions("Glazing Bead")
            End If
            If Not oWindow.ParentWindow Is Nothing Then
                ' This is passed to FindQuestion alongside the question field, but only the
                ' question field is read afterwards.
                Dim catQuestionGroupFind As QuestionGroup = Nothing
                ' The parent is searched only when the window's own group gave no question, so a
                ' local question wins over the parent's.
                If Q23_Glass_Glass Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glass", catQuestionGroupFind, Q23_Glass_Glass)
                If Q92_Glass_GlazingBead Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glazing Bead", catQuestionGroupFind, Q92_Glass_GlazingBead)
            End If
            ' An answer field is set only when its question was found; otherwise it keeps its
            ' prior value.
            If Not Q23_Glass_Glass Is Nothing Then QV23_Glass_GlassAnswer = Q23_Glass_Glass.CurrentAnswerBackendName
            If Not Q92_Glass_GlazingBead Is Nothing Then QV92_Glass_GlazingBeadAnswer = Q92_Glass_GlazingBead.CurrentAnswerBackendName
        End Sub
#End Region ' Glass

#Region "Performance"
        <JitInPKCaching()> _
         Private Overloads Sub InitQuestions4()
            If oWindow Is Nothing Then Exit Sub
            Group25_Performance = oWindow.QuestionGroups("Performance")
            If Not Group25_Performance Is Nothing Then
                Q26_Performance_Performance = Group25_Performance.Questions("Performance")
            End If
            If Not oWindow.ParentWindow Is Nothing Then
                Dim catQuestionGroupFind As QuestionGroup = Nothing
                ' This is the same fallback: the parent is searched only when the window's own
                ' Performance group gave nothing.
                If Q26_Performance_Performance Is Nothing Then oWindow.ParentWindow.FindQuestion("Performance", "Performance", catQuestionGroupFind, Q26_Performance_Performance)
            End If
            If Not Q26_Performance_Performance Is Nothing Then QV26_Performance_PerformanceAnswer = Q26_Performance_Performance.CurrentAnswerBackendName
        End Sub
#End Region ' Performance

    End Class
End Class
'END GENERATED PRICING CODE
'----------------------------------------
