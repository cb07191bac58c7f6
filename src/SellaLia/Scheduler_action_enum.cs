/*
 * Byte commands for a scheduler: Run 0, Clear 1, Shutdown 2.
 */
namespace SellaLia {
    public enum Scheduler_action_enum : byte {
        Run = 0,
        Clear = 1,
        Shutdown =2
    };
}
