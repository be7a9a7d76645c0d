''' <summary>Which rating value a rating type looks up (a rating type's LookupType column).</summary>
Public Enum RatingLookupType
  Overall
  Positive
  Negative
  Both
  ' The names the grille rating script reads the same kinds by.
  OverallValue = Overall
  PositiveValue = Positive
  NegativeValue = Negative
  PositiveNegativeValue = Both
End Enum
