/*
 * Declares four interfaces for objects that produce System.CodeDom trees of expressions,
 * statements, type members or type declarations. The declaration interface adds an overload that
 * takes ScriptGenerationParameters. Each method returns a collection rather than a single node.
 */
using System.CodeDom;
using WeltaRiaEditor.PKScriptGenerator;

namespace ZALDETIA.EDMLCore
{
    public interface ICodeExpressionable
    {
        CodeExpressionCollection GenerateExpression();
    }

    public interface ICodeStatementable
    {
        CodeStatementCollection GenerateStatement();
    }

    public interface ICodeMemberable
    {
        CodeTypeMemberCollection GenerateMemeber();
    }

    public interface ICodeDeclarable
    {
        CodeTypeDeclarationCollection GenerateDeclaration();
        CodeTypeDeclarationCollection GenerateDeclaration(ScriptGenerationParameters ScriptGenerationParameters);
    }
}
