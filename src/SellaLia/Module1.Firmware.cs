// The firmware loader's part of Module1 and the state of its progress button.
namespace SellaLia
{
    public static unsafe partial class Module1
    {
        // The name of the valve's controller in the ds30Loader device list.
        public static string amk()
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
