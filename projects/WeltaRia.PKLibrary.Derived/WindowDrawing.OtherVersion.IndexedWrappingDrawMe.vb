' Hides every layer of a wrapping's drawing when that drawing hook fires, and offers QA helpers
' that tag cost-related question display names with a currency note. AppendQADisplayNames walks
' each window of a common object, and for each one it looks up a fixed list of question group and
' question pairs through FindQuestion. The resulting question, possibly Nothing, goes to
' AppendQuestionDisplayName, which ignores missing questions and text already present. The
' FindQuestion overloads and the display-name setters share one pattern: each stops quietly on a
' Nothing link and never raises for a missing group, question or answer.
Imports WeltaRia

Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

#Region "Drawing Overrides"








    ''' <summary>
    ''' Every layer container in the wrapping's oPC.oLayers collection is marked Invisible, whatever
    ''' DrawSection holds, so the result does not depend on which section is being drawn.
    ''' </summary>
    Public Overrides Sub IndexedWrappingDrawMe(ByVal SourceWrap As WeltaRia.AVSAWrapping, ByVal DrawSection As Integer)
        'Hide all the stuff on the drawing that is visible in paradigm anyway to make room for the wrapping
        For Each layercontainer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In SourceWrap.oPC.oLayers
            layercontainer.Invisible = True
        Next
    End Sub

#End Region



#Region "QA Drawing"
    'this function appends a note to the display names of the cost questions
    Private Sub AppendQADisplayNames(ByVal oCommon As WeltaRia.VSACommon)
        ' Only gluQuestionPrefix is passed on below; the other suffix strings are declared
        ' alongside it.
        Dim oWindow As AWindow
        'Ask Questions
        Dim gluQuestionPrefix As String = "(in US Dollars)"
        Dim gluFieldPrefix As String = "(Applied to Each Selected Unit)"
        Dim gluGlassPrefix As String = "(Applied to Each Selected Glass)"
        Dim gluWrappingPrefix As String = "(Applied to Each Selected Wrapping)"
        Dim gluPatternPrefix As String = "(Applied to Each Selected Pattern)"

        ' Each window gets the same lookups, and a lookup that finds nothing passes Nothing, which
        ' the append helper skips. For example, "List Price" becomes "List Price (in US Dollars)",
        ' and running this again leaves it unchanged because the suffix is already contained.
        For Each oWindow In oCommon.Windows
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Charged Amount"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Drawing Charge", "Drawing Charge"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Cancellation Charge", "Cancellation Charge"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Order Change Charge", "Order Change Charge"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Other Displays / Display Parts", "Custom Exterior Casing List Add-on"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Other Displays / Display Parts", "Custom Exterior Casing Shipping/Setup List Add-on"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Other Displays / Display Parts", "Custom Sill Nosing List Add-on"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Other Displays / Display Parts", "Custom Sill Nosing Shipping/Setup List Add-on"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Other Residential Delivery Charge"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Other Job Site Delivery Charge"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "List Price"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Milenix Glass Cost"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Milenix Drawings Cost"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Milenix Wood Parts Cost"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Milenix Metal Cost"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Milenix Prefinish Cost"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Milenix Purchased Parts Cost"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Milenix Other Cost"), gluQuestionPrefix)
            AppendQuestionDisplayName(FindQuestion(oWindow, "Internal Use", "Additional Charges"), gluQuestionPrefix)
        Next oWindow
    End Sub

    ''' <summary>
    ''' The lookup goes window, then question group by name, then question by name. It returns
    ''' Nothing as soon as the window or either lookup yields Nothing, so callers must handle a
    ''' Nothing result.
    ''' </summary>
    Private Function FindQuestion(ByVal oWindow As WeltaRia.AWindow, ByVal strQuestionGroup As String, ByRef strQuestion As String) As WeltaRia.Question
        'Use this function to find the desired question in any window
        If Not oWindow Is Nothing Then
            Dim oQG As QuestionGroup
            oQG = oWindow.QuestionGroups(strQuestionGroup)
            If Not oQG Is Nothing Then
                Dim oQ As Question
                oQ = oQG.Questions(strQuestion)
                If Not oQ Is Nothing Then
                    Return oQ
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same two-step lookup as the window overload, but through the wrapping's own question groups.
    ''' </summary>
    Private Function FindQuestion(ByVal oWrapping As WeltaRia.AVSAWrapping, ByVal strQuestionGroup As String, ByRef strQuestion As String) As WeltaRia.Question
        'Use this function to find the desired question in any wrapping
        If Not oWrapping Is Nothing Then
            Dim oQG As QuestionGroup
            oQG = oWrapping.QuestionGroups(strQuestionGroup)
            If Not oQG Is Nothing Then
                Dim oQ As Question
                oQ = oQG.Questions(strQuestion)
                If Not oQ Is Nothing Then
                    Return oQ
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Grille applications are searched with one lookup straight on their Questions collection,
    ''' with no group level.
    ''' </summary>
    Private Function FindQuestion(ByVal oGA As WeltaRia.AGrilleApp, ByRef strQuestion As String) As WeltaRia.Question
        'Use this function to find the desired question in the grille application
        If Not oGA Is Nothing Then
            Dim oQ As Question
            oQ = oGA.Questions(strQuestion)
            If Not oQ Is Nothing Then
                Return oQ
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The name is replaced outright. An empty string, or Nothing (which VB compares as equal to
    ''' ""), leaves the name untouched, and the property is written only when the value actually
    ''' differs.
    ''' </summary>
    Private Sub ChangeQuestionDisplayName(ByRef oQuestion As WeltaRia.Question, ByVal strNewDisplayName As String)
        'Pass in a question and a desired display name.  This function will change the display name.
        If Not oQuestion Is Nothing Then
            If strNewDisplayName <> "" Then
                If oQuestion.DisplayName <> strNewDisplayName Then
                    oQuestion.DisplayName = strNewDisplayName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The text goes after a single space. The Contains check makes repeated calls harmless: once
    ''' the text appears anywhere in the name, nothing more is added.
    ''' </summary>
    Private Sub AppendQuestionDisplayName(ByRef oQuestion As WeltaRia.Question, ByVal strAppendDisplayName As String)
        'Pass in a question and a text to append.  This function will append the text to the display name.
        If Not oQuestion Is Nothing Then
            ' Both Nothing and "" are rejected before the Contains call, so an empty suffix never
            ' adds a stray trailing space.
            If Not strAppendDisplayName Is Nothing Then
                If strAppendDisplayName <> "" Then
                    If Not oQuestion.DisplayName.Contains(strAppendDisplayName) Then
                        oQuestion.DisplayName = oQuestion.DisplayName & " " & strAppendDisplayName
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like ChangeQuestionDisplayName but on an answer. Empty or Nothing input is ignored,
    ''' and the property is set only when the new name differs.
    ''' </summary>
    Private Sub ChangeAnswerDisplayName(ByRef oAnswer As WeltaRia.Answer, ByVal strNewDisplayName As String)
        'Pass in an answer and a desired display name.  This function will change the display name.
        If Not oAnswer Is Nothing Then
            If strNewDisplayName <> "" Then
                If oAnswer.DisplayName <> strNewDisplayName Then
                    oAnswer.DisplayName = strNewDisplayName
                End If
            End If
        End If
    End Sub

#End Region

End Class
