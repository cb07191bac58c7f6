/*
 * Callback receiving an array of on-time packet percentages as doubles.
 */
namespace SellaLia
{
    public delegate void Rx_OnTime_Delegate(double[] Percent_Packets_OnTime);
}
