/*
 * Implements IRegistry over Microsoft.Win32.Registry for the current user, local machine and
 * classes root hives. Most operations map the hive through GetRegistryKeyFromRegistryHive and then
 * open or create the subkey. The hive roots are shared static keys and are left open. SetValue
 * writes booleans as the strings "1" and "0", and GetValue turns them back into bool, so the two
 * must stay in step.
 */
using System;
using OperatingSystemDependencies.Interfaces;
using Microsoft.Win32;
using System.Globalization;
using System.Security;
namespace OperatingSystemDependencies.Systems.Real
{
    internal class RealRegistry : IRegistry
    {
        /// <summary>
        /// SetValue stores true as this string, and GetValue reads only this exact string as true.
        /// </summary>
        private const string VALUE_NUMERIC_TRUE = "1";
        private const string VALUE_NUMERIC_FALSE = "0";
        #region Members of the IRegistry interface
        public T GetValue<T>(RegistryHive registryHive, string fullSubkeyName, string valueName, T defaultValue)
        {
            RegistryKey registryHiveKey;
            RegistryKey registryKey = null;
            // defaultValue is returned untouched for an empty subkey name, an unmapped hive or a
            // missing subkey.
            T value = defaultValue;
            if (!string.IsNullOrEmpty(fullSubkeyName))
            {
                try
                {
                    registryHiveKey = GetRegistryKeyFromRegistryHive(registryHive);
                    if (registryHiveKey != null)
                    {
                        registryKey = registryHiveKey.OpenSubKey(fullSubkeyName, writable: false);
                        if (registryKey != null)
                        {
                            // A missing value also yields defaultValue, which passes through
                            // RegistryKey.GetValue and is then converted like a stored value.
                            object keyValue = registryKey.GetValue(valueName, defaultValue);
                            // Bools stored as text or numbers are normalized here: the string "1"
                            // or a DWORD 1 gives true, and anything else, such as "true", gives
                            // false.
                            if (typeof(T) == typeof(bool) && !(keyValue is bool))
                            {
                                keyValue = (keyValue.ToString() == VALUE_NUMERIC_TRUE) ? true : false;
                            }
                            // Converts with the invariant culture, so a stored string "42" becomes
                            // 42 for T int; a value that cannot be converted throws, and the
                            // finally block still closes the key.
                            value = (T)Convert.ChangeType(keyValue, typeof(T), CultureInfo.InvariantCulture);
                        }
                    }
                }
                finally
                {
                    registryKey?.Close();
                }
            }
            return value;
        }

        public void SetValue<T>(RegistryHive registryHive, string fullSubkeyName, string valueName, T value)
        {
            RegistryKey registryHiveKey;
            RegistryKey registryKey = null;
            if (!string.IsNullOrEmpty(fullSubkeyName))
            {
                registryHiveKey = GetRegistryKeyFromRegistryHive(registryHive);
                if (registryHiveKey != null)
                {
                    try
                    {
                        // CreateSubKey opens the subkey for writing and creates any missing part
                        // of the path.
                        registryKey = registryHiveKey.CreateSubKey(fullSubkeyName);
                        if (registryKey != null)
                        {
                            object objectValue = null;
                            if (typeof(T) == typeof(bool))
                            {
                                // Bool values are written as the strings "1" or "0" so that
                                // GetValue's text check turns them back into bool.
                                objectValue = Convert.ToBoolean(value, CultureInfo.InvariantCulture) ? VALUE_NUMERIC_TRUE : VALUE_NUMERIC_FALSE;
                            }
                            else
                            {
                                objectValue = value;
                            }
                            // Other values are stored as given, and RegistryKey.SetValue picks the
                            // registry kind from the .NET type, for example a DWORD for an int and
                            // a string value for a string.
                            registryKey.SetValue(valueName, objectValue);
                        }
                    }
                    finally
                    {
                        registryKey?.Close();
                    }
                }
            }
        }

