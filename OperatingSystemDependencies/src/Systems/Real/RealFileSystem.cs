/*
 * Implements IFileSystem with direct calls to the System.IO types File, Directory, Path and
 * FileInfo. No method catches exceptions, so failures from those calls reach the caller. Only
 * GetFileLastWriteTime and GetFileSize first check, through ExistsFile, that the file exists, and
 * they fall back to a default value when it does not.
 */
using System;
using OperatingSystemDependencies.Interfaces;
using System.IO;
using System.Text;
namespace OperatingSystemDependencies.Systems.Real
{
    internal class RealFileSystem : IFileSystem
    {
        #region Members of the IFileSystem interface
        /// <summary>
        /// Reads the current attributes and changes only the ReadOnly bit, so flags such as Hidden
        /// or Archive are kept.
        /// </summary>
        public void SetFileReadOnly(string fileFullName, bool value)
        {
            FileAttributes fileAttributes = File.GetAttributes(fileFullName);
            fileAttributes = (value) ? fileAttributes | FileAttributes.ReadOnly : 
                                       fileAttributes & ~FileAttributes.ReadOnly;
            File.SetAttributes(fileFullName, fileAttributes);
        }

        public bool IsReadOnlyFile(string fileFullName)
        {
            bool isReadOnlyFile = false;
            FileAttributes fileAttributes = File.GetAttributes(fileFullName);
            // Masks out the ReadOnly flag; other attributes on the file do not affect the result.
            if ((fileAttributes & FileAttributes.ReadOnly) != 0)
            {
                isReadOnlyFile = true;
            }
            return isReadOnlyFile;
        }

        /// <summary>
        /// Reads the whole file into one array sized from the stream length; the using block closes
        /// the stream even if the read throws.
        /// </summary>
        public byte[] LoadBinaryFile(string fileFullName)
        {
            byte[] buffer = null;
            FileStream fileStream = File.OpenRead(fileFullName);
            using (fileStream)
            {
                int numberOfBytes = (int)fileStream.Length;
                buffer = new byte[numberOfBytes];
                fileStream.Read(buffer, 0, numberOfBytes);
            }
            return buffer;
        }

        public void SaveBinaryFile(string fileFullName, byte[] fileContent)
        {
            // Null content is rejected before File.Create runs, so an existing file is not
            // truncated by the failed call.
            if (fileContent == null)
            {
                throw new ArgumentNullException("fileContent");
            }
            // File.Create creates or overwrites the file, and the finally block closes it even
            // when the write fails.
            FileStream fileStream = File.Create(fileFullName);
            try
            {
                fileStream.Write(fileContent, 0, fileContent.Length);
            }
            finally
            {
                fileStream.Dispose();
            }
        }

        /// <summary>
        /// Without an explicit encoding, File.ReadAllText detects a byte order mark and otherwise
        /// reads the file as UTF-8.
        /// </summary>
        public string LoadTextFile(string fileFullName)
        {
            string fileContent = File.ReadAllText(fileFullName);
            return fileContent;
        }

        public string LoadTextFile(string fileFullName, Encoding encoding)
        {
            string fileContent = File.ReadAllText(fileFullName, encoding);
            return fileContent;
        }

        public void SaveTextFile(string fileFullName, string fileContent, Encoding encoding)
        {
            // Replaces any existing file with the text, written in the given encoding.
            File.WriteAllText(fileFullName, fileContent, encoding);
        }

        public void CopyFile(string sourceFileFullName, string destinationFileFullName, bool overwrite)
        {
            // With overwrite false, an existing destination makes File.Copy throw an IOException.
            File.Copy(sourceFileFullName, destinationFileFullName, overwrite);
        }

        public DateTime GetFileLastWriteTime(string path)
        {
            // A missing file yields DateTime.MinValue instead of an exception; the time read from
            // FileInfo is in local time.
            DateTime lastWriteTimeDateAndTime = DateTime.MinValue;
            bool fileExists = ExistsFile(path);
            if (fileExists)
            {
                FileInfo fileInfo = new FileInfo(path);
                lastWriteTimeDateAndTime = fileInfo.LastWriteTime;
            }
            return lastWriteTimeDateAndTime;
        }

        public long GetFileSize(string path)
        {
            // A missing file yields 0, the same as an empty file, so the size alone cannot tell
            // the two apart.
            long fileSize = 0;
            bool fileExists = ExistsFile(path);
            if (fileExists)
            {
                FileInfo fileInfo = new FileInfo(path);
                fileSize = fileInfo.Length;
            }
            return fileSize;
        }

        public void CreateDirectory(string path)
        {
            Directory.CreateDirectory(path);
        }

        public string TempPath
        {
            get
            {
                // Path.GetTempPath returns the path with a trailing separator.
                return Path.GetTempPath();
            }
        }

        /// <summary>
        /// Lists only the files directly in path, not those in subdirectories, and each result
        /// starts with the given path.
        /// </summary>
        public string[] GetFilesFromPath(string path)
        {
            return Directory.GetFiles(path);
        }

        public string[] GetFilesFromPath(string path, string searchPattern)
        {
            return Directory.GetFiles(path, searchPattern);
        }

        public string[] GetDirectoriesFromPath(string path)
        {
            return Directory.GetDirectories(path);
        }

        public string[] GetDirectoriesFromPath(string path, string searchPattern)
        {
            return Directory.GetDirectories(path, searchPattern);
        }

        public bool ExistsFile(string path)
        {
            return File.Exists(path);
        }

        public bool ExistsDirectory(string path)
        {
            return Directory.Exists(path);
        }

        public void DeleteFile(string path)
        {
            File.Delete(path);
        }

        public void DeleteDirectory(string path)
        {
            Directory.Delete(path, recursive: true);
            //The recursive switch must be "true": 
            //The current directory could contain items, denying to delete it.
        }
        #endregion
    }//End of class RealFileSystem
}//End of namespace OperatingSystemDependencies.Systems.Real
