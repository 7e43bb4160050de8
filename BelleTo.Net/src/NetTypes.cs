namespace BelleTo.Net
{
    /// <summary>
    /// Kind of network module that answered a search; NetParam.TypeString gives its letter.
    /// </summary>
    public enum BctType
    {
        NON,
        UD_WIFI,
        UD_NET,
        AD_WIFI,
        AD_CAM,
        AD_NET,
        MJ_NET,
        ZL_NET,
        CH_NET9121,
    }

    /// <summary>
    /// What a NetEvent reports: NetUdpClient raises the socket states, NetBroadcast a module found.
    /// </summary>
    public enum NetState
    {
        Listen,
        DisListen,
        ExceptionDis,
        Boardcast,
        Received,
        DeviceOn,
        SearchStart,
        Ready,
        Closed,
        ErrorOccurred,
    }
}