        public void DeleteValue(RegistryHive registryHive, string fullSubkeyName, string valueName)
        {
            RegistryKey registryHiveKey;
            RegistryKey registryKey = null;
            try
            {
                registryHiveKey = GetRegistryKeyFromRegistryHive(registryHive);
                if (registryHiveKey != null)
                {
                    // Opened writable because deleting a value needs write access; a missing
                    // subkey or an unmapped hive makes the call do nothing.
                    registryKey = registryHiveKey.OpenSubKey(fullSubkeyName, writable: true);
                    if (registryKey != null)
                    {
                        registryKey.DeleteValue(valueName);
                    }
                }
            }
            finally
            {
                registryKey?.Close();
            }
        }

        public void CreateSubkey(RegistryHive registryHive, string fullSubkeyName)
        {
            RegistryKey registryHiveKey = GetRegistryKeyFromRegistryHive(registryHive);
            if (registryHiveKey != null)
            {
                // Creates the whole path if needed and closes the returned key at once, since only
                // its existence matters.
                RegistryKey registryKey = registryHiveKey.CreateSubKey(fullSubkeyName);
                registryKey?.Close();
            }
        }

        public bool ExistsSubkey(RegistryHive registryHive, string fullSubkeyName)
        {
            bool subrkeyExists = false;
            RegistryKey registryHiveKey;
            RegistryKey registryKey = null;
            registryHiveKey = GetRegistryKeyFromRegistryHive(registryHive);
            if (registryHiveKey != null)
            {
                // Any exception while opening, such as missing access rights, is swallowed and
                // reported as false.
                try
                {
                    registryKey = registryHiveKey.OpenSubKey(fullSubkeyName, writable: false);
                    if (registryKey != null)
                    {
                        subrkeyExists = true;
                    }
                }
                catch
                {
                    //Do nothing
                }
                finally
                {
                    registryKey?.Close();
                }
            }
            return subrkeyExists;
        }

        public void DeleteSubkey(RegistryHive registryHive, string fullSubkeyName)
        {
            RegistryKey registryHiveKey = GetRegistryKeyFromRegistryHive(registryHive);
            if (registryHiveKey != null)
            {
                // Removes the subkey together with everything below it.
                registryHiveKey.DeleteSubKeyTree(fullSubkeyName);
            }
        }

        public string[] GetSubkeys(RegistryHive registryHive, string fullSubkeyName)
        {
            // The result is never null: a missing subkey, an unmapped hive or a security exception
            // all end in an empty array.
            string[] subkeys = null;
            RegistryKey registryHiveKey = GetRegistryKeyFromRegistryHive(registryHive);
            if (registryHiveKey != null)
            {
                try
                {
                    RegistryKey registryKey = registryHiveKey.OpenSubKey(fullSubkeyName, writable: false);
                    if (registryKey != null)
                    {
                        subkeys = registryKey.GetSubKeyNames();
                    }
                }
                //Sometimes a security exception might be thrown when using the variant "HKEY_CURRENT_USER"
                catch (System.Security.SecurityException)
                {
                    //Do nothing
                }
            }
            if (subkeys == null)
            {
                subkeys = new string[0];
            }
            return subkeys;
        }
        #endregion
        #region Auxiliary methods
        /// <summary>
        /// Maps only ClassesRoot, CurrentUser and LocalMachine to their static root keys. Every
        /// other hive gives null, which makes callers return their default, false or an empty
        /// array, or do nothing.
        /// </summary>
        private static RegistryKey GetRegistryKeyFromRegistryHive(RegistryHive registryHive)
        {
            RegistryKey registryKey = null;
            switch (registryHive)
            {
                case RegistryHive.ClassesRoot:
                    registryKey = Microsoft.Win32.Registry.ClassesRoot;
                    break;
                case RegistryHive.CurrentConfig:
                    break;
                case RegistryHive.CurrentUser:
                    registryKey = Microsoft.Win32.Registry.CurrentUser;
                    break;
                case RegistryHive.DynData:
                    break;
                case RegistryHive.LocalMachine:
                    registryKey = Microsoft.Win32.Registry.LocalMachine;
                    break;
                case RegistryHive.PerformanceData:
                    break;
                case RegistryHive.Users:
                    break;
                default:
                    break;
            }
            return registryKey;
        }
        #endregion
    }//End of class RealRegistry
}//End of namespace OperatingSystemDependencies.Systems.Real
