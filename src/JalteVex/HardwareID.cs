/*
 * Builds a machine identifier by joining values read through WMI queries with the network
 * adapters' physical addresses, optionally adding more WMI values and the current Windows user
 * name, then hashing the text plus a salt with SHA-256. Callers set the properties, whose setters
 * flag settingsChanged, then read the ActualHardwareID indexer or ToString. These recompute
 * through GetActualHardwareID and HashComponentValues only when nothing is cached, a recompute is
 * forced or a setting changed. Every WMI reader catches its own exceptions and returns an empty
 * string, so a failing query changes the hash instead of stopping it.
 */
#pragma warning disable 1591

namespace JalteVex
{
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.Management;
    using System.Net.NetworkInformation;
    using System.Runtime.CompilerServices;
    using System.Security.Cryptography;
    using System.Security.Principal;
    using System.Text;

    public class HardwareID
    {
        /// <summary>
        /// Static salt shared by every instance as its starting value; an instance that never sets
        /// HardwareIDSalt hashes with this value.
        /// </summary>
        private static string defaultHardwareIDSalt = StringResources.Lookup(-204928744);
        /// <summary>
        /// Starts with an empty cache, so the first indexer read always computes, and with drive
        /// algorithm 2, so GetDriveValueViaRelated is used unless the version is changed.
        /// </summary>
        public HardwareID()
        {
            cachedHardwareID = string.Empty;
            hardwareIDSalt = defaultHardwareIDSalt;
            settingsChanged = false;
            moreDistinctMode = false;
            terminalServicesMode = false;
            hddSerialAlgorithmVersion = 2;
        }

        /// <summary>
        /// Exposes the shared default salt typed as object; callers need a conversion to use it as
        /// a string.
        /// </summary>
        public static object DefaultHardwareIDSalt
        {
            get
            {
                return defaultHardwareIDSalt;
            }
        }

        public bool EnableMoreDistinctMode
        {
            get
            {
                return moreDistinctMode;
            }
            // Any assignment, even of the current value, marks the cache stale so the next indexer
            // read rehashes.
            set
            {
                moreDistinctMode = value;
                settingsChanged = true;
            }
        }

        public bool EnableTerminalServicesMode
        {
            get
            {
                return terminalServicesMode;
            }
            set
            {
                terminalServicesMode = value;
                settingsChanged = true;
            }
        }

        public string HardwareIDSalt
        {
            get
            {
                return hardwareIDSalt;
            }
            // A new salt changes every resulting hash, so the setter forces a recompute on the
            // next read.
            set
            {
                hardwareIDSalt = value;
                settingsChanged = true;
            }
        }

        [IndexerName("ActualHardwareID")]
        public string this[bool ForceRecalculate = false]
        {
            get
            {
                // The non-short-circuit | evaluates all three tests; any true test recomputes,
                // otherwise the cached string is returned with no WMI or network queries.
                if (Operators.CompareString(cachedHardwareID, string.Empty, false) == 0 | ForceRecalculate | settingsChanged)
                {
                    cachedHardwareID = GetActualHardwareID(HardwareIDSalt);
                    // Cleared only after a successful computation, so if GetCurrentUserName or
                    // GetAllNetworkInterfaces throws, the flag stays set and the next read
                    // retries.
                    settingsChanged = false;
                }
                return cachedHardwareID;
            }
        }

        public object HDDSerialAlgorithmVersion
        {
            get
            {
                return hddSerialAlgorithmVersion;
            }
            set
            {
                // Only values comparing equal to 1 or 2 are accepted, using Visual Basic
                // late-bound comparison on the object value; 1 selects GetDriveValueByIndex and 2
                // selects GetDriveValueViaRelated.
                if (Conversions.ToBoolean(Operators.OrObject(Operators.CompareObjectEqual(value, 1, false), Operators.CompareObjectEqual(value, 2, false))))
                {
                    hddSerialAlgorithmVersion = Conversions.ToInteger(value);
                    settingsChanged = true;
                }
                else
                {
                    // Any other value throws and leaves both the version and the cached ID
                    // unchanged.
                    throw new Exception(StringResources.Lookup(-204928719));
                }
            }
        }

        #region Fields
        /// <summary>
        /// Empty means not yet computed; the indexer treats an empty string as a cache miss.
        /// </summary>
        private string cachedHardwareID;
        private string hardwareIDSalt;
        private bool settingsChanged;
        private bool moreDistinctMode;
        private bool terminalServicesMode;
        private int hddSerialAlgorithmVersion;
        #endregion Fields

        /// <summary>
        /// Public entry that hashes with the salt passed in rather than the instance's
        /// HardwareIDSalt, and neither reads nor updates the cache.
        /// </summary>
        public string GetActualHardwareID(string hwidsalt)
        {
            return ComputeHardwareID(hwidsalt);
        }

        private string ComputeHardwareID(string salt)
        {
            return HashComponentValues(salt);
        }

