/*
 * Test suite outcomes with the explicit values 0, 2 and 3.
 */
namespace SellaLia
{
    public enum Test_Suite_State_Enum
    {
        Suite1_Passed   = 0,
        All_Passed      = 2,
        Failed          = 3
    }
}
