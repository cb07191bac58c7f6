using System;
using System.Threading;
using System.Windows.Forms;

namespace SellaLia{

    public class COM_485_Class : IDisposable {

        public ISV_Message Tx_Packet = null;

        /// <summary> Holds useful properties about how the COM port is configured. </summary>
        public COM_Resource COM;

        /// <summary> An event whose subscribers are called when a COM port has been set. </summary>
        public event MethodInvoker COM_Opened;

        /// <summary> An event whose subscribers are called just before closing the COM port. </summary>
        public event COM_Closing_Delegate COM_Closing;

        /// <summary> An event whose subscribers are called just after closing the COM port. </summary>
        public event MethodInvoker COM_Closed;

        public RX_Scheduler_Class RX_Scheduler;

        public TX_Scheduler_Class TX_Scheduler;

        /// <summary> The COM I/O thread allocated to be used while the port is open. </summary>
        public Thread thread = null;

        public AutoResetEvent Is_Suspended = new AutoResetEvent(false);

        /// <summary> Signals that the COM I/O thread has finished. </summary>
        public AutoResetEvent Is_Completed = new AutoResetEvent(false);

        public AutoResetEvent Resume_Waithandle = new AutoResetEvent(false);

        public COM_485_Class( COM_Resource _COM ){
            RX_Scheduler = new RX_Scheduler_Class(null);
            TX_Scheduler = new TX_Scheduler_Class(null);

            set_COM(_COM);
        }

        public COM_485_Class() {
            Tx_Packet = null;
            COM = null;
            RX_Scheduler = new RX_Scheduler_Class(null);
            TX_Scheduler = new TX_Scheduler_Class(null);
            thread = null;
            Is_Suspended = new AutoResetEvent(false);
            Is_Completed = new AutoResetEvent(false);
            Resume_Waithandle = new AutoResetEvent(false);
        }

        /// <remarks>Implements the Dispose Pattern</remarks>
        protected virtual void Dispose( bool disposing ){
            if (disposing) {
                if( IsRunning ){
                    COM.Break_Reason = Break_Reason_Enum.Shutdown;
                    Resume_Waithandle.Set();        // a suspended thread resumes and sees the shutdown
                    Is_Completed.WaitOne();         // wait for COM thread to terminate.
                }
                TX_Scheduler = null;
                RX_Scheduler = null;
                COM = null;
            }
        }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public void set_COM( COM_Resource _COM ) {
            if (_COM != null) {
                COM = _COM;
                RX_Scheduler.set_COM(_COM);
                TX_Scheduler.set_COM(_COM);
                COM.Break_Reason = Break_Reason_Enum.None;
                if( COM_Opened != null ) COM_Opened();
            }
        }

        public void setShutdown() {
            COM.Break_Reason = Break_Reason_Enum.Shutdown;
        }

        public bool IsRunning {
            get {
                if (thread == null) return false;
                return thread.IsAlive;
            }
        }

        public void Suspend_COM_Receive() {
            COM.Break_Reason = Break_Reason_Enum.Suspend;
            Is_Suspended.WaitOne();
            COM.Break_Reason = Break_Reason_Enum.None;

        }

        public void Resume_COM_Receive() {
            Resume_Waithandle.Set();
        }

        public void Start() {

            thread = new Thread(Body);
            thread.Priority = ThreadPriority.Highest;

            thread.Name = "COMRW";
            thread.Start();
        }

        public void Disconnect() {

            // tell COM thread to exit
            COM.Break_Reason = Break_Reason_Enum.Shutdown;
        }

        public bool Reconnect(ref string errormsg) {
            if (COM.OpenComPort(COM.Last_COM_Port_Used, ref errormsg)) {
                set_COM(COM);
                this.Start();
                return true;
            }
            return false;
        }

        /// <summary> This is the method which implements the COM Thread main loop</summary>
        private void Body() {
            Scheduler_Enum selected_scheduler = Scheduler_Enum.RX;
            bool shut_down = false;

            for (ushort counter = 0; !shut_down; counter++) {

                // switch between RX_Scheduler and TX_Scheduler
                switch (selected_scheduler) {
                    case Scheduler_Enum.RX: RX_Scheduler.Body(); break;
                    case Scheduler_Enum.TX: TX_Scheduler.Body(); break;
                    default: break;
                }

                switch (COM.Break_Reason) {
                    case Break_Reason_Enum.Shutdown: shut_down = true; break;
                    case Break_Reason_Enum.Suspend: {
                            var track = COM.TX_Msg_Track;
                            if (track != null) COM.Raise_Expected_Rx_Timeout_Event(track.TX_Message);
                            Is_Suspended.Set();
                            Resume_Waithandle.WaitOne();
                            RX_Scheduler.RX_State = RX_State_Enum.Setup;
                            selected_scheduler = Scheduler_Enum.RX;
                            continue;
                        }
                    default: break;
                }
                selected_scheduler ^= Scheduler_Enum.TX;
            }

            // Shut down the thread.
            RX_Scheduler.RX_State = RX_State_Enum.Setup;
            TX_Scheduler.TX_State = TX_State_Enum.Manage_List;


            // Close the serial port.
                if (COM.COM_Close_Reason == COM_Close_Reason_Enum.None) COM.COM_Close_Reason = COM_Close_Reason_Enum.Terminated;
                if (COM_Closing != null) COM_Closing(COM.COM_Close_Reason, COM.Last_COM_Error);

            if (COM.Last_COM_Error != null)
            { TX_Scheduler.COM_disconnect(Finished_Reason_Enum.COM_Error); }
            else
            { TX_Scheduler.COM_disconnect(Finished_Reason_Enum.COM_Close); }

            COM.CloseComPort();
            Is_Completed.Set();

            if (COM_Closed != null) COM_Closed();
        }

        private static bool Silent = false;
    }
}
