using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;

namespace HCN
{
    // The host's version 3 install and the database server of each of its configurations.
    public class HCN
    {
        public bool isV3Installed()
        {
            return new MDW.MDW().isV3Installed();
        }

        // The database server of the configuration, from the host's
        // Configurations\<configurationId> key (value Server).
        public string HCNDbPath(int configurationId)
        {
            object server = "";
            new MDW.MDW().GetHCNSetting(HCNConfiguration.ConfigurationsKey + "\\" + configurationId, "Server", ref server);
            return Conversions.ToString(server);
        }
    }

    // The host's database configurations, numbered from 1, each a subkey of Configurations
    // holding a Description and a Server.
    public class HCNConfiguration
    {
        internal const string ConfigurationsKey = "Configurations";

        public int ConfigurationCount
        {
            get
            {
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey("Software\\Health Communication Network\\" + ConfigurationsKey))
                {
                    return key == null ? 0 : key.SubKeyCount;
                }
            }
        }

        public string Description(int configurationNumber)
        {
            object description = null;
            new MDW.MDW().GetHCNSetting(ConfigurationsKey + "\\" + configurationNumber, "Description", ref description);
            return Conversions.ToString(description);
        }

        // The number of the configuration with this description, or 0 when none has it.
        public int ConfigurationNumber(string description)
        {
            int count = ConfigurationCount;
            for (int i = 1; i <= count; i++)
            {
                if (Description(i) == description)
                {
                    return i;
                }
            }
            return 0;
        }
    }
}
