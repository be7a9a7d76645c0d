''' <summary>
''' Holds one grille line of a breakdown: application, color, pattern, layout, description and its
''' row, unit and opening positions.
''' </summary>
Public Structure GrilleBreakDown
    Dim App As String
    Dim AppColor As String
    Dim Pattern As String
    Dim Layout As String
    Dim Desc As String
    Dim Row As Int32
    Dim Unit As Int32
    Dim UnitNumberOfDO As Int32
    Dim Rowposition As Int32
    Dim DoNum As Int32
    Public DOLocation As String
    Public RowFirstUnit As Boolean
    Public RowLastUnit As Boolean
    Public RowFirstDO As Boolean
    Public RowLastDO As Boolean
End Structure

''' <summary>
''' Sort choices, numbered 0 to 3.
''' </summary>
Public Enum Desc_Sort
    PerUnit
    PerGlass
    Glass
    Unit
End Enum
