using System.CodeDom;
using System.CodeDom.Compiler;

namespace ZALDETIA.EDMLCore
{
  /// <summary>Defines an object that can generate type members as part of its operations.</summary>
  public interface ICodeMemberable
  {
    /// <summary>Generates the type member(s).</summary>
    CodeTypeMemberCollection GenerateMemeber();
  }
}
