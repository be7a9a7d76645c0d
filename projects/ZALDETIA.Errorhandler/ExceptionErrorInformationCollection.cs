using System.Collections.Generic;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// The exceptions of an error, outermost first.
	/// </summary>
	internal class ExceptionErrorInformationCollection : List<ExceptionErrorInformation>
	{
	}
}
