/*
 * Minimal contract for an object that signals completion through an event and exposes why it
 * finished.
 */
namespace SellaLia
{
    public interface ISI_Finished
    {
        event SI_Finished_Delegate Finished;
        Finished_Reason_Enum Finished_Reason { get; }
    }
}
