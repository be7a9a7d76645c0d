' Supplies a fixed price book number and reads the current back-end values of a wrapping's jamb
' questions from its Casing-Jambs-Trim question group.
Option Strict Off
Option Explicit On

Imports System
Imports WeltaRia.VSATDL
Imports Microsoft.VisualBasic
Imports System.Math

Partial Public Class Pricing_JK_2021
    Inherits VSAPKLibrary

    Public Sub New()
    End Sub

#Region "GetPriceBookID"

    Private Function GetPriceBookID(ByVal oLibrary As AVSALibrary) As Integer
        ' The library argument is not consulted, so every call yields 8.
        Return 8

    End Function

#End Region

#Region "Question Filtering"


    Private Sub WrappingQuestionFiltering_Casing(ByVal SourceWrap As AVSAWrapping)
        Dim DestinationQuestion As Question
        Dim SourceQG As QuestionGroup = SourceWrap.QuestionGroups("Casing-Jambs-Trim")
        DestinationQuestion = SourceQG.Questions("Jamb Base")
        Dim JambBase As String, jamDepth As String
        ' Both values are read by group and question name through the shared helper, not through
        ' the Question object fetched above.
        jamDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", False, "")
        JambBase = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Base", False, "")
    End Sub
#End Region

End Class
