/*
 * Holds one device's state as a set of named values: identity text, a subnet mask, two community
 * values, dozens of access-point, client and traffic counters, a list of string-array rows with a
 * related value, and two values about saving. The constructor seeds every field, and each property
 * reads or writes its own field with nothing done in between. No property checks, converts or
 * reacts to a value, and none depends on another, so properties can be set in any order and read
 * at any time. A fresh instance therefore always has non-null strings but a null row list until
 * one is assigned.
 */
using System.Collections.Generic;
namespace WirelessPlugIn.Common
{
    /// <summary>
    /// A plain mutable holder with no methods beyond its constructor and properties. It has no
    /// locking, so an instance shared between threads has no ordering guarantees between reads and
    /// writes.
    /// </summary>
    public class SwitchEntity
    {
        /// <summary>
        /// Starts as an empty string, unlike the separate ipAddress field, which starts as "0"; the
        /// two are not linked, so setting IP leaves IpAddress unchanged and the reverse.
        /// </summary>
        private string iP;
        private string sysName;
        private string sysDescription;
        private string location;
        private string firmwareVersion;
        private string peerID;
        /// <summary>
        /// Kept as dotted text rather than a parsed address or prefix length, so no format is
        /// enforced when it is set.
        /// </summary>
        private string subMask;
        /// <summary>
        /// The community pair starts as "private" here and "public" in getCommunity, so an instance
        /// that never had them set still carries those two values.
        /// </summary>
        private string setCommunity;
        private string getCommunity;
        /// <summary>
        /// Every counter from here to totalRoamHistoryEntries is stored as a string and starts as
        /// "0". Callers that need arithmetic must parse them; a value set to something non-numeric
        /// is stored as is.
        /// </summary>
        private string totalAccessPoints;
        private string totalClients;
        private string managedAccessPoints;
        private string authenticatedClients;
        private string discoveredAccessPoints;
        /// <summary>
        /// Not the same field as iP: this one defaults to "0" like the counters, while iP defaults
        /// to "".
        /// </summary>
        private string ipAddress;
        private string connectionFailedAccessPoints;
        private string clusterPriority;
        private string maximumManagedAccessPoints;
        private string distributedTunnelClients;
        /// <summary>
        /// Stored and defaulted like the counters, as the string "0"; no unit or range is applied
        /// here.
        /// </summary>
        private string wlanUtilization;
        private string wlanBytesTransmitted;
        private string wlanPacketsTransmitted;
        private string wlanBytesReceived;
        private string wlanPacketsReceived;
        private string wlanBytesTransmitDropped;
        private string wlanPacketsTransmitDropped;
        private string wlanBytesReceiveDropped;
        private string wlanPacketsReceiveDropped;
        private string rogueAccessPoints;
        private string standaloneAccessPoints;
        private string detectedClients;
        private string rogueAPMitigationCount;
        private string rogueAPMitigationLimit;
        private string maximumAssociatedClients;
        private string maximumDetectedClients;
        private string maximumPreauthenticationHistoryEntries;
        private string totalPreauthenticationHistoryEntries;
        private string maximumRoamHistoryEntries;
        private string totalRoamHistoryEntries;

        /// <summary>
        /// The only collection field, and the only one left null by the constructor. Each entry is
        /// a string array whose length and order are set by whoever fills the list; this class does
        /// not check them.
        /// </summary>
        private List<string[]> associatedClientTxDataRate;
        /// <summary>
        /// Starts empty. Nothing here ties this value to the rows in associatedClientTxDataRate;
        /// keeping the two consistent is up to the caller.
        /// </summary>
        private string associatedClientTxDataRateOid;
        /// <summary>
        /// Both save fields start empty and, like every other field, change only through their
        /// setters.
        /// </summary>
        private string saveChanges;
        private string saveStatus;

