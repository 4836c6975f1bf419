namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    /// <summary>
    /// The link states that InstrumentManager casts from the BComLnk connection codes.
    /// </summary>
    public enum ConnectionState
    {
        Offline = 1,
        Ready = 3
    }

    public enum LogLevel
    {
        Normal,
        Success,
        Critical
    }

    /// <summary>
    /// The three calibration points of the air temperature sensor (4, 25 and 45 degrees).
    /// </summary>
    public enum Resistance
    {
        R4,
        R25,
        R45
    }
}
