// The receive half of the COM thread: each Body is one read of at most a read timeout, whose
// frames COM_Resource routes; about once a second it raises the statistics events.
using System.Diagnostics;

namespace SellaLia
{
    public class RX_Scheduler_Class
    {
        public RX_State_Enum RX_State;

        protected COM_Resource COM;
        protected Stopwatch statistics_watch = Stopwatch.StartNew();

        public RX_Scheduler_Class(COM_Resource _COM)
        {
            set_COM(_COM);
        }

        public void set_COM(COM_Resource _COM)
        {
            COM = _COM;
            RX_State = RX_State_Enum.Setup;
        }

        public void Body()
        {
            if (RX_State == RX_State_Enum.Setup)
            {
                // start on a clean line
                if (!COM.DiscardBuffers())
                    return;
                RX_State = RX_State_Enum.Read;
            }
            COM.Receive();
            if (statistics_watch.ElapsedMilliseconds >= 1000)
            {
                statistics_watch.Restart();
                COM.Raise_Statistics_Events();
            }
        }
    }
}
