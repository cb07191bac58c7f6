/*
 * Byte-sized actions for a scheduler item: Start 0, Run 1, Rerun 2.
 */
namespace SellaLia
{
    public enum Item_action_enum : byte {
        Start,
        Run,
        Rerun
    };
}
