// Stands in for the outside "ds30 Loader" library: the devices it knows and the settings it takes.
using System.Collections.Generic;

namespace ds30Loader
{
    public class clsds30Device
    {
        // The ID the device's bootloader answers to HELLO (see clsds30Loader).
        internal ushort id;

        internal clsds30Device(ushort id)
        {
            this.id = id;
        }
    }

    public static class clsds30DeviceDb
    {
        private static Dictionary<string, clsds30Device> devices = new Dictionary<string, clsds30Device>
        {
            { "QuaveVik valve controller", new clsds30Device(0x0410) }
        };

        // null when the name is not in the list.
        public static clsds30Device DeviceGet(string name)
        {
            clsds30Device device;
            devices.TryGetValue(name, out device);
            return device;
        }
    }

    public class clsds30ParseSettings
    {
        public clsds30Device device;
        public bool addChecksum;
        public bool allowBlOverwrite;
        public bool dontWriteEmptyPages;
        public bool noGotoBl;
        public bool noGotoUserApp;
        public bool writeConfigs;
        public int blPlacementP;
        public int blSizeP;
    }

    public class clsds30Settings
    {
        public string portName;
        public int baudRate;
        public bool writeFlash;
    }
}
