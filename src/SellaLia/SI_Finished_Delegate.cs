/*
 * Callback receiving the finished item and the reason it finished.
 */
namespace SellaLia
{
    public delegate void SI_Finished_Delegate( ISI_Finished item, Finished_Reason_Enum reason);

}
