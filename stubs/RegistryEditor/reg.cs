// Stand-in for Windows' reg.exe, which is not here, over Mono's registry (Microsoft.Win32.Registry keeps
// its keys as files). Used to set up the stand-in host: add, delete and query, on HKLM and HKCU.
//   reg add KEY [/v NAME] [/t REG_SZ|REG_DWORD] [/d DATA] [/f]
//   reg delete KEY [/v NAME] [/f]
//   reg query KEY [/v NAME]
using System;
using Microsoft.Win32;

/// <summary>
/// Splits KEY into hive and path, reads the options, then adds, deletes or queries; any failure
/// prints to standard error and exits with 1.
/// </summary>
static class Reg
{
    static int Main(string[] args)
    {
        if (args.Length < 2) return Fail("ERROR: Invalid syntax.");
        string name = null, type = "REG_SZ", data = "";
        // /f is never read, so nothing asks before overwriting or deleting, unlike reg.exe, which
        // prompts when /f is left out.
        for (int i = 2; i < args.Length; i++)
        {
            string option = args[i].ToUpperInvariant();
            if (option == "/V" && i + 1 < args.Length) name = args[++i];
            else if (option == "/VE") name = "";
            else if (option == "/T" && i + 1 < args.Length) type = args[++i].ToUpperInvariant();
            else if (option == "/D" && i + 1 < args.Length) data = args[++i];
        }
        int slash = args[1].IndexOf('\\');
        string hive = (slash < 0 ? args[1] : args[1].Substring(0, slash)).ToUpperInvariant();
        string path = slash < 0 ? "" : args[1].Substring(slash + 1);
        RegistryKey root = hive == "HKLM" || hive == "HKEY_LOCAL_MACHINE" ? Registry.LocalMachine
            : hive == "HKCU" || hive == "HKEY_CURRENT_USER" ? Registry.CurrentUser : null;
        if (root == null) return Fail("ERROR: Invalid key name.");

        switch (args[0].ToLowerInvariant())
        {
            case "add":
                using (RegistryKey key = root.CreateSubKey(path))
                {
                    if (name != null)
                    {
                        if (type == "REG_DWORD") key.SetValue(name, int.Parse(data), RegistryValueKind.DWord);
                        else key.SetValue(name, data);
                    }
                }
                break;
            case "delete":
                if (name == null)
                {
                    if (root.OpenSubKey(path) == null) return Fail("ERROR: The system was unable to find the specified registry key or value.");
                    root.DeleteSubKeyTree(path);
                }
                else
                {
                    using (RegistryKey key = root.OpenSubKey(path, true))
                    {
                        if (key == null || key.GetValue(name) == null) return Fail("ERROR: The system was unable to find the specified registry key or value.");
                        key.DeleteValue(name);
                    }
                }
                break;
            case "query":
                using (RegistryKey key = root.OpenSubKey(path))
                {
                    if (key == null || (name != null && key.GetValue(name) == null)) return Fail("ERROR: The system was unable to find the specified registry key or value.");
                    Console.WriteLine(args[1]);
                    foreach (string value in name == null ? key.GetValueNames() : new[] { name })
                        Console.WriteLine("    " + value + "    " + key.GetValueKind(value) + "    " + key.GetValue(value));
                    if (name == null)
                        foreach (string sub in key.GetSubKeyNames()) Console.WriteLine(args[1] + "\\" + sub);
                }
                break;
            default:
                return Fail("ERROR: Invalid syntax.");
        }
        Console.WriteLine("The operation completed successfully.");
        return 0;
    }

    static int Fail(string message)
    {
        Console.Error.WriteLine(message);
        return 1;
    }
}
