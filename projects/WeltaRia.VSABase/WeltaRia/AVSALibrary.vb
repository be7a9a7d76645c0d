Namespace Global.WeltaRia

    ''' <summary>
    ''' The PK library that the program loads and hands to each script class it creates: runs a
    ''' library function by name, or a function of a numbered PK library class.
    ''' </summary>
    Public MustInherit Class AVSALibrary

        Public MustOverride Function RunFunction(ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object

        Public MustOverride Function RunPKLibraryClassFunction(ByVal LibraryID As Integer, ByVal ClassName As String, ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object

    End Class

End Namespace
