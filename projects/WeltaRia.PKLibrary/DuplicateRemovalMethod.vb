''' <summary>
''' Ways to remove duplicates, numbered from 0 in listed order.
''' </summary>
Public Enum DuplicateRemovalMethod
    Remove_All_Duplicates
    Remove_Duplicate_Groups
    Adjecant_Only
    Both
End Enum
