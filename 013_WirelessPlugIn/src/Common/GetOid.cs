/*
 * Builds plain entity objects for switches, access points and clients from application settings.
 * Each key is a fixed prefix, an underscore and the caller's device type, so "TotalAPs_" with
 * "DWS-3026" gives "TotalAPs_DWS-3026". Every lookup has its own try/catch: a missing key makes
 * the AppSettings indexer yield null, ToString then throws, and only that field becomes an empty
 * string while the other fields are still read. The class keeps no state, and only
 * GetSwitchEntityGlobal builds on another method, extending the result of GetSwitchEntityStatics.
 * Values are passed through as raw strings with no parsing or validation.
 */
using System;
using System.Configuration;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace WirelessPlugIn.Common
{
    /// <summary>
    /// Holds no fields, so one instance can serve any number of calls and device types. Each result
    /// depends only on the DeviceType argument and the application settings.
    /// </summary>
    public class GetOid
    {
        /// <summary>
        /// There is nothing to initialise; all lookups happen inside the getter methods.
        /// </summary>
        public GetOid()
        {

        }
        /// <summary>
        /// This method will be used to get switch configuration details
        /// </summary>
        /// <param name="DeviceType">1. dWS-3024, 2: dWS-3026</param>
       public SwitchEntity GetSwitchEntity(string DeviceType)
       {
           // A fresh entity is made on each call, so results from separate calls never share an
           // object.
           SwitchEntity switchentity = new SwitchEntity();
           // Each setting gets its own try so that one missing key does not stop the rest.
           // AppSettings returns null for an absent key, the ToString call then throws
           // NullReferenceException, and the catch substitutes an empty string.
           try
           {
               // DeviceType is not trimmed in this method, unlike in GetSwitchConfigureEntity. So
               // " DWS-3024" with a leading space looks up "SwitchName_ DWS-3024", a different
               // key. A null DeviceType concatenates as empty, giving the key "SwitchName_".
               switchentity.SysName = System.Configuration.ConfigurationSettings.AppSettings["SwitchName_" + DeviceType].ToString();
           }
           catch
           {
               // The bare catch turns any exception from this read into an empty field, not only
               // the null case.
               switchentity.SysName = "";
           }

           try
           {
               switchentity.SysDescription = System.Configuration.ConfigurationSettings.AppSettings["SysDescription_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.SysDescription = "";
           }

           try
           {
               // The Location_ and Firmversion_ keys are also read by GetApEntity. A switch and an
               // access point queried with the same DeviceType therefore receive the same strings
               // for these two fields.
               switchentity.Location = System.Configuration.ConfigurationSettings.AppSettings["Location_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.Location = "";
           }

           try
           {
               switchentity.FirmwareVersion = System.Configuration.ConfigurationSettings.AppSettings["Firmversion_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.FirmwareVersion = "";
           }

           try
           {
               switchentity.PeerID = System.Configuration.ConfigurationSettings.AppSettings["PeerID_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.PeerID = "";
           }
           // The entity is returned even when every key was missing; an all-empty result is the
           // only sign that nothing matched.
           return switchentity;
       }
       /// <summary>
       /// Reads only the TotalClients_ key, the same one GetSwitchEntityStatics reads, so both give
       /// the same string for a given DeviceType. Every other field of the returned entity is left
       /// as SwitchEntity itself initialises it.
       /// </summary>
       public SwitchEntity GetSwitchClientSwitchReport(string DeviceType)
       {
           SwitchEntity switchentity = new SwitchEntity();
           try
           {
               switchentity.TotalClients = System.Configuration.ConfigurationSettings.AppSettings["TotalClients_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.TotalClients = "";
           }
           return switchentity;
       }
        /// <summary>
        /// This method will be used to get switch statistics details
        /// </summary>
        /// <param name="DeviceType">1. dWS-3024, 2: dWS-3026</param>
       public SwitchEntity GetSwitchEntityStatics(string DeviceType)
       {
           // Fills the statistics fields with one independent lookup each. No lookup depends on
           // another, so their order does not change the result.
           SwitchEntity switchentity = new SwitchEntity();
           try
           {
               // The key prefix differs from the property name (TotalAPs_ feeds
               // TotalAccessPoints), so the configuration must use the key spellings written here,
               // not the property names.
               switchentity.TotalAccessPoints = System.Configuration.ConfigurationSettings.AppSettings["TotalAPs_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.TotalAccessPoints = "";
           }

           try
           {
               switchentity.TotalClients = System.Configuration.ConfigurationSettings.AppSettings["TotalClients_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.TotalClients = "";
           }

           try
           {
               switchentity.ManagedAccessPoints = System.Configuration.ConfigurationSettings.AppSettings["TotalManagedAPs_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.ManagedAccessPoints = "";
           }

           try
           {
               switchentity.AuthenticatedClients = System.Configuration.ConfigurationSettings.AppSettings["TotalAuthenticatedClients_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.AuthenticatedClients = "";
           }

           try
           {
               switchentity.DiscoveredAccessPoints = System.Configuration.ConfigurationSettings.AppSettings["TotalDiscoveredAPs_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.DiscoveredAccessPoints = "";
           }

           try
           {
               // IpAddress is filled here and not in GetSwitchEntity. Callers that need the
               // address must use this method or GetSwitchEntityGlobal.
               switchentity.IpAddress = System.Configuration.ConfigurationSettings.AppSettings["IPAddress_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.IpAddress = "";
           }

           try
           {
               switchentity.ConnectionFailedAccessPoints  = System.Configuration.ConfigurationSettings.AppSettings["TotalConnectionFailedAPs_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.ConnectionFailedAccessPoints = "";
           }

           try
           {
               switchentity.ClusterPriority = System.Configuration.ConfigurationSettings.AppSettings["ClusterPriority_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.ClusterPriority = "";
           }

           try
           {
               // The maximum managed count is kept as text beside ManagedAccessPoints; nothing
               // here compares the two or checks that either is numeric.
               switchentity.MaximumManagedAccessPoints = System.Configuration.ConfigurationSettings.AppSettings["MaximumManagedAccessPoints_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.MaximumManagedAccessPoints= "";
           }

           try
           {
               switchentity.DistributedTunnelClients = System.Configuration.ConfigurationSettings.AppSettings["DistributedTunnelClients_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.DistributedTunnelClients = "";
           }

           try
           {
               switchentity.WlanUtilization = System.Configuration.ConfigurationSettings.AppSettings["WLANUtilization_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanUtilization = "";
           }

           try
           {
               // The traffic counters are stored exactly as read from configuration, so a setting
               // of "12345" stays the text "12345". Any numeric conversion is left to the
               // consumer.
               switchentity.WlanBytesTransmitted = System.Configuration.ConfigurationSettings.AppSettings["TotalWLANBytesTransmitted_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanBytesTransmitted = "";
           }

           try
           {
               switchentity.WlanPacketsTransmitted = System.Configuration.ConfigurationSettings.AppSettings["TotalWLANPktsTransmitted_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanPacketsTransmitted = "";
           }

           try
           {
               switchentity.WlanBytesReceived = System.Configuration.ConfigurationSettings.AppSettings["TotalWLANBytesRecvd_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanBytesReceived = "";
           }

           try
           {
               switchentity.WlanPacketsReceived = System.Configuration.ConfigurationSettings.AppSettings["TotalWLANPktsRecvd_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanPacketsReceived = "";
           }

           try
           {
               // The dropped-traffic fields follow the same pattern: one key per field, with an
               // empty string when the key is absent.
               switchentity.WlanBytesTransmitDropped = System.Configuration.ConfigurationSettings.AppSettings["TotalWLANBytesTransmitDropped_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanBytesTransmitDropped = "";
           }

           try
           {
               switchentity.WlanPacketsTransmitDropped = System.Configuration.ConfigurationSettings.AppSettings["TotalWLANPktsTransmitDropped_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanPacketsTransmitDropped = "";
           }

           try
           {
               switchentity.WlanBytesReceiveDropped  = System.Configuration.ConfigurationSettings.AppSettings["TotalWLANBytesReceiveDropped_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanBytesReceiveDropped = "";
           }

           try
           {
               switchentity.WlanPacketsReceiveDropped = System.Configuration.ConfigurationSettings.AppSettings["TotalWLANPktsReceiveDropped_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.WlanPacketsReceiveDropped = "";
           }
           // Every field this method sets is a string, either the setting's value or empty.
           return switchentity;
       }
        /// <summary>
        /// This method will be used to get switch statistics details\
        /// </summary>
        /// <param name="DeviceType">1. dWS-3024, 2: dWS-3026</param>
       public SwitchEntity GetSwitchEntityGlobal(string DeviceType)
       {
           SwitchEntity switchentity = new SwitchEntity();
           // The statistics lookup supplies the object that is returned, so every field set by
           // GetSwitchEntityStatics is present. The lookups below only add the global-only fields
           // to it.
           switchentity = GetSwitchEntityStatics(DeviceType);

           try
           {
               // DeviceType is not trimmed here either, so both sets of keys are looked up with
               // the exact string passed in.
               switchentity.RogueAccessPoints = System.Configuration.ConfigurationSettings.AppSettings["TotalRogueAPs_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.RogueAccessPoints = "";
           }

           try
           {
               switchentity.StandaloneAccessPoints = System.Configuration.ConfigurationSettings.AppSettings["TotalStandaloneAPs_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.StandaloneAccessPoints = "";
           }

           try
           {
               switchentity.DetectedClients = System.Configuration.ConfigurationSettings.AppSettings["TotalDetectedClients_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.DetectedClients = "";
           }

           // Count and limit come from two separate keys and are stored side by side; no check
           // relates one to the other.
           try
           {
               switchentity.RogueAPMitigationCount = System.Configuration.ConfigurationSettings.AppSettings["RogueAPMitigationCount_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.RogueAPMitigationCount = "";
           }

           try
           {
               switchentity.RogueAPMitigationLimit = System.Configuration.ConfigurationSettings.AppSettings["RogueAPMitigationLimit_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.RogueAPMitigationLimit = "";
           }

               try
           {
               switchentity.MaximumAssociatedClients = System.Configuration.ConfigurationSettings.AppSettings["MaximumAssociatedClients_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.MaximumAssociatedClients = "";
           }

           try
           {
               switchentity.MaximumDetectedClients = System.Configuration.ConfigurationSettings.AppSettings["MaximumDetectedClients_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.MaximumDetectedClients = "";
           }

           try
           {
               // Key names are longer than the property names
               // (MaximumDetectedClientPreAuthenticationHistoryEntries_ feeds
               // MaximumPreauthenticationHistoryEntries). Renaming a property therefore does not
               // change which key is read.
               switchentity.MaximumPreauthenticationHistoryEntries = System.Configuration.ConfigurationSettings.AppSettings["MaximumDetectedClientPreAuthenticationHistoryEntries_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.MaximumPreauthenticationHistoryEntries = "";
           }

           try
           {
               switchentity.TotalPreauthenticationHistoryEntries = System.Configuration.ConfigurationSettings.AppSettings["TotalDetectedClientPreAuthenticationHistoryEntries_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.TotalPreauthenticationHistoryEntries = "";
           }

           try
           {
               switchentity.MaximumRoamHistoryEntries = System.Configuration.ConfigurationSettings.AppSettings["MaximumDetectedClientRoamHistoryEntries_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.MaximumRoamHistoryEntries = "";
           }

           try
           {
               switchentity.TotalRoamHistoryEntries = System.Configuration.ConfigurationSettings.AppSettings["TotalDetectedClientRoamHistoryEntries_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.TotalRoamHistoryEntries = "";
           }
           try
           {
               // This value is read with the same prefix-plus-DeviceType rule as the fields above
               // it.
               switchentity.AssociatedClientTxDataRateOid = System.Configuration.ConfigurationSettings.AppSettings["wsAssociatedClientTxDataRate_" + DeviceType].ToString();
           }
           catch
           {
               // Unlike every other fallback in this class, a missing key leaves
               // AssociatedClientTxDataRateOid null rather than empty. Callers must test for null,
               // not only for an empty string.
               switchentity.AssociatedClientTxDataRateOid = null;
           }
           return switchentity;
       }
        /// <summary>
        /// This method will be used to get switch configuration details
        /// </summary>
        /// <param name="DeviceType">1. dWS-3024, 2: dWS-3026</param>
       public SwitchConfigureEntity GetSwitchConfigureEntity(string DeviceType)
       {
           // Trimming first means " DWS-3026 " and "DWS-3026" read the same keys. It also means a
           // null DeviceType throws NullReferenceException here, outside any try, and reaches the
           // caller instead of producing an empty entity.
           DeviceType = DeviceType.Trim();
           SwitchConfigureEntity switchconfigureentity = new SwitchConfigureEntity();
           try
           {
               switchconfigureentity.TransferDownloadMode = System.Configuration.ConfigurationSettings.AppSettings["TransferDownloadMode_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.TransferDownloadMode = "";
           }

           try
           {
               // Keys in this method are abbreviated differently from the properties:
               // TransferDownServerIP_ feeds TransferDownloadServerIP, and TransferDownPath_ feeds
               // TransferDownloadPath.
               switchconfigureentity.TransferDownloadServerIP = System.Configuration.ConfigurationSettings.AppSettings["TransferDownServerIP_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.TransferDownloadServerIP = "";
           }

           try
           {
               switchconfigureentity.TransferDownloadPath = System.Configuration.ConfigurationSettings.AppSettings["TransferDownPath_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.TransferDownloadPath = "";
           }
           // TransferFilePathName is read from the TransferDownFilename_ key.
           try
           {
               switchconfigureentity.TransferFilePathName = System.Configuration.ConfigurationSettings.AppSettings["TransferDownFilename_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.TransferFilePathName = "";
           }

           try
           {
               // FileType comes from TransferDownDataType_ and is stored as text; no allowed set
               // of values is enforced here.
               switchconfigureentity.FileType = System.Configuration.ConfigurationSettings.AppSettings["TransferDownDataType_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.FileType = "";
           }
           try
           {
               // The start and status values are two independent keys, so either can be filled
               // while the other is empty.
               switchconfigureentity.TransferDownloadStart = System.Configuration.ConfigurationSettings.AppSettings["TransferDownStart_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.TransferDownloadStart = "";
           }

           try
           {
               switchconfigureentity.TransferDownloadStatus = System.Configuration.ConfigurationSettings.AppSettings["TransferDownStatus_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.TransferDownloadStatus = "";
           }

           try
           {
               switchconfigureentity.ServerAddressType = System.Configuration.ConfigurationSettings.AppSettings["TransferDownServerAddressType_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.ServerAddressType = "";
           }

           try
           {
               // ServerAddress and ServerAddressType come from their own keys, separate from
               // TransferDownloadServerIP; nothing here relates them.
               switchconfigureentity.ServerAddress = System.Configuration.ConfigurationSettings.AppSettings["TransferDownServerAddress_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.ServerAddress = "";
           }

           try
           {
               switchconfigureentity.ImageName = System.Configuration.ConfigurationSettings.AppSettings["TransferDownImagename_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.ImageName = "";
           }

           try
           {
               switchconfigureentity.TransferDownloadUsername = System.Configuration.ConfigurationSettings.AppSettings["TransferDownUsername_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.TransferDownloadUsername = "";
           }

           try
           {
               // This field is read the same way as every other: the stored string is copied into
               // the entity unchanged, and a missing key gives an empty string.
               switchconfigureentity.TransferDownloadPassword = System.Configuration.ConfigurationSettings.AppSettings["TransferDownPassword_" + DeviceType].ToString();
           }
           catch
           {
               switchconfigureentity.TransferDownloadPassword = "";
           }

           return switchconfigureentity;
       }
        /// <summary>
        /// This method will be used to get Access Point configuration details
        /// </summary>
        /// <param name="DeviceType">1. dWS-3024, 2: dWS-3026</param>
       public ApEntity GetApEntity(string DeviceType)
       {
           // There is no Trim here, so DeviceType must match the key suffix exactly, including any
           // surrounding whitespace.
           ApEntity apentity = new ApEntity();
           try
           {
               // APName here comes from APName_. GetApStatusEntity fills the same property from a
               // different key.
               apentity.APName = System.Configuration.ConfigurationSettings.AppSettings["APName_" + DeviceType].ToString();
           }
           catch
           {
               apentity.APName = "";
           }

           try
           {
               apentity.Location = System.Configuration.ConfigurationSettings.AppSettings["Location_" + DeviceType].ToString();
           }
           catch
           {
               apentity.Location = "";
           }

           try
           {
               apentity.FirmwareVersion = System.Configuration.ConfigurationSettings.AppSettings["Firmversion_" + DeviceType].ToString();
           }
           catch
           {
               apentity.FirmwareVersion = "";
           }
           try
           {
               apentity.Type = System.Configuration.ConfigurationSettings.AppSettings["Type_" + DeviceType].ToString();
           }
           catch
           {
               apentity.Type = "";
           }

           return apentity;
       }
        /// <summary>
        /// This method will be used to get Access Point Configuration details
        /// </summary>
        /// <param name="DeviceType">1. dWS-3024, 2: dWS-3026</param>
       public ApConfigureEntity GetApConfigureEntity(string DeviceType)
       {
           // Same trimming rule as GetSwitchConfigureEntity: whitespace is dropped before building
           // keys, and a null argument throws before any lookup.
           DeviceType = DeviceType.Trim();
           ApConfigureEntity apconfigureentity = new ApConfigureEntity();
           try
           {
               // ServerAddress here comes from tftpServerIPAddress_, not from the
               // TransferDownServerAddress_ key that GetSwitchConfigureEntity uses for its own
               // ServerAddress.
               apconfigureentity.ServerAddress = System.Configuration.ConfigurationSettings.AppSettings["tftpServerIPAddress_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.ServerAddress = "";
           }

           try
           {
               // The remote file name goes into TransferFilePathName, the same property name that
               // GetSwitchConfigureEntity fills from TransferDownFilename_.
               apconfigureentity.TransferFilePathName = System.Configuration.ConfigurationSettings.AppSettings["tftpRemoteFileName_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.TransferFilePathName = "";
           }


           try
           {
               // TftpCommand and TftpUpgradeSettingCommand are separate keys.
               // GetManagedApConfigureEntity reads neither, filling a different set of fields on
               // the same ApConfigureEntity type.
               apconfigureentity.TftpCommand = System.Configuration.ConfigurationSettings.AppSettings["tftpCommand_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.TftpCommand = "";
           }

           try
           {
               apconfigureentity.TftpUpgradeSettingCommand = System.Configuration.ConfigurationSettings.AppSettings["tftpUpgradeSettingCommand_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.TftpUpgradeSettingCommand = "";
           }

           return apconfigureentity;
       }
       /// <summary>
       /// Fills ApEntity from the Managed* keys, while GetApEntity fills it from APName_,
       /// Location_, Firmversion_ and Type_. The two methods share the entity type but read no
       /// common key.
       /// </summary>
       public ApEntity GetApStatusEntity(string DeviceType)
       {
           DeviceType = DeviceType.Trim();
           ApEntity apentity = new ApEntity();
           try
           {
               // Each managed access point field has its own key; a missing key empties only that
               // field.
               apentity.MacAddress  = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPMacAddress_" + DeviceType].ToString();
           }
           catch
           {
               apentity.MacAddress = "";
           }

           try
           {
               apentity.Location = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPLocation_" + DeviceType].ToString();
           }
           catch
           {
               apentity.Location = "";
           }

           try
           {
               // The switch port key is ManagedSwitchPort_, without the AP that most neighbouring
               // keys have, and it must be spelled that way in the configuration.
               apentity.SwitchPort = System.Configuration.ConfigurationSettings.AppSettings["ManagedSwitchPort_" + DeviceType].ToString();
           }
           catch
           {
               apentity.SwitchPort = "";
           }

           try
           {
               apentity.IP = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPIpAddress_" + DeviceType].ToString();
           }
           catch
           {
               apentity.IP = "";
           }

           try
           {
               // FirmwareVersion here holds the ManagedAPSoftwareVersion_ setting, not
               // Firmversion_ as in GetApEntity.
               apentity.FirmwareVersion = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPSoftwareVersion_" + DeviceType].ToString();
           }
           catch
           {
               apentity.FirmwareVersion = "";
           }

           try
           {
               // Age is stored as text; no unit or numeric format is applied here.
               apentity.Age = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPAge_" + DeviceType].ToString();
           }
           catch
           {
               apentity.Age = "";
           }

           try
           {
               // Status and ConfigurationStatus are read from separate keys and are not derived
               // from one another.
               apentity.Status = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPStatus_" + DeviceType].ToString();
           }
           catch
           {
               apentity.Status = "";
           }

           try
           {
               apentity.ConfigurationStatus = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPConfigurationStatus_" + DeviceType].ToString();
           }
           catch
           {
               apentity.ConfigurationStatus = "";
           }
           try
           {
               // Profile reads ManagedAProfile_, which is distinct from the ManagedAPProfileName_
               // key read just below. Both keys must exist for both fields to be filled.
               apentity.Profile = System.Configuration.ConfigurationSettings.AppSettings["ManagedAProfile_" + DeviceType].ToString();
           }
           catch
           {
               apentity.Profile = "";
           }

           try
           {
               apentity.ProfileName = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPProfileName_" + DeviceType].ToString();
           }
           catch
           {
               apentity.ProfileName = "";
           }

           try
           {
               apentity.SwitchIP = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPSwitchIpAddress_" + DeviceType].ToString();
           }
           catch
           {
               apentity.SwitchIP = "";
           }
           try
           {
               // Radiooid, Channeloid and AuthenticatedClientsoid receive the setting's string
               // unchanged, like the other fields.
               apentity.Radiooid = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPRadio_" + DeviceType].ToString();
           }
           catch
           {
               apentity.Radiooid = "";
           }
           try
           {
               apentity.Channeloid  = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPChannel_" + DeviceType].ToString();
           }
           catch
           {
               apentity.Channeloid = "";
           }

           try
           {
               apentity.AuthenticatedClientsoid = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPAuthenticatedClients_" + DeviceType].ToString();
           }
           catch
           {
               apentity.AuthenticatedClientsoid = "";
           }
           try
           {
               // APName is taken from the ManagedAPHWType_ key, so in this method it carries that
               // setting's value rather than the APName_ setting that GetApEntity uses.
               apentity.APName = System.Configuration.ConfigurationSettings.AppSettings["ManagedAPHWType_" + DeviceType].ToString();
           }
           catch
           {
               apentity.APName = "";
           }
           return apentity;
       }
        public ClientEntity GetClientEntity(string DeviceType)
       {
           // Trimming here also feeds the device-type comparison below, so padded input still
           // matches it. A null argument throws at this line.
           DeviceType = DeviceType.Trim();
           ClientEntity cliententity = new ClientEntity();
           try
           {
               // Each associated-client field has its own key with an empty-string fallback, just
               // as in the switch and access point methods.
               cliententity.IpAddress = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientIP_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.IpAddress = "";
           }

           try
           {
               cliententity.ClientMacAddress = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientMacAddress_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.ClientMacAddress = "";
           }

           try
           {
               cliententity.ApMacAddress = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientAPMacAddress_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.ApMacAddress = "";
           }

           try
           {
               // SSID here comes from AssociatedClientSSID_, which is separate from the
               // wsNetworkSSID_ key read by GetSSIDReport.
               cliententity.SSID = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientSSID_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.SSID = "";
           }

           try
           {
               cliententity.TunnelIPAddress = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientTunnelIpAddress_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.TunnelIPAddress = "";
           }

           try
           {
               cliententity.Location = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientLocation_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.Location = "";
           }

           try
           {
               cliententity.Channel = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientChannel_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.Channel = "";
           }

           try
           {
               cliententity.Radio = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientRadio_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.Radio = "";
           }

           try
           {
               // The key is matched exactly as written, AssociatedClientEntryptionProtocol_, so
               // the configuration entry must use that spelling for EncryptionProtocol to be
               // filled.
               cliententity.EncryptionProtocol = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientEntryptionProtocol_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.EncryptionProtocol = "";
           }

           try
           {
               cliententity.Status = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientStatus_" + DeviceType].ToString();
           }
           catch
           {
               cliententity.Status = "";
           }
           // The comparison is ordinal and case-sensitive on the trimmed value. " DWS-3026" takes
           // this branch and reads wsClientStationStatus_DWS-3026, while "dws-3026" or "DWS-3024"
           // falls to the else branch.
           if (DeviceType == "DWS-3026")
           {
               try
               {
                   cliententity.AllStatus = System.Configuration.ConfigurationSettings.AppSettings["wsClientStationStatus_" + DeviceType].ToString();
               }
               catch
               {
                   cliententity.AllStatus = "";
               }
           }
           else {
               try
               {
                   // For any other device type, AllStatus reads the same AssociatedClientStatus_
                   // key as Status. The two fields then hold identical strings or are both empty.
                   cliententity.AllStatus = System.Configuration.ConfigurationSettings.AppSettings["AssociatedClientStatus_" + DeviceType].ToString();
               }
               catch
               {
                   cliententity.AllStatus = "";
               }
           }
           return cliententity;
       }
        /// <summary>
        /// This method will be used to get Managed Access Point Configuration details
        /// </summary>
        /// <param name="DeviceType">1. dWS-3024, 2: dWS-3026</param>
       public ApConfigureEntity GetManagedApConfigureEntity(string DeviceType)
       {
           // Trimmed like the other ApConfigureEntity method, with the same throw on a null
           // argument.
           DeviceType = DeviceType.Trim();
           ApConfigureEntity apconfigureentity = new ApConfigureEntity();

           try
           {
               // Only the wsAPCodeDownload* fields are set here; the tftp fields of
               // ApConfigureEntity are left as the entity initialises them.
               apconfigureentity.WsAPCodeDownloadServerIP = System.Configuration.ConfigurationSettings.AppSettings["wsAPCodeDownloadServerIP_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.WsAPCodeDownloadServerIP = "";
           }

           try
           {
               apconfigureentity.WsAPCodeDownloadFilename = System.Configuration.ConfigurationSettings.AppSettings["wsAPCodeDownloadFilename_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.WsAPCodeDownloadFilename = "";
           }

           try
           {
               // The MAC address is kept as the configured text; no format check is made.
               apconfigureentity.WsAPCodeDownloadMACAddress = System.Configuration.ConfigurationSettings.AppSettings["wsAPCodeDownloadMACAddress_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.WsAPCodeDownloadMACAddress = "";
           }
           try
           {
               // GroupSize is stored as a string like the rest; nothing here checks that it is a
               // number.
               apconfigureentity.WsAPCodeDownloadGroupSize = System.Configuration.ConfigurationSettings.AppSettings["wsAPCodeDownloadGroupSize_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.WsAPCodeDownloadGroupSize = "";
           }

           try
           {
               // The status key is read once, at call time, so the returned value is a snapshot of
               // the setting.
               apconfigureentity.WsAPCodeDownloadStatus = System.Configuration.ConfigurationSettings.AppSettings["wsAPCodeDownloadStatus_" + DeviceType].ToString();
           }
           catch
           {
               apconfigureentity.WsAPCodeDownloadStatus = "";
           }
           return apconfigureentity;
       }

       /// <summary>
       /// Reads the agentSaveConfig_ pair into a SwitchEntity and sets only SaveChanges and
       /// SaveStatus. DeviceType is not trimmed.
       /// </summary>
       public SwitchEntity GetSaveInfo(string DeviceType)
       {
           SwitchEntity switchentity = new SwitchEntity();
           try
           {
               switchentity.SaveChanges = System.Configuration.ConfigurationSettings.AppSettings["agentSaveConfig_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.SaveChanges = "";
           }

           try
           {
               // SaveStatus comes from a separate key, so it can be empty while SaveChanges is
               // set.
               switchentity.SaveStatus  = System.Configuration.ConfigurationSettings.AppSettings["agentSaveConfigStatus_" + DeviceType].ToString();
           }
           catch
           {
               switchentity.SaveStatus = "";
           }

           return switchentity;
       }

       /// <summary>
       /// Returns one raw setting instead of an entity. The initial empty string is overwritten in
       /// both the try and the catch, so the result is either the setting's text or empty.
       /// </summary>
       public string GetRadioReport(string DeviceType)
       {
           string str="";
           try
           {
               str = System.Configuration.ConfigurationSettings.AppSettings["wsAssociatedClientRadioInterface_" + DeviceType].ToString();
           }
           catch
           {
               str = "";
           }
           return str;
       }

       /// <summary>
       /// Reads wsNetworkSSID_ without trimming DeviceType. GetSecurityModeReport reads the
       /// separate wsNetworkSSID1_ key after trimming, so the two can return different strings for
       /// the same device.
       /// </summary>
       public string GetSSIDReport(string DeviceType)
       {
           string str = "";
            try
            {
                str = System.Configuration.ConfigurationSettings.AppSettings["wsNetworkSSID_" + DeviceType].ToString();
            }
           catch
           {
               str ="";
           }
           return str;
       }

       public string GetSecurityModeReport(string DeviceType)
       {
           // Trimming outside the try makes a null DeviceType throw to the caller instead of
           // returning an empty string.
           DeviceType = DeviceType.Trim();
           string str="";
           // The key is built once before the lookup; for "DWS-3024" it is
           // "wsNetworkSSID1_DWS-3024".
           string s = "wsNetworkSSID1_" + DeviceType;
           try
           {
               str = System.Configuration.ConfigurationSettings.AppSettings[s].ToString();
           }
           catch
           {
               // A missing key gives an empty string here, as in the other single-value report
               // methods.
               str = "";
           }
           return str;
       }

    }
}
