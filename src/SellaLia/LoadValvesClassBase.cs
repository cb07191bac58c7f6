/*
 * Queues one RS-485 transfer per available valve on COM_485.TX_Scheduler and gathers the outcomes.
 * A start overload first calls start_init, which validates the data and write-enable arrays and
 * resets status, success, sbStatus and the item list; it then builds a download or upload
 * scheduler item per device, subscribes finishLoad to its Finished event and schedules it.
 * finishLoad records each device's outcome in Status and appends failures to ErrorMessage. When
 * the item that finished is the last one queued, finishLoad calls run_callbacks, which hands the
 * loader itself to onError or onNoError so handlers can read its results.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace SellaLia
{
  public abstract class LoadValvesClassBase
  {
    /// <summary>
    /// Items queued by the current start call, in queue order; finishLoad compares against the
    /// final element to know when to run the callbacks.
    /// </summary>
    protected List<ITX_Scheduler_Item> TX_Sched_Item_Loads;
    protected COM_485_Class COM_485;
    /// <summary>
    /// Shared across all items of one run: any failed item sets it false, and it stays false until
    /// the next start_init.
    /// </summary>
    protected Boolean success;
    /// <summary>
    /// Indexed by device ID with 14 entries, allocated anew by each start_init; null before the
    /// first start.
    /// </summary>
    protected LoadValvesStatusEnum[] DeviceStatus;
    protected Boolean[] device_available;
    protected readonly StringBuilder sbStatus;
    /// <summary>
    /// Each start_init stores only the array it validated; the other one keeps whatever it held
    /// before.
    /// </summary>
    public Datum_Convert_Interface[][] MultiDevArrobj;
    public NVM_List[] MultiNVMArrobj;

    public LoadValvesStatusEnum[] Status { get { return DeviceStatus; } }
    public String ErrorMessage { get { return sbStatus.ToString(); } }
    
    public LoadValvesClassBase(COM_485_Class _485_COM, Boolean[] _device_available)
    {
      TX_Sched_Item_Loads = new List<ITX_Scheduler_Item>();
      COM_485 = _485_COM;
      success = true;
      DeviceStatus = null;
      device_available = _device_available;   // device_available is 14 booleans, one for each COM device
      // status displayed to UI as progress indicator, in case of errors that should be displayed.
      sbStatus = new StringBuilder();
      MultiDevArrobj = null;
      MultiNVMArrobj = null;
    }

    /// <summary>
    /// Passes null write enables, which start_init accepts without the shape checks and which
    /// leaves every available device eligible for queuing.
    /// </summary>
    public virtual Boolean start(NVM_List[] multiNVM_Data, ref string Errortext)
    {
      return start(multiNVM_Data, null, ref Errortext);
    }

    public virtual Boolean start(Datum_Convert_Interface[][] multiNVM_Data, ref string Errortext)
    {
      return start(multiNVM_Data, null, ref Errortext);
    }
    
    public abstract Boolean start(NVM_List[] multiNVM_Data, Boolean[][] writeEnabled, ref String Errortext);
    public abstract Boolean start(Datum_Convert_Interface[][] multiNVM_Data, Boolean[][] writeEnabled, ref String Errortext);
    protected abstract void run_callbacks(Boolean success);

    /// <summary>
    /// This handler is assigned to each scheduler item; The
    /// finishLoad handler is called once for each 
    /// valid scheduler item per start() call,
    /// as it is passed to the Tx_Scheduler.
    /// </summary>
    protected void finishLoad(ISI_Finished Tx_Scheduler_Item, Finished_Reason_Enum reason)
    {   // this is always called, even w/ an error, so this is always "pumping the queue" for us
      // Device_ID indexes DeviceStatus directly, so it must lie in 0..13, like the device_id used
      // when the item was queued.
      byte valveid;

      // if this was the last Tx_Scheduler Item for this call to "start", then run the callback
      if ((reason == Finished_Reason_Enum.Completed) && ((Tx_Scheduler_Item as TX_Sched_Item_Download_to_Datum_Array_Class).Extended_Request_Error == Datumx_Error_Enum.None))
      {
        // A Completed item still counts as failed if it carries an extended request error; both
        // conditions must hold for Succeeded.
        valveid = (byte)((Tx_Scheduler_Item as TX_Sched_Item_Download_to_Datum_Array_Class).Device_ID);

        DeviceStatus[valveid] = LoadValvesStatusEnum.Succeeded;
      } else
      {
        valveid = (byte)((Tx_Scheduler_Item as TX_Sched_Item_Download_to_Datum_Array_Class).Device_ID);

        // Any other reason, or Completed with an extended error, marks the device Failed and
        // clears success for the whole run. It also adds a newline-led message to sbStatus naming
        // the device's ID_types_e value and the item's extended_error_message.
        DeviceStatus[valveid] = LoadValvesStatusEnum.Failed;
        success = false;
        sbStatus.AppendFormat("\nError communicating with valve \"{0}\":\n{1}",
          ((ID_types_e)(Tx_Scheduler_Item as TX_Sched_Item_Download_to_Datum_Array_Class).Device_ID).ToString(),
          (Tx_Scheduler_Item as TX_Sched_Item_Download_to_Datum_Array_Class).extended_error_message);
      }

      // The item is compared by reference against the last item queued, so the callbacks run once
      // per start, when that particular item finishes, whichever others have reported by then.
      if (Tx_Scheduler_Item == TX_Sched_Item_Loads[TX_Sched_Item_Loads.Count - 1])
      {
        run_callbacks(success);
      }
    }
    
    protected Boolean start_init(NVM_List[] multiNVM_Data, Boolean[][] writeEnabled, ref string Errortext)
    {
      // check_array_bounds requires device_available to have exactly 14 entries, and every
      // NVM_List of an available device to be non-null and share one runtime type; the length it
      // reports is not used here.
      uint subarray_length = 0;

      // sanity check
      if (!DumpRoutines.check_array_bounds(multiNVM_Data, ref subarray_length, device_available, ref Errortext)) // device_available is never null,
      {
        // errortext filled in be sub-call
        return false;
      }

      // writeEnabled is optional and may be null; thus the sanity check is a bit different than for multiNVM_Data
      if (writeEnabled != null)
      {
        // Shape rules for write enables: the same outer length, a write-enable array exactly where
        // a data list exists (slots of unavailable devices included), and equal inner length; for
        // example, a list of 120 datums needs 120 flags.
        if (multiNVM_Data.GetLength(0) != writeEnabled.GetLength(0))
        {
          Errortext = "MultiDevWriteEnArr is not same size (1)";
          return false;
        }
        for (int i = 0; i < multiNVM_Data.GetLength(0); i++)
        {
          NVM_List NVM_Data = multiNVM_Data[i];
          
          // both null is fine., otherwise...
          if ((NVM_Data == null && writeEnabled[i] != null) ||
              (NVM_Data != null && writeEnabled[i] == null))
          {
            Errortext = "MultiDevWriteEnArr is not same size (2)";
            return false;
          }
          if (NVM_Data != null && writeEnabled[i] != null &&
              NVM_Data.NVM_Datum_Array.GetLength(0) != writeEnabled[i].GetLength(0))
          {
            Errortext = "MultiDevWriteEnArr is not same size (3)";
            return false;
          }
        }
      }
      // State is reset only after every check passes, so a rejected start leaves the previous
      // run's Status, ErrorMessage and items intact.
      MultiNVMArrobj = multiNVM_Data;
      DeviceStatus = new LoadValvesStatusEnum[14];
      success = true;
      sbStatus.Clear();
      // Clearing the list matters for finishLoad, because its last element must belong to this
      // run.
      TX_Sched_Item_Loads.Clear();
      return true;
    }

    protected Boolean start_init(Datum_Convert_Interface[][] multiNVM_Data, Boolean[][] writeEnabled, ref string Errortext)
    {
      // Here check_array_bounds only requires 14 slots whose non-null arrays share one length;
      // device_available is not consulted.
      uint subarray_length = 0;

      // sanity check
      if (!DumpRoutines.check_array_bounds(multiNVM_Data, ref subarray_length, ref Errortext))
      {
        // errortext filled in be sub-call
        return false;
      }

      // writeEnabled is optional and may be null; thus the sanity check is a bit different than for multiNVM_Data
      if (writeEnabled != null)
      {
        if (multiNVM_Data.GetLength(0) != writeEnabled.GetLength(0))
        {
          Errortext = "MultiDevWriteEnArr is not same size (1)";
          return false;
        }
        for (int i = 0; i < multiNVM_Data.GetLength(0); i++)
        {
          Datum_Convert_Interface[] NVM_Data = multiNVM_Data[i];

          // both null is fine., otherwise...
          if ((NVM_Data == null && writeEnabled[i] != null) ||
              (NVM_Data != null && writeEnabled[i] == null))
          {
            Errortext = "MultiDevWriteEnArr is not same size (2)";
            return false;
          }
          if (NVM_Data != null)
          {
            Boolean[] enabled = writeEnabled[i];
            if (enabled != null && (multiNVM_Data[i].GetLength(0) != enabled.GetLength(0)))
            {
              Errortext = "MultiDevWriteEnArr is not same size (3)";
              return false;
            }
          }
        }
      }
      MultiDevArrobj = multiNVM_Data;
      DeviceStatus = new LoadValvesStatusEnum[14];
      success = true;
      sbStatus.Clear();
      TX_Sched_Item_Loads.Clear();
      return true;
    }
  }
  

  public class DownloadValvesClass : LoadValvesClassBase
  {
    protected DownloadValvesDelegate onError;
    protected DownloadValvesDelegate onNoError;

    /// <summary>
    /// One delegate serves both outcomes; the handler tells them apart through Status or
    /// ErrorMessage.
    /// </summary>
    public DownloadValvesClass(COM_485_Class _485_COM, Boolean[] _device_available, DownloadValvesDelegate _onFinish) 
      : base(_485_COM, _device_available)
    {
      onError   = _onFinish;
      onNoError = _onFinish;
    }

    public DownloadValvesClass(COM_485_Class _485_COM, Boolean[] _device_available, DownloadValvesDelegate _onError, DownloadValvesDelegate _onNoError)
      : base(_485_COM, _device_available)
    {
      onError   = _onError;
      onNoError = _onNoError;
    }

    /// <summary>
    /// success is the run-wide flag passed in from finishLoad, not a single item's result.
    /// </summary>
    protected override void run_callbacks(Boolean success)
    {
      if (success)
      {
        onNoError(this);
      }
      else
      {
        onError(this);
      }
    }

    public override Boolean start(NVM_List[] multiNVM_Data, Boolean[][] writeEnabled, ref String Errortext)
    {
      if (!start_init(multiNVM_Data, writeEnabled, ref Errortext))
      {
        return false;
      }
      
      // Queue a sequence of tasks to the Tx Scheduler
      for (byte device_id = 0; device_id < device_available.Length; device_id++)
      {
        // Loops over device_available, which start_init has checked to be 14 long; device_id is
        // the scheduler ID and also the index into both arrays.
        Boolean[] writeEnabledArr;

        if (device_available[device_id] == true)
        {
          TX_Scheduler_Item_Class TxItem;
        
          
          // get the writeEnabled
          if (writeEnabled != null)
          {
            writeEnabledArr = writeEnabled[device_id];
          } else
          {
            writeEnabledArr = null;
          }

          // The item receives the device's datum array itself, with null write enables when none
          // were given; finishLoad is subscribed before the item is scheduled.
          TxItem = new TX_Sched_Item_Download_to_Datum_Array_Class((ID_types_e)device_id, multiNVM_Data[device_id].NVM_Datum_Array, writeEnabledArr);

          TxItem.Finished += new SI_Finished_Delegate(finishLoad);

          TX_Sched_Item_Loads.Add(TxItem);
          COM_485.TX_Scheduler.Schedule_Item(TxItem);
        }
      }
      // True is returned even when no device is available; in that case nothing is queued,
      // finishLoad never runs and no callback follows.
      return true;
    }

    public override Boolean start(Datum_Convert_Interface[][] multiNVM_Data, Boolean[][] writeEnabled, ref String Errortext)
    {
      if (!start_init(multiNVM_Data, writeEnabled, ref Errortext))
      {
        return false;
      }
      // Queue a sequence of tasks to the Tx Scheduler
      for (byte device_id = 0; device_id < device_available.Length; device_id++)
      {
        Boolean[] writeEnabledArr;

        if (device_available[device_id] == true)
        {
          TX_Scheduler_Item_Class TxItem;


          // get the writeEnabled
          if (writeEnabled != null)
          {
            writeEnabledArr = writeEnabled[device_id];
          }
          else
          {
            writeEnabledArr = null;
          }

          // Same queuing as the NVM_List overload, except that the device's
          // Datum_Convert_Interface array is passed directly.
          TxItem = new TX_Sched_Item_Download_to_Datum_Array_Class((ID_types_e)device_id, multiNVM_Data[device_id], writeEnabledArr);

          TxItem.Finished += new SI_Finished_Delegate(finishLoad);

          TX_Sched_Item_Loads.Add(TxItem);
          COM_485.TX_Scheduler.Schedule_Item(TxItem);
        }
      }
      return true;
    }
  }

  public class UploadValvesClass : LoadValvesClassBase
  {
    protected UploadValvesDelegate onError;
    protected UploadValvesDelegate onNoError;

    public UploadValvesClass(COM_485_Class _485_COM, Boolean[] _device_available, UploadValvesDelegate _onFinish) 
      : base(_485_COM, _device_available)
    { onError   = _onFinish;
      onNoError = _onFinish;
    }

    public UploadValvesClass(COM_485_Class _485_COM, Boolean[] _device_available, UploadValvesDelegate _onError, UploadValvesDelegate _onNoError) 
      : base(_485_COM, _device_available)
    { onError   = _onError;
      onNoError = _onNoError;
    }

    protected override void run_callbacks(Boolean success)
    {
      if (success)
      {
        onNoError(this);
      }
      else
      {
        onError(this);
      }
    }

    public override Boolean start(NVM_List[] multiNVM_Data, Boolean[][] writeEnabled, ref String Errortext)
    {
      if (!start_init(multiNVM_Data, writeEnabled, ref Errortext))
      {
        return false;
      }
      // Queue a sequence of tasks to the Tx Scheduler
      for (byte device_id = 0; device_id < device_available.Length; device_id++)
      {

        if (device_available[device_id])
        {
          TX_Scheduler_Item_Class TxItem;
          Boolean[] writeEnabledArr;

          // get the writeEnabled
          if (writeEnabled != null)
          {
            writeEnabledArr = writeEnabled[device_id];

            // A device whose flags are all false is skipped: {false,false,true} queues it, but
            // {false,false,false} does not, and an empty array skips it too.
            Boolean anywriteenabled = false;
            for (int i = 0; i < writeEnabledArr.Length; i++)
            {
              if (writeEnabledArr[i])
              {
                anywriteenabled = true;
                break;
              }
            }

            if (!anywriteenabled)
            {
              continue;
            }
          }
          else
          {
            writeEnabledArr = null;
          }

          // Upload items use the same finishLoad handler, which reads Device_ID and the error
          // fields through the download item type.
          TxItem = new TX_Sched_Item_Upload_Datum_Array_Class((ID_types_e)device_id, multiNVM_Data[device_id].NVM_Datum_Array, writeEnabledArr);

          TxItem.Finished += new SI_Finished_Delegate(finishLoad);

          TX_Sched_Item_Loads.Add(TxItem);
          COM_485.TX_Scheduler.Schedule_Item(TxItem);
        }
      }
      // Unlike download, an empty queue is an error: if every available device was skipped, or
      // none is available, start returns false with "Nothing to do." and no callback runs.
      if (TX_Sched_Item_Loads.Count > 0)
      {
        return true;
      }
      else
      {
        Errortext = "Nothing to do.";
        return false;
      }
    }
    public override Boolean start(Datum_Convert_Interface[][] multiNVM_Data, Boolean[][] writeEnabled, ref String Errortext)
    {
      if (!start_init(multiNVM_Data, writeEnabled, ref Errortext))
      {
        return false;
      }
      // Queue a sequence of tasks to the Tx Scheduler
      for (byte device_id = 0; device_id < device_available.Length; device_id++)
      {

        if (device_available[device_id])
        {
          TX_Scheduler_Item_Class TxItem;
          Boolean[] writeEnabledArr;

          // get the writeEnabled
          if (writeEnabled != null)
          {
            writeEnabledArr = writeEnabled[device_id];

            Boolean anywriteenabled = false;
            for (int i = 0; i < writeEnabledArr.Length; i++)
            {
              if (writeEnabledArr[i])
              {
                anywriteenabled = true;
                break;
              }
            }

            if (!anywriteenabled)
            {
              continue;
            }
          }
          else
          {
            writeEnabledArr = null;
          }

          // The device's Datum_Convert_Interface array is handed over directly; slots of skipped
          // devices are never read.
          TxItem = new TX_Sched_Item_Upload_Datum_Array_Class((ID_types_e)device_id, multiNVM_Data[device_id], writeEnabledArr);

          TxItem.Finished += new SI_Finished_Delegate(finishLoad);

          TX_Sched_Item_Loads.Add(TxItem);
          COM_485.TX_Scheduler.Schedule_Item(TxItem);
        }
      }
      if (TX_Sched_Item_Loads.Count > 0)
      {
        return true;
      }
      else
      {
        Errortext = "Nothing to do.";
        return false;
      }
    }
   
  }
}
