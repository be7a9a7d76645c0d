Option Strict Off
Option Explicit On

Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports WeltaRia
Imports ZALDETIA.User
Imports ZALDETIA.WindowsLibrary
Imports ZALDETIA.SharedLibrary
Imports WeltaRiaUI

Partial Public Class PkTransformLogic
    Inherits GeneratedScript_TransformLogic

    ''' <summary>
    ''' Returns blank when the window, group or question is missing, or when bCheckVisiblity is set
    ''' and the question is hidden; a hidden question still fills strStringValue.
    ''' </summary>
    Function GetQuestionCurrentBackEndValue(ByVal oW As AWindow, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        'The function will only populate strStringValue if the question exists and if the questions is visible/ will be asked it will return blank otherwise
        Dim oQ As Question
        If oW Is Nothing Then
        ElseIf oW.QuestionGroups(strQG) Is Nothing Then
        Else
            oQ = oW.QuestionGroups(strQG).Questions(strQ)
            If oQ Is Nothing Then Return ""

            strStringValue = oQ.CurrentAnswerBackendName
            If bCheckVisiblity Then
                ' A read-only question counts as visible here even when Visible is false.
                If oQ.Visible Or oQ.CommonLogicValue = CommonLogicValues.ReadOnly Then
                    Return (strStringValue)
                End If
            Else
                Return (strStringValue)
            End If
        End If
        Return ""
    End Function

    Private Sub ValidateCurrentQuestion(ByRef oQ As Question, Optional ByVal SourceWindow As Window = Nothing)

        Dim DefaultValue As String
        If Not oQ Is Nothing Then

            Call ValidateCurrentAnswer(oQ)
            ' Validation and filtering run even without a SourceWindow; only the defaulting below
            ' needs one.
            Call SharedLibrary.QnAHelpers.ApplyStandardFiltering(oQ, SourceWindow)
            'DynamicDefaulting - This is a shared function that first checks to verify that the question has been asked and answered by an non-system user
            'The function proceeds to dynamic defaulting business rules if the initial check is satisfied
            If SourceWindow Is Nothing Then
            ElseIf DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow) = False Then
            Else
                'All Dynamic defaulting business logic lives inside this if-then block
                DefaultValue = ""
                'on entry the default value is set to blank, if the value should not be dynammically set
                'set default value to blank or non-blank and continue, otherwise exit the if-then block
                Select Case oQ.BackendName
                    Case "Estimate Type"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 155) Then
                            DefaultValue = "Customer Quote"
                        End If
                    Case "Offer at No Charge"
                        ' Exact name match, so these two defaults apply only on this form.
                        If SourceWindow.ParentWindowset.Name = "Job Site Delivery Requirements / Form" Then
                            ' Either contractor group qualifies.
                            If CC_IsContractorGroupA(SourceWindow) Or CC_IsContractorGroupB(SourceWindow) Then
                                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 155) Then
                                    DefaultValue = "Yes"
                                End If
                            End If
                        End If
                    Case "No Charge Approval Reasons"
                        If SourceWindow.ParentWindowset.Name = "Job Site Delivery Requirements / Form" Then
                            If CC_IsContractorGroupA(SourceWindow) Or CC_IsContractorGroupB(SourceWindow) Then
                                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 155) Then
                                    DefaultValue = "Contractor Sales"
                                End If
                            End If
                        End If
                    Case "Year of Inspection"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                            DefaultValue = Date.Today.Year.ToString
                        End If
                    Case "Month of Inspection"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                            If Not SourceWindow Is Nothing Then
                                If Not SourceWindow.QuestionGroups("Inspection Information") Is Nothing Then
                                    If Not SourceWindow.QuestionGroups("Inspection Information").Questions("Month of Inspection") Is Nothing Then
                                        Dim miQ As Question, miA As Answer
                                        ' The month list is read from the "Inspection Information"
                                        ' group, not from oQ, so this default depends on that
                                        ' group and question existing.
                                        miQ = SourceWindow.QuestionGroups("Inspection Information").Questions("Month of Inspection")
                                        ' No early exit: if several answers share this month's
                                        ' FloatValue, the last one wins; if none match, the
                                        ' default stays blank.
                                        For Each miA In miQ.Answers
                                            If miA.FloatValue = Date.Today.Month Then
                                                DefaultValue = miA.DisplayName
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Case "Day of Inspection"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                            ' Day and year are plain numbers as text, e.g. day 7 becomes "7" with
                            ' no leading zero.
                            DefaultValue = Date.Today.Day.ToString
                        End If
                End Select
                ' Runs for every question that passes the answered-by check, including backend
                ' names with no case above, which pass a blank default.
                DynamicDefaulting_SetDynamicDefault(oQ, DefaultValue)
            End If
        End If
    End Sub
End Class
