using System.CodeDom;
using System.CodeDom.Compiler;
using WeltaRia;

namespace ZALDETIA.EDMLCore
{
  /// <summary>Defines an object that can generate declaration statements as part of its operations.</summary>
  public interface ICodeDeclarable
  {
    /// <summary>Generates statement(s) required to initialize the resource (Standard Call).</summary>
    CodeTypeDeclarationCollection GenerateDeclaration();

    /// <summary>
    /// Generates statement(s) required to initialize the resource using a set of ScriptGenerationParameters.
    /// </summary>
    CodeTypeDeclarationCollection GenerateDeclaration( ScriptGenerationParameters ScriptGenerationParameters );
  }
}
