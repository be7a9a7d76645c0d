Imports System.Math

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "---   Generated Subs for Classes   ---"

#Region "Generated Code & Window Subs ..."
    ' DO NOT EDIT ANYTHING IN THIS REGION

#Region "Window Classes for PB7 ..."
    Partial Private Class WindowInfo_PB7

#Region "Object References for Window PB7 Group Glass "

#End Region

#Region "Object References for Window PB7 Group Performance "

#End Region

#Region "Window InitQuestions method (caching code) for PB7 ..."

        ' This Initialization Sub should be called once per window per Pricing engine run,
        '   preferably early in the pricing run.  It will run only once per window, so it should
        '   not cause a big performance hit to call it inside of loops, etc.

        <JitInPKCaching()>
        Private Sub InitQuestions3()
            If oWindow Is Nothing Then
                ' we'll just return silently without doing anything
                ' user will just get 0 for results
            Else

#Region "Populate Reference Vars for Group Glass"

                Group22_Glass = oWindow.QuestionGroups("Glass")

                If Group22_Glass IsNot Nothing Then

                    Q23_Glass_Glass = Group22_Glass.Questions("Glass")

                    Q92_Glass_GlazingBead = Group22_Glass.Questions("Glazing Bead")

                End If

                If oWindow.ParentWindow IsNot Nothing Then

                    Dim ParentGroup As QuestionGroup = Nothing

                    If Q23_Glass_Glass Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glass", ParentGroup, Q23_Glass_Glass)

                    If Q92_Glass_GlazingBead Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glazing Bead", ParentGroup, Q92_Glass_GlazingBead)

                End If

                If Q23_Glass_Glass IsNot Nothing Then QV23_Glass_GlassAnswer = Q23_Glass_Glass.CurrentAnswerBackendName

                If Q92_Glass_GlazingBead IsNot Nothing Then QV92_Glass_GlazingBeadAnswer = Q92_Glass_GlazingBead.CurrentAnswerBackendName
#End Region

            End If

        End Sub
#End Region

#Region "Window InitQuestions method (caching code) for PB7 ..."

        ' This Initialization Sub should be called once per window per Pricing engine run,
        '   preferably early in the pricing run.  It will run only once per window, so it should
        '   not cause a big performance hit to call it inside of loops, etc.

        <JitInPKCaching()>
        Private Sub InitQuestions4()
            If oWindow Is Nothing Then
                ' we'll just return silently without doing anything
                ' user will just get 0 for results
            Else

#Region "Populate Reference Vars for Group Performance"

                Group25_Performance = oWindow.QuestionGroups("Performance")

                If Group25_Performance IsNot Nothing Then

                    Q26_Performance_Performance = Group25_Performance.Questions("Performance")

                End If

                If oWindow.ParentWindow IsNot Nothing Then

                    Dim ParentGroup As QuestionGroup = Nothing

                    If Q26_Performance_Performance Is Nothing Then oWindow.ParentWindow.FindQuestion("Performance", "Performance", ParentGroup, Q26_Performance_Performance)

                End If

                If Q26_Performance_Performance IsNot Nothing Then QV26_Performance_PerformanceAnswer = Q26_Performance_Performance.CurrentAnswerBackendName
#End Region

            End If

        End Sub
#End Region

    End Class
#End Region

#End Region

#End Region


End Class
