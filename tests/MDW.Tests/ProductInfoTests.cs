/*
 * Sets PRODUCT_INFO_EDITION to 0x6 and expects GetProductType to report Vista_Business.
 */
using System;
using GetProductInfo;
using Xunit;

namespace MDW.Tests
{
    public class ProductInfoTests
    {
        [Fact]
        public void TheEditionIsTheOneTheSystemReports()
        {
            Environment.SetEnvironmentVariable("PRODUCT_INFO_EDITION", "0x6");
            Assert.Equal(ProductType.Vista_Business, VistaSystemInfo.GetProductType());
        }
    }
}
