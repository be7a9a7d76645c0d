' For an exterior door whose unit type is Sash Only and which has more than one panel, the current
' back-end values of the Unit Sub Unit Type, Hinging and Operation questions go to the "294"
' attribute lookup. The result is the key of the single hinging answer left visible.
Imports WeltaRia.PKLibrary.CommonConstants
Imports System.String
Imports Microsoft.VisualBasic
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "Sash Hinging"
    Private Sub FilterSashHinging(ByVal SourceWindow As AWindow, ByRef SashHinging As Question, ByVal sNumberOfPanels As Single)
        'Exterior Door Only
        If SashHinging Is Nothing Then Exit Sub
        If Not CC_IsExteriorDoor(SourceWindow) Then Exit Sub
        'Sash Only
        If GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "") = "Sash Only" Then
            'If it's 1 Panel, no need for Hinging question.
            If Not sNumberOfPanels > 1 Then Exit Sub
            ' Lookup 294 for sash hinging with (Sub Unit Type, Hinging, Operation)
            Dim sHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
            Dim sSashHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
            Dim sSubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
            Dim sLookupValue As String = PK_LookupAttribute(SourceWindow, "294", sSubUnitType, sSashHinging, sHinging)
            ' An empty lookup result leaves the question and its answers as they already were.
            If sLookupValue <> "" Then
                SashHinging.Visible = True
                SashHinging.HideAllAnswers()
                ' If no answer matches the looked-up key, the question is shown with every answer
                ' hidden.
                If SashHinging.Answers.Item(sLookupValue) IsNot Nothing Then
                    SashHinging.Answers.Item(sLookupValue).Visible = True
                End If
            End If
        End If
    End Sub

#End Region

End Class
