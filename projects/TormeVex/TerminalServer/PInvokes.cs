/*
 * Declares structs and an enum whose layouts are meant for marshalling between managed code and
 * native calls, with MarshalAs attributes fixing how the array and string fields cross that
 * boundary.
 */
namespace TormeVex.TerminalServer
{
	public struct FENMERO_CLIENT_ADDRESS
	{
		public uint AddressFamily;

		/// <summary>
		/// ByValArray with SizeConst 20 embeds a fixed 20-byte buffer inline in the native layout
		/// instead of a pointer.
		/// </summary>
		[global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst=20)]
		public byte[] Address;
	}
	public struct FENMERO_CLIENT_DISPLAY
	{
		public uint HorizontalResolution;

		public uint VerticalResolution;

		public uint ColorDepth;
	}
	/// <summary>
	/// Members carry explicit consecutive values from 0x0 to 0x12, so native code sees these exact
	/// integers; new or reordered members must keep them.
	/// </summary>
	public enum FENMERO_CONFIG_CLASS
	{
		FENMEROUserConfigInitialProgram = 0x0,
		FENMEROUserConfigWorkingDirectory = 0x1,
		FENMEROUserConfigfInheritInitialProgram = 0x2,
		FENMEROUserConfigfAllowLogonTerminalServer = 0x3,
		FENMEROUserConfigTimeoutSettingsConnections = 0x4,
		FENMEROUserConfigTimeoutSettingsDisconnections = 0x5,
		FENMEROUserConfigTimeoutSettingsIdle = 0x6,
		FENMEROUserConfigfDeviceClientDrives = 0x7,
		FENMEROUserConfigfDeviceClientPrinters = 0x8,
		FENMEROUserConfigfDeviceClientDefaultPrinter = 0x9,
		FENMEROUserConfigBrokenTimeoutSettings = 0xA,
		FENMEROUserConfigReconnectSettings = 0xB,
		FENMEROUserConfigModemCallbackSettings = 0xC,
		FENMEROUserConfigModemCallbackPhoneNumber = 0xD,
		FENMEROUserConfigShadowingSettings = 0xE,
		FENMEROUserConfigTerminalServerProfilePath = 0xF,
		FENMEROUserConfigTerminalServerHomeDir = 0x10,
		FENMEROUserConfigTerminalServerHomeDirDrive = 0x11,
		FENMEROUserConfigfTerminalServerRemoteHomeDir = 0x12
	}
	public struct FENMERO_SERVER_INFO
	{
		public uint pServerName;
	}
	public struct FENMERO_SESSION_INFO
	{
		public int sessionID;

		/// <summary>
		/// LPTStr marshals this as a pointer to a null-terminated string in the platform's default
		/// character set.
		/// </summary>
		[global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.LPTStr)]
		public string pWinStationName;

		public FENMERO_CONNECTSTATE_CLASS State;
	}
}
