/*
 * Sixteen byte-sized fault codes; with no explicit values they run from 0 for FC_11 to 15 for
 * FC_44.
 */
namespace SellaLia
{
    public enum Faultcodes_Enum : byte {
        FC_11,  
        FC_12,  
        FC_13,  
        FC_14,  
        FC_21,  
        FC_22,  
        FC_23,  
        FC_24,  
        FC_31,  
        FC_32,  
        FC_33,  
        FC_34,  
        FC_41,  
        FC_42,  
        FC_43,  
        FC_44   
    };
}
