/*
 * Callback receiving an UploadValvesClass instance, using @object as the parameter name.
 */
namespace SellaLia
{
    public delegate void UploadValvesDelegate(UploadValvesClass @object);
}
