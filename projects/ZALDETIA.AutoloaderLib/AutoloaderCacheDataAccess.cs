/*
 * Manages a file-based cache under one root directory: it resolves caller paths against that root
 * and keeps them inside it, checks cached folders by version file, file count and total size,
 * reads and writes cached files and chunks, and copies folder trees in and out. Processes and
 * machines coordinate through lock files in a cache folder: GUID-named .wlk files for writers and
 * .rlk files for readers, which hold the creating machine's name, or user, id and machine for the
 * cache manager lock. Most public methods resolve their path through ValidateCachePath and look
 * for write locks before they touch data. Creating and deleting files, checking directories,
 * reading the version file and taking a write lock retry up to m_iLoopCounter times with
 * half-second pauses. Locks a day old are deleted whenever their presence is checked, and
 * ClearOldCacheLocks sweeps the ones this machine left; Init must set the root first.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Reflection;

namespace ZALDETIA.Autoloader
{
 internal class AutoloaderCacheDataAccess : IAutoloaderCacheDataAccess
 {
  /// <summary>
  /// Lock files are found only by these extensions, searched as "*.wlk" and "*.rlk" in a folder's
  /// top level; the part before the extension is a new GUID for each lock.
  /// </summary>
  const string WRITE_LOCK_EXT = ".wlk";
  const string READ_LOCK_EXT = ".rlk";
  const string VERSION_FILE = "File.ver";
  /// <summary>
  /// UpdateVersionFile writes this prefix in front of the version data and ValidateVersionFile
  /// expects it, so the two must change together.
  /// </summary>
  const string VERSION_FILE_VERSION = "v2:";

  /// <summary>
  /// Root of the cache, set by Init. Relative paths are joined to it, and IsWithinCacheDirectory
  /// rejects any resolved path that falls outside it.
  /// </summary>
  string m_sAutoLoaderCacheDirectory = string.Empty;
        #region IAutoloaderCacheDataAccess Members
        /// <summary>
        /// Sink for PostMessage; while it is null every message is dropped.
        /// </summary>
        private DataAccessLogUtility m_oLog;
        public DataAccessLogUtility Log
        {
            get
            {
                return m_oLog;
            }
            set
            {
                m_oLog = value;
            }
        }

        /// <summary>
        /// Sets the root that every other method resolves paths against and confines them to; the
        /// value is stored as given and is not checked for existence here.
        /// </summary>
        public void Init(String AutoLoaderCacheDirectory)
  {
   m_sAutoLoaderCacheDirectory = AutoLoaderCacheDirectory;
  }

  /// <summary>
  /// Shorthand that never creates a missing directory.
  /// </summary>
  public AutoloaderCacheCode IsCacheDataValid(string cachePath, string fileName, ref List<string> cacheValidationErrors)
  {
   return IsCacheDataValid(cachePath, fileName, ref cacheValidationErrors, false);
  }

  /// <summary>
  /// Checks that a folder exists and holds one named file. CacheDirectoryExists answers INVALID for
  /// a missing folder (after creating it when asked), VALID for a present one and DOES_NOT_EXIST
  /// only when every retry threw. A present folder containing fileName yields WRITE_LOCK_EXISTS; a
  /// present folder without it, or an empty fileName, yields INVALID. A path that fails
  /// ValidateCachePath returns DOES_NOT_EXIST with no error added.
  /// </summary>
  public AutoloaderCacheCode IsCacheDataValid(string cachePath, string fileName, ref List<string> cacheValidationErrors, bool createFolderIfDoesNotExist)
  {
   AutoloaderCacheCode eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
   string sCachePath = cachePath;
   if (ValidateCachePath(ref sCachePath))
   {
    eRetVal = CacheDirectoryExists(sCachePath, createFolderIfDoesNotExist);

    if (eRetVal == AutoloaderCacheCode.INVALID)
     return eRetVal;
    else if (eRetVal == AutoloaderCacheCode.DOES_NOT_EXIST)
    {
     // Reached only after repeated errors in CacheDirectoryExists, not for a plainly missing
     // folder, which already returned INVALID above.
     if (cacheValidationErrors != null)
      cacheValidationErrors.Add("The cache directory does not exist for " + cachePath);
    }
    else 
    {
     // The name is joined with a backslash, so it is looked up directly inside the folder.
     if(!string.IsNullOrEmpty(fileName) && File.Exists(sCachePath + "\\" + fileName))
      eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
     else
      eRetVal = AutoloaderCacheCode.INVALID;
    }
   }

   return eRetVal;
  }

  /// <summary>
  /// Overload that creates the folder when it is missing; a folder created this way returns INVALID
  /// on this call.
  /// </summary>
  public AutoloaderCacheCode IsCacheDataValid(string CachePath, string FileFormat, int FileCount, string FileVersion, long? fileChunkSize, ref List<string> cacheValidationErrors, bool includeSubFolders)
  {
   return IsCacheDataValid(CachePath, FileFormat, FileCount, FileVersion, fileChunkSize, ref cacheValidationErrors, includeSubFolders, true);
  }

  /// <summary>
  /// Validates a cache folder in this order: path, folder, version file, count of files matching
  /// FileFormat, then total size. Each failing step ends the method with its own code and message.
  /// A passing count gives WRITE_LOCK_EXISTS, which the size check keeps or turns into INVALID. An
  /// INVALID result then becomes WRITE_LOCK_EXISTS while a writer holds a lock in the folder, so
  /// that one code covers both a passing check and a failure during a write.
  /// </summary>
  public AutoloaderCacheCode IsCacheDataValid(string CachePath, string FileFormat, int FileCount, string FileVersion, long? fileChunkSize, ref List<string> cacheValidationErrors, bool includeSubFolders, bool createFolderIfDoesNotExist)
  {
   AutoloaderCacheCode eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
   string sCachePath = CachePath;
   if (ValidateCachePath(ref sCachePath))
   {
    eRetVal = CacheDirectoryExists(sCachePath, createFolderIfDoesNotExist);

    if (eRetVal == AutoloaderCacheCode.INVALID)
     return eRetVal;
    else if (eRetVal == AutoloaderCacheCode.DOES_NOT_EXIST)
    {
     if (cacheValidationErrors != null)
      cacheValidationErrors.Add("The cache directory does not exist for " + CachePath);
     return eRetVal;
    }

    // Check the version
    DirectoryInfo diCachePath = new DirectoryInfo(sCachePath);
    // An empty, null or "-1" FileVersion skips this check. DOES_NOT_EXIST here means the version
    // file could not be read after all retries; INVALID means it is missing or differs.
    eRetVal = ValidateVersionFile(diCachePath, FileVersion);
    if (eRetVal == AutoloaderCacheCode.DOES_NOT_EXIST || eRetVal == AutoloaderCacheCode.INVALID)
    {
     if (cacheValidationErrors != null)
      cacheValidationErrors.Add("The File.ver file is missing or corrupt for " + diCachePath + "\\" + FileFormat);
     return eRetVal;
    }

    if (ValidateCacheFileCount(diCachePath, FileFormat, FileCount, ref cacheValidationErrors, includeSubFolders))
    {
     eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
     // The size check runs only when a chunk size is given and an error list exists; with a null
     // list the count check alone decides.
     if (fileChunkSize != null && cacheValidationErrors != null)
     {
      if (ValidateCacheFileSize(diCachePath, FileFormat, fileChunkSize, ref cacheValidationErrors, includeSubFolders))
      {
       eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
      }
      else
       eRetVal = AutoloaderCacheCode.INVALID;
     }
    }
    else
    {
     eRetVal = AutoloaderCacheCode.INVALID;
    }

    // A failed check is reported as WRITE_LOCK_EXISTS whenever a .wlk file remains after
    // WriteLockExists has deleted those a day old or more.
    if(eRetVal == AutoloaderCacheCode.INVALID)
    {
     if(WriteLockExists(sCachePath))
      eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
    }
   }
   else
   {
    if (cacheValidationErrors != null)
     cacheValidationErrors.Add("The cache path does not exist. " + sCachePath);
   }

   return eRetVal;
  }

  /// <summary>
  /// Runs only the file-count check, because both the chunk size and the error list are null; it
  /// also collects no messages.
  /// </summary>
  public AutoloaderCacheCode IsUnzippedCacheDataValid(string CachePath, int FileCount, List<string> BrandNamesToSkip)
  {
   long? chunkSize = new long?();
   List<string> emptyList = null;
   return IsUnzippedCacheDataValid(CachePath, FileCount, BrandNamesToSkip, chunkSize, ref emptyList);
  }

  /// <summary>
  /// Like the FileFormat validation above, but with no version check: it counts and sizes every
  /// file in the folder tree, minus those under BrandNamesToSkip. It asks CacheDirectoryExists to
  /// create a missing folder, which then returns INVALID. The path is resolved in place through the
  /// ref parameter, so messages show the full path.
  /// </summary>
  public AutoloaderCacheCode IsUnzippedCacheDataValid(string CachePath, int FileCount, List<string> BrandNamesToSkip, long? fileChunkSize, ref List<string> cacheValidationErrors)
  {
   AutoloaderCacheCode eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
   if (ValidateCachePath(ref CachePath))
   {
    eRetVal = CacheDirectoryExists(CachePath);

    if (eRetVal == AutoloaderCacheCode.INVALID)
     return eRetVal;
    else if (eRetVal == AutoloaderCacheCode.DOES_NOT_EXIST)
    {
     if (cacheValidationErrors != null)
      cacheValidationErrors.Add("The cache directory does not exist for " + CachePath);
     return eRetVal;
    }
    
    DirectoryInfo diCachePath = new DirectoryInfo(CachePath);

    // With FileCount of zero or less, any non-empty tree passes: FileCount 0 with 12 files is
    // true, and with no files it is false. Lock files and File.ver in the tree are counted like
    // any other file.
    if (ValidateUnzippedCacheFileCount(diCachePath, FileCount, BrandNamesToSkip, ref cacheValidationErrors))
    {
     eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
     if (fileChunkSize != null && cacheValidationErrors != null)
     {
      if(ValidateUnzippedCacheFileSize(diCachePath, BrandNamesToSkip, fileChunkSize, ref cacheValidationErrors))
      {
       eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
      }
      else
       eRetVal = AutoloaderCacheCode.INVALID;
     }
    }
    else
    {
     eRetVal = AutoloaderCacheCode.INVALID;
    }

    if(eRetVal == AutoloaderCacheCode.INVALID)
    {
     if(WriteLockExists(CachePath))
      eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
    }
   }
   else
   {
    if (cacheValidationErrors != null)
     cacheValidationErrors.Add("The cache path does not exist. " + CachePath);
   }

   return eRetVal;
  }

  /// <summary>
  /// Counts the top-level files whose names contain FileFormat, using the "*format*" pattern.
  /// FileCount is written only when the folder exists and the result is VALID; otherwise the
  /// caller's value is left as it was.
  /// </summary>
  public AutoloaderCacheCode GetFileCount(ref int FileCount, string CachePath, string FileFormat)
  {
   AutoloaderCacheCode eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
   if (ValidateCachePath(ref CachePath))
   {
    DirectoryInfo diCache = new DirectoryInfo(CachePath);
    if (diCache.Exists)
    {
     FileCount = GetFileCount(diCache, FileFormat);
     eRetVal = AutoloaderCacheCode.VALID;
    }
   }

   return eRetVal;
  }

  /// <summary>
  /// Takes a read lock after a single round of checks: no write lock, a matching version file and
  /// the expected count of FileFormat files. It then writes a GUID-named .rlk file holding the
  /// machine name and checks for write locks again, so a writer that appeared in between wins and
  /// the read lock is withdrawn. On VALID, ReadLock holds the full lock path, which RemoveLock
  /// accepts because of its .rlk extension. Every branch sets a code other than REGENERATE, so the
  /// loop body runs once.
  /// </summary>
  public AutoloaderCacheCode GetReadLock(ref string ReadLock, string CachePath, string FileFormat, int FileCount, string FileVersion, long? fileChunkSize, ref List<string> cacheValidationErrors, bool includeSubFolders)
  {
   AutoloaderCacheCode eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
   if (ValidateCachePath(ref CachePath))
   {
    // Create a GUID for the lock
    Guid ReadLockGuid = Guid.NewGuid();

    eRetVal = AutoloaderCacheCode.REGENERATE;
    while (eRetVal == AutoloaderCacheCode.REGENERATE)
    {
     // Check to see if a write lock exists
     if (WriteLockExists(CachePath))
     {
      eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
     }
     else
     {
      // Structure a file name using the GUID read lock and the cachePath
      String FileName = ReadLockGuid.ToString() + READ_LOCK_EXT;
      String FilePathName = CachePath + "\\" + FileName;

      // Get the file details
      FileInfo fiFileToLock = new FileInfo(FilePathName);

      // Recheck the existance of the cache
      if (fiFileToLock.Directory.Exists == false)
      {
       eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
       PostMessage("Error: The cache directory is no longer available.", "GetReadLock");
      }

      // Check the cache version against the passed in version
      if (ValidateVersionFile(fiFileToLock.Directory, FileVersion) != AutoloaderCacheCode.VALID)
      {
       eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
       PostMessage("Error: The version file is no longer valid.", "GetReadLock");
      }
      else
      // Check the count of the FileFormat in the folder
      if (ValidateCacheFileCount(fiFileToLock.Directory, FileFormat, FileCount, ref cacheValidationErrors, includeSubFolders) == false)
      {
       eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
       PostMessage("Error: The cache files have been altered.", "GetReadLock");
      }
      else
      {
       // All checks look good (it might be zero but that will be determined somewhere else)

       // If a lock files exists delete it
       if (fiFileToLock.Exists)
        fiFileToLock.Delete();

       // Create the lock, burying the read lock within a write lock
       if (CreateFile(fiFileToLock.FullName, Environment.MachineName))
       {
        // Check to see no write lock was created during  writing of the read lock
        if (WriteLockExists(fiFileToLock.DirectoryName) == false)
        {
         // The returned full path is the only handle to this read lock; ReadLockExists counts the
         // file until it is removed or is a day old.
         ReadLock = fiFileToLock.FullName;
         eRetVal = AutoloaderCacheCode.VALID;
        }
        else
        {
         // Delete this read lock file and exit out with an write lock
         if (DeleteFile(fiFileToLock))
          eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
         else
         {
          // The read lock could not be removed, so the caller gets DOES_NOT_EXIST and the .rlk
          // file stays until it is removed or ages out.
          eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
          PostMessage("Error: A write lock was created as the read lock was being created.", "GetReadLock");
         }
        }
       }
       else
        eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
      }
     }
    }
   }

   return eRetVal;
  }

  /// <summary>
  /// Takes a write lock by writing a GUID-named .wlk file that holds the machine name, then
  /// counting the .wlk files in the folder. Exactly one means this lock won. More than one means
  /// another writer got in, so this lock is deleted and WRITE_LOCK_EXISTS is returned. Two writers
  /// racing can both see a count of two and both back off. Exceptions are retried up to
  /// m_iLoopCounter times, 500 ms apart.
  /// </summary>
  public AutoloaderCacheCode GetWriteLock(ref string WriteLock, string sCachePath, bool DeleteOldFiles, string OldFilesFormat)
  {
   AutoloaderCacheCode eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST ;
   if (ValidateCachePath(ref sCachePath))
   {
    // Create a GUID for the lock
    Guid WriteLockGuid = Guid.NewGuid();

    // Create a tempory loop counter so the loop is not infinite
    int LoopCounter = m_iLoopCounter;

    eRetVal = AutoloaderCacheCode.REGENERATE;
    while (eRetVal == AutoloaderCacheCode.REGENERATE)
    {
     try
     {
      // Check to see if a write lock exists
      if (WriteLockExists(sCachePath) == true)
       eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
      else
      {
       // No write lock exists go ahead and write one

       // Structure a file name using the GUID lock and the cachePath
       String FileName = WriteLockGuid.ToString() + WRITE_LOCK_EXT;
       String FilePathName = sCachePath + "\\" + FileName;
    
       // Create the lock
       if (CreateFile(FilePathName, Environment.MachineName))
       {
        // Check the directory to ensure only one lock exists
        FileInfo fiFileToLock = new FileInfo(FilePathName);
        // If the file is absent after a successful create, no branch changes the code, so the loop
        // tries again with the same GUID.
        if (fiFileToLock.Exists)
        {
         int LockCount = 0;
         if (WriteLockExists(fiFileToLock.DirectoryName, ref LockCount))
         {
          // Make sure only 1 lock exists
          if (LockCount > 1)
          {
           if (DeleteFile(fiFileToLock))
            eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
           else
           {
            eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
            PostMessage("Error: Another write lock was created to the cache.", "GetWriteLock");
           }
          }
          else
          {
           // Make sure there is nothing else in this lock
           if (DeleteOldFiles)
           {
            // With DeleteOldFiles, every other top-level file is removed, including File.ver and
            // any .rlk read locks; subfolders are left alone, and failed deletions are not
            // reflected in the result.
            foreach (FileInfo fiToDelete in fiFileToLock.Directory.GetFiles())
            {
             if (fiToDelete.Name != fiFileToLock.Name)
              DeleteFile(fiToDelete);
            }
           }

           WriteLock = fiFileToLock.FullName;
           eRetVal = AutoloaderCacheCode.VALID;
          }
         }
         else
         {
          eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
          PostMessage("Error: The write lock was improperly removed..", "GetWriteLock");
         }
        }
       }
       else
       {
        // If a lock file still exists then return a lock exists error (I don't think this ever happens but just in case)
        if (WriteLockExists(FilePathName))
         eRetVal = AutoloaderCacheCode.WRITE_LOCK_EXISTS;
        else
        {
         eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
         PostMessage("Error: A write lock could not be created.", "GetWriteLock");
        }
       }
      }
     }
     catch (Exception ex)
     {
      // Only exceptions use up retries; the WRITE_LOCK_EXISTS and DOES_NOT_EXIST results above end
      // the loop at once. With m_iLoopCounter at 5, the fifth failure gives up after four pauses
      // of 500 ms.
      LoopCounter--;
      if (LoopCounter == 0)
      {
       eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
       PostMessage("Error: A write lock could not be created.", "GetWriteLock");
      }
      else
      {
       System.Threading.Thread.Sleep(500);
       PostMessage("Error obtaining write lock...trying again.", "GetWriteLock");
       PostMessage(ex);
      }
     }
    }
   }
   return eRetVal;    
  }

  /// <summary>
  /// Takes the cache manager's exclusive hold on a folder, using the same .wlk files as
  /// GetWriteLock but with the user name, user id and machine joined by colons. If any write lock
  /// is present, the details of the first one found come back in the locked outputs, and the method
  /// returns false with an empty message. ClearOldCacheLocks compares whole file content to the
  /// bare machine name, so this colon-joined content does not match it; such locks go only through
  /// its local-drive rule or the one-day age limit.
  /// </summary>
  public bool AcquireCacheManagerLock(string cachePath, string userName, Guid userID, out string lockedUserName, out Guid? lockedUserID,out string lockedMachineName, out string message,out string cacheManagerLockFile)
  {
   bool acquiredLock = false;
   int lockcount = 0;
   lockedUserName = string.Empty;
   lockedUserID = Guid.Empty;
   lockedMachineName = string.Empty;
   cacheManagerLockFile = string.Empty;
   message = string.Empty;
   try
   {
    // A path outside the root returns false, with every output empty and lockedUserID set to
    // Guid.Empty.
    if (ValidateCachePath(ref cachePath))
    {
     if (WriteLockExists(cachePath))
     {
      ReadCacheManagerLockFile(cachePath, out lockedUserName, out lockedUserID, out lockedMachineName); 
     }
     else
     {
      //lockcontent is <username>:<userId>:<machine name>
       string lockcontent = userName + ":" + userID.ToString()+":"+Environment.MachineName;
       string fileToWrite = cachePath + "\\" + Guid.NewGuid().ToString() + WRITE_LOCK_EXT;
       // Checked again just before writing, which narrows the window in which another holder can
       // appear.
       if(WriteLockExists(cachePath))
       {
        ReadCacheManagerLockFile(cachePath, out lockedUserName, out lockedUserID, out lockedMachineName);
       }
       else
       {
        File.WriteAllText(fileToWrite,lockcontent);
        WriteLockExists(cachePath, ref lockcount);
        // Counting after the write catches a holder that wrote between the check and the write.
        // Each holder that sees more than one lock deletes its own, so two holders acting at once
        // can both fail.
        if(lockcount==1)
        {
         acquiredLock=true;
         cacheManagerLockFile = fileToWrite;
        }
        else
        {
         File.Delete(fileToWrite);
         message = "Cache is already locked by a different CacheManager. Problems were encounted while getting details of the user who has it locked. Please contact your administrator for further assistance.";
        }
       }
     }
    }
   }
   catch (Exception ex)
   {
    // The message is set before the exception is rethrown to the caller.
    message = ex.Message;
    throw;
   }
   return acquiredLock;
  }

  /// <summary>
  /// Deletes the given lock file by full path. A file that is already gone is not an error, but a
  /// null or empty path throws ArgumentNullException.
  /// </summary>
  public void ReleaseCacheManagerLock(string cacheManagerLockFile)
  {
   if (string.IsNullOrEmpty(cacheManagerLockFile))
   {
    throw new ArgumentNullException("cacheManagerLockFile");
   }
   if (File.Exists(cacheManagerLockFile))
   {
    File.Delete(cacheManagerLockFile);
   }

  }

  /// <summary>
  /// Read the locked file and get the userdetails and machine details
  /// </summary>
  private static void ReadCacheManagerLockFile(string cachePath, out string lockedUserName, out Guid? lockedUserID, out string lockedMachineName)
  {
   var directoryInfo = new DirectoryInfo(cachePath);
   // Takes the first .wlk file in the folder, whichever holder wrote it.
   var cacheManagerLockFile = directoryInfo.GetFiles("*" + WRITE_LOCK_EXT).FirstOrDefault();
   string cacheManagerLockFileInfo = File.ReadAllText(cacheManagerLockFile.FullName);
   //LockContent is of the format <username>:<userId>:<Machine name>
   string[] lockdetails = cacheManagerLockFileInfo.Split(new char[] { ':' });
   // A lock written by GetWriteLock holds only the machine name, so splitting gives one part: for
   // content "HOST1" the user name and id come back empty and lockedMachineName is "HOST1". A user
   // name containing a colon shifts the fields, and a second field that is not a GUID makes the
   // Guid constructor throw FormatException.
   if (lockdetails.Length < 3)
   {
    lockedUserName = string.Empty;
    lockedUserID = Guid.Empty;
    lockedMachineName = cacheManagerLockFileInfo;
    return;
   }
   lockedUserName = lockdetails[0];
   lockedUserID = new Guid(lockdetails[1].ToString());
   lockedMachineName = lockdetails[2];
  }

  /// <summary>
  /// Deletes a read or write lock by path. The name must end in exactly ".wlk" or ".rlk",
  /// case-sensitive, and the path is resolved and confined like any cache path. Returns false for
  /// other names or for paths outside the root, and true once DeleteFile succeeds, including when
  /// the file was already missing.
  /// </summary>
  public bool RemoveLock(string LockFile)
  {
   bool bRetVal = false;
   if (LockFile.EndsWith(WRITE_LOCK_EXT) || LockFile.EndsWith(READ_LOCK_EXT))
   {
    if (ValidateCachePath(ref LockFile))
    {
     FileInfo FileToDelete = new FileInfo(LockFile);
     bRetVal = DeleteFile(FileToDelete);
    }
   }

   return bRetVal;
  }

  /// <summary>
  /// Reads a text file named relative to the root; GetManualImageManifest uses the same reader.
  /// </summary>
  public AutoloaderReturnCode GetPKManifest(out string pkManifest, string filePathName)
  {
   if (GetPKOrImageManifest(out pkManifest, filePathName))
    return AutoloaderReturnCode.SUCCESS;
   else
    return AutoloaderReturnCode.GENERAL_FAILURE ;
  }

  /// <summary>
  /// Joins filePathName to the root with exactly one backslash, so "pk\m.xml" and "\pk\m.xml" both
  /// give root\pk\m.xml. Unlike ValidateCachePath, it appends rooted names to the root as well. On
  /// failure, manifest is empty and the logged message names the joined path.
  /// </summary>
  private bool GetPKOrImageManifest(out string manifest, string filePathName)
  {
   bool bRetVal = false;
   string cacheDirectory = m_sAutoLoaderCacheDirectory + (filePathName.StartsWith("\\") ? filePathName : "\\" + filePathName);
   if (Directory.Exists(m_sAutoLoaderCacheDirectory) && IsWithinCacheDirectory(cacheDirectory) && File.Exists(cacheDirectory))
   {
    manifest = File.ReadAllText(cacheDirectory);
    bRetVal = true;
   }
   else
   {
    manifest = string.Empty;
    PostMessage("Error: File " + cacheDirectory + " does not exist in the cache.", "GetPKOrImageManifest");
   }
   return bRetVal;
  }

  public AutoloaderReturnCode GetManualImageManifest(out string manualImageManifest, string filePathName)
  {
   if (GetPKOrImageManifest(out manualImageManifest, filePathName))
    return AutoloaderReturnCode.SUCCESS;
   else
    return AutoloaderReturnCode.GENERAL_FAILURE ;
  }

  /// <summary>
  /// Reads a whole cached file into FileChunk. A positive iChunkSize must equal the byte length
  /// exactly, while zero or less accepts any length. On a size mismatch FileChunk already holds the
  /// bytes read, even though false is returned; when the file is missing FileChunk is left
  /// untouched.
  /// </summary>
  public bool GetFileChunkNZip(ref byte[] FileChunk, string fileName, int iChunkSize)
  {
   bool bRetVal = false;
   string sFileToRead = m_sAutoLoaderCacheDirectory + (fileName.StartsWith("\\") ? fileName : "\\" + fileName);
   if (Directory.Exists(m_sAutoLoaderCacheDirectory) && IsWithinCacheDirectory(sFileToRead) && File.Exists(sFileToRead))
   {
    FileChunk = File.ReadAllBytes(sFileToRead);
    if (iChunkSize > 0)
    {
     if (FileChunk.Length == iChunkSize)
      bRetVal = true;
     else
      PostMessage("Error: File " + sFileToRead + " is not the correct size.", "GetFileChunkNZip");
    }
    else
    {
     bRetVal = true;
    }
   }
   else
   {
    PostMessage("Error: File " + sFileToRead + " does not exist in the cache.", "GetFileChunkNZip");
   }

   return bRetVal;
  }

  /// <summary>
  /// Builds a chunk file name from a relative folder, an optional file name after "|", the
  /// compression type and a chunk index. For "\brand\item|sub\data.bin" with index 3 and type 2,
  /// the path is root + "\brand\item" + "\data.bin.gz.3". Without "|", "\brand\item" gives
  /// root\brand\item\item.gz.3. The folder part is appended directly to the root, so it needs its
  /// own leading backslash.
  /// </summary>
  public bool GetFileChunkNCompress(ref byte[] FileChunk, string sRelativePath, int index , int FileZipType)
  {
   bool bRetVal = false;

   if (Directory.Exists(m_sAutoLoaderCacheDirectory))
   {
    // Set up the file name
    string sFileName = string.Empty;
    string delim = "|";

    if(sRelativePath.Contains(delim))
    {
     // Only the first two parts are used; any text after a second "|" is ignored.
     string[] relativePathFileName = sRelativePath.Split(delim.ToCharArray());
     sRelativePath = relativePathFileName[0];
     int lastBackSlashIndex = relativePathFileName[1].LastIndexOf("\\");
     if (lastBackSlashIndex >= 0)
      sFileName = relativePathFileName[1].Substring(lastBackSlashIndex);
     else
      sFileName = "\\" + relativePathFileName[1];
    }
    else
    {
     // A path with neither "|" nor a backslash makes LastIndexOf return -1, and Substring then
     // throws ArgumentOutOfRangeException.
     sFileName = sRelativePath.Substring(sRelativePath.LastIndexOf("\\"));
    }

    // Any FileZipType other than 0, 1 or 2 adds no suffix, so the bare file name is read.
    switch (FileZipType)
    {
     case 0: // ZIP
      sFileName += ".zip." + index;
      break;
     case 1: // COMPRESS
      sFileName += ".cmp." + index;
      break;
     case 2: // GZIP
      sFileName += ".gz." + index;
      break;
    }

    string sFileToRead = m_sAutoLoaderCacheDirectory + sRelativePath + sFileName;

    if (IsWithinCacheDirectory(sFileToRead) && File.Exists(sFileToRead))
    {
     FileChunk = File.ReadAllBytes(sFileToRead);
     bRetVal = true;
    }
    else
    {
     PostMessage("Error: File " + sFileName + " does not exist in the cache.", "GetFileChunkNCompress");
    }
   }
   else
   {
    PostMessage("Error: Directory " + m_sAutoLoaderCacheDirectory + " does not exist in the cache.", "GetFileChunkNCompress");
   }

   return bRetVal;
  }

  /// <summary>
  /// Writes bytes to a cache path and creates its folder if needed. When the folder ends up with no
  /// files or subfolders, for example after a failed write, it is removed again; this also removes
  /// an empty folder that existed beforehand.
  /// </summary>
  public bool WriteFileToCache(string sRelativePath, byte[] Data)
  {
   bool bResult = false;
   FileInfo oFileInfo = null ;
   string localCacheLocation = sRelativePath;
   if (ValidateCachePath(ref localCacheLocation))
   {
    oFileInfo = new FileInfo(localCacheLocation);
    try
    {
     if (!oFileInfo.Directory.Exists)
      oFileInfo.Directory.Create();

     bResult = CreateFile(oFileInfo.FullName, Data);
    }
    catch (Exception)
    {
     bResult = false;
    }
    finally
    {
     if (oFileInfo.Directory.Exists && oFileInfo.Directory.GetFiles().Length == 0 && oFileInfo.Directory.GetDirectories().Length == 0)
      oFileInfo.Directory.Delete();
    }
   }

   return bResult;
  }

  /// <summary>
  /// Same as the byte overload. An empty string writes no file, yet CreateFile still reports
  /// success, so this returns true and removes the folder if it holds nothing else.
  /// </summary>
  public bool WriteFileToCache(string sRelativePath, string sFileData)
  {
   bool bResult = false;
   FileInfo oFileInfo = null ;
   string localCacheLocation = sRelativePath;
   if (ValidateCachePath(ref localCacheLocation))
   {
    oFileInfo = new FileInfo(localCacheLocation);
    try
    {
     if (!oFileInfo.Directory.Exists)
      oFileInfo.Directory.Create();

     bResult = CreateFile(oFileInfo.FullName, sFileData);
    }
    catch (Exception)
    {
     bResult = false;
    }
    finally
    {
     if (oFileInfo.Directory.Exists && oFileInfo.Directory.GetFiles().Length == 0 && oFileInfo.Directory.GetDirectories().Length == 0)
      oFileInfo.Directory.Delete();
    }
   }

   return bResult;
  }

  /// <summary>
  /// Copies a cached folder tree out of the cache and refuses while the folder holds a write lock.
  /// CachePath is appended to the root as is, so it needs a leading backslash. A source folder that
  /// does not exist returns true with nothing copied.
  /// </summary>
  public bool CopyFilesFromCache(string CachePath, string DestinationFolder, List<string> FoldersToSkip)
  {
   bool bRetVal = true;
   string sSource = m_sAutoLoaderCacheDirectory + CachePath;
   if (!IsWithinCacheDirectory(sSource))
    return false;
   DirectoryInfo Source = new DirectoryInfo(sSource);
   if (Source.Exists)
   {
    try
    {
     if (WriteLockExists(sSource) == false)
     {
      bRetVal = CopyDirectory(sSource, DestinationFolder, FoldersToSkip);
     }
     else
      bRetVal = false;
    }
    catch
    {
     bRetVal = false;
    }
   }

   return bRetVal;
  }

  /// <summary>
  /// Copies a tree into the cache and creates the destination folder. No lock is taken or checked
  /// here, and files already at the destination are kept, not overwritten.
  /// </summary>
  public bool CopyFilesToCache(string SourcePKFolder, string DestCachePath, List<string> FoldersToSkip)
  {
   bool bRetVal = false;

   // Add the current cache folder and the locked folder
   string sCacheFolder = m_sAutoLoaderCacheDirectory + DestCachePath;

   try
   {
    if (!IsWithinCacheDirectory(sCacheFolder))
     return false;

    DirectoryInfo destination = new DirectoryInfo(sCacheFolder);
    if (!destination.Exists)
     destination.Create();

    bRetVal = CopyDirectory(SourcePKFolder, sCacheFolder, FoldersToSkip);
   }
   catch
   {
    bRetVal = false;
   }

   return bRetVal;
  }

  /// <summary>
  /// Copies the files first, then recurses into subfolders, and stops at the first subfolder copy
  /// that fails; files copied before that stay in place. Reparse points such as junctions and
  /// symbolic links are skipped and count as success. Existing destination files are never
  /// overwritten.
  /// </summary>
  private bool CopyDirectory(string sourcePath, string destPath, List<string> FoldersToSkip)
  {
   bool bRetVal = true;

   try
   {
    DirectoryInfo di = new DirectoryInfo(sourcePath);

    if ((di.Attributes & FileAttributes.ReparsePoint) != 0)
     return bRetVal;

    if (Directory.Exists(destPath) == false)
    {
     Directory.CreateDirectory(destPath);
    }

    foreach (string file in Directory.GetFiles(sourcePath))
    {
     string dest = Path.Combine(destPath, Path.GetFileName(file));
     if (File.Exists(dest) == false)
     {
      File.Copy(file, dest);
     }
    }

    foreach (string folder in Directory.GetDirectories(sourcePath))
    {
     bool copyFolder = false;

     // copyFolder set to true means the folder is skipped. Matching uses EndsWith on the full
     // source path, so skipping "img" also skips a folder named "backimg".
     if (FoldersToSkip != null)
     {
      foreach (string sFolder in FoldersToSkip)
      {
       if (folder.EndsWith(sFolder))
       {
        copyFolder = true;
        break;
       }
      }
     }

     if (copyFolder == false)
     {
      string dest = Path.Combine(destPath, Path.GetFileName(folder));
      bRetVal = CopyDirectory(folder, dest, FoldersToSkip);
      if (bRetVal == false)
       return false;
     }
    }
   }
   catch
   {
    bRetVal = false;
   }

   return bRetVal;
  }

  /// <summary>
  /// Writes "v2:" plus VersionData to File.ver and replaces any earlier content: "1.4" becomes
  /// "v2:1.4", which ValidateVersionFile then accepts for version "1.4". The folder is created if
  /// missing.
  /// </summary>
  public bool UpdateVersionFile(string VersionDirectory, string VersionData)
  {
   bool bRetVal = false;
   if (ValidateCachePath(ref VersionDirectory))
   {
    bRetVal = CreateFile(VersionDirectory + "\\" + VERSION_FILE, VERSION_FILE_VERSION + VersionData);
   }

   return bRetVal;
  }

    /// <summary>
    /// Searches every folder of the cache for files matching "*.?lk", which covers both .wlk and
    /// .rlk, and deletes those whose whole content equals this machine's name. An unset or missing
    /// root counts as success. Any exception stops the sweep, leaves the remaining files in place
    /// and returns false.
    /// </summary>
    public bool ClearOldCacheLocks()
    {
        try
        {
            if (String.IsNullOrEmpty(m_sAutoLoaderCacheDirectory))
            {
                return true;
            }

            DirectoryInfo oCache = new DirectoryInfo(m_sAutoLoaderCacheDirectory);
            if (oCache.Exists)
            {
                string machine = Environment.MachineName;
                var rootDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                // Only a drive tells a local cache: where every path starts at "/", a shared cache does too.
                bool lockedAtRoot = Path.VolumeSeparatorChar != Path.DirectorySeparatorChar && rootDirectory.StartsWith(oCache.Root.ToString(), StringComparison.OrdinalIgnoreCase);

                // When lockedAtRoot holds, meaning a drive-letter platform with the program and
                // the cache on the same drive, every matching lock is deleted whatever its
                // content.
                foreach (FileInfo f in oCache.GetFiles("*.?lk", SearchOption.AllDirectories))
                {
                    // ReadTextFile returns the whole file, so a lock with trailing whitespace, or
                    // the cache manager's colon-joined content, does not match.
                    if (lockedAtRoot || machine.Equals(ReadTextFile(f), StringComparison.OrdinalIgnoreCase))
                    {
                        f.Delete();
                    }
                }
                
            }
        }
        catch(Exception oEx)
        {
            PostMessage(oEx);
            return false;
        }

        return true;
    }

  /// <summary>
  /// Copies one cached file to a destination and overwrites any file already there. A positive
  /// fileSize must equal the file's length cast to int, while zero or less skips the size check.
  /// Errors are logged and return false rather than throwing.
  /// </summary>
  public bool CopyFileChunkFromCache(string cacheFile, string destinationFilePath, int fileSize)
  {
   bool bRetVal = false;
   if (string.IsNullOrEmpty(cacheFile) || string.IsNullOrEmpty(destinationFilePath))
   {
    PostMessage("Invalid Arguments", "CopyFileChunkFromCache");
    return false;
   }
   try
   {
    string cachedFilePath = m_sAutoLoaderCacheDirectory + (cacheFile.StartsWith("\\") ? cacheFile : "\\" + cacheFile);

    if (Directory.Exists(m_sAutoLoaderCacheDirectory))
    {
     if (IsWithinCacheDirectory(cachedFilePath) && File.Exists(cachedFilePath))
     {
      if (fileSize > 0)
      {
       FileInfo fileInfo = new FileInfo(cachedFilePath);
       if (!((int)fileInfo.Length).Equals(fileSize))
       {
        PostMessage("Error: File " + cachedFilePath + " is not the correct size.", "CopyFileChunkFromCache");
        return false;
       }
      }

      File.Copy(cachedFilePath, destinationFilePath, true);
      bRetVal = true;
     }
     else
      PostMessage("Error: File " + cachedFilePath + " does not exist in the cache.", "CopyFileChunkFromCache");
    }
    else
     PostMessage("Error: Directory " + m_sAutoLoaderCacheDirectory + " does not exist.", "CopyFileChunkFromCache");
   }
   catch (Exception oEx)
   {
    PostMessage(oEx.ToString(), "CopyFileChunkFromCache");
   }

   return bRetVal;
  }

  /// <summary>
  /// Lists the subfolders of a cache folder. For image folders the names must start with a digit:
  /// with checkManualFiles, only those ending ".manual" qualify ("12.manual" yes, "a1.manual" no);
  /// otherwise only those not ending in it. The regex test runs only when the caller enumerates the
  /// result. A path that fails validation gives an empty list.
  /// </summary>
  public IEnumerable<string> FindDirectoriesInCache(string cachePath, bool checkManualFiles, bool imageFiles)
  {
   IEnumerable<string> folders = new List<string>();

   if (ValidateCachePath(ref cachePath))
   {
    if (imageFiles)
    {
     if (checkManualFiles)
     {
       folders = Directory.GetDirectories(cachePath, "*.manual").Where(directory => Regex.IsMatch(Path.GetFileName(directory), "^[0-9]+"));
     }
     else
     {
      folders = Directory.GetDirectories(cachePath).Where(directory => Regex.IsMatch(Path.GetFileName(directory), "^[0-9]+") && !directory.EndsWith(".manual"));
     }
    }
    else
    {
     folders = Directory.GetDirectories(cachePath);
    }
   }

   return folders;
  }

  /// <summary>
  /// Deletes the given cache folders and files and collects one message line per item. A folder is
  /// skipped when it holds a read or write lock; otherwise a write lock is taken in it and the
  /// whole folder is deleted, lock file included. Files are deleted directly, with no lock check.
  /// Paths outside the root are skipped without a message. Returns true if at least one folder or
  /// file was deleted.
  /// </summary>
  public bool TryDeletingFilesFoldersInCache(IEnumerable<string> foldersToDelete, IEnumerable<string> filesToDelete, out string message)
  {
   StringBuilder messageBuilder = new StringBuilder();
   bool anyDeleted = false;

   foreach (string path in foldersToDelete)
   {
    string cachePath = path;
    if (ValidateCachePath(ref cachePath))
    {
     // not trying for non-existent folders
     if (CacheDirectoryExists(cachePath, false) == AutoloaderCacheCode.VALID)
     {
      if (WriteLockExists(cachePath) || ReadLockExists(cachePath))
      {
       messageBuilder.AppendLine(string.Format("Lock found in folder: {0}. This folder will not be deleted.", cachePath));
      }
      else
      {
       // Checked again after the lock scan; a folder removed in the meantime is reported as not
       // found.
       if (CacheDirectoryExists(cachePath, false) == AutoloaderCacheCode.VALID)
       {
        // Lock the folder for write, delete subfolders and files inside, release the lock and let the ACV re-populate the cache
        // automatically on its own
        try
        {
         string lockFile = string.Empty;
         // If the write lock cannot be taken, the folder is left as it is and no message is added.
         if (GetWriteLock(ref lockFile, cachePath, false, string.Empty) == AutoloaderCacheCode.VALID)
         {
          DirectoryInfo folder = new DirectoryInfo(cachePath);
          folder.Delete(true);
          anyDeleted = true;
          messageBuilder.AppendLine(string.Format("Successfully deleted {0}", folder.FullName));
         }
        }
        catch (Exception ex)
        {
         messageBuilder.AppendLine(ex.Message);
        }
       }
       else
       {
        messageBuilder.AppendLine("Directory not found: " + cachePath);
       }
      }
     }
     else
     {
      messageBuilder.AppendLine("Directory not found: " + cachePath);
     }
    }
   }

   foreach (string path in filesToDelete)
   {
    string cachePath = path;
    if (ValidateCachePath(ref cachePath))
    {
     FileInfo file = new FileInfo(cachePath);
     if (file.Exists)
     {
      try
      {
       file.Delete();
       anyDeleted = true;
       messageBuilder.AppendLine(string.Format("Successfully deleted {0}", file.FullName));
      }
      catch (Exception ex)
      {
       messageBuilder.AppendLine(ex.Message);
      }
     }
     else
     {
      messageBuilder.AppendLine("File not found: " + file.FullName);
     }
    }
   }

   message = messageBuilder.ToString();
   return anyDeleted;
  }
  #endregion

  #region Utility Methods

  /// <summary>
  /// Shorthand that creates a missing folder.
  /// </summary>
  private AutoloaderCacheCode CacheDirectoryExists(string sCachePath)
  {
   return CacheDirectoryExists(sCachePath, true);
  }

  /// <summary>
  /// Returns VALID for an existing folder and INVALID for a missing one, even one just created
  /// here, so a new folder never validates on this call. Exceptions are logged and retried up to
  /// m_iLoopCounter times with 500 ms pauses, and then DOES_NOT_EXIST is returned. The path is
  /// lowercased and trimmed only for this check; the caller's string is unchanged.
  /// </summary>
  private AutoloaderCacheCode CacheDirectoryExists(string sCachePath, bool createFolderIfDoesNotExist)
  {
   // Create a tempory loop counter so the loop is not infinite
   int LoopCounter = m_iLoopCounter;
   AutoloaderCacheCode enRetVal = AutoloaderCacheCode.REGENERATE;
   while (enRetVal == AutoloaderCacheCode.REGENERATE)
   {
    try
    {
     sCachePath = sCachePath.ToLower().Trim();
     DirectoryInfo diCache = new DirectoryInfo(sCachePath);
     if (diCache.Exists == false)
     {
      if(createFolderIfDoesNotExist)
       diCache.Create();

      enRetVal = AutoloaderCacheCode.INVALID;
     }
     else
      enRetVal = AutoloaderCacheCode.VALID;
    }
    catch (Exception ex)
    {
     PostMessage("There was an error creating/validating the cache directory (" + sCachePath + ").", "CacheDirectoryExists");
     PostMessage(ex);
     LoopCounter--;
     if (LoopCounter == 0)
      enRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
     else
      System.Threading.Thread.Sleep(500);
    }
   }
   return enRetVal;
  }

  /// <summary>
  /// Resolves CachePath in place against the root. A single leading backslash is appended directly
  /// ("\pk" gives root\pk), a relative path gets a backslash first ("pk" gives root\pk), and rooted
  /// or UNC paths starting "\\" stay as they are. The result must lie inside the root. Returns
  /// false, without logging, when the root folder does not exist.
  /// </summary>
  private bool ValidateCachePath(ref string CachePath)
  {
   bool bRetVal = false;
   if (Directory.Exists(m_sAutoLoaderCacheDirectory))
   {
    if (CachePath.StartsWith("\\") && !CachePath.Remove(0, 1).StartsWith("\\"))
     CachePath = m_sAutoLoaderCacheDirectory + CachePath;
    else if (!Path.IsPathRooted(CachePath))
     CachePath = m_sAutoLoaderCacheDirectory + "\\" + CachePath;

    if (IsWithinCacheDirectory(CachePath))
     bRetVal = true;
    else
     PostMessage("The cache path(" + CachePath + ") is not in the correct format.", "ValidateCachePath");
   }
   return bRetVal;
  }

  /// <summary>
  /// Compares full paths case-insensitively: the path must equal the root or start with the root
  /// plus a separator, so with root C:\cache the path C:\cache2\x is rejected while C:\cache\x
  /// passes. GetFullPath collapses ".." segments before the comparison, and paths it cannot handle
  /// count as outside. With no root set, every path is accepted.
  /// </summary>
  private bool IsWithinCacheDirectory(string path)
  {
   if (string.IsNullOrEmpty(m_sAutoLoaderCacheDirectory))
    return true;
   try
   {
    string root = Path.GetFullPath(m_sAutoLoaderCacheDirectory).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
    string full = Path.GetFullPath(path);
    return full.Equals(root, StringComparison.OrdinalIgnoreCase)
     || full.StartsWith(root + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase);
   }
   catch (Exception)
   {
    return false;
   }
  }

  private bool ValidateUnzippedCacheFileCount(DirectoryInfo diCachePath, int FileCount, List<string> BrandNamesToSkip, ref List<string> cacheValidationErrors)
  {
   bool bRetVal = false;
   int iCachedFileCount = GetFileCount(diCachePath, BrandNamesToSkip);

   if (FileCount > 0)
   {
    if (FileCount == iCachedFileCount)
     bRetVal = true;
    else if (cacheValidationErrors != null)
     cacheValidationErrors.Add("File count mismatch error for " + diCachePath);
   }
   else if (iCachedFileCount > 0)
    bRetVal = true;
   else if (cacheValidationErrors != null)
    cacheValidationErrors.Add("File count mismatch error for " + diCachePath);

   return bRetVal;
  }

  /// <summary>
  /// fileChunkSize must be non-null here, and both callers check that before calling. The total is
  /// the size of every file in the tree, less the files under the skipped folders.
  /// </summary>
  private bool ValidateUnzippedCacheFileSize(DirectoryInfo cachePath, List<string> brandNamesToSkip, long? fileChunkSize, ref List<string> cacheValidationErrors)
  {
   bool bRetVal = false;
   long lChunkSize = 0;
   lChunkSize = GetTotalFileSize(cachePath, brandNamesToSkip);

   if (fileChunkSize.Value.Equals(lChunkSize))
    bRetVal = true;
   else if (cacheValidationErrors != null)
    cacheValidationErrors.Add("File chunk sizes do not match for " + cachePath);
   return bRetVal;
  }

  /// <summary>
  /// Same rule as the unzipped count, applied to files matching FileFormat at the top level or,
  /// with includeSubFolders, in the whole tree.
  /// </summary>
  private bool ValidateCacheFileCount(DirectoryInfo diCachePath, string FileFormat, int FileCount, ref List<string> cacheValidationErrors, bool includeSubFolders)
  {
   bool bRetVal = false;

   FileInfo[] fiFiles = GetFileArray(diCachePath, FileFormat, includeSubFolders);
   int iFileCount = fiFiles.Length;

   if (FileCount > 0)
   {
    if (FileCount == iFileCount)
     bRetVal = true;
    else if (cacheValidationErrors != null)
     cacheValidationErrors.Add("File count mismatch error for " + diCachePath + "\\" + FileFormat);
   }
   else if (iFileCount > 0)
    bRetVal = true;
   else if (cacheValidationErrors != null)
    cacheValidationErrors.Add("File count mismatch error for " + diCachePath + "\\" + FileFormat);

   return bRetVal;
  }

  /// <summary>
  /// Sums the lengths of the same files the count check saw and needs an exact match with
  /// fileChunkSize, which must be non-null.
  /// </summary>
  private bool ValidateCacheFileSize(DirectoryInfo diCachePath, string FileFormat, long? fileChunkSize, ref List<string> cacheValidationErrors, bool includeSubFolders)
  {
   bool bRetVal = false;

   FileInfo[] fiFiles = GetFileArray(diCachePath, FileFormat, includeSubFolders);

   long lChunkSize = 0;
   for (int i = 0; i < fiFiles.Length; i++)
    lChunkSize += fiFiles[i].Length;

   if (fileChunkSize.Value.Equals(lChunkSize))
    bRetVal = true;
   else if (cacheValidationErrors != null)
    cacheValidationErrors.Add("File chunk sizes do not match for " + diCachePath + "\\" + FileFormat);
   return bRetVal;
  }

  /// <summary>
  /// Builds a contains-style search pattern: leading and trailing backslashes and asterisks are
  /// trimmed, and the rest is wrapped in "*". For example "\*.zip*" becomes "*.zip*", and null or
  /// empty gives "*", which matches every file.
  /// </summary>
  private string UpdateFileFormatForSearch(string FileFormat)
  {
   string sRetVal = "*";
   if (FileFormat != null && FileFormat.Length > 0)
    sRetVal += FileFormat.TrimStart(new char[] { '\\', '*' }).TrimEnd(new char[] { '\\', '*' }) + "*";
   return sRetVal;
  }

  /// <summary>
  /// Counts every file in the tree, then subtracts each skipped subfolder's own tree count. Skip
  /// names are joined under the folder, so nested names such as "a\b" work. A name listed twice is
  /// subtracted twice, and a missing one is ignored.
  /// </summary>
  private int GetFileCount(DirectoryInfo diCache, List<string> FoldersToSkip)
  {
   int iRetVal = 0;

   // Assumes the ver file is in the root of the cache
   iRetVal = diCache.GetFiles("*", SearchOption.AllDirectories).Length;

   if (FoldersToSkip != null)
   {
    foreach (string s in FoldersToSkip)
    {
     DirectoryInfo diSkip = new DirectoryInfo(diCache.FullName + "\\" + s);
     if (diSkip.Exists)
      iRetVal = iRetVal - diSkip.GetFiles("*", SearchOption.AllDirectories).Length;
    }
   }


   return iRetVal;
  }

  /// <summary>
  /// Mirrors the count above using byte lengths, with the same rule for duplicate names.
  /// </summary>
  private long GetTotalFileSize(DirectoryInfo diCache, List<string> FoldersToSkip)
  {
   long retVal = 0;

   FileInfo[] files = diCache.GetFiles("*", SearchOption.AllDirectories);
   foreach (FileInfo file in files)
    retVal = retVal + file.Length;
   if (FoldersToSkip != null)
   {
    foreach (string s in FoldersToSkip)
    {
     DirectoryInfo diSkip = new DirectoryInfo(diCache.FullName + "\\" + s);
     if (diSkip.Exists)
     {
      files = diSkip.GetFiles("*", SearchOption.AllDirectories);
      foreach (FileInfo file in files)
       retVal = retVal - file.Length;
     }
    }
   }

   return retVal;
  }


  /// <summary>
  /// Counts top-level files only, unlike GetFileArray with includeSubFolders.
  /// </summary>
  private int GetFileCount(DirectoryInfo diCache, string FileFormat)
  {
   int iRetVal = 0;

   string sFileFormat = UpdateFileFormatForSearch(FileFormat);

   // Assumes the ver file is in the root of the cache
   iRetVal = diCache.GetFiles(sFileFormat).Length;

   return iRetVal;
  }

  private FileInfo[] GetFileArray(DirectoryInfo diCache, string FileFormat, bool includeSubFolders)
  {
   string sFileFormat = UpdateFileFormatForSearch(FileFormat);

   SearchOption eSearchOption = includeSubFolders ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;

   FileInfo[] fiRetVal = diCache.GetFiles(sFileFormat, eSearchOption);

   return fiRetVal;
  }

  /// <summary>
  /// Deletes with retries: a file that is already gone counts as success, and null gives false.
  /// After m_iLoopCounter failures, 500 ms apart, it logs and returns false.
  /// </summary>
  private bool DeleteFile(FileInfo fiFileToDelete)
  {
   bool bRetVal = false;

   // Create a temporary loop counter (to avoid infinate loops)
   int LoopCounter = m_iLoopCounter;

   if (fiFileToDelete == null)
    return false;

   bool bLoopAgain = true;
   while (bLoopAgain)
   {
    try
    {
     if (fiFileToDelete.Exists)
      fiFileToDelete.Delete();

     bLoopAgain = false;
     bRetVal = true;
    }
    catch (Exception ex)
    {
     LoopCounter--;
     if (LoopCounter == 0)
     {
      bLoopAgain = false;
      PostMessage("Could not delete file " + fiFileToDelete.Name + "...exiting.", "DeleteFile");
      PostMessage(ex);
     }
     else
     {
      System.Threading.Thread.Sleep(500);
      PostMessage("Could not delete file " + fiFileToDelete.Name + "...trying again.", "DeleteFile");
      PostMessage(ex);
     }
    }
   }

   return bRetVal;
  }

  /// <summary>
  /// A null, empty or "-1" version means any cache version is acceptable. Otherwise File.ver must
  /// equal "v2:", the prefix written by UpdateVersionFile, followed by FileVersion. For
  /// example, "v2:1.4" matches "1.4". Read errors are retried like the other file operations, and
  /// once retries run out DOES_NOT_EXIST is returned instead of INVALID.
  /// </summary>
  private AutoloaderCacheCode ValidateVersionFile(DirectoryInfo diPath, string FileVersion)
  {
   // Create a tempory loop counter so the loop is not infinite
   int LoopCounter = m_iLoopCounter;

   AutoloaderCacheCode eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;

   // Version does not matter
   if (FileVersion == null || FileVersion.Length == 0 || FileVersion == "-1")
    return AutoloaderCacheCode.VALID;

   eRetVal = AutoloaderCacheCode.REGENERATE;
   while (eRetVal == AutoloaderCacheCode.REGENERATE)
   {
    try
    {
     FileInfo fiVersionFile = new FileInfo(diPath.FullName + "//" + VERSION_FILE);
     if (fiVersionFile.Exists)
     {
      String VersionFileData = ReadTextFile(fiVersionFile);

      // The file content is compared as one whole string, so a trailing newline or space in
      // File.ver makes it INVALID.
      if (!string.IsNullOrEmpty(VersionFileData) && VersionFileData == VERSION_FILE_VERSION + FileVersion)
       eRetVal = AutoloaderCacheCode.VALID;
      else
       eRetVal = AutoloaderCacheCode.INVALID;
     }
     else
      eRetVal = AutoloaderCacheCode.INVALID;
    }
    catch (Exception ex)
    {
     LoopCounter--;
     if (LoopCounter == 0)
     {
      eRetVal = AutoloaderCacheCode.DOES_NOT_EXIST;
      PostMessage("Error reading version file...exiting.", "CheckVersionFile");
      PostMessage(ex);
     }
     else
     {
      System.Threading.Thread.Sleep(500);
      PostMessage("Error reading version file...trying again.", "CheckVersionFile");
      PostMessage(ex);
     }
    }
   }
   return eRetVal;
  }

  private bool WriteLockExists(string CachePath)
  {
   int NumberOfLocks = 0;
   return WriteLockExists(CachePath, ref NumberOfLocks);
  }

  /// <summary>
  /// Counts the top-level .wlk files after deleting any whose creation time is a day or more before
  /// now. For example, two locks, one of them two days old, leave NumberOfLocks at 1 and return
  /// true. A missing folder returns false and leaves NumberOfLocks as the caller set it.
  /// </summary>
  private bool WriteLockExists(string CachePath, ref int NumberOfLocks)
  {
   bool bRetVal = false;

   DirectoryInfo diCachePath = new DirectoryInfo(CachePath);
   if (!diCachePath.Exists)
    return false;

   FileInfo[] fiFiles = diCachePath.GetFiles("*" + WRITE_LOCK_EXT);
   NumberOfLocks = fiFiles.Length;
   if (NumberOfLocks > 0)
   {
    // Remove any locks that may be there from old failures.  They are manually removed in the event of a failure
    DateTime dtDateComparison = DateTime.Now.AddDays(-1);
    foreach (FileInfo fiLock in fiFiles)
    {
     if (fiLock.CreationTime <= dtDateComparison)
      DeleteFile(fiLock);
    }

    NumberOfLocks = diCachePath.GetFiles("*" + WRITE_LOCK_EXT).Length;
    if (NumberOfLocks > 0)
     bRetVal = true;
   }

   return bRetVal;
  }

  private bool CreateFile(string FileName, byte[] FileData)
  {
   return CreateFile(FileName, null, FileData);
  }

  private bool CreateFile(string FileName, string sFileData)
  {
   return CreateFile(FileName, sFileData, null);
  }

  /// <summary>
  /// Writes bytes when they are given, otherwise non-empty text, and creates the folder first; with
  /// neither, it writes nothing and still returns true. The loop runs while bLoopAgain is false,
  /// and setting it to true ends it. Exceptions are retried m_iLoopCounter times, 500 ms apart,
  /// before false is returned.
  /// </summary>
  private bool CreateFile(string FileName, string sFileData, byte[] FileData)
  {
   FileInfo fiFileToCreate = new FileInfo(FileName);
   int LoopCounter = m_iLoopCounter;
   bool bRetVal = false ;
   bool bLoopAgain = false;
   while (bLoopAgain == false)
   {
    try
    {
     if (!fiFileToCreate.Directory.Exists)
      fiFileToCreate.Directory.Create();

     if (FileData != null)
      File.WriteAllBytes(fiFileToCreate.FullName, FileData);
     else if (!string.IsNullOrEmpty(sFileData))
      File.WriteAllText(fiFileToCreate.FullName, sFileData);

     bRetVal = true;
     bLoopAgain = true;
    }
    catch (Exception ex)
    {
     LoopCounter--;
     if (LoopCounter == 0)
     {
      bLoopAgain = true;
      PostMessage("ERROR: Could not create file " + fiFileToCreate.Name + "...exiting.", "CreateFile");
      PostMessage(ex);
     }
     else
     {
      System.Threading.Thread.Sleep(500);
      PostMessage("Could not create file " + fiFileToCreate.Name + "...trying again.", "CreateFile");
      PostMessage(ex);
     }
    }
   }

   return bRetVal;
  }

  /// <summary>
  /// Reads the whole file through OpenText, which decodes it as UTF-8.
  /// </summary>
  private string ReadTextFile(FileInfo TextFile)
  {
   string sRetVal = string.Empty;
   using (StreamReader sr = TextFile.OpenText())
    sRetVal = sr.ReadToEnd();

   return sRetVal;
  }

  /// <summary>
  /// Read-lock counterpart of WriteLockExists, with the same one-day cleanup; its only caller uses
  /// it on folders already found to exist.
  /// </summary>
  private bool ReadLockExists(string CachePath)
  {
   bool bRetVal = false;

   DirectoryInfo diCachePath = new DirectoryInfo(CachePath);
   FileInfo[] fiFiles = diCachePath.GetFiles("*" + READ_LOCK_EXT);
   int NumberOfLocks = fiFiles.Length;
   if (NumberOfLocks > 0)
   {
    // Remove any locks that may be there from old failures.  They are manually removed in the event of a failure
    DateTime dtDateComparison = DateTime.Now.AddDays(-1);
    foreach (FileInfo fiLock in fiFiles)
    {
     if (fiLock.CreationTime <= dtDateComparison)
      DeleteFile(fiLock);
    }

    NumberOfLocks = diCachePath.GetFiles("*" + READ_LOCK_EXT).Length;
    if (NumberOfLocks > 0)
     bRetVal = true;
   }

   return bRetVal;
  }

        private void PostMessage(Exception e)
        {
            PostMessage(e.Message, e.Source, e.StackTrace);
        }

  private void PostMessage(string Message)
  {
   PostMessage(Message, string.Empty, string.Empty);
  }

  private void PostMessage(string Message, string Source)
  {
   PostMessage(Message, Source, string.Empty);
  }

  /// <summary>
  /// Logs only when a Log is set and logging is allowed, and swallows any exception from the log so
  /// that reporting never interrupts a cache operation.
  /// </summary>
  private void PostMessage(string Message, string Source, string StackTrace)
  {
      try
      {
          if (m_oLog != null && m_bAllowLogging)
          {
              m_oLog.PostMessage(Message, Source, StackTrace);
          }
      }
      catch
      {
      }
  }

  /// <summary>
  /// Number of attempts for each retrying operation; with 5, four 500 ms pauses fall between the
  /// attempts.
  /// </summary>
  int m_iLoopCounter = 5;
        bool m_bAllowLogging = true;
        #endregion
 }
}
