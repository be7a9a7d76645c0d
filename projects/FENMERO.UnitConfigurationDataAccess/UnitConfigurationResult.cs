/*
 * Carries what DataAccess returns for one line item master: native bytes or text, never both from
 * the typed constructors, plus whether the bytes came from a hash code.
 */
namespace FENMERO.UnitConfigurationDataAccess
{
    public class UnitConfigurationResult
    {
        /// <summary>
        /// True when the text is non-empty or, failing that, the bytes are non-empty; the
        /// parameterless result has neither, so it is false.
        /// </summary>
        public bool HasData
        {
            get
            {
                if (string.IsNullOrEmpty(this.UnitConfiguration))
                    return this.UnitConfigurationNative != null && this.UnitConfigurationNative.Length != 0;
                return true;
            }
        }

        public byte[] UnitConfigurationNative { get; }

        public string UnitConfiguration { get; }

        public bool FromHashCode { get; }

        public UnitConfigurationResult()
        {
        }

        public UnitConfigurationResult(byte[] result, bool fromHashCode)
        {
            UnitConfigurationNative = result;
            UnitConfiguration = null;
            this.FromHashCode = fromHashCode;
        }

        /// <summary>
        /// Text results are never marked as hash-code backed.
        /// </summary>
        public UnitConfigurationResult(string result)
        {
            UnitConfiguration = result;
            UnitConfigurationNative = null;
            this.FromHashCode = false;
        }
    }
}
