using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace AFConnectPC
{
    public class AFCFileItem : IEnumerable<object>, IEnumerable, IDisposable
    {
        // This enumerator allows the consumer to get file data in 
        // discrete chunks for network transmission.
        // The full file buffer will always contain maximum sized chunks
        // except for the last portion, which is alloc'ed as a 
        // smaller block
        public class AFCFileEnum : IEnumerator<object>, IDisposable, IEnumerator
        {
            /// <summary>
            /// Every chunk but the last is exactly this size, for example a 150000 byte file yields
            /// chunks of 65536, 65536 and 18928 bytes.
            /// </summary>
            private const int ChunkMaxSize = 65536; // 64K

            private byte[] m_bufferFull;
            private byte[] m_tmpSmallerBuffer;
            private bool m_doUseFullBuffer;

            private System.IO.FileStream m_fileStream;

            private AFCFileItem m_parent;

            // Note: we only use this for total debugging counting
            private ulong m_debugBytePos;
            private ulong m_debugByteTotal;

            public AFCFileEnum(AFCFileItem parent)
            {
                try
                {
                m_fileStream = new System.IO.FileStream(parent.FullPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read);

                m_parent = parent;
                m_bufferFull = new byte[ChunkMaxSize];
                m_doUseFullBuffer = true;
                m_debugBytePos = 0;
                m_debugByteTotal = (ulong)(m_fileStream.Length);
                }
                catch (Exception ex)
                {
                    Console.Error.WriteLine("Exception trying to initialize AFCFileEnum for file reading");
                    Kayak.Extensions.WriteException(Console.Error, ex);
                    // A file that cannot be opened fails the answer instead of being sent as empty.
                    throw;
                }
            }

            public void Dispose()
            {
                m_bufferFull = null;
                m_tmpSmallerBuffer = null;
                if (m_fileStream != null)
                {
                    m_fileStream.Dispose();
                    m_fileStream = null;
                }
            }

            public Object Current
            {
                get
                {
                    // A full chunk returns the shared buffer itself, which the next MoveNext
                    // overwrites, so consumers must use or copy each chunk before advancing.
                    if (m_doUseFullBuffer)
                        return m_bufferFull;
                    else
                        return m_tmpSmallerBuffer;
                }
            }
            

            public bool MoveNext()
            {
                try
                {
                    int nrRead = m_fileStream.Read(m_bufferFull, 0, ChunkMaxSize);
                    if (nrRead >= 0)
                        m_debugBytePos += (ulong)nrRead;

                    if (nrRead == 0)
                        return false;

                    // A short read gets its own exact-length array so that the consumer can send
                    // buffer.Length bytes without a separate count.
                    if (nrRead < ChunkMaxSize)
                    {
                        // Alloc a smaller buffer and copy into it
                        m_tmpSmallerBuffer = new byte[nrRead];
                        Array.Copy(m_bufferFull, m_tmpSmallerBuffer, nrRead);
                        m_doUseFullBuffer = false;
                    }
                    else
                        m_doUseFullBuffer = true;

                    return true;
                }
                catch (Exception ex)
                {
                    Kayak.Extensions.WriteException(Console.Error, ex);
                    // A read error fails the answer instead of ending it as if the file were
                    // complete; the stream stays open until Dispose.
                    throw;
                }

            }

            public void Reset()
            {
                // Seeking back to the start lets the same enumerator send the file again.
                if (m_fileStream.Position != 0)
                    m_fileStream.Seek(0, System.IO.SeekOrigin.Begin);

                m_doUseFullBuffer = true;
                
            }
        }

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        static extern int SystemParametersInfo(
            int uAction, int uParam, string lpvParam, int fuWinIni);

        static AFCFileItem g_rootDir;
        static AFCFileItem g_wallpaper;

        
        static List<AFCFileItem> g_iconImages;

        private string m_fullPath;
        private string m_rootFullPath;
        private string[] m_pathComponents;
        private string m_fileName;

        // Do an update when we request info and it has not been checked this day
        // and this will set it to the current day any time a check is done
        private DateTime m_lastCheckTime;

        // Data for known items
        // These are null if this path is not a directory
        private System.IO.DirectoryInfo m_directoryInfo;
        private System.IO.FileInfo[] m_directoryFileInfos;
        private System.IO.DirectoryInfo[] m_directoryDirInfos;
        
        private System.IO.FileInfo m_fileInfo;

        private bool m_isDirInfoRequested; // True if this is a recursive dir crawl and we want to retrieve all the dir contents

        private AFCFileItem m_parent; // Not used in serialization... in Persistence.cs
        private List<AFCFileItem> m_dirContents; // Has no info until requested
                                                 // Not used in serialization... in Persistence.cs

        private static string GetCurrentWallpaper()
        {
            // There are several methods of getting the desktop wallpaper in Win7... here
            // we rely on this reg value, which should be an absolute path
            Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Control Panel\\Desktop", false);
            // OpenSubKey returns null if the key is absent, which would make this line throw.
            object wallpaperValue = key.GetValue(@"WallPaper");
            String currentWallpaperPath = (wallpaperValue != null) ? wallpaperValue.ToString() : null;
            key.Close();

            // An empty value or a registry path that no longer exists falls back to the per-user
            // transcoded wallpaper copy; null is returned if neither file exists.
            if ((currentWallpaperPath == null) || (currentWallpaperPath.Length == 0) || !System.IO.File.Exists(currentWallpaperPath ))
            {
                // Try the transcoded desktop wallpaper...
                String homeDirPath = System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);

                currentWallpaperPath = String.Format("{0}\\AppData\\Roaming\\Microsoft\\Windows\\Themes\\TranscodedWallpaper.jpg", homeDirPath);

                if ((currentWallpaperPath == null) || (currentWallpaperPath.Length == 0) || !System.IO.File.Exists(currentWallpaperPath))
                {
                    currentWallpaperPath = null;
                }

            }

            return currentWallpaperPath;
           
        }

        // We recurse into sub objects when this is a directory!
        private AFCFileItem FindPath(string[] pathComps)
        {
            // Only reached when a caller passes an empty array, since the recursion below stops
            // when one component is left.
            if (pathComps.Length == 0)
            {
                Console.Error.WriteLine("AFCFileItem.FindPath() error at point {0}, no components remaining",m_fullPath);
                // No components remain. This should not happen
                return null;
            }

            string firstComp = pathComps[0];

            // Refresh directory info if needed; the lookup needs the directory's contents
            m_isDirInfoRequested = true;
            RecheckFileInfoIfNeeded();

            if (!IsDirectory)
            {
                // If we have recursed to a file and we are not yet done, return null
                return null;
            }

            // Find first pathcomp as child
            foreach (AFCFileItem dirItem in m_dirContents)
            {
                // Names are compared with ordinal case-sensitive equality, so a path must match
                // the on-disk casing even though Windows names are case-insensitive.
                if (dirItem.Filename == firstComp)
                {
                    // Child was found:
                    if (pathComps.Length == 1)
                    {
                        // We are done if this is the end of the path
                        return dirItem;
                    }

                    // Else recurse as long as we have more path components left
                    string[] leftoverComps = new string[pathComps.Length - 1];
                    Array.Copy(pathComps, 1, leftoverComps, 0, leftoverComps.Length);
                    // Each level copies the remaining components, so a path of depth n costs n
                    // array copies and n directory rechecks.
                    return dirItem.FindPath(leftoverComps);
                }
                
            }

            // Subitem was not found...
            return null;
        }
        
        public static AFCFileItem GetItemByPath(string path)
        {
            // Shortcut
            if (path == "/")
                return GetRoot();

            // Empty segments are dropped by components, so "/a//b/" resolves the same as "/a/b".
            string[] pathComps = components(path);
            return GetRoot().FindPath(pathComps);
        }
        
        // This is a singleton.
        // It will always be the same object so it is ok for it to have no member variables
        // that are mutable (for valid by just being on the iphone mutliple times)!!!!!!!!
        public static AFCFileItem GetRoot()
        {
            // The Root directory is set in the app settings, mapped to a file somewhere
            // on the computer.
            // Initialize this object if the global root object has not been set.
            if (g_rootDir == null)
            {
                // Get the file pointing to the actual directory you want to root at
                string rootDirPath = AFConnectPC.Properties.Settings.Default.RootDir;

                // If it has not been set, revert to the Home directory in Windows (which is
                // a bit weird.
                if ((rootDirPath == null) || (rootDirPath.Length == 0))
                {
                    // An unset or empty RootDir setting falls back to the user's profile folder.
                    rootDirPath = System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                }

                // Initialize the global root object, which sets 
                g_rootDir = new AFCFileItem(rootDirPath);
            }

            return g_rootDir;
        }

        public static void ResetRoot()
        {
            // Get the file pointing to the actual directory you want to root at
            string rootDirPath = AFConnectPC.Properties.Settings.Default.RootDir;

            // If it has not been set, revert to the Home directory in Windows (which is
            // a bit weird.
            if ((rootDirPath == null) || (rootDirPath.Length == 0))
            {
                rootDirPath = System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
            }

            // Initialize the global root object, which sets 
            g_rootDir = new AFCFileItem(rootDirPath);
        }

        public static AFCFileItem GetDesktopBG()
        {
            if (g_wallpaper == null)
            {
                string wallpaperPath = GetCurrentWallpaper();

                if (wallpaperPath != null)
                {
                    // A missing wallpaper leaves g_wallpaper null, so the registry is read again
                    // on the next call.
                    g_wallpaper = new AFCFileItem(wallpaperPath);
                }
                
            }

            return g_wallpaper;
        }

        
        
        // Convert the path from the Windows absolute value to a path
        // that is relative to the directory that iTunes thinks is the root
        private string convertPathRootToUnix(string path)
        {
            // The path must begin with the root path, for example root "C:\Users\me" and
            // "C:\Users\me\Docs\a.txt" gives "/Docs/a.txt".
            string rootRelative = path.Substring(m_rootFullPath.Length);
            string backSlashReplace = rootRelative.Replace('\\', '/');

            if (backSlashReplace.Length == 0)
                return "/";

            if (backSlashReplace[0] == '/')
                return backSlashReplace;

            return String.Format(@"/{0}", backSlashReplace);
        }
        private string convertPathRootToUriUnix(string path)
        {
            return Uri.EscapeDataString(convertPathRootToUnix(path));
        }

        // Given a path relative to what iTunes thinks is the root (and with unix path characters),
        // make it into an actual platform specific absolute path
        private string convertPathUnixToRoot(string path)
        {
            // Both "" and "/" map to the root folder itself.
            if (path.Length <= 1)
                return m_rootFullPath;


            string backSlashReplace = path.Replace('/', '\\');
            
            // A leading separator is kept as the joining backslash, so "/Docs/a" and "Docs/a" both
            // become root + "\Docs\a".
            if (backSlashReplace[0] == '\\')
                return String.Format("{0}{1}", m_rootFullPath, backSlashReplace);

            return String.Format(@"{0}\{1}", m_rootFullPath, backSlashReplace);
        }

        


        // Recheck the cached file info if it hasn't been already since the last 
        // actual calendar day. This should be done lazily since it is a bit awkward
        // and relatively time-consumptive to change a lot all at once
        private void RecheckFileInfoIfNeeded(bool deepCheck)
        {
            bool needsUpdate = false;
            DateTime currentTimeUTC = DateTime.UtcNow;
            
            // We have now switched this to a one-minute scale instead of
            // a one-day scale, for faster updating.
            DateTime updateLimit = currentTimeUTC + new TimeSpan(0, 1, 0);

            // Because updateLimit is one minute in the future and m_lastCheckTime is set to a date
            // at midnight, this test is true on every call, so every property access rescans; the
            // else branch is reached only if m_lastCheckTime lies beyond the current time plus one
            // minute.
            if (m_lastCheckTime < updateLimit)
            {
                // The last check was on a previous daytime, so we do need to do a check/update
                needsUpdate = true;
            }
            else
            {
                // We did an update since midnight, but if the file timestamps since that update are
                // newer than the update itself we still will do the update.
                DateTime lastWriteTime = System.IO.File.GetLastWriteTimeUtc(m_fullPath);
                if (lastWriteTime > m_lastCheckTime)
                    needsUpdate = true;
            }

            // Should we do a recheck of the file info cached here?
            if (needsUpdate)
            {
                try
                {

                
                    // This data is always safe to call regardless of the item type
                    m_fileInfo = new System.IO.FileInfo(this.FullPath);

                    // Extra data should only be gotten for Directories
                    if (m_isDirInfoRequested && ((m_fileInfo.Attributes & System.IO.FileAttributes.Directory) > 0))
                    {
                        
                        
                        m_directoryInfo = new System.IO.DirectoryInfo(this.FullPath);
                        System.IO.FileAttributes dirAtrb = m_directoryInfo.Attributes;

                        // Don't include system directories
                        if ((dirAtrb & System.IO.FileAttributes.System) > 0)
                        {
                            // Don't do anything more with this sys dir
                            return;
                        }
                        m_directoryFileInfos = m_directoryInfo.GetFiles();
                        m_directoryDirInfos = m_directoryInfo.GetDirectories();

                        // Now update the child items we have in our cached list...
                        // Since we are checking the file system's info anyway, move the update stuff here
                        List<System.IO.FileInfo> filesToBeAdded = new List<System.IO.FileInfo>();
                        List<System.IO.DirectoryInfo> dirsToBeAdded = new List<System.IO.DirectoryInfo>();
                        List<AFCFileItem> childrenToBeRemoved = new List<AFCFileItem>();

                        // Find sub directories in the file system not scanned by us, and mark them to be added
                        // to our list of child contents.
                        foreach (System.IO.DirectoryInfo dirInfo in m_directoryDirInfos)
                        {
                            bool foundItem = false;
                            foreach (AFCFileItem child in m_dirContents)
                            {
                                // A child matches only when both its name and its directory flag
                                // agree, so a file replaced by a folder of the same name is
                                // removed and re-added as a new item. Reading child.IsDirectory
                                // itself triggers a recheck on that child.
                                if ((child.Filename == dirInfo.Name) && (child.IsDirectory == ((dirInfo.Attributes & System.IO.FileAttributes.Directory) > 0)))
                                {
                                    foundItem = true;
                                    break;
                                }
                            }

                            if (!foundItem)
                                dirsToBeAdded.Add(dirInfo);
                            
                        }

                        // Find files in the file system not scanned by us, and mark them to be added
                        // to our list of child contents.
                        foreach (System.IO.FileInfo fileInfo in m_directoryFileInfos)
                        {
                            bool foundItem = false;
                            foreach (AFCFileItem child in m_dirContents)
                            {
                                if ((child.Filename == fileInfo.Name) && (child.IsDirectory == ((fileInfo.Attributes & System.IO.FileAttributes.Directory) > 0)))
                                {
                                    foundItem = true;
                                    break;
                                }
                            }

                            if (!foundItem)
                                filesToBeAdded.Add(fileInfo);
                        }

                        // Find children we scanned in the past that we can no longer locate in the
                        // file system.. mark them to be removed from the children list.
                        // Note that AFConnect must rescan the parent directories of these items to correctly
                        // update the child items of directories after deletion
                        foreach (AFCFileItem child in m_dirContents)
                        {

                            bool foundItem = false;
                            // Check for dir items...
                            foreach (System.IO.DirectoryInfo dirInfo in m_directoryDirInfos)
                            {
                                if ((child.Filename == dirInfo.Name) && (child.IsDirectory == ((dirInfo.Attributes & System.IO.FileAttributes.Directory) > 0)))
                                {
                                    // Found!
                                    foundItem = true;
                                    break;
                                }
                            }

                            // Check for file items if we didn't find it in the
                            // directory data above....
                            if (!foundItem)
                            {
                                foreach (System.IO.FileInfo fileInfo in m_directoryFileInfos)
                                {
                                    if ((child.Filename == fileInfo.Name) && (child.IsDirectory == ((fileInfo.Attributes & System.IO.FileAttributes.Directory) > 0)))
                                    {
                                        foundItem = true;
                                        break;
                                    }
                                }
                            }

                            // Items not found on disk are collected first and removed afterwards,
                            // because removing from m_dirContents while enumerating it would
                            // throw.
                            if (!foundItem)
                                childrenToBeRemoved.Add(child);

                        }
                        

                        // Now perform actual updates...
                        // First perform removals
                        foreach (AFCFileItem child in childrenToBeRemoved)
                        {
                            m_dirContents.Remove(child);
                        }

                        AFCFileItem afileitem;

                        // Then perform dir additions
                        foreach (System.IO.DirectoryInfo dirinfo in dirsToBeAdded)
                        {
                            // Hidden entries are never added, but they still count as found in the
                            // passes above, so they are never removed either and no duplicates
                            // build up.
                            if ((dirinfo.Attributes & System.IO.FileAttributes.Hidden) == 0)
                            {
                                afileitem = new AFCFileItem(dirinfo.FullName, this);
                                m_dirContents.Add(afileitem);
                            }
                        }

                        // Then perform file additions
                        foreach (System.IO.FileInfo fileinfo in filesToBeAdded)
                        {
                            if ((fileinfo.Attributes & System.IO.FileAttributes.Hidden) == 0)
                            {
                                afileitem = new AFCFileItem(fileinfo.FullName, this);
                                m_dirContents.Add(afileitem);
                            }
                        }

                        // Update child items as necessary...
                        if (deepCheck)
                        {
                            foreach (AFCFileItem afcDirItem in m_dirContents)
                            {
                                afcDirItem.RecheckFileInfoIfNeeded(true);
                            }
                        }

                    }
                    else
                    {
                        // Ok to do this if when none of the child directories or pugins cared to iterated this
                        m_directoryInfo = null;
                        m_directoryFileInfos = null;
                        m_directoryDirInfos = null;
                    }


                }
                catch (Exception ex)
                {
                    // Some error was encountered here...
                    m_directoryInfo = null;
                    m_directoryFileInfos = null;
                    m_directoryDirInfos = null;

                 
                    Console.Error.WriteLine("Got an exception trying to get directory info");

                    Kayak.Extensions.WriteException(Console.Error, ex);
                    

                }

                // Record that we have checked things today.
                m_lastCheckTime = currentTimeUTC.Date;

            }

            
        }

        private void RecheckFileInfoIfNeeded()
        {
            RecheckFileInfoIfNeeded(false);
        }


        /****************************************
         * iTunes property querying follows:
         ***************************************/
        public string FullPath
        {
            get
            {
                // This is the full path of the file
                return m_fullPath;
            }
        }

        public string RelativeUnixPath
        {
            get
                {
                // hack to make directory queries work better in iTunes
                    string rootRelative = m_fullPath.Substring(m_rootFullPath.Length);
                    // The root item maps to "/"; other items get a leading slash whether or not
                    // the remainder started with a backslash.
                    if (rootRelative.Length == 0)
                        return "/";
                    string backSlashReplace = rootRelative.Replace('\\', '/');
                    if (backSlashReplace[0] == '/')
                        return backSlashReplace;

                    return String.Format(@"/{0}", backSlashReplace);
                }
        }

        public string Filename
        {
            get
            {
                // This is the last component of the path
                string filename = (m_pathComponents.Length > 0) ? m_pathComponents[m_pathComponents.Length - 1] : "";
                return filename;
                
            }
        }


        // For 64bit since we're not bit only smaller devices
        public long FileSize
        {
            get
            {
                // Don't cache this value this time
                // But it doesn't hurt to make sure that our data is valid...
                RecheckFileInfoIfNeeded();

                // If this is a directory, the size is 0... else it is the file size
                if ((m_fileInfo.Attributes & System.IO.FileAttributes.Directory) > 0)
                    return 0;

                return m_fileInfo.Length;
            }
            
        }

        public long DriveAvailableSpace
        {
            get
            {
                try
                {
                    // For drives, this gets the drive letter...
                    // But this code will break if this is not a windows path!
                    string driveName = m_fullPath.Substring(0, 1);

                    // Find the drive this file or directory is on...
                    System.IO.DriveInfo driveInfo = new System.IO.DriveInfo(driveName);

                    return driveInfo.AvailableFreeSpace;
                }
                catch (Exception ex)
                {
                    Kayak.Extensions.WriteException(Console.Error, ex);
                    return 0;
                }

            }

        }

        public long DriveUsedSpace
        {
            get
            {
                try
                {
                    // For drives, this gets the drive letter...
                    // But this code will break if this is not a windows path!
                    string driveName = m_fullPath.Substring(0, 1);

                    // Find the drive this file or directory is on...
                    System.IO.DriveInfo driveInfo = new System.IO.DriveInfo(driveName);

                    // Used space is derived as total minus free space available to the current
                    // user, so with disk quotas it can be larger than the real used space.
                    return driveInfo.TotalSize - driveInfo.AvailableFreeSpace;
                }
                catch (Exception ex)
                {
                    Kayak.Extensions.WriteException(Console.Error, ex);
                    return 0;
                }

            }

        }

        public DateTime LastAccessed
        {
            get
            {
                // Don't cache this value this time
                // But it doesn't hurt to make sure that our data is valid...
                RecheckFileInfoIfNeeded();

                return m_fileInfo.LastAccessTimeUtc;
            }
        }

        public DateTime LastModified
        {
            get
            {
                // Don't cache this value this time
                // But it doesn't hurt to make sure that our data is valid...
                RecheckFileInfoIfNeeded();

                return m_fileInfo.LastWriteTimeUtc;
            }
        }

        public DateTime CreationDate
        {
            get
            {
                // Don't cache this value this time
                // But it doesn't hurt to make sure that our data is valid...
                RecheckFileInfoIfNeeded();

                return m_fileInfo.CreationTimeUtc;
            }
        }

        public bool IsDirectory
        {
            get
            {
                // Don't cache this value this time
                // But it doesn't hurt to make sure that our data is valid...
                RecheckFileInfoIfNeeded();

                return (m_fileInfo.Attributes & System.IO.FileAttributes.Directory) > 0;
            }
        }

        public String ContentType
        {
            get
            {
                // Don't cache this value this time
                // But it doesn't hurt to make sure that our data is valid...
                RecheckFileInfoIfNeeded();

                // This is probably not the needed way to get iphone Content-Type data but it
                // may do for now.
                if ((m_fileInfo.Attributes & System.IO.FileAttributes.Directory) > 0)
                    return "httpd/unix-directory";
                else
                    return "application/octet-stream";
            }
        }


        // Icon property, for use with certain display needs in devices
        public AFCFileItem Icon
        {
            get
            {
                
                try
                {
                    return AFCIconManager.IconItemForFileItem(this);
                }
                catch (Exception e)
                {
                    // Any failure building the icon is logged and yields null, so callers must
                    // accept items without an icon.
                    Console.Error.WriteLine("Got an exception loading Win32 Wrappers. {0}", e.ToString());
                    return null;

                }
            }
        }

        public AFCFileItem[] Children
        {
            get
            {
                // Only get dir infos when we are doing recursive dir check...
                // Else need to recheck stuff here
                m_isDirInfoRequested = true;

                RecheckFileInfoIfNeeded();

                // A copy of the list is returned, so callers can iterate it while later rechecks
                // add or remove children.
                return m_dirContents.ToArray();
            }


        }

        // Helper route instead of std::vector<std::wstring>
        public static string[] components(string path)
        {
            // Both slash kinds separate components, so Windows and device-style paths split the
            // same way.
            if (path.Length == 0)
                return new string[0];

            // Split into path components
            return path.Split(new char[] { '/', '\\' }, StringSplitOptions.RemoveEmptyEntries);
        }

        public AFCFileItem(string fullPath) : this(fullPath, null)
        {
        }

        public AFCFileItem(string fullPath, AFCFileItem parent)
        {
            m_fullPath = fullPath;
            m_parent = parent;

            // An item with no parent is treated as a root: its own path becomes the base for every
            // relative path below it.
            if (m_parent == null)
                m_rootFullPath = m_fullPath;
            else
            {
                m_rootFullPath = parent.m_rootFullPath;
            }

            m_dirContents = new List<AFCFileItem>();

            m_isDirInfoRequested = false;
                
            m_pathComponents = components(fullPath);
            
            if (m_pathComponents.Length > 0)
                m_fileName = m_pathComponents[m_pathComponents.Length - 1];
            

            // Initialize the lastcheck time to at least a day ago so that we can be sure the storage is
            // valid when the current time comes around again        
            m_lastCheckTime = DateTime.UtcNow - new TimeSpan(1, 0, 0, 0);
        }

        public void Dispose()
        {
            // After Dispose m_dirContents is null, so any later recheck or Children call on this
            // item throws.
            m_dirContents.Clear();
            m_dirContents = null;
        }

        
        // (IEnumerable interface)
        IEnumerator IEnumerable.GetEnumerator()
        {
            // Each enumeration opens its own file stream, which stays open until the enumerator is
            // disposed.
            return new AFCFileEnum(this);
        }

        public IEnumerator<object> GetEnumerator()
        {
            return new AFCFileEnum(this);
        }
    }

}
