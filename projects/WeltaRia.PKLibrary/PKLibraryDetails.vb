''' <summary>
''' Pairs a numeric ID with a name, both set by the constructor.
''' </summary>
Public Structure PKLibraryDetails
    Public ID As Int32
    Public Name As String
    Public Sub New(ByVal NewID As Int32, ByVal NewName As String)
        ID = NewID
        Name = NewName
    End Sub
End Structure
