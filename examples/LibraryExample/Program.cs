using System;
using System.IO;
using System.Text;
using CalsaFen.HostExtensibility.Abstractions;
using CalsaFen.HostExtensibility.Implementations;
using OperatingSystemDependencies.Interfaces;
using OperatingSystemDependencies.Systems.Real;
using VBClassicExtensibility;
namespace LibraryExample
{
    // Gets the real operating system, hands it to a VBA editor host and uses it through the host.
    internal static class Program
    {
        private static void Main()
        {
            IOperatingSystem operatingSystem = new RealOperatingSystem();
            IAddInHost host = HostFactory.Create(operatingSystem, new VBE(), new AddIn());
            IFileSystem fileSystem = host.OperatingSystem.FileSystem;

            Console.WriteLine("Runtime directory: " + host.OperatingSystem.NetRuntimeDirectory);
            Console.WriteLine("Code page: " + host.OperatingSystem.CodePage);

            string file = Path.Combine(fileSystem.TempPath, "LibraryExample.txt");
            fileSystem.SaveTextFile(file, "Hello from " + host.GetType().Name, Encoding.UTF8);
            Console.WriteLine("Read back " + fileSystem.GetFileSize(file) + " bytes: " + fileSystem.LoadTextFile(file, Encoding.UTF8));
            fileSystem.DeleteFile(file);
        }
    }//End of class Program
}//End of namespace LibraryExample
