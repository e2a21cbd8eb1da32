/*
 * Checks HCN and HCNConfiguration against registries laid out by HostRegistry: one with two
 * numbered configurations under the HCN key, and one with only the version 2 key.
 */
using Xunit;

namespace MDW.Tests
{
    public class HcnTests
    {
        [Fact]
        public void ConfigurationsAreNumberedFromOneWithTheirServers()
        {
            using (HostRegistry host = new HostRegistry(true))
            {
                host.Set(HostRegistry.HcnKey + "\\Configurations\\1", "Description", "Main surgery");
                host.Set(HostRegistry.HcnKey + "\\Configurations\\1", "Server", "/data/main.db");
                host.Set(HostRegistry.HcnKey + "\\Configurations\\2", "Description", "Branch");
                host.Set(HostRegistry.HcnKey + "\\Configurations\\2", "Server", "/data/branch.db");
                HCN.HCNConfiguration configurations = new HCN.HCNConfiguration();

                // ConfigurationCount is the number of subkeys under Configurations, here 1 and 2.
                Assert.Equal(2, configurations.ConfigurationCount);
                Assert.Equal("Branch", configurations.Description(2));
                Assert.Equal(2, configurations.ConfigurationNumber("Branch"));
                // ConfigurationNumber tries descriptions 1 and 2 in turn; with no match it returns
                // 0.
                Assert.Equal(0, configurations.ConfigurationNumber("Elsewhere"));
                Assert.Equal("/data/branch.db", new HCN.HCN().HCNDbPath(2));
                Assert.True(new HCN.HCN().isV3Installed());
            }
        }

        [Fact]
        public void WithoutTheHostsKeyItIsVersion2WithNoConfigurations()
        {
            using (new HostRegistry(false))
            {
                Assert.False(new HCN.HCN().isV3Installed());
                // Without the HCN key, OpenSubKey gives null and ConfigurationCount returns 0.
                Assert.Equal(0, new HCN.HCNConfiguration().ConfigurationCount);
            }
        }
    }
}
