' Makes sure a window's performance rating values include an entry for a given definition name,
' adding an unrated entry of the Description type when Contains finds none.
Imports System.Data.OleDb
Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class Description
    Inherits NonCS_Description

    Private Sub ValidatePerformanceRatingDefinitionExists(ByVal SourceWindow As ParadigmPlus.Window, ByVal strPerforanceRatingDefinition As String)

        ' Nothing changes when an entry already exists, so any rating it holds is left as it is.
        If Not SourceWindow.PerformanceRatingValues.Contains(strPerforanceRatingDefinition) Then

            Dim objNewPerformanceRatingValue As New PerformanceRatingValue()
            objNewPerformanceRatingValue.DefinitionBackendName = strPerforanceRatingDefinition
            objNewPerformanceRatingValue.NotApplicable = False
            ' The new entry is flagged as not set but still applicable.
            objNewPerformanceRatingValue.NotSet = True
            objNewPerformanceRatingValue.Type = PerformanceRatingValueType.Description
            SourceWindow.PerformanceRatingValues.Add(objNewPerformanceRatingValue)

        End If

    End Sub

End Class
