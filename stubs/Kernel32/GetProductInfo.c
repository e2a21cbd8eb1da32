/* Stand-in for Kernel32.dll's GetProductInfo, which Linux lacks. It reports the Windows edition
 * number given by the environment variable PRODUCT_INFO_EDITION (decimal, or hex with 0x), or
 * 0 (undefined) when it is not set. Mapped in for Kernel32.dll by GetProductInfo.dll.config. */
#include <stdlib.h>

int GetProductInfo(int osMajorVersion, int osMinorVersion, int spMajorVersion, int spMinorVersion,
                   unsigned int *edition)
{
    const char *value = getenv("PRODUCT_INFO_EDITION");
    (void)osMajorVersion; (void)osMinorVersion; (void)spMajorVersion; (void)spMinorVersion;
    *edition = value ? (unsigned int)strtoul(value, NULL, 0) : 0;
    return 1;
}
