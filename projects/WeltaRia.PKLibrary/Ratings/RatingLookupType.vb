''' <summary>Which rating value a rating type looks up (a rating type's LookupType column).</summary>
Public Enum RatingLookupType
  Overall
  Positive
  Negative
  Both
End Enum
