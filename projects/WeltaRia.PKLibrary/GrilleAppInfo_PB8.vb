' Holds question references, their cached answer strings and an integer copy of ga.GAI, which
' InitOtherFields fills in.
Imports System.Windows
Imports System.Math
Imports System.text
Imports WeltaRia.DataAccess

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    Partial Private Class GrilleAppInfo_PB8 ''start of GrilleAppInfo

#Region "Fields"
        Public ga As WeltaRia.AGrilleApp
        Public iGAI As Integer
        Public Q261_ga_BarSize As WeltaRia.Question
        Public QV261_ga_BarSizeAnswer As String
        Public Q262_ga_SecondBarSize As WeltaRia.Question
        Public QV262_ga_SecondBarSizeAnswer As String
        Public Q276_ga_BarProfileInterior As WeltaRia.Question
        Public QV276_ga_BarProfileInteriorAnswer As String
#End Region

        <WeltaRia.JitInPKCaching()> Private Sub InitOtherFields()
            ' With ga Nothing there is nothing to copy, so iGAI is left as it was, 0 for a new
            ' instance.
            If ga Is Nothing Then Return
            iGAI = ga.GAI
        End Sub

    End Class
End Class
