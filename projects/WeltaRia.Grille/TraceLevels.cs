/*
 * Three trace levels, implicitly numbered 0, 1 and 2; Low is the default.
 */
namespace WeltaRia
{
	public enum TraceLevels
	{
        Low,
        High,
        Debug
    }
}
