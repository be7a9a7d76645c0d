''' <summary>
''' The product info conditions of the description tables (WINDOWPRODUCTINFO, WINDOWSETPRODUCTINFO),
''' which no project holds: "Name::Value", where Name is one of the product items the description lists
''' for a unit or window set (Series, ProductType, BaseType, Facing); the condition holds when that
''' item of the unit or window set equals Value, ignoring case.
''' </summary>
Public Class ProductInfoHelper

    Public Shared Function CheckProductInfo(ByVal Condition As String, ByVal SourceWindow As AWindow) As Boolean
        If SourceWindow Is Nothing Then Return False
        Return Matches(Condition, SourceWindow.SeriesName, SourceWindow.ProductType, SourceWindow.BaseProductType, SourceWindow.Facing)
    End Function

    Public Shared Function CheckProductInfo(ByVal Condition As String, ByVal SourceWindowset As AWindowset) As Boolean
        If SourceWindowset Is Nothing Then Return False
        Return Matches(Condition, SourceWindowset.SeriesName, SourceWindowset.ProductType, SourceWindowset.BaseProductType, SourceWindowset.Facing)
    End Function

    Private Shared Function Matches(ByVal Condition As String, ByVal Series As String, ByVal ProductType As ProductTypes, ByVal BaseType As ProductTypes, ByVal Facing As FacingTypes) As Boolean
        Dim parts() As String = If(Condition, String.Empty).Split(New String() {"::"}, StringSplitOptions.None)
        If parts.Length <> 2 Then Return False
        Dim value As String
        Select Case parts(0).Trim.ToUpper
            Case "SERIES" : value = Series
            Case "PRODUCTTYPE" : value = ProductType.ToString
            Case "BASETYPE" : value = BaseType.ToString
            Case "FACING" : value = Facing.ToString
            Case Else : Return False
        End Select
        Return String.Equals(If(value, String.Empty), parts(1).Trim, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
