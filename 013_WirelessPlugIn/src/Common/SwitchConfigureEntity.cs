/*
 * Holds the SNMP object identifiers that Switch.Run sets to make a switch download a file by TFTP,
 * followed by the identifier it polls for status.
 */
namespace WirelessPlugIn.Common
{
    /// <summary>
    /// The SNMP identifiers of a file download to a switch (GetOid.GetSwitchConfigureEntity).
    /// </summary>
    public class SwitchConfigureEntity
    {
        public string TransferDownloadMode { get; set; }
        public string TransferDownloadServerIP { get; set; }
        public string TransferDownloadPath { get; set; }
        public string TransferFilePathName { get; set; }
        public string FileType { get; set; }
        public string TransferDownloadStart { get; set; }
        public string TransferDownloadStatus { get; set; }
        public string ServerAddressType { get; set; }
        /// <summary>
        /// Run sends the server text here as a string, and sends the same text parsed as an IP
        /// address to TransferDownloadServerIP.
        /// </summary>
        public string ServerAddress { get; set; }
        public string ImageName { get; set; }
        public string TransferDownloadUsername { get; set; }
        public string TransferDownloadPassword { get; set; }
    }
}
