using System;
using System.Diagnostics;

// The native millisecond timer (Timeouts_uClass, allocated with Globals.@new(32u)) and the Globals
// helpers that run it. The elapsed time is taken at each update; left, elapsed and expired read
// that last update.
namespace SellaLia
{
    public unsafe struct Timeouts_uClass
    {
        internal long start_ticks;      // Stopwatch ticks at the start
        internal uint elapsed_ms;       // at the last update
        internal ushort timeout_ms;

        // Updates the elapsed time (the clock read cannot fail here).
        public bool get_timeouts()
        {
            elapsed_ms = (uint)Math.Min((Stopwatch.GetTimestamp() - start_ticks) * 1000 / Stopwatch.Frequency, uint.MaxValue);
            return true;
        }

        // The time left in ms, the longest a read may wait for the response.
        public ushort get_read()
        {
            return (ushort)(elapsed_ms >= timeout_ms ? 0 : timeout_ms - elapsed_ms);
        }
    }

    public static unsafe partial class Globals
    {
        // Constructor: a timer of ms milliseconds, not started.
        public static Timeouts_uClass* Timeouts_Init(Timeouts_uClass* timeouts, ushort ms)
        {
            timeouts->start_ticks = 0;
            timeouts->elapsed_ms = 0;
            timeouts->timeout_ms = ms;
            return timeouts;
        }

        public static bool Start(Timeouts_uClass* timeouts)
        {
            timeouts->start_ticks = Stopwatch.GetTimestamp();
            timeouts->elapsed_ms = 0;
            return true;
        }

        public static bool Update(Timeouts_uClass* timeouts) { return timeouts->get_timeouts(); }

        public static bool IsExpired(Timeouts_uClass* timeouts) { return timeouts->elapsed_ms >= timeouts->timeout_ms; }

        public static ushort get_time_left_ms(Timeouts_uClass* timeouts) { return timeouts->get_read(); }

        public static ushort get_time_elapsed_ms(Timeouts_uClass* timeouts) { return (ushort)Math.Min(timeouts->elapsed_ms, ushort.MaxValue); }

        public static ushort get_timeout_ms(Timeouts_uClass* timeouts) { return timeouts->timeout_ms; }

        public static void set_timeout_ms(Timeouts_uClass* timeouts, ushort ms) { timeouts->timeout_ms = ms; }
    }
}
