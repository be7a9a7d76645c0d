namespace WeltaRiaEditor.Data
{
    public partial class SourceCodeHelper
    {
        /// <summary>The VB compiler version the editor's code providers ask for (271's generator, 144's compile, 026's model controls): net48's.</summary>
        public const string CompilerVersion = "v4.0";
    }
}
