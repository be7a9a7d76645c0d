using System.Collections.Generic;

namespace ZALDETIA.FENMEROConnectivityTests
{
    /// <summary>
    /// Represents a DLL that is assumed to be installed regardless of whether or not it is loaded (the same thing as having the file
    /// name and knowing where to find it)
    /// </summary>
    public class NativeInstalledDLL
    {
        /// <summary>
        /// Instantiates the dll object with about as little information about it as possible.
        /// </summary>
        /// <param name="Name">Name of the DLL which should be of the form [name].dll</param>
        public NativeInstalledDLL(string Name)
        {
            // Every DLL starts as Unchecked. DoWork relies on this to tell a first match from a
            // duplicate.
            BaseName = Name;
            Status = NativeImageStatus.Unchecked;
            Category = DLLCategory.Unknown;
            BrandName = "";
        }

        /// <summary>
        /// Instantiates the dll object with the name and category of the installed DLL.
        /// </summary>
        /// <param name="Name">Name of the DLL which should be of the form [name].dll</param>
        /// <param name="Cat">The origin of the DLL (the "category") which are CP, Config and PK</param>
        public NativeInstalledDLL(string Name, DLLCategory Cat) : this(Name)
        {
            Category = Cat;
        }

        /// <summary>
        /// Instantiates the dll object with the name, category and status of the installed DLL.
        /// </summary>
        /// <param name="Name">Name of the DLL which should be of the form [name].dll</param>
        /// <param name="Cat">The origin of the DLL (the "category") which are CP, Config and PK</param>
        /// <param name="Stat">The natively loaded status of the dll (not attempted, natively loaded, loaded but not natively loaded, not loaded)</param>
        public NativeInstalledDLL(string Name, DLLCategory Cat, NativeImageStatus Stat) : this(Name)
        {
            // This chains to the single-name constructor, so it must set the category itself.
            Category = Cat;
            Status = Stat;
        }

        /// <summary>
        /// Gets or sets the DLL "Base" name which is the name of the DLL file of the originating DNA.
        /// For example, ZALDETIACommon.dll.
        /// </summary>
        public string BaseName { get; set; }
        /// <summary>
        /// Gets the DLL "Base" name making it all lower case.
        /// </summary>
        public string BaseNameLower
        {
            get 
            { 
                // BaseName must be non-null. Every derived name below goes through this property.
                return BaseName.ToLower();
            }
        }
        /// <summary>
        /// Returns a dynamically built native name for the DLL.  This is based on an assumption
        /// that the DLL name provided is a "Base" name of a DLL that follows the naming convention of being
        /// followed by the extension ".dll". We simply turn that into .ni.dll for the Native name which follows
        /// .net naming conventions.
        /// For example "NameOfDLL.dll" turns into "NameOfDLL.ni.dll".
        /// </summary>
        public string NativeName
        {
            get
            {
                // The result is already lower case. It replaces every ".dll" occurrence, so
                // "Foo.DLL" becomes "foo.ni.dll".
                return BaseNameLower.Replace(".dll", ".ni.dll");
            }
        }
        /// <summary>
        /// Gets the Native DLL name making it all lower case.
        /// This can be used as a comparison in searches, dictionaries, etc.
        /// </summary>
        public string NativeNameLower
        {
            get 
            {
                return NativeName.ToLower();
            }
        }
        /// <summary>
        /// Gets the DLL name (base version) that is all lower case and without the ".dll" suffix.
        /// This can be used as a content comparison without concern for case or the suffix that
        /// may differ (i.e. whether the native version is or is not present).
        /// </summary>
        public string BaseNameNoSuffixLower
        {
            get
            {
                // For example, "Foo.dll" becomes "foo".
                return BaseNameLower.Replace(".dll", "");
            }
        }
        /// <summary>
        /// Gets or sets the status of this DLL which is mainly about whether or not a native version is
        /// loaded and is therefore benefitting from native image loading.
        /// </summary>
        public NativeImageStatus Status { get; set; }
        /// <summary>
        /// Gets or sets category that this dll represents which are BrabeRen, Configurator, PK.
        /// </summary>
        public DLLCategory Category { get; set; }
        /// <summary>
        /// Gets or sets the display name of the brand name that the DLL is associated with
        /// </summary>
        public string BrandName { get; set; }
    }

    /// <summary>
    /// Groups a collection of PK DLLs that have a common brand.  This is so that the status of
    /// the list of PK files associate with a certain brand can be determined in aggregate.
    /// </summary>
    public class PKDLLGroup
    {
        /// <summary>
        /// Instantiates the group class with a list of the associated DLLs and the name of the brand.
        /// </summary>
        /// <param name="NameOfBrand">The name of the brand that the list of PK DLLs are associated with</param>
        public PKDLLGroup(string NameOfBrand)
        {
            this.PKDLLs = new List<NativeInstalledDLL>();
            this.BrandName = NameOfBrand;
        }

        /// <summary>
        /// Gets or sets the DLLs that are PK DLLs.
        /// </summary>
        public List<NativeInstalledDLL> PKDLLs { get; set; }

        /// <summary>
        /// Gets or sets the display name of the brand that these DLLs are associated with.
        /// </summary>
        public string BrandName { get; set; }

        /// <summary>
        /// Gets the overall status of the group of PK DLLs by looking at all of their statuses and reporting back.
        /// </summary>
        public NativeImageStatus OverallStatus
        {
            get
            {
                //assume that we pass until we find at least one failure
                bool passed = true;
                //keep track of whether we have some passes if we never have any passes
                //then the group has failed
                bool passedAtLeastOnce = false;
                // Any status other than Passed, including MultipleCopies and NotLoaded, counts
                // against the group. For example, 2 Passed and 1 NotLoaded give PartiallyPassed,
                // and 0 Passed out of 3 gives Failed.
                foreach (NativeInstalledDLL dll in this.PKDLLs)
                {
                    if (dll.Status != NativeImageStatus.Passed)
                    {
                        //set that we haven't passed all of the dlls yet, but we haven't failed, 
                        //looking for at least one fail
                        passed = false;
                    }
                    else
                    {
                        passedAtLeastOnce = true;
                    }    
                }
                // An empty group never clears the flag, so it reports Passed.
                if(passed)
                {
                    return NativeImageStatus.Passed;
                }
                else if(passedAtLeastOnce)
                {
                    return NativeImageStatus.PartiallyPassed;
                }
                else
                {
                    return NativeImageStatus.Failed;
                }
            }            
        }
    }
}
