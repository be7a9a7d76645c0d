/*
 * .NET Framework versions the code can name, plus None and Invalid.
 */
namespace ZALDETIA.AutoloaderLib
{
	public enum DotNetFrameworkType
	{
		None,
		Invalid,
		DotNet_1_Point_0,
		DotNet_1_Point_1
	}

}
