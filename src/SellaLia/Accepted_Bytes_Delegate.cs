/*
 * Declares a callback that receives one double, named as the percentage of bytes accepted.
 */
namespace SellaLia
{
    public delegate void Accepted_Bytes_Delegate(double Percent_Bytes_Accepted);
}
