' Caches query results in the inherited PropertyBag hashtable, keyed by the SQL text.
' FillAttributeDataset asks GetDataSet, which reads the bag through FindProperty; on a miss it
' queries through PKDataAccess and stores the result with AddToPropertyBag.
Imports WeltaRia.CoreInterface.CoreHardCodedStrings
Imports WeltaRia.ToolkitUtils
Imports System.Data.OleDb
Imports WeltaRia.VS2005ToolkitObjects


Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary
#Region "New Methods 451 Adaptive User Interface"

    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim boocontinue As Boolean = True
        Dim obj As Object = GetDataSet(strSQL)
        If Not IsNothing(obj) Then
            Try
                ' A cached entry that is not a DataTable makes this cast throw; the exception is
                ' swallowed, so the query path runs instead.
                oDT = DirectCast(obj, DataTable)
                boocontinue = False
            Catch ex As Exception
            End Try
        End If
        If boocontinue Then
            Dim dca As New PKDataAccess(Me)
            Dim ds As System.Data.DataSet = dca.ExecuteQuery(strSQL)
            If Not IsNothing(ds) AndAlso ds.Tables.Count > 0 Then
                oDT = ds.Tables(0)
            End If
            ' The key is stored even when the query returns no tables, so oDT keeps the caller's
            ' value and that value is cached.
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If

    End Sub
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim retObj As Object
        Dim Output(1) As Object
        Output(0) = PropertyBag
        Output(1) = Model
        retObj = FindProperty(PropertyBag, Model)
        Return retObj
    End Function
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        ' Overwrites an existing key, because Hashtable.Add throws on a duplicate.
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim treturnobj As Object = Nothing
        ' A missing key also yields Nothing from the Hashtable indexer.
        If Not IsNothing(APropertyBag) Then
            treturnobj = APropertyBag(FindKey)
        End If
        Return treturnobj
    End Function
#End Region

End Class
