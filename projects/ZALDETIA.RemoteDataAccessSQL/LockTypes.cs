/*
 * Lock kinds; the enum has no named members, only zero as default.
 */
namespace ZALDETIA.IDataAccess
{
    public enum LockTypes
    {
    }
}
