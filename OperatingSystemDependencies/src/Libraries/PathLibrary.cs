/*
 * Small path helpers over System.IO.Path that assume backslash separators.
 */
using System;
using System.IO;
using System.Security;
using System.Security.AccessControl;
using System.Security.Principal;
namespace OperatingSystemDependencies.Libraries
{
    internal static class PathLibrary
    {
        /// <summary>
        /// Forces exactly one backslash at the join before calling Path.Combine: "C:\a" and "\b"
        /// become "C:\a\" and "b", giving "C:\a\b". Both arguments must be non-null, since EndsWith
        /// and StartsWith are called on them.
        /// </summary>
        internal static string CombinePaths(string path1, string path2)
        {
            if (!path1.EndsWith(@"\", StringComparison.OrdinalIgnoreCase))
            {
                path1 += @"\";
            }
            if (path2.StartsWith(@"\", StringComparison.OrdinalIgnoreCase))
            {
                path2 = path2.Substring(1);
            }
            return Path.Combine(path1, path2);
        }

        internal static string GetFileNameFromPath(string path)
        {
            return Path.GetFileName(path);
        }

        internal static string GetDirectoryNameFromPath(string path)
        {
            return Path.GetDirectoryName(path);
        }

        internal static string GetFileNameWithoutExtension(string path)
        {
            return Path.GetFileNameWithoutExtension(path);
        }
        /// <summary>
        /// Cuts at the last backslash, so "C:\a\b" gives "C:\a"; a path with no backslash, or with
        /// one only at index 0, gives an empty string.
        /// </summary>
        internal static string GetParentDirectory(string path)
        {
            return StringLibrary.GetStringBeforeLastOccurrenceOfString(path, @"\",
                                                    ReturnExpressionIfDelimiterNotFound.No);
        }

        internal static string AddBackslash(string folderFullName)
        {
            string modifiedFolderFullName = folderFullName;
            // A null input becomes a lone backslash, since concatenating null with a string yields
            // just that string.
            if (modifiedFolderFullName == null || 
                !modifiedFolderFullName.EndsWith(@"\", StringComparison.Ordinal))
            {
                modifiedFolderFullName += @"\";
            }
            return modifiedFolderFullName;
        }
    }//End of static class PathLibrary
}//End of namespace OperatingSystemDependencies.Libraries
