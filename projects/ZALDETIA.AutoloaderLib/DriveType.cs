/*
 * Drive kinds matched by position, 0 to 6. LogicalDisk converts numeric drive codes to these
 * names.
 */
namespace ZALDETIA.AutoloaderLib
{
	public enum DriveType
	{
		Unknown,
		NoRootDirectory,
		RemovableDisk,
		LocalDisk,
		NetworkDrive,
		CompactDisc,
		RAMDisk,
	}
		
}
