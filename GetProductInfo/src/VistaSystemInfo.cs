using System;
using System.Runtime.InteropServices;

namespace GetProductInfo {
 	/// <summary>
 	/// Identifies the edition of the operating system
 	/// that has been installed on this system.
 	/// </summary>
 	public class VistaSystemInfo {
 		/// <summary>
 		///  Gets the product type for the operating system that has
 		///  been installed on this system.
 		/// </summary>
 		/// <returns>
 		/// Returns the type of operating system that is running.
 		/// </returns>
 		public static ProductType GetProductType() {
 			return GetProductType(6, 0, 0, 0);
 		}

		///<summary>
		///This method will retrieve product information for the specified
		///operating system version.
		///</summary>
		///<param name="osMajorVersion">
		///The major version number of the operating system.
		///</param>
		///<param name="osMinorVersion">
		///The minor version number of the operating system.
		///</param>
		///<param name="spMajorVersion">
		///The major version number of the service pack.
		///</param>
		///<param name="spMinorVersion">
		///The minor version number of the service pack.
		///</param>
		///<returns>
		///Returns the operating system type that was found.
		///</returns>
 		private static ProductType GetProductType(
 				int osMajorVersion,
 				int osMinorVersion,
 				int spMajorVersion,
 				int spMinorVersion) {
 			ProductType productType = ProductType.Undefined;
 			if (Environment.OSVersion.Version.Major >= 6) {
				// Vista and higher
				NativeMethods.GetProductInfo(
					osMajorVersion,
					osMinorVersion,
					spMajorVersion,
					spMinorVersion,
					out productType);
 			}
 			return productType;
 		}

 		private static class NativeMethods {
 			[DllImport("Kernel32.dll", EntryPoint = "GetProductInfo")]
 			internal static extern bool GetProductInfo(
 							int osMajorVersion,
 							int osMinorVersion,
 							int spMajorVersion,
 							int spMinorVersion,
 							out ProductType edition);

 		}
 	}
}