        /// <summary>
        /// Sets every field in one place, so code that creates an instance and reads it without
        /// setting anything gets these defaults instead of nulls for all string fields. The list
        /// field is the one exception and stays null.
        /// </summary>
        public SwitchEntity()
        {
            this.iP = "";
            this.sysName = "";
            this.sysDescription = "";
            this.location = "";
            this.firmwareVersion = "";
            this.peerID = "";
            this.subMask = "255.255.255.0";
            this.setCommunity = "private";
            this.getCommunity = "public";
            // Counters start at "0" rather than "" so that a parse of an untouched counter yields
            // zero instead of failing.
            this.totalAccessPoints = "0";
            this.totalClients = "0";
            this.managedAccessPoints = "0";
            this.authenticatedClients = "0";
            this.discoveredAccessPoints = "0";
            this.ipAddress = "0";
            this.connectionFailedAccessPoints = "0";
            this.clusterPriority = "0";
            this.maximumManagedAccessPoints = "0";
            this.distributedTunnelClients = "0";
            this.wlanUtilization = "0";
            this.wlanBytesTransmitted = "0";
            this.wlanPacketsTransmitted = "0";
            this.wlanBytesReceived = "0";
            this.wlanPacketsReceived = "0";
            this.wlanBytesTransmitDropped = "0";
            this.wlanPacketsTransmitDropped = "0";
            this.wlanBytesReceiveDropped = "0";
            this.wlanPacketsReceiveDropped = "0";
            this.rogueAccessPoints = "0";
            this.standaloneAccessPoints = "0";
            this.detectedClients = "0";
            this.rogueAPMitigationCount = "0";
            this.rogueAPMitigationLimit = "0";
            this.maximumAssociatedClients = "0";
            this.maximumDetectedClients = "0";
            this.maximumPreauthenticationHistoryEntries = "0";
            this.totalPreauthenticationHistoryEntries = "0";
            this.maximumRoamHistoryEntries = "0";
            this.totalRoamHistoryEntries = "0";

            // Left null, not an empty list: a reader must check for null before enumerating, or it
            // will throw a NullReferenceException on a new instance.
            this.associatedClientTxDataRate = null;
            this.associatedClientTxDataRateOid = "";
            this.saveChanges = "";
            this.saveStatus = "";

        }

        /// <summary>
        /// Plain pass-through properties follow; each getter returns its field and each setter
        /// stores the given value, null included, with no validation.
        /// </summary>
        public string RogueAccessPoints
        {
            get
            {
                return rogueAccessPoints;
            }
            set
            {
                rogueAccessPoints = value;
            }
        }

        public string StandaloneAccessPoints
        {
            get
            {
                return standaloneAccessPoints;
            }
            set
            {
                standaloneAccessPoints = value;
            }
        }

        public string DetectedClients
        {
            get
            {
                return detectedClients;
            }
            set
            {
                detectedClients = value;
            }
        }

        /// <summary>
        /// Count and limit are separate strings; nothing here compares them or stops a count from
        /// exceeding its limit.
        /// </summary>
        public string RogueAPMitigationCount
        {
            get
            {
                return rogueAPMitigationCount;
            }
            set
            {
                rogueAPMitigationCount = value;
            }
        }

        public string RogueAPMitigationLimit
        {
            get
            {
                return rogueAPMitigationLimit;
            }
            set
            {
                rogueAPMitigationLimit = value;
            }
        }

        public string MaximumAssociatedClients
        {
            get
            {
                return maximumAssociatedClients;
            }
            set
            {
                maximumAssociatedClients = value;
            }
        }

        public string MaximumDetectedClients
        {
            get
            {
                return maximumDetectedClients;
            }
            set
            {
                maximumDetectedClients = value;
            }
        }

        /// <summary>
        /// The maximum and total history-entry pairs are independent fields; setting one never
        /// changes the other.
        /// </summary>
        public string MaximumPreauthenticationHistoryEntries
        {
            get
            {
                return maximumPreauthenticationHistoryEntries;
            }
            set
            {
                maximumPreauthenticationHistoryEntries = value;
            }
        }

        public string TotalPreauthenticationHistoryEntries
        {
            get
            {
                return totalPreauthenticationHistoryEntries;
            }
            set
            {
                totalPreauthenticationHistoryEntries = value;
            }
        }

        public string MaximumRoamHistoryEntries
        {
            get
            {
                return maximumRoamHistoryEntries;
            }
            set
            {
                maximumRoamHistoryEntries = value;
            }
        }

        public string TotalRoamHistoryEntries
        {
            get
            {
                return totalRoamHistoryEntries;
            }
            set
            {
                totalRoamHistoryEntries = value;
            }
        }

        /// <summary>
        /// Returns the stored list itself, so changes a caller makes to the returned list are
        /// visible to every other holder of this instance. Setting null here puts the field back
        /// into its initial state.
        /// </summary>
        public List<string[]> AssociatedClientTxDataRate
        {
            get
            {
                return associatedClientTxDataRate;
            }
            set
            {
                associatedClientTxDataRate = value;
            }
        }

        /// <summary>
        /// A plain string slot; setting it does not refresh or clear the row list above.
        /// </summary>
        public string AssociatedClientTxDataRateOid
        {
            get
            {
                return associatedClientTxDataRateOid;
            }
            set
            {
                associatedClientTxDataRateOid = value;
            }
        }

