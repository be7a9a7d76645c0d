/*
 * Compiles a single Visual Basic source string into a library assembly and writes the .dll, plus
 * an optional .pdb and .xml documentation file, to an output folder. CompileAndSave picks one of
 * two paths. The Roslyn path parses, compiles and emits straight into the output folder. The
 * CodeDom path writes the source to the temp folder, runs the VB compiler there, reads the
 * produced files back as byte arrays and lets SaveCompiledScript copy them out. Both paths share
 * the same global imports, project root namespace, language-version check and folder helpers,
 * while the static helpers pick and space out base addresses.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using WeltaRiaEditor.Data;
using ZALDETIA.CreateNewPK.Resources;
using WeltaRiaEditor;
using Microsoft.VisualBasic;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.VisualBasic;
using System.CodeDom.Compiler;

namespace ZALDETIA.CreateNewPK
{

    /// <summary>
    /// Settings given to the constructor are fixed for the instance, so one instance compiles every
    /// assembly of a build with the same version, debug and compiler choices.
    /// </summary>
    class VBNETCompile
    {
        /// <summary>
        /// Selects which kind of lookup GetBaseAddressForCompile applies to PreferredBaseAddresses
        /// when neither random nor full-compile addressing is requested.
        /// </summary>
        public enum BaseAddressedFiles : int
        {
            Common = 0
            , Library
            , PKLibrary
        }
        /// <summary>
        /// The PK version is applied to every assembly name and dynamic reference; the other flags
        /// choose debug output, compiler path and where configurator assemblies are searched.
        /// </summary>
        public VBNETCompile(int pkVersion, bool includeDebugInfo, bool useRoslynCompiler, bool configuratorIsInSubDirectory)
        {
            _pkVersion = pkVersion;
            _includeDebugInfo = includeDebugInfo;
            _useRoslynCompiler = useRoslynCompiler;
            _configuratorIsInSubDirectory = configuratorIsInSubDirectory;

            TemporaryFilesToDelete = new List<string>();
        }
        /// <summary>
        /// Holds bare file names without a directory; only the CodeDom path and CreateSourceFile
        /// add entries, and nothing here deletes them.
        /// </summary>
        public List<string> TemporaryFilesToDelete { get; private set; }
        /// <summary>
        /// Returns the full path of the written .dll. The debugCodeFilePath argument is used only
        /// by the Roslyn path, as the file name recorded in the syntax tree. Compile errors surface
        /// as exceptions, never as a null result.
        /// </summary>
        public string CompileAndSave(string code,  string project, string assemblyName
                                        , string outputPath
                                        , int? baseAddress
                                        , string debugCodeFilePath
                                        , bool generateDoc
                                        , params string[] additionalResources)
        {
            // Both compiler paths receive the versioned name, so output files and temp files are
            // named after it rather than after assemblyName.
            string pkAssemblyName = SourceCodeHelper.ApplyPkVersionToAssemblyName(assemblyName, _pkVersion);
            if (_useRoslynCompiler)
                return CompileVBNETCodeWithRoslyn(code, project, pkAssemblyName, outputPath, baseAddress, debugCodeFilePath, generateDoc, additionalResources);
            else
            {
                byte[] compiledCode = null;
                byte[] debugInfo = null;
                byte[] doc = null;
                // On success Code, and optionally Debug and Doc, are filled from the temp outputs;
                // on failure this throws, so SaveCompiledScript only runs with compiled bytes
                // present.
                CompileVBNETCodeWithVbc(code, project, ref compiledCode, ref debugInfo, pkAssemblyName, baseAddress, generateDoc, out doc, additionalResources);
                return SaveCompiledScript(compiledCode, debugInfo, doc, outputPath, pkAssemblyName);
            }
        }

        /// <summary>
        /// Compiles through CodeDom into the temp folder, using the assembly name as the output
        /// file stem, then reads the produced files back into the ref and out arrays.
        /// </summary>
        private void CompileVBNETCodeWithVbc(string sCode, string sProject, ref byte[] Code, ref byte[] Debug, string AssemblyName, int? BaseAddress, bool GenerateDoc, out byte[] Doc, params string[] AdditionalResources)
        {
            Doc = null;
            // Output stem in the temp folder; the compiler appends .dll, and .pdb and .xml sit
            // beside it under the same stem.
            string sTempFile = Path.GetTempPath() + AssemblyName;
            TemporaryFilesToDelete.Add(AssemblyName + ".dll");
            if (_includeDebugInfo)
                TemporaryFilesToDelete.Add(AssemblyName + ".pdb");
            if (GenerateDoc)
                TemporaryFilesToDelete.Add(AssemblyName + ".xml");

            if (System.IO.Directory.Exists(sTempFile))
                System.IO.Directory.Delete(sTempFile);

            System.CodeDom.Compiler.CompilerParameters Param;
            Param = new System.CodeDom.Compiler.CompilerParameters();

            Param.GenerateInMemory = false;
            Param.GenerateExecutable = false;
            if (_includeDebugInfo)
                Param.IncludeDebugInformation = true;
            Param.ReferencedAssemblies.AddRange(SourceCodeHelper.GetReferencesFromProject(sProject));
            // Dynamic references are resolved against the temp folder here, whereas the Roslyn
            // path resolves them against the output folder.
            string[] dynamicReferences = SourceCodeHelper.GetDynamicReferencesFromProject(Path.GetTempPath(), sProject, _pkVersion);
            Param.ReferencedAssemblies.AddRange(dynamicReferences);
            Param.OutputAssembly = sTempFile;
            Param.WarningLevel = 0;
            Param.TreatWarningsAsErrors = false;

            // Resource paths that do not exist are skipped silently rather than failing the
            // compile.
            if (AdditionalResources != null)
            {
                foreach (string resourceFilePath in AdditionalResources)
                {
                    if (File.Exists(resourceFilePath))
                        Param.EmbeddedResources.Add(resourceFilePath);
                }

            }

            if (BaseAddress != null)
            {
                // The x4 format writes the address in hexadecimal with at least four digits; for
                // example 0x11000000 becomes "11000000", the form the VB compiler expects for
                // /baseaddress.
                Param.CompilerOptions = "/baseaddress:" + string.Format("{0:x4}", BaseAddress)
                                        + " /rootnamespace:" + SourceCodeHelper.GetNameSpaceFromProject(sProject)
                                        + " /libpath:\"" + GetConfiguratorAssembliesPath() + "\"";
            }
            else
                Param.CompilerOptions = "/rootnamespace:" + SourceCodeHelper.GetNameSpaceFromProject(sProject)
                                        + " /libpath:\"" + GetConfiguratorAssembliesPath() + "\"";

            if (GenerateDoc)
                Param.CompilerOptions += " /doc:\"" + sTempFile + ".xml\"";

            Param.CompilerOptions += " /nowarn";

            // Only language version "12" is accepted; any other value stops the compile before the
            // compiler runs.
            switch (SourceCodeHelper.LangVersion)
            {
                case "12":
                    break;
                default:
                    throw new NotImplementedException(string.Format("Unimplemented language version {0}.", SourceCodeHelper.LangVersion));
            }
            Param.CompilerOptions += String.Format(" /libpath:;\"{0}\"", GetFrameworkAssembliesPath());

            if(!_includeDebugInfo)
                Param.CompilerOptions += " /optimize ";

            // The CompilerVersion entry tells the provider which compiler version to invoke.
            VBCodeProvider VBCompiler = new VBCodeProvider(new Dictionary<string, string> { { "CompilerVersion", SourceCodeHelper.CompilerVersion } });

            // Each import, including the alias form Name=Namespace, becomes its own /imports
            // switch.
            foreach (string imp in GetGlobalImports())
                Param.CompilerOptions += " /imports:" + imp;

            string SourceFile = CreateSourceFile(sCode, AssemblyName, ".vb");
            CompilerResults Results = VBCompiler.CompileAssemblyFromFile(Param, SourceFile);
            // Zero errors with no .dll on disk makes the method wait 100 ms and compile once more;
            // it does not check a second time before reading the file.
            if (Results.Errors.Count == 0 && !File.Exists(sTempFile + ".dll"))
            {
                System.Threading.Thread.Sleep(100);
                Results = VBCompiler.CompileAssemblyFromFile(Param, SourceFile);
            }
            if (Results.Errors.Count == 0)
            {
                Code = ReadFromFileSystem(sTempFile, ".dll");
                if (_includeDebugInfo)
                    Debug = ReadFromFileSystem(sTempFile, ".pdb");
                if (GenerateDoc)
                    Doc = ReadFromFileSystem(sTempFile, ".xml");
            }
            else
            {
                string sErr = "";
                // Warnings are left out, so the message lists only errors, one per line, formatted
                // with line, column, error number and text.
                foreach (CompilerError cerr in Results.Errors)
                    if (!cerr.IsWarning)
                        sErr += string.Format(Strings.CompileError, cerr.Line, cerr.Column, cerr.ErrorNumber, cerr.ErrorText) + Environment.NewLine;

                throw new Exception(sErr);
            }
        }

        /// <summary>
        /// Compiles in memory with Roslyn and writes the outputs directly to outputPath, returning
        /// the .dll path; missing references and compile errors are raised as ApplicationException.
        /// </summary>
        private string CompileVBNETCodeWithRoslyn(string code, string project, string assemblyName, string outputPath, int? baseAddress, string debugCodeFilePath, bool generateDoc, params string[] additionalResources)
        {
            var references = new List<MetadataReference>();
            // Search order for static references: configurator folder, the folder of the running
            // assembly, then the framework reference-assembly folder.
            var searchPaths = new string[] { GetConfiguratorAssembliesPath(), GetBrabeRenAssembliesPath(), GetFrameworkAssembliesPath() };

            // The set ignores case, so a project reference differing only in case from a built-in
            // one, such as "system.dll", is not searched twice.
            var requiredReferences = new HashSet<string>(GetRequiredReferences(), StringComparer.InvariantCultureIgnoreCase);
            foreach (var r in WeltaRiaEditor.Data.SourceCodeHelper.GetReferencesFromProject(project))
            {
                requiredReferences.Add(r);
            }
            foreach (var referenceName in requiredReferences)
            {
                bool found = false;
                // The loop does not stop at the first match, so each search folder that holds the
                // file adds its own reference.
                foreach (var searchPath in searchPaths)
                {
                    string referencePath = Path.Combine(searchPath, referenceName);
                    if (File.Exists(referencePath))
                    {
                        references.Add(MetadataReference.CreateFromFile(referencePath));
                        found = true;
                    }
                }
                if (!found)
                    throw new ApplicationException(string.Format(Strings.FailedToLocateReference, referenceName, string.Join(", ", searchPaths)));
            }

            var dynamicReferences = WeltaRiaEditor.Data.SourceCodeHelper.GetDynamicReferencesFromProject(outputPath, project, _pkVersion);
            // Dynamic references are full paths; each must exist or the compile is abandoned.
            foreach (var dr in dynamicReferences)
            {
                if (!File.Exists(dr))
                    throw new ApplicationException(string.Format(Strings.FailedToLocateDynamicReference, dr));
                references.Add(MetadataReference.CreateFromFile(dr));
            }

            List<ResourceDescription> resources = null;
            if (additionalResources != null)
            {
                foreach (string resourceFilePath in additionalResources)
                {
                    if (File.Exists(resourceFilePath))
                    {
                        // Copied into a loop-local so each lambda opens its own file when Emit
                        // reads the resource, not the last path of the loop.
                        string filePath = resourceFilePath;
                        if (resources == null)
                            resources = new List<ResourceDescription>();
                        string resourceFileName = Path.GetFileName(resourceFilePath);
                        // The stream is opened lazily during Emit, and true marks the resource as
                        // public.
                        resources.Add(new ResourceDescription(resourceFileName, () => { return new FileStream(filePath, FileMode.Open); }, true));
                    }
                }
            }

            // The Roslyn version is fixed to VB 12; the switch below only confirms the configured
            // version matches it.
            var langVer = LanguageVersion.VisualBasic12;
            switch (SourceCodeHelper.LangVersion)
            {
                case "12":
                    break;
                default:
                    throw new NotImplementedException(string.Format("Unimplemented language version {0}.", SourceCodeHelper.LangVersion));
            }
            var parseOptions = Microsoft.CodeAnalysis.VisualBasic.VisualBasicParseOptions.Default.WithLanguageVersion(langVer);
            // A null debug path becomes an empty file name, so diagnostics and debug info then
            // carry no source file name.
            var tree = Microsoft.CodeAnalysis.VisualBasic.SyntaxFactory.ParseSyntaxTree(code, parseOptions, debugCodeFilePath ?? string.Empty, encoding: SourceCodeHelper.PreferredFileEncoding);

            OutputKind outputKind = OutputKind.DynamicallyLinkedLibrary;
            var scriptClassName = "Script";

            // With debug info the script is built unoptimized; otherwise it is optimized, matching
            // the /optimize switch of the CodeDom path.
            var optLevel = _includeDebugInfo ? OptimizationLevel.Debug : OptimizationLevel.Release;

            var nameSpace = SourceCodeHelper.GetNameSpaceFromProject(project);

            // Option Strict and Option Explicit are off with inference on, so scripts may use late
            // binding and undeclared variables, while checkOverflow makes integer overflow throw
            // at run time.
            var compilationOptions = new VisualBasicCompilationOptions(
                outputKind: outputKind,
                moduleName: null,
                mainTypeName: null,
                scriptClassName: scriptClassName,
                globalImports: GlobalImport.Parse(GetGlobalImports()),
                rootNamespace: nameSpace,
                optionStrict: OptionStrict.Off,
                optionInfer: true,
                optionExplicit: false,
                optionCompareText: false,
                parseOptions: null,
                embedVbCoreRuntime: false,
                optimizationLevel: optLevel,
                checkOverflow: true,
                cryptoKeyContainer: null,
                cryptoKeyFile: null,
                cryptoPublicKey: default(System.Collections.Immutable.ImmutableArray<byte>),
                delaySign: null,
                platform: Platform.AnyCpu,
                generalDiagnosticOption: ReportDiagnostic.Suppress,
                specificDiagnosticOptions: null,
                concurrentBuild: true,
                deterministic: false,
                xmlReferenceResolver: null,
                sourceReferenceResolver: null,
                metadataReferenceResolver: null,
                assemblyIdentityComparer: null,
                strongNameProvider: null,
                publicSign: false);

            var compilation = Microsoft.CodeAnalysis.VisualBasic.VisualBasicCompilation.Create(assemblyName: assemblyName,
                syntaxTrees: new[] { tree },
                references: references,
                options: compilationOptions);

            var emitOptions = new Microsoft.CodeAnalysis.Emit.EmitOptions(
                    false,
                    default(Microsoft.CodeAnalysis.Emit.DebugInformationFormat),
                    null,
                    null);
            // The nullable int is cast to ulong, so a negative value would turn into a very large
            // address.
            if (baseAddress != null)
            {
                emitOptions = emitOptions.WithBaseAddress((ulong)baseAddress.Value);
            }
            // The PDB format is always set, but a .pdb is only produced when a stream is passed to
            // Emit, which happens only with debug info enabled.
            emitOptions = emitOptions.WithDebugInformationFormat(Microsoft.CodeAnalysis.Emit.DebugInformationFormat.Pdb);

            if (!Directory.Exists(outputPath))
                Directory.CreateDirectory(outputPath);

            string outputFolder = Path.Combine(outputPath, assemblyName);
            string dllPath = outputFolder + ".dll";
            string pdbPath = outputFolder + ".pdb";
            string docPath = outputFolder + ".xml";

            // Old outputs are removed before emitting, so a failed compile leaves no .dll, .pdb or
            // .xml from an earlier build behind.
            if (File.Exists(dllPath))
                File.Delete(dllPath);
            if (File.Exists(pdbPath))
                File.Delete(pdbPath);
            if (File.Exists(docPath))
                File.Delete(docPath);

            using (MemoryStream outDll = new MemoryStream())
            {
                // A null stream tells Emit to skip that output, so the pdb and doc streams exist
                // only when requested.
                using (MemoryStream outPdb = _includeDebugInfo ? new MemoryStream() : null)
                {
                    using (MemoryStream outDoc = generateDoc ? new MemoryStream() : null)
                    {
                        var emitResult = compilation.Emit(outDll, outPdb, outDoc, null, resources, emitOptions);

                        if (!emitResult.Success)
                        {
                            StringBuilder sb = new StringBuilder();
                            sb.AppendLine(Strings.CompileFailed);
                            foreach (var ge in emitResult.Diagnostics)
                            {
                                // Only errors go into the message; anything else in the
                                // diagnostics is dropped.
                                if (ge.Severity == DiagnosticSeverity.Error)
                                    sb.AppendLine(ge.ToString());
                            }
                            throw new ApplicationException(sb.ToString());
                        }
                        // Files are written only after a successful emit, the .dll first, then the
                        // optional .pdb and .xml.
                        File.WriteAllBytes(dllPath, outDll.ToArray());
                        if (outPdb != null)
                            File.WriteAllBytes(pdbPath, outPdb.ToArray());
                        if (outDoc != null)
                            File.WriteAllBytes(docPath, outDoc.ToArray());
                    }
                }
            }

            return dllPath;
        }

        /// <summary>
        /// Copies the byte arrays from the CodeDom path into path, creating the folder if needed,
        /// and returns the .dll path; code must not be null.
        /// </summary>
        private string SaveCompiledScript(byte[] code, byte[] debuginfo, byte[] doc, string path, string AssemblyName)
        {
            if (!Directory.Exists(path))
                Directory.CreateDirectory(path);
            // The path is joined with a backslash, so a trailing separator in path produces a
            // doubled separator.
            string sDLLFile = path + "\\" + AssemblyName + ".dll";
            string sPDBFile = path + "\\" + AssemblyName + ".pdb";
            string sDocFile = path + "\\" + AssemblyName + ".xml";

            using (FileStream CodeStream = new FileStream(sDLLFile, FileMode.Create))
            {
                for (int idx = 0; idx < code.GetLength(0); idx++)
                    CodeStream.WriteByte(code[idx]);
                CodeStream.Close();
            }
            if (debuginfo != null && debuginfo.Length > 0)
            {
                using (FileStream DebugInfoStream = new FileStream(sPDBFile, FileMode.Create))
                {
                    for (int idx = 0; idx < debuginfo.GetLength(0); idx++)
                        DebugInfoStream.WriteByte(debuginfo[idx]);
                    DebugInfoStream.Close();
                }
            }
            else
            {
                // Without debug bytes an existing .pdb is removed so it cannot be paired with the
                // new .dll; an old .xml is not removed when doc is null.
                if (File.Exists(sPDBFile))
                    File.Delete(sPDBFile);
            }
            if (doc != null)
            {
                using (FileStream DocStream = new FileStream(sDocFile, FileMode.Create))
                {
                    for (int idx = 0; idx < doc.GetLength(0); idx++)
                        DocStream.WriteByte(doc[idx]);
                    DocStream.Close();
                }
            }
            return sDLLFile;
        }

        /// <summary>
        /// Folder of the running assembly, used as a reference search folder and as the base for
        /// the configurator folder.
        /// </summary>
        string GetBrabeRenAssembliesPath()
        {
            var fi = new System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location);
            return fi.Directory.FullName;
        }
        string GetConfiguratorAssembliesPath()
        {
            var brabeRenFolder = GetBrabeRenAssembliesPath();
            // With the subdirectory flag set, the result is the running assembly's folder plus
            // Configurators\PP\PP1; otherwise it is that folder itself.
            return _configuratorIsInSubDirectory ? System.IO.Path.Combine(brabeRenFolder, @"Configurators\PP\PP1") : brabeRenFolder;
        }

        /// <summary>
        /// On a 64-bit OS the 32-bit Program Files folder is used, and the version folder is named
        /// "v" followed by TargetFrameworkVersion.
        /// </summary>
        internal static string GetFrameworkAssembliesPath()
        {
            var programFilesPath = string.Empty;
            if (Environment.Is64BitOperatingSystem)
                programFilesPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);
            else
                programFilesPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);

            return Path.Combine(programFilesPath, @"Reference Assemblies\Microsoft\Framework\.NETFramework\v" + SourceCodeHelper.TargetFrameworkVersion.ToString());
        }

        /// <summary>
        /// References every Roslyn compile includes in addition to those listed by the project.
        /// </summary>
        string[] GetRequiredReferences()
        {
            return new string[] {"mscorlib.dll","System.dll","Microsoft.VisualBasic.dll"};
        }
        /// <summary>
        /// Shared by both paths: CodeDom passes each entry as /imports, Roslyn parses them with
        /// GlobalImport.Parse; the last entry is an alias import.
        /// </summary>
        string[] GetGlobalImports()
        {
            return new string[] {"Microsoft.VisualBasic","System.Collections","System.Collections.Generic","CommonLibrary=TormeVex"};
        }

        /// <summary>
        /// Writes the source to the temp folder as DLLName plus extension, replacing any old copy,
        /// in the preferred encoding, and returns the full path.
        /// </summary>
        private string CreateSourceFile(string Code, string DLLName, string DLLExt)
        {
            string sTempFile = DLLName + DLLExt;
            // Only the bare file name is recorded, matching the other entries in the list.
            TemporaryFilesToDelete.Add(sTempFile);
            string sOutputFile = (Path.GetTempPath() + sTempFile);
            if (File.Exists(sOutputFile))
                File.Delete(sOutputFile);
            using (StreamWriter SourceFile = new StreamWriter(sOutputFile, false, SourceCodeHelper.PreferredFileEncoding))
            {
                SourceFile.Write(Code);
                SourceFile.Close();
            }
            return (sOutputFile);
        }

        /// <summary>
        /// Reads FileName plus Ext fully into a new array sized from the stream length; the file
        /// must exist or opening it throws.
        /// </summary>
        private byte[] ReadFromFileSystem(string FileName, string Ext)
        {
            byte[] Buffer = null;
            using (FileStream TempInput = new FileStream(FileName + Ext, FileMode.Open))
            {
                using (BinaryReader TempReader = new BinaryReader(TempInput))
                {
                    Buffer = new byte[TempInput.Length];
                    TempReader.Read(Buffer, 0, Convert.ToInt32(TempInput.Length));
                    TempReader.Close();
                    TempInput.Close();
                }
            }
            return (Buffer);
        }

        /// <summary>
        /// Rounds the current address plus four times the file length up to the next 64 KB
        /// boundary. Example: current 0x400000 (4194304) with length 10000 adds 40000 to give
        /// 4234304; that is 64.6 pages, rounded up to 65, so the result is 4259840 (0x410000).
        /// </summary>
        public static int ComputeNextBaseAddress(int CurrentBaseAddress, int FileLength)
        {
            int pageSize = 65536;
            int buffer = FileLength * 4;
            return (int)Math.Ceiling((decimal)(CurrentBaseAddress + buffer) / pageSize) * pageSize;
        }

        /// <summary>
        /// Priority: a random address if requested, else StartingBaseAddress for a full compile,
        /// else a preferred address by file kind with a random fallback. Random results lie in
        /// MinBaseAddress up to but excluding MaxBaseAddress.
        /// </summary>
        public static int? GetBaseAddressForCompile(BaseAddressedFiles File, bool UseRandomBaseAddress, int StartingBaseAddress, bool FullCompile, object PreferredBaseAddresses, int MinBaseAddress, int MaxBaseAddress, int PKLibraryID)
        {
            int? BaseAddress = null;

            // A new generator is created on each call and used for every random fallback below.
            Random RandomBase = new Random();

            if (UseRandomBaseAddress)
                BaseAddress = RandomBase.Next(MinBaseAddress, MaxBaseAddress);
            else if (FullCompile)
                BaseAddress = StartingBaseAddress;
            else
            {
                switch (File)
                {
                    case BaseAddressedFiles.Common:
                    case BaseAddressedFiles.Library:
                        // For Common and Library, PreferredBaseAddresses must be null or a boxed
                        // int; any other type makes the cast throw.
                        int? PreferredBaseAddress = (int?)PreferredBaseAddresses;
                        BaseAddress = (PreferredBaseAddress == null) ? RandomBase.Next(MinBaseAddress, MaxBaseAddress) : PreferredBaseAddress;
                        break;
                    case BaseAddressedFiles.PKLibrary:
                        int BaseAddressFromHash = 0;
                        // For PKLibrary, PreferredBaseAddresses must be null or a Dictionary<int,
                        // int> keyed by library ID.
                        if (PreferredBaseAddresses != null)
                        {
                            Dictionary<int, int> BaseAddressesHash = (Dictionary<int, int>)PreferredBaseAddresses;
                            if (BaseAddressesHash.ContainsKey(PKLibraryID))
                                BaseAddressesHash.TryGetValue(PKLibraryID, out BaseAddressFromHash);
                        }
                        // A stored address of 0 counts as absent, so it also falls back to a
                        // random address.
                        BaseAddress = (BaseAddressFromHash == 0) ? RandomBase.Next(MinBaseAddress, MaxBaseAddress) : BaseAddressFromHash;
                        break;
                }
            }
            return BaseAddress;
        }


        /// <summary>
        /// Chooses Roslyn over CodeDom in CompileAndSave.
        /// </summary>
        bool _useRoslynCompiler;

        /// <summary>
        /// Controls PDB output and turns off optimization in both compile paths.
        /// </summary>
        bool _includeDebugInfo;
        /// <summary>
        /// Applied to assembly names and to dynamic reference resolution.
        /// </summary>
        int _pkVersion;
        /// <summary>
        /// Selects the configurator subfolder in GetConfiguratorAssembliesPath.
        /// </summary>
        bool _configuratorIsInSubDirectory;
    }
}
