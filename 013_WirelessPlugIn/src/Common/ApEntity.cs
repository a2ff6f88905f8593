/*
 * Holds, as strings, the SNMP object identifiers of an access point's attributes for one switch
 * model. The views walk each identifier as a table column instead of storing values here.
 */
namespace WirelessPlugIn.Common
{
    /// <summary>
    /// An access point's SNMP identifiers (filled by GetOid.GetApEntity and GetApStatusEntity).
    /// </summary>
    public class ApEntity
    {
        /// <summary>
        /// The status views show this column as the access point's hardware type.
        /// </summary>
        public string APName { get; set; }
        public string Location { get; set; }
        public string FirmwareVersion { get; set; }
        public string Type { get; set; }
        public string MacAddress { get; set; }
        public string SwitchPort { get; set; }
        public string IP { get; set; }
        public string Age { get; set; }
        public string Status { get; set; }
        public string ConfigurationStatus { get; set; }
        public string Profile { get; set; }
        public string ProfileName { get; set; }
        public string SwitchIP { get; set; }
        public string Radiooid { get; set; }
        public string Channeloid { get; set; }
        public string AuthenticatedClientsoid { get; set; }
    }
}
