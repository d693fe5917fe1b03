/*
 * Abstracts the file and directory operations the program needs, so callers can use an IFileSystem
 * instead of System.IO directly; RealFileSystem supplies the version backed by System.IO. Paths
 * are passed as full strings throughout.
 */
using System;
using System.Text;
namespace OperatingSystemDependencies.Interfaces
{
    public interface IFileSystem
    {
        void SetFileReadOnly(string fileFullName, bool value);
        bool IsReadOnlyFile(string fileFullName);

        byte[] LoadBinaryFile(string fileFullName);
        void SaveBinaryFile(string fileFullName, byte[] fileContent);
        string LoadTextFile(string fileFullName);
        string LoadTextFile(string fileFullName, Encoding encoding);
        void SaveTextFile(string fileFullName, string fileContent, Encoding encoding);
        void CopyFile(string sourceFileFullName, string destinationFileFullName, bool overwrite);

        /// <summary>
        /// In RealFileSystem a missing file yields DateTime.MinValue here, and GetFileSize returns
        /// 0, instead of throwing an exception.
        /// </summary>
        DateTime GetFileLastWriteTime(string path);
        long GetFileSize(string path);

        void CreateDirectory(string path);
        string TempPath { get; }
        string[] GetFilesFromPath(string path);
        string[] GetFilesFromPath(string path, string searchPattern);
        string[] GetDirectoriesFromPath(string path);
        string[] GetDirectoriesFromPath(string path, string searchPattern);
        bool ExistsFile(string path);
        bool ExistsDirectory(string path);
        void DeleteFile(string path);
        void DeleteDirectory(string path);
    }//End of interface IFileSystem
}//End of namespace OperatingSystemDependencies.Interfaces
