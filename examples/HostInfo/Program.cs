// Prints the Windows edition, the host's version and database path, and the last backup as MDW
// reads it from the backup log it finds.
using System;
using GetProductInfo;

namespace HostInfo
{
    /// <summary>
    /// Creates one MDW and prints what it reads, in order: the version, the database path and the
    /// name of the backup log first. Only when that log was found does it go on to each detail of
    /// the last backup, the backup file name with the date taken from it, and the log's lines.
    /// </summary>
    static class Program
    {
        static void Main()
        {
            Console.WriteLine("Windows edition: " + VistaSystemInfo.GetProductType());

            MDW.MDW host = new MDW.MDW();
            Console.WriteLine("Version: " + host.Version());
            Console.WriteLine("Database: " + host.MDDbPath);
            Console.WriteLine("Backup log: " + host.backupLogName + (host.backupLogFileFound ? "" : " (not found)"));
            // Every last-backup reader below runs only after this check has confirmed the log
            // exists.
            if (!host.backupLogFileFound) return;

            Console.WriteLine("Last backup: " + host.LastBackupDate());
            Console.WriteLine("Started: " + host.LastBackupStartTime() + ", ended: " + host.LastBackupEndTime() + ", took " + host.LastBackupDuration());
            Console.WriteLine("Successful: " + host.LastBackupSuccessful() + " (" + host.LastBackupSuccessfulText() + ")");
            Console.WriteLine("Size: " + host.LastBackupSize());
            Console.WriteLine("Destination: " + host.LastBackupDestination() + " (file " + host.LastBackupFilename() + ")");
            Console.WriteLine("User: " + host.LastBackupUser());
            Console.WriteLine("Errors: " + host.LastBackupErrorDescription());
            Console.WriteLine("Backup DLL version: " + host.LastBackupDLLVersion());
            Console.WriteLine("Compressed: " + host.CompressedBackup() + ", forced uncompressed: " + host.ForcedUncompressedBackup());
            // DateFromBackupFileName gets the very name BackupFileName returned, so both halves of
            // this line describe one file.
            Console.WriteLine("Today's backup file: " + host.BackupFileName() + " (date " + host.DateFromBackupFileName(host.BackupFileName()) + ")");
            Console.WriteLine("Log:");
            foreach (string line in host.BackupLog())
            {
                // Null entries of BackupLog are skipped rather than printed as blank lines.
                if (line != null) Console.WriteLine("  " + line);
            }
        }
    }
}
