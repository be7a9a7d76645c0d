/*
 * Integer status codes for compression, encryption and history grouping; encryption codes travel
 * as header text.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    public enum CompressionStatus
	{
		CompressionUsed		= 1,
		CompressionEnabledButNotUsed = 2
    }

    public enum EncryptionStatus
	{
		EncryptionUsed		= 1,
		EncryptionDisabled  = 2
    }

    public enum HistoryGroupTypes
	{
		General				= 0
    }
}
