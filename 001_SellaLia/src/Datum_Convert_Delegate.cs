namespace SellaLia
{
    public delegate void Next_Changed_Delegate(Datum_Convert_Interface datum);
    public delegate void Operation_Delegate(Datum_Convert_Interface datum, Operation_Enum type);
    public enum Operation_Enum {
        Committed,
        Reverted
    }
}