        /// <summary>
        /// Joins the component values that the current settings select and returns the SHA-256 of
        /// that text followed by the salt, as hex.
        /// </summary>
        private string HashComponentValues(string salt)
        {
            // The order of these calls fixes the hashed text, so reordering or inserting a value
            // changes every ID. Values are joined with no separator, so "AB" then "C" hashes the
            // same as "A" then "BC".
            string text = GetComponentValue1() + GetComponentValue2() + GetComponentValue3() + GetComponentValue4() + GetComponentValue5();
            text += hddSerialAlgorithmVersion == 1 ? GetDriveValueByIndex() : GetDriveValueViaRelated();
            text += GetMacAddresses();
            if (EnableMoreDistinctMode)
            {
                // Added only in more-distinct mode, after the MAC addresses, so turning the mode
                // on changes the ID.
                text += GetComponentValue6() + GetComponentValue7() + GetComponentValue8();
            }
            if (EnableTerminalServicesMode)
            {
                text += GetCurrentUserName();
            }
            // BitConverter gives uppercase hex pairs joined by dashes, such as "0A-1B"; removing
            // the dashes leaves "0A1B", so a SHA-256 result is 64 characters.
            using (SHA256 sha = SHA256.Create())
            {
                return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(text + salt))).Replace("-", string.Empty);
            }
        }

        private string GetComponentValue1()
        {
            string result = string.Empty;
            try
            {
                // Concatenates one property from every object the query returns;
                // GetComponentValue2 runs the same query and reads a different property.
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204928652), StringResources.Lookup(-204928613)).Get())
                {
                    result += managementObject[StringResources.Lookup(-204928577)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetComponentValue2()
        {
            string result = string.Empty;
            try
            {
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204928652), StringResources.Lookup(-204928613)).Get())
                {
                    result += managementObject[StringResources.Lookup(-204928563)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetComponentValue3()
        {
            string result = string.Empty;
            try
            {
                // Same property name as GetComponentValue2 but from a different query; the catch
                // below turns any WMI failure into an empty contribution.
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204928652), StringResources.Lookup(-204928558)).Get())
                {
                    result += managementObject[StringResources.Lookup(-204928563)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetComponentValue4()
        {
            string result = string.Empty;
            try
            {
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204928652), StringResources.Lookup(-204928525)).Get())
                {
                    result += managementObject[StringResources.Lookup(-204928563)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetComponentValue5()
        {
            string result = string.Empty;
            try
            {
                // GetComponentValue4, 5 and 6 share this query and differ only in the property
                // read.
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204928652), StringResources.Lookup(-204928525)).Get())
                {
                    result += managementObject[StringResources.Lookup(-204929513)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetComponentValue6()
        {
            string result = string.Empty;
            try
            {
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204928652), StringResources.Lookup(-204928525)).Get())
                {
                    result += managementObject[StringResources.Lookup(-204929500)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetComponentValue7()
        {
            string result = string.Empty;
            try
            {
                // GetComponentValue7 and 8 share this query; both are used only in more-distinct
                // mode.
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204928652), StringResources.Lookup(-204929482)).Get())
                {
                    result += managementObject[StringResources.Lookup(-204928563)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetComponentValue8()
        {
            string result = string.Empty;
            try
            {
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204928652), StringResources.Lookup(-204929482)).Get())
                {
                    result += managementObject[StringResources.Lookup(-204929513)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetDriveValueViaRelated()
        {
            string result = string.Empty;
            string entry;
            try
            {
                entry = string.Empty;
                // Each returned object overwrites entry, so only the last result's property is
                // parsed below.
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204929427)).Get())
                {
                    entry = managementObject[StringResources.Lookup(-204929381)].ToString();
                }
                // The single character at the found position plus 8 is read; for example, a match
                // at 10 reads the character at 18. If nothing matches, IndexOf gives -1 and
                // position 7 is read.
                int indexPosition = checked(entry.IndexOf(StringResources.Lookup(-204929392)) + 8);
                // A non-digit character makes Convert throw, which the catch turns into an empty
                // result; only one character is read, so a two-digit index yields its first digit.
                int driveIndex = Convert.ToInt16(entry.Substring(indexPosition, 1));
                foreach (ManagementObject driveObject in new ManagementObjectSearcher(StringResources.Lookup(-204929375) + Conversions.ToString(driveIndex)).Get())
                {
                    // The last related object's property wins, so with several related objects
                    // only the final one is hashed.
                    foreach (ManagementObject relatedObject in driveObject.GetRelated(StringResources.Lookup(-204929328)))
                    {
                        result = relatedObject[StringResources.Lookup(-204929513)].ToString();
                    }
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetDriveValueByIndex()
        {
            string result = string.Empty;
            string entry;
            try
            {
                entry = string.Empty;
                // Same index lookup as GetDriveValueViaRelated; this version reads the property
                // from the drive object itself instead of a related object.
                foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringResources.Lookup(-204929427)).Get())
                {
                    entry = managementObject[StringResources.Lookup(-204929381)].ToString();
                }
                int indexPosition = checked(entry.IndexOf(StringResources.Lookup(-204929392)) + 8);
                int driveIndex = Convert.ToInt16(entry.Substring(indexPosition, 1));
                foreach (ManagementObject driveObject in new ManagementObjectSearcher(StringResources.Lookup(-204929375) + Conversions.ToString(driveIndex)).Get())
                {
                    result = driveObject[StringResources.Lookup(-204929513)].ToString();
                }
            }
            catch (Exception projectError)
            {
                ProjectData.SetProjectError(projectError);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetMacAddresses()
        {
            // Called outside both try blocks, so an exception here reaches the caller instead of
            // yielding an empty string.
            NetworkInterface[] allNetworkInterfaces = NetworkInterface.GetAllNetworkInterfaces();
            string result = string.Empty;
            try
            {
                foreach (NetworkInterface networkInterface in allNetworkInterfaces)
                {
                    // The inner catch skips one failing adapter and keeps the addresses already
                    // collected from the others.
                    try
                    {
                        result += networkInterface.GetPhysicalAddress().ToString();
                    }
                    catch (Exception projectError)
                    {
                        ProjectData.SetProjectError(projectError);
                        ProjectData.ClearProjectError();
                    }
                }
            }
            catch (Exception projectError2)
            {
                ProjectData.SetProjectError(projectError2);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        private string GetCurrentUserName()
        {
            return WindowsIdentity.GetCurrent().Name;
        }

        public override string ToString()
        {
            // Goes through the cache like the indexer, so it costs a full computation only on the
            // first call or after a setting changes.
            return this[false];
        }
    }
}
