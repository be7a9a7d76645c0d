using System.CodeDom;

namespace ZALDETIA.EDMLCore
{
    /// <summary>An element that becomes code: its expressions and the statements before and after them.</summary>
    public abstract class AExpressionableEDMLElement : AEDMLElement, ICodeExpressionable
    {
        public virtual CodeExpressionCollection GenerateExpression()
        {
            return new CodeExpressionCollection();
        }

        public virtual CodeStatementCollection GeneratePreStatements()
        {
            return new CodeStatementCollection();
        }

        public virtual CodeStatementCollection GeneratePostStatements()
        {
            return new CodeStatementCollection();
        }
    }
}
