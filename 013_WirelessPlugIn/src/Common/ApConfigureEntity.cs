namespace WirelessPlugIn.Common
{
    /// <summary>
    /// The SNMP identifiers of a software download to access points (GetOid.GetApConfigureEntity and
    /// GetManagedApConfigureEntity).
    /// </summary>
    public class ApConfigureEntity
    {
        public string ServerAddress { get; set; }
        public string TransferFilePathName { get; set; }
        public string TftpCommand { get; set; }
        public string TftpUpgradeSettingCommand { get; set; }
        public string WsAPCodeDownloadServerIP { get; set; }
        public string WsAPCodeDownloadFilename { get; set; }
        public string WsAPCodeDownloadMACAddress { get; set; }
        public string WsAPCodeDownloadGroupSize { get; set; }
        public string WsAPCodeDownloadStatus { get; set; }
    }
}
