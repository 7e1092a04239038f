// Stand-in for WMI (System.Management), a Windows service that is not here. It holds only what
// UARTInterface.AutoSense calls and answers only its query, "SELECT InstanceName, PortName FROM
// MSSerial_PortName" in the scope root\WMI, from the serial ports that Linux lists: one object for
// each entry of <sysfs>/class/tty with a device/driver link. PortName is /dev/<entry>;
// InstanceName is FTDIBUS\<entry> where the driver is ftdi_sio (the FTDI driver), else
// <driver>\<entry>. <sysfs> is /sys, or the folder named by the environment variable SYSFS_ROOT.
// Any other scope or class throws, as WMI does for one it does not know, and so does a missing
// sysfs folder.
namespace System.Management
{
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Text;

    public class ManagementObjectSearcher
    {
        private readonly string scope;
        private readonly string query;

        public ManagementObjectSearcher(string scope, string query)
        {
            this.scope = scope;
            this.query = query;
        }

        public ManagementObjectCollection Get()
        {
            if (!string.Equals(scope, @"root\WMI", StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException("Invalid namespace: " + scope);
            }

            if (!query.TrimEnd().EndsWith(" FROM MSSerial_PortName", StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException("Invalid class: " + query);
            }

            string ttys = Path.Combine(Environment.GetEnvironmentVariable("SYSFS_ROOT") ?? "/sys", "class", "tty");
            var ports = new List<ManagementObject>();
            foreach (string entry in Directory.GetFileSystemEntries(ttys).OrderBy(e => e, StringComparer.Ordinal))
            {
                string driver = LinkName(Path.Combine(entry, "device", "driver"));
                if (driver == null)
                {
                    continue;
                }

                string name = Path.GetFileName(entry);
                ports.Add(new ManagementObject(new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
                {
                    { "InstanceName", (driver == "ftdi_sio" ? "FTDIBUS" : driver) + @"\" + name },
                    { "PortName", "/dev/" + name },
                }));
            }

            return new ManagementObjectCollection(ports);
        }

        // The last part of the path that a symbolic link points to, or null where there is no link.
        private static string LinkName(string link)
        {
            var target = new byte[4096];
            int length = readlink(link, target, target.Length);
            return length <= 0 ? null : Path.GetFileName(Encoding.UTF8.GetString(target, 0, length).TrimEnd('/'));
        }

        [DllImport("libc", SetLastError = true)]
        private static extern int readlink(string path, byte[] buffer, int size);
    }

    public class ManagementObjectCollection : IEnumerable<ManagementObject>
    {
        private readonly List<ManagementObject> objects;

        internal ManagementObjectCollection(List<ManagementObject> objects)
        {
            this.objects = objects;
        }

        public IEnumerator<ManagementObject> GetEnumerator() => objects.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ManagementObject
    {
        private readonly Dictionary<string, object> properties;

        internal ManagementObject(Dictionary<string, object> properties)
        {
            this.properties = properties;
        }

        public object GetPropertyValue(string propertyName) => properties[propertyName];
    }
}
