// The firmware loader's part of Globals and the state of its progress button.
namespace SellaLia
{
    public static unsafe partial class Globals
    {
        // The name of the valve's controller in the ds30Loader device list.
        public static string Controller_Device_Name()
        {
            return "QuaveVik valve controller";
        }
    }

    public enum Button_State_Enum
    {
        Ok,
        Cancel
    }
}
