using System;
using System.Linq;

namespace CommonLibrary
{
	/// <summary>
	/// Helpers over enum types.
	/// </summary>
	public static class EnumHelpers
	{
		/// <summary>
		/// The member of T with the highest value (a version enum's latest step).
		/// </summary>
		public static T GetHighestValue<T>() where T : struct
		{
			return Enum.GetValues(typeof(T)).Cast<T>().Max();
		}
	}
}
