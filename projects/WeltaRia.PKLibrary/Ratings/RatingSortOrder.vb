''' <summary>The order the rating sorters put rules and filters in.</summary>
Public Enum RatingSortOrder
  None
  Ascending
  Descending
  AscendingSort
  DescendingSort
  eDesc
  SortByHeight
End Enum
