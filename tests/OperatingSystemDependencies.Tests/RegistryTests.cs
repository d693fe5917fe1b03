/*
 * Tests the real registry wrapper under CurrentUser with a key path made unique per test instance,
 * which Dispose deletes if it still exists. They cover how booleans are stored and read back,
 * subkey listing and tree deletion, defaults for missing values, and a hive other than CurrentUser
 * ignoring writes and reading as empty.
 */
using System;
using Microsoft.Win32;
using OperatingSystemDependencies.Interfaces;
using OperatingSystemDependencies.Systems.Real;
using Xunit;
namespace OperatingSystemDependencies.Tests
{
    // Mono keeps its own file-based registry, so the real calls run off Windows too.
    public class RegistryTests : IDisposable
    {
        private readonly IRegistry registry = new RealOperatingSystem().Registry;
        /// <summary>
        /// The GUID suffix keeps each test's key apart from other runs and from real settings under
        /// Software.
        /// </summary>
        private readonly string key = @"Software\OsDepTests" + Guid.NewGuid().ToString("N");

        public void Dispose()
        {
            if (registry.ExistsSubkey(RegistryHive.CurrentUser, key))
            {
                registry.DeleteSubkey(RegistryHive.CurrentUser, key);
            }
        }

        [Theory]
        [InlineData(true, "1")]
        [InlineData(false, "0")]
        public void BooleansAreStoredAsOneAndZero(bool value, string stored)
        {
            registry.SetValue(RegistryHive.CurrentUser, key, "Flag", value);
            // With a string default the stored text comes back as "1" or "0". With a bool default
            // it is converted back, and because that default is !value, a match proves the stored
            // value was read.
            Assert.Equal(stored, registry.GetValue(RegistryHive.CurrentUser, key, "Flag", ""));
            Assert.Equal(value, registry.GetValue(RegistryHive.CurrentUser, key, "Flag", !value));
        }

        [Fact]
        public void SubkeysAreListedAndDeletedAsATree()
        {
            registry.CreateSubkey(RegistryHive.CurrentUser, key + @"\child\grandchild");
            // CreateSubkey made the intermediate child key too, but only direct children are
            // listed, so grandchild is absent.
            Assert.Equal(new[] { "child" }, registry.GetSubkeys(RegistryHive.CurrentUser, key));

            registry.DeleteSubkey(RegistryHive.CurrentUser, key);

            Assert.False(registry.ExistsSubkey(RegistryHive.CurrentUser, key));
            Assert.Empty(registry.GetSubkeys(RegistryHive.CurrentUser, key));
            // Once the key is gone, reads fall back to the supplied default, here 7.
            Assert.Equal(7, registry.GetValue(RegistryHive.CurrentUser, key, "Missing", 7));
        }

        [Theory]
        [InlineData(RegistryHive.Users)]
        public void OtherHivesActAsEmpty(RegistryHive hive)
        {
            // Users stands for the other hives. The asserts below show that creating a key and
            // setting a value there leave nothing behind.
            registry.CreateSubkey(hive, key);
            registry.SetValue(hive, key, "Name", "value");

            Assert.False(registry.ExistsSubkey(hive, key));
            Assert.Equal("default", registry.GetValue(hive, key, "Name", "default"));
            Assert.Empty(registry.GetSubkeys(hive, key));
        }
    }
}
