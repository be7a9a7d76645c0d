' Compares two mull lists by object identity, in nested loops over both lists. One function
' collects the shared factory and field mulls, and two return True at the first shared factory
' mull, one also requiring the selected option's backend name to be "Standard Mull".
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits WeltaRia.VSAPKLibrary

#Region "Mull Functions"
    ''' <summary>
    ''' Output follows the first list's order, and a mull listed twice in the second list is added
    ''' twice.
    ''' </summary>
    Private Function ReturnConnectedMulls(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList) As MullList
        Dim oMulls As New MullList()
        For Each oMull As Mull In oMullList1
            For Each oConnectedMull As Mull In oMullList2
                ' Is compares references, so distinct Mull objects with equal values never match.
                If oMull Is oConnectedMull AndAlso (oMull.MullType = MullTypes.FactoryMull Or oMull.MullType = MullTypes.FieldMull) Then
                    oMulls.Add(oMull)
                End If
            Next
        Next
        Return oMulls
    End Function
    Private Function VerifyFactoryMull(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList) As Boolean
        For Each oMull As Mull In oMullList1
            For Each oConnectedMull As Mull In oMullList2
                If oMull Is oConnectedMull AndAlso oMull.MullType = MullTypes.FactoryMull Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function
    Private Function VerifyFactoryStandardMull(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList) As Boolean
        For Each oMull As Mull In oMullList1
            For Each oConnectedMull As Mull In oMullList2
                ' AndAlso skips mulls with no selected option before BackendName is read.
                If oMull Is oConnectedMull AndAlso oMull.MullType = MullTypes.FactoryMull AndAlso oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.BackendName = "Standard Mull" Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function
#End Region

End Class
