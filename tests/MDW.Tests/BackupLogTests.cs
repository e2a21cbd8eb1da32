/*
 * Checks how MDW reads the last backup from two kinds of log: a version 2 Backup.log split into
 * BACKUP and RESTORE sections, and a version 3 HcnBackupLog of timestamped lines. Each test lays
 * out the host with HostRegistry, writes the log, and only then constructs MDW and asserts what it
 * reads back.
 */
using System;
using System.IO;
using Xunit;

namespace MDW.Tests
{
    public class BackupLogTests
    {
        [Fact]
        public void Version2LogIsReadFromTheDatabaseFolderLastBackupOnly()
        {
            using (HostRegistry host = new HostRegistry(false))
            {
                // Two BACKUP sections and a later RESTORE: every expected value comes from the
                // second BACKUP section, so neither the failed first backup nor the RESTORE date
                // may be picked up.
                File.WriteAllLines(Path.Combine(host.Folder, "Backup.log"), new[]
                {
                    "BACKUP ************************************************************",
                    "Failed",
                    "Backup Date: 1/12/2026 10:00:00 PM",
                    "BACKUP ************************************************************",
                    "Successful",
                    "Backup Date: 15/12/2026 11:00:00 PM",
                    "Medical Director User Name: Dr Admin",
                    "Destination File: /backups/MD Backup 2026-12-15.zip",
                    "Medical Director Data Size: 123456 bytes",
                    "Compression: TRUE",
                    "Backup DLL Version: 2.1.0",
                    "PROGRESS",
                    "No errors reported",
                    "RESTORE ************************************************************",
                    "Backup Date: 16/12/2026 01:00:00 AM",
                });
                MDW mdw = new MDW();

                Assert.Equal(Path.Combine(host.Folder, "Backup.log"), mdw.backupLogName);
                // The date is read day first: 15/12/2026 11:00:00 PM must give 15 December at
                // 23:00.
                Assert.Equal(new DateTime(2026, 12, 15, 23, 0, 0), mdw.LastBackupDate());
                Assert.True(mdw.LastBackupSuccessful());
                Assert.Equal("Successful", mdw.LastBackupSuccessfulText());
                Assert.Equal(123456, mdw.LastBackupSize());
                Assert.Equal("/backups/MD Backup 2026-12-15.zip", mdw.LastBackupDestination());
                Assert.Equal("MD Backup 2026-12-15.zip", mdw.LastBackupFilename());
                Assert.Equal("Dr Admin", mdw.LastBackupUser());
                Assert.Equal("No errors reported", mdw.LastBackupErrorDescription());
                Assert.Equal("2.1.0", mdw.LastBackupDLLVersion());
                Assert.True(mdw.CompressedBackup());
                Assert.False(mdw.ForcedUncompressedBackup());
            }
        }

        [Fact]
        public void Version3LogIsTheHcnLogOnTheSystemDrive()
        {
            using (HostRegistry host = new HostRegistry(true))
            {
                string zip = Path.Combine(host.Folder, "123_FULL_20261215_00of01.zip");
                File.WriteAllBytes(zip, new byte[2048]);
                // The log goes under the folder HostRegistry(true) set as SystemDrive; it has no
                // size line, so the 2048 bytes written to the zip are what LastBackupSize must
                // report.
                File.WriteAllLines(host.Folder + "\\HcnBackupLog.txt", new[]
                {
                    Line("14/12/2026 11:00:00 PM", "===== Starting Backup ====="),
                    Line("14/12/2026 11:01:00 PM", "Error: the destination is full"),
                    Line("15/12/2026 11:00:00 PM", "===== Starting Backup ====="),
                    Line("15/12/2026 11:00:05 PM", "Backing up database HCN"),
                    Line("15/12/2026 11:05:00 PM", "Backup File can be found in " + zip),
                    Line("15/12/2026 11:05:01 PM", "===== Backup completed successfully ====="),
                });
                MDW mdw = new MDW();

                Assert.True(mdw.backupLogFileFound);
                Assert.Equal(new DateTime(2026, 12, 15, 23, 0, 0), mdw.LastBackupDate());
                // The duration runs from the last start, 23:00:00, to its completion line,
                // 23:05:01: 5 minutes 1 second, or 301 seconds, with the 14/12 start ignored.
                Assert.Equal(TimeSpan.FromSeconds(301), mdw.LastBackupDuration());
                Assert.Equal("Backup completed successfully", mdw.LastBackupSuccessfulText());
                Assert.Equal(zip, mdw.LastBackupDestination());
                Assert.Equal(2048, mdw.LastBackupSize());
                // The Error line belongs to the earlier backup on 14/12, so it must not be
                // reported for this one.
                Assert.Equal("No Errors detected", mdw.LastBackupErrorDescription());
                Assert.Equal("20261215", mdw.DateFromBackupFileName(Path.GetFileName(zip)));

                // A backup still running, or one that failed, has no completion line.
                File.AppendAllLines(host.Folder + "\\HcnBackupLog.txt", new[] { Line("16/12/2026 11:00:00 PM", "===== Starting Backup =====") });
                Assert.Equal("", new MDW().LastBackupSuccessfulText());

                // From 3.8 the log is HcnBackupLog.log, 3.10 included.
                Assert.EndsWith("HcnBackupLog.log", new MDW { OverrideVersionNumber = "3.10" }.backupLogName);
            }
        }

        private static string Line(string time, string message)
        {
            // Pads time and level to 37 characters so every message starts at the same column: a
            // 22-character time plus "  INFO" is 28, padded with 9 spaces.
            return (time + "  INFO").PadRight(37) + message;
        }
    }
}
