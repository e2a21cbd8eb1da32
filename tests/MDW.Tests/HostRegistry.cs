/*
 * Sets up each test's host in the shared LocalMachine hive and a fresh temporary folder, and
 * removes both in Dispose. The constructor writes either the version 3 path key or the version 2
 * mdwpath value, each pointing at that folder.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace MDW.Tests
{
    // Lays out the host's registry and folders for one test; the tests run with MONO_REGISTRY_PATH
    // pointing at a registry of their own.
    public sealed class HostRegistry : IDisposable
    {
        public const string HcnKey = "Software\\Health Communication Network";
        public const string V2Key = "Software\\Medical Director for Windows";
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "mdw-tests-" + Guid.NewGuid().ToString("N"));

        public HostRegistry(bool v3)
        {
            Directory.CreateDirectory(Folder);
            Environment.SetEnvironmentVariable("ProgramFiles", Folder);
            // Both host keys are cleared first so nothing from another test remains; passing false
            // stops a missing key from throwing.
            Registry.LocalMachine.DeleteSubKeyTree(HcnKey, false);
            Registry.LocalMachine.DeleteSubKeyTree(V2Key, false);
            if (v3)
            {
                Set(HcnKey + "\\Medical Director\\path", "executable", Folder);
                Environment.SetEnvironmentVariable("SystemDrive", Folder);
            }
            else
            {
                Set(V2Key + "\\Path", "mdwpath", Folder);
            }
        }

        public void Set(string key, string name, object value)
        {
            // CreateSubKey also creates any missing parent keys and opens an existing key for
            // writing.
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(key)) k.SetValue(name, value);
        }

        public void Dispose()
        {
            Registry.LocalMachine.DeleteSubKeyTree(HcnKey, false);
            Registry.LocalMachine.DeleteSubKeyTree(V2Key, false);
            Directory.Delete(Folder, true);
        }
    }
}
