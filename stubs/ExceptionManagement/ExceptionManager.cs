// Stand-in for the Exception Management Application Block (Microsoft.ApplicationBlocks.ExceptionManagement),
// which no registry serves. Only the member the project calls: Publish. The Windows event log is not
// here, so an exception is published to standard error.
using System;

namespace Microsoft.ApplicationBlocks.ExceptionManagement
{
    public sealed class ExceptionManager
    {
        private ExceptionManager() { }

        public static void Publish(Exception exception)
        {
            if (exception == null) return;
            Console.Error.WriteLine(exception.GetType().FullName + ": " + exception.Message);
            Console.Error.WriteLine(exception.StackTrace);
        }
    }
}
