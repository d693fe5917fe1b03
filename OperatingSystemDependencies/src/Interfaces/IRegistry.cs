/*
 * Abstracts registry access by hive and full subkey path, covering typed values and subkeys.
 */
using Microsoft.Win32;
namespace OperatingSystemDependencies.Interfaces
{
    public interface IRegistry
    {
        /// <summary>
        /// In RealRegistry, defaultValue comes back when the hive is not mapped or the subkey or
        /// value is missing, and bools are stored as "1" or "0".
        /// </summary>
        T GetValue<T>(RegistryHive registryHive, string fullSubkeyName, string valueName, T defaultValue);
        void SetValue<T>(RegistryHive registryHive, string fullSubkeyName, string valueName, T value);
        void DeleteValue(RegistryHive registryHive, string fullSubkeyName, string valueName);

        void CreateSubkey(RegistryHive registryHive, string fullSubkeyName);
        bool ExistsSubkey(RegistryHive registryHive, string fullSubkeyName);
        void DeleteSubkey(RegistryHive registryHive, string fullSubkeyName);
       
        string[] GetSubkeys(RegistryHive registryHive, string fullSubkeyName);
    }//End of interface IRegistry
}//End of namespace OperatingSystemDependencies.Interfaces
