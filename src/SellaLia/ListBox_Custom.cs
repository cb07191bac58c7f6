using System;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace SellaLia{
    public class ListBox_Custom : ListBox
    {
        // The number of rows; setting it adds the rows that are missing.
        public short lbxLogData_Size
        {
            get { return LogData_Size; }
            set
            {
                LogData_Size = value;
                while (Items.Count < value) { LogDataList.Add(""); LogDataBCList.Add(white_brush); Items.Add(""); }
            }
        }
        private short LogData_Size;

        // The text of each row.
        public List<string> LogDataList = new List<string>();

        public List<Brush> LogDataBCList = new List<Brush>();

        public ListBox_Custom() {
            try{
                // Add list for collection of indexed items that need to be updated
                updatequeue = new List<int>();

                // Initialize Lock
                Print_Lock_Object = new object();

                // Background Color support
                BC_brushes_dict = new Dictionary<Color, Brush>();
                // One row until the owner sets the size
                lbxLogData_Size = 1;
                // Configure base control behavior
                SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
                SetStyle(ControlStyles.UserPaint, true);
                SetStyle(ControlStyles.AllPaintingInWmPaint, true);
                SetStyle(ControlStyles.ResizeRedraw, true);

                HorizontalScrollbar = true;
                ScrollAlwaysVisible = false;
            }
            catch {
                Dispose(true);
                throw;
            }
        }

        // Keep track of last horizontal scroll position
        private short hscroll_position = 0;

        protected void OnHScroll(ScrollEventArgs e)
        {
            hscroll_position = (short) e.NewValue;
            Monitor.Enter(Print_Lock_Object);
            updatequeue.Clear();
            Monitor.Exit(Print_Lock_Object);
            Invalidate();
        }

        private Brush white_brush = new SolidBrush(Color.White);

        // Choose between block updating of the control or just specific rows (which is faster and eliminates flicker)
        protected List<int> updatequeue;

        private short FirstRowi = 0, LastRowi = 0;

        protected object Print_Lock_Object;

        protected Dictionary<Color, Brush> BC_brushes_dict;

        override protected void OnPaint(PaintEventArgs e){
            base.OnPaint(e);
            Monitor.Enter(Print_Lock_Object); // Print_Packet changes the rows and the queue from other threads

            if (updatequeue.Count > 0) {

                // Remove specific index rows in queue and ignore block paint event
                for (int i = updatequeue.Count - 1; i >= 0; i--) {
                    int uQindex = updatequeue[i];
                    if (uQindex < lbxLogData_Size) {
                        Rectangle r = GetItemRectangle(uQindex);
                        OnDrawItem(new DrawItemEventArgs(e.Graphics, this.Font, r, uQindex, DrawItemState.None));
                        updatequeue.RemoveAt(i);
                    }
                    else {
                        updatequeue.RemoveAt(i);
                    }
                }
            }
            else {
                // Block Update
                for (int i = 0; i <= this.Items.Count - 1; i++) {
                    // Only paint visible items
                    Rectangle r = this.GetItemRectangle(i);
                    if (e.ClipRectangle.IntersectsWith(r)) {
                        this.OnDrawItem(new DrawItemEventArgs(e.Graphics, this.Font, r, i, DrawItemState.None));
                    }
                }
            }
            Monitor.Exit(Print_Lock_Object);
        }

        override protected void OnDrawItem(DrawItemEventArgs e) {
            base.OnDrawItem(e);

            // Ignore indexes outside the range of items.
            int idx = e.Index; if (idx < 0 || idx >= this.Items.Count) return;

            string LogDataItem = LogDataList[idx];

            var g = e.Graphics;

            // Fill the background of the row with its color
            g.FillRectangle(LogDataBCList[idx], e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height);

            // Draw each row of text.
            g.DrawString(LogDataItem, e.Font, System.Drawing.Brushes.Black, e.Bounds.X - this.hscroll_position, e.Bounds.Y);
        } // END OnDrawItem()

        // Clear all of the listbox rows in one try, instead of printing a bunch of blank rows.
        public void Clear() {
            Monitor.Enter(Print_Lock_Object);
            for (short row = 0; row < lbxLogData_Size; row++) {
                this.LogDataBCList[row] = white_brush;
                this.LogDataList[row] = "";
                this.Items[row] = "";
            }
            LastRowi = 0;
            Monitor.Exit(Print_Lock_Object);
            Invalidate();
        }

        public void Print_Packet( String next_line, Color BC ){
            Brush b = null;

            Monitor.Enter(Print_Lock_Object); // prevent competing threads from printing concurrently because log order would not be deterministic.

                // First search BCs to see if we have a brush already mapped to a Color.
                b = null;

                if (!BC_brushes_dict.TryGetValue(BC, out b)) {
                    b = new SolidBrush(BC);
                    BC_brushes_dict.Add(BC, b);
                }

                LogDataBCList[LastRowi] = b;
                LogDataList[LastRowi] = next_line;

            // Get the area of the row that was written.
                Rectangle r = this.GetItemRectangle(LastRowi);
                if (updatequeue.Count == 0) { updatequeue.Add(LastRowi); }

            // Move to the next row, wrapping around to the first one, and blank it.
                if (++LastRowi >= lbxLogData_Size) LastRowi = 0;

                LogDataBCList[LastRowi] = white_brush;
                LogDataList[LastRowi] = "";

                updatequeue.Add(LastRowi);

            // Extend the area to be redrawn to cover the next row too.
                r.Height = r.Height + r.Height;

            Invalidate(r); // Calls OnPaint() eventually
            Monitor.Exit(Print_Lock_Object);

        } // END Print_Packet()

    }
}
