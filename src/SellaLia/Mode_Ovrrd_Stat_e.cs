namespace SellaLia {
    public enum Mode_Ovrrd_Stat_e : byte {
        none    = 0,
        J1939   = 1,
        RS485   = 2,
        Cab_Control             = RS485,    // the override the PC commands
        Mode_Override_Active    = RS485
    };
}
