/*
 * Collects ISI_Finished items and raises one Finished, with itself as sender, once every item has
 * reported; being an ISI_Finished itself, a watcher can be watched in turn. Each item maps to its
 * reported reason, null meaning still pending, and stays subscribed through SI_Finished_CB until
 * removed or cleared. The raised reason is the highest one reported, starting from Completed.
 * reset empties the reasons but keeps the subscriptions, so the same items can be watched another
 * round.
 */
using System;
using System.Collections.Generic;

namespace SellaLia
{
    //TXSI_Watcher_Class base class
    public class TXSI_Watcher_Class : ISI_Finished
    {
        //-----------------------------
        //list management
        //-----------------------------

        //constructors
        public TXSI_Watcher_Class(ISI_Finished[] items_to_add)
        {
            the_watch_list = new Dictionary<ISI_Finished, Object>(items_to_add.Length);
            Completed_result = Finished_Reason_Enum.Completed;
            add(items_to_add);
        }

        public TXSI_Watcher_Class(ISI_Finished TXSI)
        {
            the_watch_list = new Dictionary<ISI_Finished, Object>();
            Completed_result = Finished_Reason_Enum.Completed;
            add(TXSI);
        }

        public TXSI_Watcher_Class()
        {
            the_watch_list = new Dictionary<ISI_Finished, Object>();
            Completed_result = Finished_Reason_Enum.Completed;
        }

        virtual public event SI_Finished_Delegate Finished;


        virtual protected void raise_Finished(ISI_Finished value0, Finished_Reason_Enum value1)
        {
            SI_Finished_Delegate temp = Finished;
            if (temp != null)
            {
                temp(value0, value1);
            }
        }


        //members
        protected Dictionary<ISI_Finished, Object> the_watch_list;
        /// <summary>
        /// A live view of the keys: it follows later add and remove calls, and enumerating it while
        /// they run throws.
        /// </summary>
        public Dictionary<ISI_Finished, Object>.KeyCollection Watching
        {
            get { return the_watch_list.Keys; }
        }

        /// <summary>
        /// Only rises, because the test in SI_Finished_CB is numeric; a reason numbered below
        /// Completed is stored for its item but never reported.
        /// </summary>
        protected Finished_Reason_Enum Completed_result;
        virtual public Finished_Reason_Enum Finished_Reason
        {
            get { return Completed_result; }
        }

        public bool IsWatching(ISI_Finished TXSI)
        {
            return (the_watch_list.ContainsKey(TXSI));
        }


        public bool IsCompleted(ISI_Finished TXSI)
        {
            return (the_watch_list.ContainsKey(TXSI) && (the_watch_list[TXSI] != null));
        }
        public void add(ISI_Finished[] items_to_add)
        {
            ISI_Finished temp;
            int i;
            for (i = 0; i < items_to_add.Length; ++i)
            {
                temp = items_to_add[i];
                add(temp);
            }
        }
        public void add(ISI_Finished TXSI)
        {
            // One subscription per key, so the single unsubscribe in remove fully detaches it. No
            // scan follows, so adding to a fully reported set raises nothing until the new item
            // reports.
            if (!the_watch_list.ContainsKey(TXSI))
            {
                the_watch_list.Add(TXSI, null);
                TXSI.Finished += SI_Finished_CB;
            }
        }

        public void remove(ISI_Finished[] items_to_remove)
        {
            ISI_Finished temp;
            int i;
            for (i = 0; i < items_to_remove.Length; ++i)
            {
                temp = items_to_remove[i];
                if (the_watch_list.ContainsKey(temp))
                {
                    the_watch_list.Remove(temp);
                    temp.Finished -= SI_Finished_CB;
                }
            }
            // Runs even if nothing was removed: with every remaining entry filled, or none left,
            // Finished is raised again.
            scan();
        }

        public void remove(ISI_Finished TXSI)
        {
            if (the_watch_list.ContainsKey(TXSI))
            {
                the_watch_list.Remove(TXSI);
                TXSI.Finished -= SI_Finished_CB;
            }
            scan();
        }

        public void clear()
        {
            foreach (KeyValuePair<ISI_Finished, Object> kvp in the_watch_list)
            {
                kvp.Key.Finished -= SI_Finished_CB;
            }
            the_watch_list.Clear();
            Completed_result = Finished_Reason_Enum.Completed;
        }

        public void reset()
        {
            // Keys are copied so the dictionary is not enumerated while its entries are written.
            foreach (ISI_Finished SF in new List<ISI_Finished>(the_watch_list.Keys))
            {
                the_watch_list[SF] = null;
            }
            Completed_result = Finished_Reason_Enum.Completed;
        }

        protected void scan()
        {
            // Returns at the first pending entry; an empty list falls through and raises Finished
            // at once.
            foreach(Object o in the_watch_list.Values)
            {
                if(o == null)
                    return;
            }
            raise_Finished(this, Completed_result);
        }

        //-------------------------------------------
        //Scheduler Item support
        //-------------------------------------------

        protected void SI_Finished_CB(ISI_Finished item, Finished_Reason_Enum reason)
        {
            // Only the first report counts until reset; a repeated report is ignored and does not
            // raise Finished again.
            if (the_watch_list[item] == null)
            {
                the_watch_list[item] = reason;
                if (reason > Completed_result)
                    Completed_result = reason;
                scan();
            }
        }

    }//end of TXSI_Watcher_Class

}//end of namespace
