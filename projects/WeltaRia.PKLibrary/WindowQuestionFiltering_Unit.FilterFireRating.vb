' Sets the Fire Rating question's visibility and answers from the unit's current back-end answers
' and series, then validates it.
Imports System.Data.SqlClient
Imports PK.CommonLibrary.CommonFunctions
Imports WeltaRia.PKLibrary.CentricsSQL
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
  Inherits VSAPKLibrary

#Region "Window Filters"

#Region "Unit Filters"
  Private Sub FilterFireRating(ByVal SourceWindow As AWindow, _
                                   ByRef FireRating As Question)
    ' Without a question, validation is skipped too.
    If FireRating Is Nothing Then Exit Sub

    Dim strType As String = pkFunctions.GetQuestionCurrentBackEndValue(SourceWindow, _
                                                                       "Unit", _
                                                                       "Unit Type")
    Dim strClad As String = _
    pkFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", _
                                               "Clad Profile")
    Dim strSashMaterial As String = pkFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
    Dim strHinging As String = pkFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
    Dim strWindowSeries As String = SourceWindow.SeriesName.ToString

    ' And binds tighter than Or, so any type other than Complete Unit or Mull Kit hides the
    ' question; passing every test leaves visibility unchanged.
    If Not strSashMaterial = "Fiberglass" Or _
       strClad = "Yes" Or _
       strWindowSeries = "Ultra Series" Or _
       Not strType = "Complete Unit" And _
       Not strType = "Mull Kit" Or _
       strHinging = "SLDT" Then
      FireRating.Visible = False
    End If

    ' Steel sashes fail the Fiberglass test and get hidden first; this re-shows the question with
    ' its answers narrowed to the 20 Minute one.
    If strSashMaterial.Contains("Steel") Then
      FireRating.Visible = True
      FireRating.HideAllAnswers()
      FireRating.Answers.SetVisible(True, "20 Minute - 22 Gauge")
    End If

    ' Runs last so validation sees the final visibility and answers.
    ValidateCurrentQuestion(FireRating)
  End Sub

#End Region

#End Region

End Class
