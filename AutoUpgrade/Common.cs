/*
 * Reports whether any network connection is available, and treats any exception from the query as
 * no network.
 */
namespace AutoUpdater2
{
    using System;
    using System.Net.NetworkInformation;

    internal class Common
    {
        public static bool NetworkIsAvailable()
        {
            try
            {
                return NetworkInterface.GetIsNetworkAvailable();
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