        /// <summary>
        /// The eight traffic properties from here through WlanBytesTransmitted each map one-to-one
        /// onto a field that starts as "0"; no totals or differences are derived between them.
        /// </summary>
        public string WlanPacketsReceiveDropped
        {
            get
            {
                return wlanPacketsReceiveDropped;
            }
            set
            {
                wlanPacketsReceiveDropped = value;
            }
        }
        public string WlanBytesReceiveDropped
        {
            get
            {
                return wlanBytesReceiveDropped;
            }
            set
            {
                wlanBytesReceiveDropped = value;
            }
        }
        public string WlanPacketsTransmitDropped
        {
            get
            {
                return wlanPacketsTransmitDropped;
            }
            set
            {
                wlanPacketsTransmitDropped = value;
            }
        }
        public string WlanBytesTransmitDropped
        {
            get
            {
                return wlanBytesTransmitDropped;
            }
            set
            {
                wlanBytesTransmitDropped = value;
            }
        }
        public string WlanPacketsReceived
        {
            get
            {
                return wlanPacketsReceived;
            }
            set
            {
                wlanPacketsReceived = value;
            }
        }
        public string WlanBytesReceived
        {
            get
            {
                return wlanBytesReceived;
            }
            set
            {
                wlanBytesReceived = value;
            }
        }
        public string WlanPacketsTransmitted
        {
            get
            {
                return wlanPacketsTransmitted;
            }
            set
            {
                wlanPacketsTransmitted = value;
            }
        }
        public string WlanBytesTransmitted
        {
            get
            {
                return wlanBytesTransmitted;
            }
            set
            {
                wlanBytesTransmitted = value;
            }
        }
        /// <summary>
        /// Stored as text like the other counters; no percentage or range check is applied, so
        /// "150" or "" is accepted.
        /// </summary>
        public string WlanUtilization
        {
            get
            {
                return wlanUtilization;
            }
            set
            {
                wlanUtilization = value;
            }
        }
        public string DistributedTunnelClients
        {
            get
            {
                return distributedTunnelClients;
            }
            set
            {
                distributedTunnelClients = value;
            }
        }
        public string MaximumManagedAccessPoints
        {
            get
            {
                return maximumManagedAccessPoints;
            }
            set
            {
                maximumManagedAccessPoints = value;
            }
        }
        public string ClusterPriority
        {
            get
            {
                return clusterPriority;
            }
            set
            {
                clusterPriority = value;
            }
        }
        public string ConnectionFailedAccessPoints
        {
            get
            {
                return connectionFailedAccessPoints;
            }
            set
            {
                connectionFailedAccessPoints = value;
            }
        }
        /// <summary>
        /// Distinct from IP below; both can hold different values at once.
        /// </summary>
        public string IpAddress
        {
            get
            {
                return ipAddress;
            }
            set
            {
                ipAddress = value;
            }
        }
        public string DiscoveredAccessPoints
        {
            get
            {
                return discoveredAccessPoints;
            }
            set
            {
                discoveredAccessPoints = value;
            }
        }
        public string AuthenticatedClients
        {
            get
            {
                return authenticatedClients;
            }
            set
            {
                authenticatedClients = value;
            }
        }
        public string ManagedAccessPoints
        {
            get
            {
                return managedAccessPoints;
            }
            set
            {
                managedAccessPoints = value;
            }
        }
        public string TotalClients
        {
            get
            {
                return totalClients;
            }
            set
            {
                totalClients = value;
            }
        }
        public string TotalAccessPoints
        {
            get
            {
                return totalAccessPoints;
            }
            set
            {
                totalAccessPoints = value;
            }
        }
        /// <summary>
        /// Reads and writes the iP field, which defaults to "".
        /// </summary>
        public string IP
        {
            get
            {
                return iP;
            }
            set
            {
                iP = value;
            }
        }
        public string SysName
        {
            get
            {
                return sysName;
            }
            set
            {
                sysName = value;
            }
        }
        public string SysDescription
        {
            get
            {
                return sysDescription;
            }
            set
            {
                sysDescription = value;
            }
        }
        public string Location
        {
            get
            {
                return location;
            }
            set
            {
                location = value;
            }
        }
        public string FirmwareVersion
        {
            get
            {
                return firmwareVersion;
            }
            set
            {
                firmwareVersion = value;
            }
        }
        public string PeerID
        {
            get
            {
                return peerID;
            }
            set
            {
                peerID = value;
            }
        }
        public string SubMask
        {
            get
            {
                return subMask;
            }
            set
            {
                subMask = value;
            }
        }
        /// <summary>
        /// The setter accepts any string, including empty or null, and overwrites the "private"
        /// default.
        /// </summary>
        public string SetCommunity
        {
            get
            {
                return setCommunity;
            }
            set
            {
                setCommunity = value;
            }
        }
        /// <summary>
        /// Overwrites the "public" default; like the others, it does no check on the value.
        /// </summary>
        public string GetCommunity
        {
            get
            {
                return getCommunity;
            }
            set
            {
                getCommunity = value;
            }
        }
        /// <summary>
        /// Starts empty; nothing in this class acts when it is set.
        /// </summary>
        public string SaveChanges
        {
            get
            {
                return saveChanges;
            }
            set
            {
                saveChanges = value;
            }
        }
        /// <summary>
        /// Starts empty and is only changed by the setter below.
        /// </summary>
        public string SaveStatus
        {
            get
            {
                return saveStatus;
            }
            set
            {
                saveStatus = value;
            }
        }
    }
}
