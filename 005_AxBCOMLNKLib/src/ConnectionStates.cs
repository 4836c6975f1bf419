namespace AxBCOMLNKLib {
    
    /// <summary>
    /// Values of the link's ConnectionState property and of its Connection event. 3 is the
    /// connected link that the instrument management tests for.
    /// </summary>
    public enum lnkConnection : short {
        lnkOff = 0,
        lnkPending = 2,
        lnkOn = 3,
        lnkFailed = 4,
    }
    
    /// <summary>
    /// The same values under the names the Connection event handlers use.
    /// </summary>
    public enum _DBComLnkEvents : short {
        connectionDISCONNECTED = lnkConnection.lnkOff,
        connectionNEGOTIATING = lnkConnection.lnkPending,
        connectionCONNECTED = lnkConnection.lnkOn,
        connectionFAILED = lnkConnection.lnkFailed,
    }
}
