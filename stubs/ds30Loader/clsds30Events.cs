// Stands in for the outside "ds30 Loader" library: the progress events the loader raises.
namespace ds30Loader
{
    public class clsds30Events
    {
        public delegate void ds30EventDelegate(object sender, clsds30EventArgs e);

        public static event ds30EventDelegate ds30Event;

        internal static void Raise(clsds30EventArgs.OperationType operation, clsds30EventArgs.EventType eventType, int value, string message)
        {
            ds30EventDelegate handler = ds30Event;
            if (handler != null)
            {
                handler(null, new clsds30EventArgs(operation, eventType, value, message));
            }
        }
    }

    public class clsds30EventArgs : System.EventArgs
    {
        public enum OperationType
        {
            ValidateImage,
            ParseHexFile,
            OpenHexFile,
            Reset,
            FindBootloader,
            WriteData,
            WriteConfigData,
            WriteEepromData,
            WriteFlashData
        }

        // Started and Success/Failed frame an operation; Progress carries a percentage in value.
        public enum EventType
        {
            Started,
            Progress,
            Success,
            Failed
        }

        public OperationType operation;
        public EventType eventType;
        public int value;
        public string message;

        public clsds30EventArgs(OperationType operation, EventType eventType, int value, string message)
        {
            this.operation = operation;
            this.eventType = eventType;
            this.value = value;
            this.message = message;
        }
    }
}
