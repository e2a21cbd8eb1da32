using System;
using System.Linq;
using System.Diagnostics;
using System.Configuration;
using Microsoft.VisualBasic;
using CynorenComputing.ApplicationForms;
using Microsoft.Win32;
using Microsoft.VisualBasic.CompilerServices;
using System.IO;

namespace MDW
{
	public class MDW
	{
        private string m_Path;
        private string m_overrideVersionNumber;


        private string[] LogLines;     // Stores all 30 lines of the backup log
        private bool m_logLoaded;          // Identifies if the backup log has been loaded
        private int loglineStartPosition; // Used to identify the position of the First character in the backup log, The Date is what is expected, Setup one character before the date
        public MDW()
        {
            LogLines = new string[31];     // Initialize log line array to 31 lines
            m_logLoaded = false;          // Log has not been loaded yet
            loglineStartPosition = 0;      // Log has not yet been read
        }

        public bool backupLogFileFound
        {
            get
            {
                return File.Exists(backupLogName);
            }
        }

        public string backupLogName
        {
            get
            {
                string SystemRoot;
                pcOSVersion osC = new pcOSVersion();

                SystemRoot = Environment.GetEnvironmentVariable("SystemDrive");
                if (isV3Installed() == true)
                {
                    // Check to see if we are running HCN 3.8 plus
                    string[] majorMinor = (Version() + ".0").Split('.');
                    if (new System.Version(Conversions.ToInteger(majorMinor[0]), Conversions.ToInteger(majorMinor[1])) >= new System.Version(3, 8))
                    {
                        loglineStartPosition = 6;
                        if (osC.isRunningOnVista() == true)
                        {
                            return Path.Combine(SystemRoot + "\\Users\\Public\\Documents\\HCN", "HcnBackupLog.log");
                        }
                        else
                        {
                            return System.IO.Path.Combine(SystemRoot + "\\Documents and Settings\\All Users\\Documents\\HCN", "HcnBackupLog.log");
                        }
                    }
                    else
                    {
                        return System.IO.Path.Combine((SystemRoot + "\\"), "HcnBackupLog.txt");
                    }
                }
                else
                {
                    if (MDDbPath == null)
                    {
                        return "Backup.log";
                    }
                    else
                    {
                        return Path.Combine(MDDbPath, "Backup.log");
                    }
                }
            }
        }

        public string exeName
        {
            get
            {
                // Check to see if Version 3 is installed or not
                if (isV3Installed() == true)
                {
                    return "MDW3.exe";
                }
                else
                {
                    return "mdw2.exe";
                }
            }
        }

        public string OverrideVersionNumber
        {
            get
            {
                return m_overrideVersionNumber;
            }
            set
            {
                m_overrideVersionNumber = value;
            }
        }
        public string MDDbPath
        {
            get
            {
                // Unless one was assigned, locate the Database location either from the registry or by querying the location via SQL
                if (m_Path == null)
                {
                    locateMDwDB();
                }
                return m_Path;
            }
            set
            {
                m_Path = value;
            }
        }
        #region "Class Methods"

        // Returns the current backup log as an array of lines
        public string[] BackupLog()
        {
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            return LogLines;      // Return the array to the calling module
        }

        public string BackupFileName()
        {
            // Check to see if Version 3 is installed or not
            if (isV3Installed() == true)
            {
                return "*_FULL_" + Strings.Format(DateTime.Now, "yyyyMMdd") + "*.zip";
            }
            else
            {
                return "MD Backup " + Strings.Format(DateTime.Now, "yyyy-MM-dd") + ".zip";
            }
        }
        public string DateFromBackupFileName(string backupFileName)
        {
            // Check to see if Version 3 is installed or not
            if (isV3Installed() == true)
            {
                // Backup Files are formatted as :
                //   Serial Number + "_FULL_" + (Today)yyyyMMdd + "_" + Sequence Number(starting at 00) + "of" + Total number of Backup Files +".zip"
                return backupFileName.Substring(backupFileName.IndexOf("_FULL_")+6, 8);
            }
            else
            {
                return "To Be";
            }
        }
        
        public string BackupFileNameWithoutDate()
        {
            // Check to see if Version 3 is installed or not
            if (isV3Installed() == true)
            {
                return "*_FULL_" + "*.zip";
            }
            else
            {
                return "MD Backup *.zip";
            }
        }

