using System;
using System.Text.RegularExpressions;

namespace WeltaRiaEditor.Data
{
    public partial class SourceCodeHelper
    {
        /// <summary>The VB compiler version the editor's code providers ask for (the script generator, the PK compile, the EDML designer's model controls): net48's.</summary>
        public const string CompilerVersion = "v4.0";

        /// <summary>A script's line ends, whatever they were stored as, made this machine's (the script generator's orchestrator, before it looks for its imports line by line).</summary>
        public static string FixNewlines(string script)
        {
            return Regex.Replace(script, @"\r\n|\r|\n", Environment.NewLine);
        }

        /// <summary>
        /// The index just inside the script's first class: after its Class line and the Inherits or
        /// Implements lines that follow it, so that the text before it is the script's imports and
        /// the class's head, and its members come after (the script generator's orchestrator replaces those).
        /// </summary>
        public static int IndexOfInsideFirstClass(string script)
        {
            Match head = Regex.Match(script, @"^[ \t]*(?:(?:Public|Friend|Partial|MustInherit|NotInheritable)[ \t]+)*Class[ \t]+\w+.*(?:\r?\n[ \t]*(?:Inherits|Implements)[ \t].*)*(?:\r?\n|$)", RegexOptions.Multiline | RegexOptions.IgnoreCase);
            if (!head.Success)
                throw new ApplicationException("The script holds no class.");
            return head.Index + head.Length;
        }
    }
}
