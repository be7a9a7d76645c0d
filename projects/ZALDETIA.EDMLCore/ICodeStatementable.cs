using System.CodeDom;
using System.CodeDom.Compiler;

namespace ZALDETIA.EDMLCore
{
  /// <summary>Defines an the requirement for an object to generate code statements as part of its operations.</summary>
  public interface ICodeStatementable
  {
    /// <summary>Generate code statement(s).</summary>
    CodeStatementCollection GenerateStatement();
  }
}
