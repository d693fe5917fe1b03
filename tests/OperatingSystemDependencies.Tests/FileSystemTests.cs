/*
 * Exercises the real file system behind IFileSystem in a scratch folder under the temp path. It
 * covers missing-file defaults, text and binary round trips, copying, recursive directory deletion
 * and toggling the read-only attribute. xUnit builds a new instance for each test, so every test
 * gets its own folder from the constructor, and Dispose removes it afterwards.
 */
using System;
using System.IO;
using System.Text;
using OperatingSystemDependencies.Interfaces;
using OperatingSystemDependencies.Systems.Real;
using Xunit;
namespace OperatingSystemDependencies.Tests
{
    public class FileSystemTests : IDisposable
    {
        private readonly IFileSystem fileSystem = new RealOperatingSystem().FileSystem;
        private readonly string folder;

        public FileSystemTests()
        {
            // The GUID in N format (32 hex digits, no dashes) keeps concurrent or leftover runs
            // from sharing a folder.
            folder = Path.Combine(fileSystem.TempPath, "OsDepTests" + Guid.NewGuid().ToString("N"));
            fileSystem.CreateDirectory(folder);
        }

        public void Dispose()
        {
            // Guards against the folder being gone already, so Dispose does not fail on a missing
            // directory.
            if (fileSystem.ExistsDirectory(folder))
            {
                fileSystem.DeleteDirectory(folder);
            }
        }

        [Fact]
        public void MissingFileHasMinValueTimeAndZeroSize()
        {
            string missing = Path.Combine(folder, "missing.txt");
            // A missing file is reported with sentinel values rather than an exception:
            // DateTime.MinValue for the time and 0 for the size.
            Assert.Equal(DateTime.MinValue, fileSystem.GetFileLastWriteTime(missing));
            Assert.Equal(0, fileSystem.GetFileSize(missing));
        }

        [Fact]
        public void FilesRoundTripThroughTheDisk()
        {
            string text = Path.Combine(folder, "a.txt");
            string binary = Path.Combine(folder, "a.bin");
            string copy = Path.Combine(folder, "b.bin");
            // The CRLF and the non-ASCII letters check that saving and loading as UTF-8 keeps both
            // line endings and characters unchanged.
            fileSystem.SaveTextFile(text, "Grüße\r\nline", Encoding.UTF8);
            fileSystem.SaveBinaryFile(binary, new byte[] { 0, 1, 255 });
            // overwrite: false is enough here because b.bin does not exist yet in the fresh
            // folder.
            fileSystem.CopyFile(binary, copy, overwrite: false);

            Assert.Equal("Grüße\r\nline", fileSystem.LoadTextFile(text, Encoding.UTF8));
            Assert.Equal(new byte[] { 0, 1, 255 }, fileSystem.LoadBinaryFile(copy));
            Assert.Equal(3, fileSystem.GetFileSize(copy));
            Assert.NotEqual(DateTime.MinValue, fileSystem.GetFileLastWriteTime(copy));
            // The *.bin pattern matches a.bin and b.bin but not a.txt, which gives the count of
            // two.
            Assert.Equal(2, fileSystem.GetFilesFromPath(folder, "*.bin").Length);
        }

        [Fact]
        public void DeleteDirectoryRemovesEverythingInside()
        {
            string inner = Path.Combine(folder, "sub", "deeper");
            fileSystem.CreateDirectory(inner);
            fileSystem.SaveTextFile(Path.Combine(inner, "a.txt"), "a", Encoding.UTF8);

            // sub still holds deeper and a file, so the call has to remove contents recursively,
            // not just an empty directory.
            fileSystem.DeleteDirectory(Path.Combine(folder, "sub"));

            Assert.False(fileSystem.ExistsDirectory(Path.Combine(folder, "sub")));
        }

        [Fact]
        public void ReadOnlyBitIsToggledApartFromOtherAttributes()
        {
            // A dot file is hidden under Mono, so it carries a second attribute.
            string file = Path.Combine(folder, ".hidden");
            fileSystem.SaveTextFile(file, "a", Encoding.UTF8);

            fileSystem.SetFileReadOnly(file, true);
            Assert.True(fileSystem.IsReadOnlyFile(file));
            // Comparing the full attribute set shows that Hidden survives setting ReadOnly, and
            // after clearing only Hidden remains, so the setter changes that one bit alone.
            Assert.Equal(FileAttributes.ReadOnly | FileAttributes.Hidden, File.GetAttributes(file));

            fileSystem.SetFileReadOnly(file, false);
            Assert.False(fileSystem.IsReadOnlyFile(file));
            Assert.Equal(FileAttributes.Hidden, File.GetAttributes(file));
        }
    }
}
