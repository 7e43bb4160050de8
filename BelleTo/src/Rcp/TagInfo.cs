namespace BelleTo.Rcp
{
    /// <summary>What RcpBase.ParsePacket reads from a reply: the tag's EPC, or the data read, in hex.</summary>
    public class TagInfo
    {
        public string EPC { get; set; } = "";
        public string DataString { get; set; } = "";
    }
}
