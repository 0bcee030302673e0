/*
 * Stands in for WMI's Win32_Printer class as System.Management reaches it
 * (new ManagementObject("win32_printer.DeviceId='NAME'"), Get(), Properties["PrinterStatus"].Value),
 * which Mono's System.Management does not implement. Get() asks CUPS (lpstat -p) about the queue
 * NAME and gives PrinterStatus as Win32_Printer does: 3 idle, 4 printing, 7 offline (queue
 * disabled); a queue that does not exist throws ManagementException "Not found".
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace System.Management
{
    public class ManagementException : Exception
    {
        public ManagementException(string message) : base(message) { }
    }

    public class PropertyData
    {
        public PropertyData(string name, object value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; private set; }
        public object Value { get; private set; }
    }

    public class PropertyDataCollection
    {
        private readonly Dictionary<string, PropertyData> items = new Dictionary<string, PropertyData>(StringComparer.OrdinalIgnoreCase);

        public PropertyData this[string propertyName]
        {
            get
            {
                PropertyData data;
                if (!items.TryGetValue(propertyName, out data))
                {
                    throw new ManagementException("Not found");
                }
                return data;
            }
        }

        internal void Set(string name, object value)
        {
            items[name] = new PropertyData(name, value);
        }
    }

    public class ManagementObject
    {
        private readonly string path;
        private readonly PropertyDataCollection properties = new PropertyDataCollection();

        public ManagementObject(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// Unlike System.Management, where reading Properties of an object that is not yet bound
        /// fetches it first, this collection stays empty until Get runs, so indexing it earlier
        /// throws ManagementException "Not found".
        /// </summary>
        public PropertyDataCollection Properties
        {
            get { return properties; }
        }

        public void Get()
        {
            // win32_printer.DeviceId='NAME'
            int start = path.IndexOf('\'');
            int end = path.LastIndexOf('\'');
            if (!path.StartsWith("win32_printer.", StringComparison.OrdinalIgnoreCase) || start < 0 || end <= start)
            {
                throw new ManagementException("Invalid object path");
            }
            string name = path.Substring(start + 1, end - start - 1);

            string output = "";
            try
            {
                ProcessStartInfo info = new ProcessStartInfo("lpstat", "-p \"" + name + "\"");
                info.UseShellExecute = false;
                info.RedirectStandardOutput = true;
                info.RedirectStandardError = true;
                using (Process p = Process.Start(info))
                {
                    output = p.StandardOutput.ReadToEnd();
                    p.WaitForExit();
                }
            }
            catch (Exception)
            {
                output = "";
            }
            if (!output.StartsWith("printer " + name + " "))
            {
                throw new ManagementException("Not found");
            }

            int status = 3;
            if (output.Contains(" disabled"))
            {
                status = 7;
            }
            else if (output.Contains("now printing"))
            {
                status = 4;
            }
            // Only DeviceID and PrinterStatus are filled, so asking for any other Win32_Printer
            // property, such as Name or WorkOffline, throws "Not found" where WMI would return it.
            properties.Set("DeviceID", name);
            properties.Set("PrinterStatus", status);
        }
    }
}
