/*
 * An empty class with no members, so instances carry no data.
 */
namespace WeltaRia.WebCommon
{
    public class LoginSynchronizationCategories
    {
    }
}
