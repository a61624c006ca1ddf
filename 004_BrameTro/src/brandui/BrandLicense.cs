using System.Linq;
using System.Management;
using System.Net.NetworkInformation;

namespace brandui
{
    /// <summary>
    /// The hardware figures a licence is bound to.
    /// </summary>
    public class BrandLicense
    {
        /// <summary>
        /// The serial number of the first physical disk that reports one, or "" when none does.
        /// </summary>
        public string GetHardDiskSerial()
        {
            using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT SerialNumber FROM Win32_PhysicalMedia"))
            {
                foreach (ManagementBaseObject disk in searcher.Get())
                {
                    string serial = (disk["SerialNumber"] as string ?? string.Empty).Trim();
                    if (serial.Length > 0) return serial;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// The MAC address of the first network adapter that is not a loopback, as 12 hex digits,
        /// or "" when there is none.
        /// </summary>
        public string GetMACAddress()
        {
            NetworkInterface adapter = NetworkInterface.GetAllNetworkInterfaces()
                .FirstOrDefault(n => n.NetworkInterfaceType != NetworkInterfaceType.Loopback && n.GetPhysicalAddress().GetAddressBytes().Length > 0);
            return adapter == null ? string.Empty : adapter.GetPhysicalAddress().ToString();
        }
    }
}
