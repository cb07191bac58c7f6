/*
 * Callback signature receiving a DownloadValvesClass instance; the @ prefix lets the keyword
 * object serve as the parameter name.
 */
namespace SellaLia
{
    public delegate void DownloadValvesDelegate(DownloadValvesClass @object);
}
