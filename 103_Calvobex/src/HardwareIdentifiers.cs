/*
 * Builds a hardware record from the memory-type properties that WMI reports for the first physical
 * memory module of the first board of the first computer-system product. If the record's own check
 * fails, it throws; otherwise both values pass through TextHelpers.TrimAndTruncate. A separate
 * helper returns the MAC address of an active network interface.
 */
using System;
using System.Linq;
using System.Management;
using System.Net.NetworkInformation;

internal static class HardwareIdentifiers {
    internal static HardwareRecord ReadHardwareRecord() {
        HardwareRecord returnObject = new HardwareRecord();

        using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystemProduct")) {
            foreach (ManagementObject obj in searcher.Get()) {
                foreach (ManagementObject queryObj in obj.GetRelated("Win32_BaseBoard")) {
                    foreach (ManagementObject ramObject in queryObj.GetRelated("Win32_PhysicalMemory")) {
                        foreach (PropertyData data in ramObject.Properties) {
                            if (data.Name.Equals("MemoryType")) {
                                returnObject.ProcessorId = data.Value.ToString();
                            } else if (data.Name.Equals("SMBIOSMemoryType")) {
                                returnObject.BoardSerial = data.Value.ToString();
                            }

                            // Stops scanning the module's properties once the record's check
                            // passes.
                            if (returnObject.IsNotNullOrEmtpy()) {
                                break;
                            }
                        }

                        // Only the first memory module is examined; the breaks below likewise keep
                        // just the first board and the first product.
                        break;
                    }

                    break;
                }

                break;
            }
        }

        // Also reached when no WMI object matched, because the record then still holds its initial
        // values.
        if (!returnObject.IsNotNullOrEmtpy()) {
            throw new Exception("HWConfigWorkFlow:GetHWProfileInfo: Hardware profile info is not found.");
        }

        returnObject.ProcessorId = TextHelpers.TrimAndTruncate(returnObject.ProcessorId);
        returnObject.BoardSerial = TextHelpers.TrimAndTruncate(returnObject.BoardSerial);

        return returnObject;
    }

    /// <summary>
    /// Returns the physical-address string of the first interface that is up and not loopback, or
    /// null if none qualifies.
    /// </summary>
    internal static string GetMacAddress() {
        return

            NetworkInterface.GetAllNetworkInterfaces()
                            .Where(nic => nic.OperationalStatus == OperationalStatus.Up && nic.NetworkInterfaceType != NetworkInterfaceType.Loopback)
                            .Select(nic => nic.GetPhysicalAddress().ToString()).FirstOrDefault();
    }
}
