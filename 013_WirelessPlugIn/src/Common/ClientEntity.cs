/*
 * Holds the details of one wireless client as plain strings: its addresses, SSID, tunnel address,
 * location, channel, radio, encryption protocol and two status values. The constructor sets every
 * field to an empty string. Each property then reads or writes its field directly, with no
 * conversion or checking.
 */
namespace WirelessPlugIn.Common
{
    public class ClientEntity
    {
        #region 变量定义
        private string ipAddress;
        private string clientMacAddress;
        private string apMacAddress;
        private string sSID;
        private string tunnelIPAddress;
        private string location;
        private string channel;
        private string radio;
        private string encryptionProtocol;
        private string status;
        /// <summary>
        /// Kept separately from status; nothing in this class derives one value from the other.
        /// </summary>
        private string allStatus;
        #endregion

        #region 构造函数
        /// <summary>
        /// Every field starts as "" so that a getter on a new entity returns an empty string rather
        /// than null, unless a caller later assigns null.
        /// </summary>
        public ClientEntity()
        {
            this.ipAddress = "";
            this.clientMacAddress = "";
            this.apMacAddress = "";
            this.sSID = "";
            this.tunnelIPAddress = "";
            this.location = "";
            this.channel = "";
            this.radio = "";
            this.encryptionProtocol = "";
            this.status = "";
            this.allStatus = "";
        }
        #endregion

        #region 方法
        /// <summary>
        /// Setters store the value as given, with no trimming, format check or null guard, so an
        /// address or MAC string is only as valid as whatever the caller passes in.
        /// </summary>
        public string IpAddress
        {
            get { return this.ipAddress; }
            set { this.ipAddress = value; }
        }

        public string ClientMacAddress
        {
            get { return clientMacAddress; }
            set { this.clientMacAddress = value; }
        }

        public string ApMacAddress
        {
            get { return apMacAddress; }
            set { this.apMacAddress = value; }
        }

        public string SSID
        {
            get { return sSID; }
            set { this.sSID = value; }
        }

        public string TunnelIPAddress
        {
            get { return tunnelIPAddress; }
            set { this.tunnelIPAddress = value; }
        }

        public string Location
        {
            get { return location; }
            set { this.location = value; }
        }

        public string Channel
        {
            get { return channel; }
            set { this.channel = value; }
        }

        public string Radio
        {
            get { return radio; }
            set { this.radio = value; }
        }

        public string EncryptionProtocol
        {
            get { return encryptionProtocol; }
            set { this.encryptionProtocol = value; }
        }

        public string Status
        {
            get { return status; }
            set { this.status = value; }
        }

        public string AllStatus
        {
            get { return allStatus; }
            set { this.allStatus = value; }
        }
        #endregion
    }
}