        // Returns the current Version Number of the MDW Application
        public string Version()
        {
            string sVersion = "";

            // if the version number has not been overridden, determine the version of this install of MD
            if (m_overrideVersionNumber == null)
            {
                // Check to see if Version 3 is installed or not
                if (isV3Installed() == true)
                {
                    if (File.Exists(Path.Combine(exePath(), exeName)))
                    {
                        FileVersionInfo oVersion = FileVersionInfo.GetVersionInfo(Path.Combine(exePath(), exeName));
                        sVersion = oVersion.FileVersion;
                    }
                    else
                    {
                        sVersion = "0.0";
                    }
                }
                else
                {
                    object versionSetting = sVersion;
                    GetMDwSetting("", "Version", ref versionSetting);
                    sVersion = Conversions.ToString(versionSetting) ?? "";
                }
                return sVersion;
            }
            else
            {
                return m_overrideVersionNumber;
            }
        }
        
        // Returns the Major Version number of the MDW Application as a string
        public string MajorVersion()
        {
            // As one could be upgraded to a version of MD running 10 as a major version number, account for 2 characters
            //   this also fixes the problem of HCN 2.72e being found in the registry
            if (Version().Length > 1)
            {
                return Version().Substring(0,1);
            }
            else
            {
                return Version().Substring(0);
            }
        }

        // Returns the Minor Version number of the MDW Application as a string
        public string MinorVersion()
        {
            if (Version().Length >= 3)
            {
                return (Version().Substring(2, 1));
            }
            else
            {
                return "0";
            }
        }

        // Returns the Major Version number And Minor version number of the MDW Application as a string   ("3.2")
        public string MajorMinorVersion()
        {
            if (Version().Length >= 3)
            {
                return Version().Substring(0,3);
            }
            else
            {
                return Version();
            }
        }
        public string exePath()
        {
            string exePath = "";
            object exePathSetting = exePath;
            GetMDwSetting("path", "executable", ref exePathSetting);
            exePath = Conversions.ToString(exePathSetting);
            return exePath;
        }
        
        // Retrieve a Setting from the Medical Director entry in the Registry
        public void GetHCNSetting(string subKey, string valueName, ref object valueSetting)
        {
            try
            {
                RegistryKey objectFound;

                // Check to see if Version 3 is installed or not
                if (isV3Installed() == true)
                {
                    // open the key with read-only permission
                    objectFound = Registry.LocalMachine.OpenSubKey("Software\\Health Communication Network\\" + subKey);
                }
                else
                {
                    // open the key with read-only permission
                    objectFound = Registry.LocalMachine.OpenSubKey("Software\\Medical Director for Windows\\" + subKey);
                }
                if (objectFound == null)
                {
                    if (!CreateApplicationKey(subKey, valueName))
                    {
                        Information.Err().Raise(2006, "Get application setting", "Unable to retrieve setting - " + valueName, null, null);
                        return;
                    }
                }
                else
                {
                    object value = objectFound.GetValue(valueName);
                    objectFound.Close();
                    if (Operators.ConditionalCompareObjectEqual(value, "", false))
                    {
                        valueSetting = null;
                    }
                    else
                    {
                        valueSetting = value;
                    }
                }
            }
            catch (Exception ex)
            {
                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex);
                Information.Err().Raise(2003, "Get application setting", "Unable to get application setting - " + valueName, null, null);
            }
        }

