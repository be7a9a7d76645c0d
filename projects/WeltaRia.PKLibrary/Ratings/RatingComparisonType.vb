''' <summary>
''' How rating rules are ordered and compared (a rating type's RatingComparisonType column): by
''' their negative, positive or overall values, and which comes first.
''' </summary>
Public Enum RatingComparisonType
  None
  NegativeOnly
  PositiveOnly
  NegativePositive
  PositiveNegative
  NegativeFirst
  PositiveFirst
  OverallRatingValue
  OverallRatingValue_PositiveFirst
End Enum
