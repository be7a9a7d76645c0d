using System;
using System.IO;
using System.Reflection;
using System.Security.AccessControl;
using System.Security.Principal;
using Microsoft.Win32;

namespace BaseCampCommon
{
    public static class SharedFunctions
    {
        // the oldest and the newest client builds that the service's Autoloader arguments know of
        private const int MIN_AUTOLOADING_BUILD = 3019;
        private const int MIN_COLD_START_BUILD = 3027;

        /// <summary>Gives the local users full control of a folder, so that the tray and clients can write in it.</summary>
        public static void SetDirSecurity(string DirPath)
        {
            try
            {
                DirectorySecurity oDS = Directory.GetAccessControl(DirPath);
                oDS.AddAccessRule(new FileSystemAccessRule(new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null),
                    FileSystemRights.FullControl, InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit,
                    PropagationFlags.None, AccessControlType.Allow));
                Directory.SetAccessControl(DirPath, oDS);
            }
            catch (PlatformNotSupportedException)
            {
                // no Windows ACLs here (Mono): the folder keeps its own permissions
            }
        }

        public static void SetFileSecurity(string FilePath)
        {
            try
            {
                FileSecurity oFS = File.GetAccessControl(FilePath);
                oFS.AddAccessRule(new FileSystemAccessRule(new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null),
                    FileSystemRights.FullControl, AccessControlType.Allow));
                File.SetAccessControl(FilePath, oFS);
            }
            catch (PlatformNotSupportedException)
            {
            }
        }

        /// <summary>Reads a client's FENMERO_App.ver (first line) into Version.</summary>
        /// <returns>Whether that version is high enough for autoloading.</returns>
        public static bool CheckVersion(string VersionFile, ref string Version)
        {
            Version = ReadVersion(VersionFile);
            return SupportsAutoloading(Version);
        }

        /// <returns>Whether the client of that version file can be cold started ("CS").</returns>
        public static bool CheckColdStartVersion(string VersionFile, ref string Version)
        {
            Version = ReadVersion(VersionFile);
            return GetBuild(Version) >= MIN_COLD_START_BUILD;
        }

        /// <returns>Whether the client in that folder can be run with "SyncInternalUsers".</returns>
        public static bool CanRunWithSyncParam(string ClientFolder)
        {
            return File.Exists(ClientFolder + "\\ParadigmPlus.exe")
                && GetBuild(ReadVersion(ClientFolder + "\\FENMERO_App.ver")) >= MIN_COLD_START_BUILD;
        }

        internal static bool SupportsAutoloading(string Version)
        {
            return GetBuild(Version) >= MIN_AUTOLOADING_BUILD;
        }

        public static Guid ReadInstallGUID(string FilePath)
        {
            return new Guid(File.ReadAllText(FilePath).Trim());
        }

        public static RegistryKey GetBaseCampRegistryKey(bool Writable)
        {
            const string BASE_CAMP_KEY = @"SOFTWARE\MelviNia\Base Camp";
            return Writable ? Registry.LocalMachine.CreateSubKey(BASE_CAMP_KEY) : Registry.LocalMachine.OpenSubKey(BASE_CAMP_KEY);
        }

        /// <summary>The version of the running Base Camp program.</summary>
        public static string GetPublishedVersion
        {
            get { return (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).GetName().Version.ToString(); }
        }

        private static string ReadVersion(string VersionFile)
        {
            if (!File.Exists(VersionFile)) return string.Empty;
            string[] sLines = File.ReadAllLines(VersionFile);
            return sLines.Length > 0 ? sLines[0].Trim() : string.Empty;
        }

        /// <summary>The build of a version "build.revision..." or "major.minor.build.revision"; 0 if none.</summary>
        private static int GetBuild(string Version)
        {
            string[] sParts = (Version ?? string.Empty).Split('.');
            int iBuild;
            if (sParts[0].Length == 4 && int.TryParse(sParts[0], out iBuild)) return iBuild;
            if (sParts.Length > 2 && int.TryParse(sParts[2], out iBuild)) return iBuild;
            return 0;
        }
    }
}
