using System.CodeDom;
using System.CodeDom.Compiler;

namespace ZALDETIA.EDMLCore
{
  /// <summary>Defines an object that can generate code expressions as part of its operations.</summary>
  public interface ICodeExpressionable
  {
    /// <summary>Generates code expression.</summary>
    CodeExpressionCollection GenerateExpression();
  }
}