        // Retrieve a Setting from the Medical Director entry in the Registry
        public void GetMDwSetting(string subKey, string valueName, ref object valueSetting)
        {
            try
            {
                RegistryKey objectFound;

                // Check to see if Version 3 is installed or not
                if (isV3Installed() == true)
                {
                    // open the key with read-only permission
                    objectFound = Registry.LocalMachine.OpenSubKey("Software\\Health Communication Network\\Medical Director\\" + subKey);
                }
                else
                {
                    // open the key with read-only permission
                    objectFound = Registry.LocalMachine.OpenSubKey("Software\\Medical Director for Windows\\" + subKey);
                }
                if (objectFound == null)
                {
                    if (!CreateApplicationKey(subKey, valueName))
                    {
                        Information.Err().Raise(2006, "Get application setting", "Unable to retrieve setting - " + valueName, null, null);
                        return;
                    }
                }
                else
                {
                    object value = objectFound.GetValue(valueName);
                    objectFound.Close();
                    if (Operators.ConditionalCompareObjectEqual(value, "", false))
                    {
                        valueSetting = null;
                    }
                    else
                    {
                        valueSetting = value;
                    }
                }
            }
            catch (Exception ex)
            {
                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex);
                Information.Err().Raise(2003, "Get application setting", "Unable to get application setting - " + valueName, null, null);
            }
        }

        // Returns True if Version 3 of Medical Director is installed, False if it is not
        public bool isV3Installed()
        {
            RegistryKey objectFound;
            string tempVersionNumber = "";

            // if the version number has not been overridden, check for the existence of the MD entry in the registry
            if (m_overrideVersionNumber == null)
            {
                // open the key with read-only permission
                objectFound = Registry.LocalMachine.OpenSubKey("Software\\Health Communication Network\\Medical Director");
                if (objectFound == null)
                {
                    return false;
                }
                else
                {
                    objectFound.Close();
                    return true;
                }
            }
            else
            {
                if (m_overrideVersionNumber.Length >= 3)
                {
                    tempVersionNumber = m_overrideVersionNumber.Substring(0, 3);
                }
                else
                {
                    tempVersionNumber = m_overrideVersionNumber.Substring(0, 1);
                }
                if (Conversions.ToDouble(tempVersionNumber) >= 3)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        public bool CreateApplicationKey(string SubKey, string valuename)
        {
            bool CreateApplicationKey = default(bool);
            try
            {
                RegistryKey subkeyDefinition = Registry.LocalMachine.CreateSubKey("Software\\ElsaRix\\MD Result Recalls\\" + SubKey);
                if (subkeyDefinition == null)
                {
                    CreateApplicationKey = false;
                }
                else
                {
                    CreateApplicationKey = true;
                }
            }
            catch (Exception ex)
            {
                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex);
            }
            return CreateApplicationKey;
        }

        // Returns the size of the Last backup as a Long integer
        public long LastBackupSize()
        {
            long LastBackupSize;
            try
            {
                LoadBackupLog();
                if (m_logLoaded)
                {
                    if (isV3Installed() == true)
                    {
                        FileInfo oFile = new FileInfo(LastBackupDestination());
                        LastBackupSize = oFile.Length;
                    }
                    else
                    {
                        int filesizeLoc;
                        string fileSize;
                        filesizeLoc = LocateLogLine("Medical Director Data Size:", 0);
                        if (filesizeLoc > 0)
                        {
                            // Extract HTE File size from log line  
                            fileSize = LogLines[filesizeLoc].Substring(LogLines[filesizeLoc].LastIndexOf(":") + 1);
                            LastBackupSize = Conversions.ToLong(fileSize.Substring(1, fileSize.LastIndexOf(" ")));
                        }
                        else
                        {
                            LastBackupSize = 0;
                        }
                    }
                }
                else
                {
                    LastBackupSize = 0;
                }
            }
            catch (Exception)
            {
                LastBackupSize = 0;
            }
            return LastBackupSize;
        }

        // Returns True if the last backup was successful, or False if it failed.
        public bool LastBackupSuccessful()
        {
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            if (m_logLoaded)
            {
                if (LocateLogLine("Successful", 0) != 0)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            return false;
        }

        // Returns the text from the successfully completed Log line
        public string LastBackupSuccessfulText()
        {
            string SearchTerm;
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            if (m_logLoaded)
            {
                if (isV3Installed() == true)
                {
                    if (LocateLogLine("===== Backup completed", 37) == 0)
                    {
                        return "";
                    }
                    SearchTerm = LogLines[LocateLogLine("===== Backup completed", 37)];
                    if (SearchTerm == null)
                    {
                        return "Unable to locate log file";
                    }
                    return SearchTerm.Substring(37 + loglineStartPosition + 6, SearchTerm.Length - 37 - loglineStartPosition - 6 - 6);
                }
                else
                {
                    return LogLines[1];
                }
            }
            return "Unable to locate log file";
        }

        // Returns the version number of the MD Backup Dll that was used to perform the last backup.
        public string LastBackupDLLVersion()
        {
            string DLLPath;

            // Set the default directory for this application to be the same drive as the Operating system is installed to
            DLLPath = Path.Combine(Environment.GetEnvironmentVariable("ProgramFiles"), "Health Communication Network\\Common\\Hcn.Backup.BackupManager.dll");

            // Ensure the latest information is loaded from the disk file
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            if (m_logLoaded)
            {
                if (isV3Installed() == true)
                {
                    if (File.Exists(DLLPath))
                    {
                        FileVersionInfo oVersion = FileVersionInfo.GetVersionInfo(DLLPath);

                        // Display the version number of the Backup Dll
                        return oVersion.FileVersion;
                    }
                    return "0.0";
                }
                else
                {
                    return LogLines[7].Substring(LogLines[7].LastIndexOf(":") + 2);
                }
            }
            return "0.0";
        }

        // Returns the date and time of the last backup as a string
        public DateTime LastBackupDate()
        {
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            if (m_logLoaded)
            {
                if (isV3Installed() == true)
                {
                    // In V3 line 1 is where the starting date and time are placed.  Find the "/" as the first character of a date, 3 characters preceding would contain hours
                    if (LogLines[0] == null)
                    {
                        return new DateTime(1900, 1, 1);
                    }
                    else
                    {
                        return Conversions.ToDate(LogLines[0].Substring(LogLines[0].IndexOf("/") - 2, 22).Trim());
                    }
                }
                else
                {
                    int tempDateLoc;
                    tempDateLoc = LocateLogLine("Backup Date:", 0);
                    if (tempDateLoc > 0)
                    {
                        // Extract the Date from log line
                        return Conversions.ToDate(LogLines[tempDateLoc].Substring(LogLines[tempDateLoc].IndexOf(":") + 2));
                    }
                    return new DateTime(1900, 1, 1);
                }
                
            }
            return new DateTime(1900, 1, 1);
        }
        public DateTime LastBackupStartTime()
        {
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            if (m_logLoaded)
            {
                if (isV3Installed() == true)
                {
                    DateTime tempDateTime;

                    // In V3 line 1 is where the starting date and time are placed.  Find the "/" as the first character of a date, 3 characters preceding would contain hours
                    foreach (string s in LogLines)
                    {
                        if (s == null)
                        {
                            break;
                        }
                        if (s.Contains("===== Starting Backup"))
                        {
                            DateTime.TryParse(s.Substring(LogLines[0].IndexOf("/") - 2, 23), out tempDateTime);
                            return tempDateTime;
                        }
                    }
                    return DateTime.MinValue;
                }
                else
                {
                    return new DateTime(1900, 1, 1);

                }
            }
            return new DateTime(1900, 1, 1);
        }
        public DateTime LastBackupEndTime()
        {
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            if (m_logLoaded)
            {
                DateTime tempDateTime;
                if (isV3Installed() == true)
                {
                    // In V3 line 1 is where the starting date and time are placed.  Find the "/" as the first character of a date, 3 characters preceding would contain hours
                    foreach (string s in LogLines)
                    {
                        if (s == null)
                        {
                            break;
                        }
                        if (s.Contains("===== Backup completed"))
                        {
                            DateTime.TryParse(s.Substring(LogLines[0].IndexOf("/") - 2, 23), out tempDateTime);
                            return tempDateTime;
                        }
                    }
                    return DateTime.MinValue;
                }
                else
                {
                    int tempDateLoc;
                    tempDateLoc = LocateLogLine("Backup Date:", 0);
                    if (tempDateLoc > 0)
                    {
                        // Extract the Date from log line
                        return Conversions.ToDate(LogLines[tempDateLoc].Substring(LogLines[tempDateLoc].IndexOf(":") + 2));
                    }
                }
            }
            return new DateTime(1900, 1, 1);
        }

        public TimeSpan LastBackupDuration()
        {
            return LastBackupEndTime().Subtract(LastBackupStartTime());
        }

        // Returns the name of the user that Performed the backup
        public string LastBackupUser()
        {
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            if (m_logLoaded)
            {
                if (isV3Installed() == true)
                {
                    // V3 no longer places this information into the log
                    return "";
                }
                else
                {
                    int tempDateLoc;
                    int tempTextLoc;
                    tempDateLoc = LocateLogLine("Medical Director User Name:", 0);
                    if (tempDateLoc > 0)
                    {
                        // Extract the Username from log line
                        tempTextLoc = LogLines[tempDateLoc].IndexOf(":") + 2;
                        if (tempTextLoc > 2)
                        {
                            return LogLines[tempDateLoc].Substring(tempTextLoc);
                        }
                        else
                        {
                            return "";
                        }
                    }
                    else
                    {
                        return "";
                    }
                }
            }
            else
            {
                return "Unable to locate log file";
            }
        }
        // Returns the name of the backup that was created during a backup of an MDW database
        public string LastBackupFilename()
        {
            return Path.GetFileName(LastBackupDestination());
        }

        // Returns the location that the backup was written to during the last backup of MDW
        public string LastBackupDestination()
        {
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array

            if (m_logLoaded)
            {
                if (isV3Installed() == true)
                {
                    if (LogLines[0] == null)
                    {
                        return "Unable to locate log file";
                    }
                    else
                    {
                        if (LocateLogLine("Backup File can be found", 37) == 0)
                        {
                            return "";
                        }
                        else
                        {
                            return LogLines[LocateLogLine("Backup File can be found", 37)].Substring(65 + loglineStartPosition);
                        }
                    }
                }
                else
                {
                    int tempDateLoc;       // Stores the Starting location of the text identifying the Backup File name
                    tempDateLoc = LocateLogLine("Destination File:", 0);
                    if (tempDateLoc > 0)
                    {
                        // Extract the Filename from log line
                        return LogLines[tempDateLoc].Substring(LogLines[tempDateLoc].IndexOf(":") + 2);
                    }
                    else
                    {
                        // Return a date in 1900
                        return Conversions.ToString(new DateTime(1900, 1, 1));
                    }
                }
            }
            return "Unable to locate log file";
        }

        public string LastBackupErrorDescription()
        {
            LoadBackupLog();
            if (m_logLoaded)
            {
                if (isV3Installed() == true)
                {
                    if (LocateLogLine("Error", 0) == 0)
                    {
                        return "No Errors detected";
                    }
                    else
                    {
                        return LogLines[LocateLogLine("Error", 0)].Substring(loglineStartPosition);
                    }
                }
                if (LocateLogLine("PROGRESS", 0) == 0)
                {
                    return "";
                }
                return LogLines[(LocateLogLine("PROGRESS", 0) + 1)];
            }
            else
            {
                return "Unable to locate log file";

            }
        }

        // Identify if the previous backup of the database forced an uncompressed backup due to a large file size
        public bool ForcedUncompressedBackup()
        {
            LoadBackupLog();
            if (m_logLoaded)
            {
                if ((LocateLogLine("An uncompressed backup will be performed instead.", 0) | LocateLogLine("Files exceed 4Gb, can not perform compressed backup. Perform uncompressed backup? Yes", 0)) != 0)
                {
                    return true;
                }
            }
            else
            {
                return false;
            }
            return false;
        }

        // Identify if the last backup was performed as a file compression
        public bool CompressedBackup()
        {
            LoadBackupLog();
            return m_logLoaded && LogLines[LocateLogLine("Compression:", 0)] == "Compression: TRUE";
        }

        // Loads the Backup log into a local array for processing
        private void LoadBackupLog()
        {
            // Check to see if Version 3 is installed or not
            if (isV3Installed() == true)
            {
                loadV2BackupLog();
            }
            else
            {
                LoadV1BackupLog();
            }

        }
        // Locate the Database path for the Medical Director application
        private void locateMDwDB()
        {
            string dbPath = "";
            object dbPathSetting;

            // Database has not previously been located. Find the entry in the registry to see where it is
            // Check to see if Version 3 is installed or not
            if (isV3Installed() == true)
            {
                dbPathSetting = dbPath;
                GetHCNSetting("Database", "Server", ref dbPathSetting);
                dbPath = Conversions.ToString(dbPathSetting);
            }
            else
            {
                dbPathSetting = dbPath;
                GetMDwSetting("Path", "mdwpath", ref dbPathSetting);
                dbPath = Conversions.ToString(dbPathSetting);
            }
            // Update class variable
            m_Path = dbPath;
        }

        private void loadV2BackupLog()
        {
            // Do not allow errors to abort
            bool ignoreLines = default(bool);
            int lineNumber;
            string currentLine;

            try
            {
                // Check to see if the Log file has already been loaded
                if (m_logLoaded == false)
                {
                    // Check if the File exists - Do not raise an error if unable to open file, just ignore.
                    if (File.Exists(backupLogName))
                    {
                        StreamReader readLogFile = new StreamReader(backupLogName);     // Backup log file stream
                        lineNumber = 0;    // Setup our line counter to begin at 0

                        // Loop through backup log until the end of the file has been reached
                        do
                        {
                            // Pull a line from the Backup log
                            currentLine = readLogFile.ReadLine();

                            if (currentLine != null)
                            {
                                // Check to see if theose are the Lines indicating the particular backup is being ignored
                                if (currentLine.Length > (58 + loglineStartPosition))
                                {
                                    if (currentLine.Substring((37 + loglineStartPosition), "===== Starting Backup".Length) == "===== Starting Backup")
                                    {
                                        // Found our header lines, reset the counter and clear the array so we only show the current Backup run
                                        lineNumber = 0;
                                        Array.Clear(LogLines, 0, 30);
                                        ignoreLines = false;  // Start codding again with the next line read

                                    }
                                    else if (currentLine == "RESTORE ************************************************************")
                                    {
                                        ignoreLines = true;

                                    }
                                }

                                // This is a log that started with Backup, stop evaluating any additional lines once the Restore line is found
                                if (currentLine != null & (ignoreLines == false))
                                {
                                    LogLines[lineNumber] = currentLine;
                                }
                                lineNumber = lineNumber + 1;
                                if (lineNumber > 29)
                                {
                                    lineNumber = 0;
                                }
                            }

                        }
                        while (currentLine != null);
                        readLogFile.Close();      // Close the file


                        m_logLoaded = true;
                    }
                    else
                    {
                        m_logLoaded = false;
                    }
                }
            }
            catch (Exception ex)
            {
                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex);
            }

        }

        private void LoadV1BackupLog()
        {
            // Do not allow errors to abort
            bool ignoreLines = default(bool);
            int lineNumber;
            string currentLine;
            try
            {
                // Check to see if the Log file has already been loaded
                if (m_logLoaded == false)
                {
                    // Check if the File exists - Do not raise an error if unable to open file, just ignore.
                    if (File.Exists(backupLogName))
                    {
                        StreamReader readLogFile = new StreamReader(backupLogName);     // Backup log file stream
                        lineNumber = 0;    // Setup our line counter to begin at 0

                        // Loop through backup log until the end of the file has been reached
                        do
                        {
                            // Pull a line from the Backup log
                            currentLine = readLogFile.ReadLine();

                            // Check to see if theose are the Lines indicating the particular backup is being ignored
                            if (currentLine == "BACKUP ************************************************************")
                            {
                                // Found our header lines, reset the counter and clear the array so we only show the current Backup run
                                lineNumber = 0;
                                Array.Clear(LogLines, 0, 30);
                                ignoreLines = false;  // Start codding again with the next line read

                            }
                            else if (currentLine == "RESTORE ************************************************************")
                            {
                                ignoreLines = true;

                            }

                            // This is a log that started with Backup, stop evaluating any additional lines once the Restore line is found
                            if (currentLine != null & (ignoreLines == false))
                            {
                                LogLines[lineNumber] = currentLine;
                            }
                            lineNumber = lineNumber + 1;
                            if (lineNumber > 29)
                            {
                                lineNumber = 0;
                            }


                        }
                        while (currentLine != null);
                        readLogFile.Close();      // Close the file


                        m_logLoaded = true;

                    }
                    else
                    {
                        m_logLoaded = false;
                    }
                }
            }
            catch (Exception ex)
            {
                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex);
            }

        }

        // Locatesa specific line in the backup log
        private int LocateLogLine(string SearchText, int StartingColumn)
        {
            LoadBackupLog();      // Read the log from the file and place into the LogLines Array
            int lineCount = 0;    // Counter To identify the Line in the backup log
            int foundLine = default(int);  // Location in Backup log to file
            foreach (string line in LogLines)
            {
                lineCount = lineCount + 1;
                if (line == null)
                {
                    return 0;
                }
                if ((line.Length >= (StartingColumn + loglineStartPosition + SearchText.Length)) && (line.Substring((StartingColumn + loglineStartPosition), SearchText.Length) == SearchText))
                {
                    return (lineCount - 1);
                }
            }

            // Failure
            return foundLine;
        }


        #endregion
	}
}
