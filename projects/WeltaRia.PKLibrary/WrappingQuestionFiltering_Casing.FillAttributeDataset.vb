' Caches query results in a Hashtable property bag keyed by the SQL text. FillAttributeDataset
' asks GetDataSet, which calls FindProperty, for a cached entry. On a miss it runs the query
' through PKDataAccess and stores the first table with AddToPropertyBag, so later calls with
' identical SQL reuse it.
Imports System.Data
Imports System.Data.OleDb
Imports WeltaRiaServer.PKDAIntegration
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits WeltaRia.VSAPKLibrary
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim blnGetFromDB As Boolean = True
        Dim objBag As Object = GetDataSet(strSQL)
        Dim ds As DataSet
        If Not IsNothing(objBag) Then
            Try
                ' A cached value that is not a DataTable throws here and is swallowed, leaving
                ' blnGetFromDB True so the query runs again.
                oDT = CType(objBag, DataTable)
                blnGetFromDB = False
            Catch ex As Exception

            End Try
        End If
        If blnGetFromDB Then
            Dim dataFactory As PKDataAccess = New PKDataAccess(Me)
            ds = dataFactory.ExecuteQuery(strSQL)
            ' With no tables returned, oDT keeps whatever it held on entry, and that value is
            ' still cached.
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                oDT = ds.Tables(0)
            End If
            '----Store it in a property bag for future references 
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If
    End Sub
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim objBag As Object
        Dim oParams(1) As Object
        Dim sMethodName As String = "FindProperty"
        oParams(0) = PropertyBag
        oParams(1) = Model
        objBag = FindProperty(PropertyBag, Model)
        Return objBag
    End Function
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        ' Replaces an existing entry rather than calling Add, which throws on a duplicate key.
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim retVal As Object
        retVal = Nothing
        ' A missing bag or a missing key both yield Nothing, which FillAttributeDataset treats as
        ' a cache miss.
        If Not IsNothing(APropertyBag) Then
            retVal = APropertyBag(FindKey)
        End If
        Return retVal
    End Function
End Class
