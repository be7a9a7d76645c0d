' Stand-in for the quoting program's window group model (not rebuilt): a configured group of
' windowsets, the objects the program hands it, and its dimensions.
Namespace Global.WeltaRia

    Public MustInherit Class AWindowGroup

        Public Property LibraryObject As AVSALibrary

        Public Property DataAccess As AVSADataAccess

        Public ReadOnly Property WindowSets As New WindowsetList

        Public ReadOnly Property mullWindowGroups As New List(Of AMullWindowGroup)

        Public ReadOnly Property Dimensions As New DimensionList

        ''' <summary>The windows of every windowset, in order.</summary>
        Public Function GetAllWindows() As List(Of Window)
            Dim windows As New List(Of Window)
            For Each windowset As AWindowset In WindowSets
                windows.AddRange(windowset.Windows)
            Next
            Return windows
        End Function

    End Class

End Namespace
