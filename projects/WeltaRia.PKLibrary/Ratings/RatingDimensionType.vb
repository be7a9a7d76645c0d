Namespace Global.WeltaRia

  ''' <summary>The dimension a rating type rates (a rating type's DimensionType column).</summary>
  Public Enum RatingDimensionType
    Undetermined
  End Enum

End Namespace
