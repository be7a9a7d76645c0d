/*
 * Immutable pair of a hash code and its check digit, the key IBlobDataAccess methods take.
 */
namespace FENMERO.UnitConfigurationDataAccess
{
    internal class UnitConfigurationHashCode
    {
        public UnitConfigurationHashCode(string hashCode, int checkDigit)
        {
            HashCode = hashCode;
            CheckDigit = checkDigit;
        }

        public string HashCode { get; }

        public int CheckDigit { get; }
    }
}
