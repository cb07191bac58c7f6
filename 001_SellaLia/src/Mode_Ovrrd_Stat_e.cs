namespace SellaLia {
    public enum Mode_Ovrrd_Stat_e : byte {
        none    = 0,
        J1939   = 1,
        RS485   = 2
    };
}
