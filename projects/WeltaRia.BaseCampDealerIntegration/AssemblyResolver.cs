using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace WeltaRia.BaseCampDealerIntegration
{
    /// <summary>
    /// This is needed due to the way the integrations are loaded using .NET remoting.  Since the client's assemblies are not in the bin folder,
    /// an exception is thrown when loading things like the paradigm viewer, dealer library, etc.  The assemblies are not physically copied into the
    /// bin folder because we want to use the copies the client is running.  To remedy this, we create an AssemblyResolver and give it the 
    /// client's main directory.  It then looks in the main directory and 1 level below to locate any DLLs it cannot find in the bin folder.
    /// 
    /// Note:  It locates the DLLs in this order:
    /// 
    /// 1.  \x86 or \x64 (which one is checked depends on the Environment.Is64BitProcess result)
    /// 2.  Root folder
    /// 3.  Subfolders excluding the following (this is case-insensitive):
    ///		\x86
    ///		\x64
    ///		\basecampfiles
    ///		\configurators
    ///		\images
    ///		\localizations
    ///		\save
    /// </summary>
    public class AssemblyResolver
    {
        #region --Member Variables--
        /// <summary>
        /// Shared static state: a later AssemblyResolver overwrites these for every handler already
        /// hooked, since each handler reads the statics.
        /// </summary>
        internal static string ClientDirectory;
        internal static string CurrentDirectory;
        #endregion

        #region --Constructors--
        /// <summary>
        /// Creates a new AssemblyResolver, which is needed for the .NET remoting.
        /// </summary>
        /// <param name="MainClientDirectory">The client main directory, which is used to try locating the client's DLLs.</param>
        public AssemblyResolver(string MainClientDirectory)
        {
            ClientDirectory = MainClientDirectory;
            // Program reads this after construction to find Inputs.xml and to place Outputs.xml,
            // so it is set here even though the handler uses it too.
            CurrentDirectory = new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName;

            //  Hook up the event
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);
        }
        #endregion

        #region --Methods--
        /// <summary>
        /// This is needed for .NET remoting.  If an assembly cannot be loaded, we need to manually load it by cleaning up the name
        /// and looking in the client's executable's directory for it.  If found, it copies the assembly to the integration application's
        /// execution directory and then loads from there.  
        /// </summary>
        /// <param name="sender">Provided by the system.</param>
        /// <param name="args">Contains the name of the assembly that could not be located.</param>
        /// <returns></returns>
        private Assembly CurrentDomain_AssemblyResolve(Object sender, ResolveEventArgs args)
        {
            //  Find first comma, which separates the assembly name and the rest of the full name.
            string AssemblyName = args.Name;
            int Position = AssemblyName.IndexOf(",");

            //  Cut out everything after the comma
            if (Position >= 0)
            {
                AssemblyName = AssemblyName.Substring(0, Position);
            }


            //  See if we can find it.  First check for DLL.  If we can't find that, check for EXE.
            Assembly ReturnValue = TryProcessAssembly(AssemblyName, ".dll");
            // A .dll match always wins; the .exe with the same base name is only tried when no
            // .dll was found in any searched folder.
            if (ReturnValue == null)
            {
                ReturnValue = TryProcessAssembly(AssemblyName, ".exe");
            }

            // Returning null tells the runtime this handler could not resolve the name, so the
            // original load failure stands.
            return ReturnValue;
        }
        /// <summary>
        /// Tries to find the requested assembly.  If found, it clones it and then loads it.
        /// </summary>
        /// <remarks>
        /// Cloning is needed for versioning issues when .NET remoting is used.  Since the clients do not store their executables and DLLs
        /// in the bin folder, we copy the assembly into the integration application's execution folder and load it from there.
        /// 
        /// Note:  It locates the DLLs in this order:
        /// 
        /// 1.  \x86 or \x64 (which one is checked depends on the Environment.Is64BitProcess result)
        /// 2.  Root folder
        /// 3.  Subfolders excluding the following (this is case-insensitive):
        ///		\x86
        ///		\x64
        ///		\basecampfiles
        ///		\configurators
        ///		\images
        ///		\localizations
        ///		\save
        /// </remarks>
        /// <param name="AssemblyNameWithoutExtension">The name of the assembly, which does not include the file extension.</param>
        /// <param name="Extension">The file extension (EXE or DLL)</param>
        /// <returns></returns>
        private Assembly TryProcessAssembly(string AssemblyNameWithoutExtension, string Extension)
        {
            // Search order matters: the bitness folder comes first so a native-bitness build wins
            // over a same-named copy in the root or another subfolder.
            Assembly ReturnValue = null;

            //  Put the file name together and try getting the results
            string AssemblyFileName = AssemblyNameWithoutExtension + Extension;

            //  Try the sub-folder whose X86 or X64, depending on the bitness of the application
            ReturnValue = TryProcessAssemblyForFolder(AssemblyFileName, Path.Combine(ClientDirectory, Environment.Is64BitProcess ? "x64" : "x86"));

            if (ReturnValue == null)
            {
                //  Root client directory
                ReturnValue = TryProcessAssemblyForFolder(AssemblyFileName, ClientDirectory);
            }

            if (ReturnValue == null)
            {
                // Only one level below the client directory is searched. Throws if the client
                // directory does not exist; the exception then surfaces from the failed assembly
                // load.
                DirectoryInfo[] Subfolders = new DirectoryInfo(ClientDirectory).GetDirectories();

                foreach (DirectoryInfo Subfolder in Subfolders)
                {
                    //  Skip x64 and x86 folders - Already did them
                    string FolderName = Subfolder.Name.ToUpper();
                    // Names are upper-cased before comparing, so the exclusion is
                    // case-insensitive. x86 and x64 are skipped because the bitness one was
                    // already searched and the other holds the wrong bitness.
                    if (FolderName != "X86" && FolderName != "X64" && FolderName != "BASECAMPFILES" && FolderName != "CONFIGURATORS" &&
                        FolderName != "IMAGES" && FolderName != "LOCALIZATIONS" && FolderName != "SAVE")
                    {
                        ReturnValue = TryProcessAssemblyForFolder(AssemblyFileName, Subfolder.FullName);

                        if (ReturnValue != null)
                        {
                            // The first matching subfolder wins; order follows whatever
                            // GetDirectories returns.
                            break;
                        }
                    }
                }
            }

            return ReturnValue;
        }
        /// <summary>
        /// Tries to find the specified assembly and then load it.  If found and not already there, it is copied into the integration
        /// application's execution directory, and its .PDB is also copied if it exists.  The copy in the execution directory is then loaded.
        /// </summary>
        /// <param name="AssemblyFileName">Name of the file including the extension.</param>
        /// <param name="FolderLocation">Folder to check for the assembly.</param>
        /// <returns></returns>
        private Assembly TryProcessAssemblyForFolder(string AssemblyFileName, string FolderLocation)
        {
            //  Preallocate
            Assembly ReturnValue = null;

            //  Create the full path to the file
            string FileLocation = Path.Combine(FolderLocation, AssemblyFileName);

            //  See if it exists
            if (File.Exists(FileLocation))
            {
                //  Put together the destination file name
                string DestinationFile = Path.Combine(CurrentDirectory, AssemblyFileName);

                // An existing copy in the execution directory is never replaced, so a stale copy
                // from an earlier run is loaded even if the client's file has changed since.
                if (!File.Exists(DestinationFile))
                {
                    //  Copy the file
                    File.Copy(FileLocation, DestinationFile);

                    //  Copy the pdb file for the same reasons as with the assembly
                    try
                    {
                        // Drops the last three characters, the extension without the dot:
                        // "Foo.dll" becomes "Foo.pdb". This relies on every extension passed in
                        // being three letters long.
                        string PDBFileName = AssemblyFileName.Substring(0, AssemblyFileName.Length - 3) + "pdb";

                        //  Full path to the PDB file
                        string PDBFileLocation = Path.Combine(FolderLocation, PDBFileName);

                        if (File.Exists(PDBFileLocation))
                        {
                            File.Copy(PDBFileLocation, Path.Combine(CurrentDirectory, PDBFileName));
                        }

                    }
                    catch
                    {
                        //  Ignore any errors - Not needed to proceed
                    }
                }


                //  Load
                ReturnValue = Assembly.LoadFrom(DestinationFile);
            }

            // Null when the file is not in this folder, letting the caller go on to the next
            // location.
            return ReturnValue;
        }
        #endregion
    }
}
