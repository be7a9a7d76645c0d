/*
 * Holds one environment variable's name and value, fixed at construction.
 */
namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// One environment variable.
	/// </summary>
	internal class EnvironmentVar
	{
		public EnvironmentVar(string Name, string Value)
		{
			this.Name = Name;
			this.Value = Value;
		}

		public string Name { get; }
		public string Value { get; }
	}
}
