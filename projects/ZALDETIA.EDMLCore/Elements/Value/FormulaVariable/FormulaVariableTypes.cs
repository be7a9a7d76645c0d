/*
 * Lists formula variable kinds; one kind besides the zero default NotSpecified.
 */
namespace ZALDETIA.EDMLCore.Elements.Value.FormulaVariable
{
  public enum FormulaVariableTypes
  {
    NotSpecified,
    [EnumDescription( "Standard Formula Variable" )]
    StandardFormulaVariable
  }
}
