/*
 * Wraps one settable EditorAppObject reference so it can be passed as a single argument.
 */
namespace WeltaRiaEditor
{
	public class IsDeleteEnabledParameters
	{
		public EditorAppObject EditorAppObject { get; set; }
	}
}
