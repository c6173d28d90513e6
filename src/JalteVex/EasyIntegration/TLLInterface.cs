/*
 * Checks, activates and stores a software license for the host application. An init chunk, either
 * decrypted from bytes or passed in as an object, supplies the public key, the storage location (a
 * file path or a registry value), the product ID and the API URL. IsLicenseValid reads the stored
 * license bytes, base64-encodes them and has LicenseVerificator check them, which also fills the
 * license field. The online methods build request strings from lookup fragments, the hardware ID,
 * the product ID and the host name, then send them through WebApiClient to the chunk's API URL.
 * Any license text that comes back goes to Register, which verifies it and writes it to storage.
 * Initialization has to run exactly once, through a chunk-taking constructor or one of the two Com
 * methods, before anything that reads initChunk.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace JalteVex.EasyIntegration
{
    /// <summary>
    /// Holds one product's licensing state, and hands itself to LicenseForm and NagScreenForm so
    /// those forms can act on the same license and configuration.
    /// </summary>
    public class TLLInterface
    {

        //After creating instance ComInitializeObj or ComInitializeBytes must be called first, before
        //Perfoming license check
        private bool initializationPending;

        /// <summary>
        /// Stays null until ComInitializeObj or InitializeObject sets it, so any property or online
        /// method that reads it before then throws NullReferenceException.
        /// </summary>
        private TLLInitChunk initChunk;

        private HardwareID hardwareId;

        private LicenseVerification licenseVerificator;

        /// <summary>
        /// Holds either the verifier's message or a lookup text written by IsLicenseValid; Register
        /// leaves it unchanged.
        /// </summary>
        private string lastVerificationResult;

        private RegistrationFormConfiguration registrationFormConfig;

        private List<string> registrationFormTranslations;

        private NagScreenConfiguration nagScreenConfig;

        /// <summary>
        /// Filled by reference from VerifyLicenseString in IsLicenseValid and Register, reset to
        /// null only by a successful DeleteLicenseInRegistry, and exposed read-only through
        /// MyLicense.
        /// </summary>
        private License license;

        /// <summary>
        /// Passes the caller's status text from AsyncSendUsageInfo to the worker thread, which
        /// copies it when it starts.
        /// </summary>
        private string usageStatus;

        /// <summary>
        /// Used only by InitializeObject to decrypt the byte chunk with the chunk key.
        /// </summary>
        private Rijndael rijndael;

        /// <summary>
        /// Runs the full initialization, including the first license check, so a wrong key or
        /// corrupt chunk makes the constructor itself throw.
        /// </summary>
        public TLLInterface(byte[] initchunk, string ChunkKey = "CHUNK_KEY_PLACEHOLDER", bool MakeAppDPIAware = false)
        {
            initializationPending = true;
            initChunk = null;
            HWID = new HardwareID();
            LicenseVerificator = new LicenseVerification();
            LastVerificationResult = string.Empty;
            RegistrationFormConfig = new RegistrationFormConfiguration();
            RegistrationFormTranslations = new List<string>();
            NagScreenConfig = new NagScreenConfiguration();
            usageStatus = string.Empty;
            rijndael = new Rijndael();
            // DPI awareness is switched on before any registration or nag form is built by this
            // instance.
            if (MakeAppDPIAware)
            {
                DpiAwareness.EnableDpiAwareness();
            }
            // Fills the default message list before the chunk is loaded; callers can replace the
            // list afterwards through RegistrationFormTranslations.
            InitializeLocalization();
            ComInitializeBytes(initchunk, ChunkKey);
        }
        /// <summary>
        /// Same as the byte constructor, except that the chunk object is used as given and nothing
        /// is decrypted.
        /// </summary>
        public TLLInterface(TLLInitChunk chunk, bool MakeAppDPIAware = false)
        {
            initializationPending = true;
            initChunk = null;
            HWID = new HardwareID();
            LicenseVerificator = new LicenseVerification();
            LastVerificationResult = string.Empty;
            RegistrationFormConfig = new RegistrationFormConfiguration();
            RegistrationFormTranslations = new List<string>();
            NagScreenConfig = new NagScreenConfiguration();
            usageStatus = string.Empty;
            rijndael = new Rijndael();
            if (MakeAppDPIAware)
            {
                DpiAwareness.EnableDpiAwareness();
            }
            InitializeLocalization();
            ComInitializeObj(chunk);

        }
        /// <summary>
        /// Leaves initChunk null, so the caller has to call ComInitializeObj or ComInitializeBytes
        /// before checking or activating. The call new TLLInterface() with no arguments binds to
        /// the parameterless overload below, not to this one.
        /// </summary>
        public TLLInterface(bool MakeAppDPIAware = false)
        {
            initializationPending = true;
            initChunk = null;
            HWID = new HardwareID();
            LicenseVerificator = new LicenseVerification();
            LastVerificationResult = string.Empty;
            RegistrationFormConfig = new RegistrationFormConfiguration();
            RegistrationFormTranslations = new List<string>();
            NagScreenConfig = new NagScreenConfiguration();
            usageStatus = string.Empty;
            rijndael = new Rijndael();
            if (MakeAppDPIAware)
            {
                DpiAwareness.EnableDpiAwareness();
            }
            InitializeLocalization();
        }
        /// <summary>
        /// Behaves like the bool overload called with false: no DPI change and no chunk loaded.
        /// </summary>
        public TLLInterface()
        {
            initializationPending = true;
            initChunk = null;
            HWID = new HardwareID();
            LicenseVerificator = new LicenseVerification();
            LastVerificationResult = string.Empty;
            RegistrationFormConfig = new RegistrationFormConfiguration();
            RegistrationFormTranslations = new List<string>();
            NagScreenConfig = new NagScreenConfiguration();
            usageStatus = string.Empty;
            rijndael = new Rijndael();
            InitializeLocalization();
        }
        public HardwareID HWID { //Custom HWID checks can be specified here manually
            get { return hardwareId; }
            set { hardwareId = value; }
        }

        public LicenseVerification LicenseVerificator { //This class is used to perform signature checks
            get { return licenseVerificator; }
            set { licenseVerificator = value; }
        }

        public string LastVerificationResult { //This string contains reason why license check has failed. Use it for debugging.
            get { return lastVerificationResult; }
            set { lastVerificationResult = value; }
        }

        public RegistrationFormConfiguration RegistrationFormConfig { //Custom registration form configuration can be specified here
            get { return registrationFormConfig; }
            set { registrationFormConfig = value; }
        }

        public List<string> RegistrationFormTranslations { //Custom translations can be specified here
            get { return registrationFormTranslations; }
            set { registrationFormTranslations = value; }
        }

        public NagScreenConfiguration NagScreenConfig { //Custom nag screen configuration can be specified here
            get { return nagScreenConfig; }
            set { nagScreenConfig = value; }
        }


        //Initialization chunk that was loaded by ComInitializeObj or ComInitializeBytes
        public TLLInitChunk InitChunk {
            get { return initChunk; }
        }


        //Resolved path of the license file named in the initialization chunk
        public object CurrentLicenseFilePath
        {
            // Expands the chunk's path on every read and returns it as object, so callers convert
            // it with Conversions.ToString. Reading it before initialization throws.
            get { return PathResolver.ExpandPath(initChunk.LicenseFilePath); }
        }

        //This method can be called only once per class instance
        public void ComInitializeObj(TLLInitChunk chunk)
        {
            // The flag is cleared only after every step below succeeds, so if a step throws the
            // instance still counts as pending and can be initialized again.
            if (!initializationPending)
            {
                throw new Exception(StringResources.Lookup(-204926893));
            }

            initChunk = chunk;
            // The public key and password have to be in place before IsLicenseValid runs, because
            // verification uses them.
            LicenseVerificator.SetPublicKey(initChunk.PublicKey);
            LicenseVerificator.ObfuscationPassword = initChunk.ObfuscationPass;
            InitTLLLicenseData();
            // The boolean result is dropped here; the call matters for its side effects on license
            // and LastVerificationResult.
            IsLicenseValid();
            initializationPending = false;
        }

        //This method can be called only once per class instance
        public void ComInitializeBytes(byte[] initchunk, string ChunkKey = "CHUNK_KEY_PLACEHOLDER")
        {
            if (!initializationPending)
            {
                throw new Exception(StringResources.Lookup(-204926893));
            }


            // If decryption or deserialization throws, the exception reaches the caller and
            // initializationPending stays true.
            InitializeObject(initchunk, ChunkKey);
            InitTLLLicenseData();
            IsLicenseValid();
            initializationPending = false;
        }

        private void InitializeObject(byte[] chunkBytes, string chunkKey)
        {
            // The raw bytes are turned into base64 text because DecryptString takes a string.
            string encodedChunk = Convert.ToBase64String(chunkBytes);
            string chunkJson = rijndael.DecryptString(encodedChunk, chunkKey);
            initChunk = JsonHelper.JsonDeserialize<TLLInitChunk>(chunkJson);
            // Loads the same verifier settings as ComInitializeObj, taken this time from the
            // deserialized chunk.
            LicenseVerificator.SetPublicKey(initChunk.PublicKey);
            LicenseVerificator.ObfuscationPassword = initChunk.ObfuscationPass;

        }
        private void InitializeLocalization()
        {
            // Clearing first means a repeated call rebuilds the list instead of adding to it. The
            // 36 entries that follow are added in a fixed order, and the list is handed to the
            // registration form as it is.
            RegistrationFormTranslations.Clear();
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926847));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926772));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926741));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926731));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926666));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926618));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926606));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926539));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926480));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927455));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927338));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927278));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927260));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927198));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927171));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927167));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927140));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927123));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927117));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927074));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927069));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927039));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926997));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204926990));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927996));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927958));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927942));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927890));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927842));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927797));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927808));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927747));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927709));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927677));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927623));
            RegistrationFormTranslations.Add(StringResources.Lookup(-204927516));
        }


        /// <summary>
        /// Returns whatever the last VerifyLicenseString call or DeleteLicenseInRegistry left in
        /// the license field; it is null before any check.
        /// </summary>
        public License MyLicense {
            get { return license; }
        }
        /// <summary>
        /// Chooses the storage by the chunk: a non-empty LicenseFilePath means a file, an empty one
        /// means the registry value. It fails with a lookup message when nothing is stored;
        /// otherwise it returns the verifier's verdict.
        /// </summary>
        public bool IsLicenseValid()
        {
            bool result;
            byte[] licenseBytes = null;
            if (Operators.CompareString(initChunk.LicenseFilePath, string.Empty, false) != 0)
            {
                // A missing file is not an error here: the bytes stay null, and the no-license
                // branch below reports the failure.
                if (System.IO.File.Exists(Conversions.ToString(CurrentLicenseFilePath)))
                {
                    licenseBytes = System.IO.File.ReadAllBytes(Conversions.ToString(CurrentLicenseFilePath));
                }
                else
                {
                    licenseBytes = null;
                }
            }
            else
            {
                // Registry.GetValue returns null when the key or value is missing, and the as cast
                // also gives null when the value is not binary, for example a REG_SZ string. Both
                // cases end in the no-license branch.
                licenseBytes = Microsoft.Win32.Registry.GetValue(initChunk.LicenseRegistryFullPath, initChunk.RegistryValueName, null) as byte[];
            }
            if (licenseBytes != null)
            {
                string encodedLicense = Convert.ToBase64String(licenseBytes);
                // The previous message goes in as the starting value of the by-reference message,
                // and the verifier's text is copied back out whatever the outcome.
                string verificationMessage = LastVerificationResult;
                bool isValid = LicenseVerificator.VerifyLicenseString(encodedLicense, ref verificationMessage, ref license);
                LastVerificationResult = verificationMessage;
                if (isValid)
                {
                    // On success the verifier's message is replaced by the same lookup text that
                    // Register returns on success.
                    LastVerificationResult = StringResources.Lookup(-204928445);
                    result = true;
                }
                else
                {
                    result = false;
                }
            }
            else
            {
                LastVerificationResult = StringResources.Lookup(-204928422);
                result = false;
            }
            return result;
        }
        public string GetActualHardwareID()
        {
            // Passes false to the HWID indexer, the same argument every online request in this
            // class uses.
            return HWID[false];
        }
        private void InitTLLLicenseData()
        {
           // Writes to a static member, so when several instances are initialized, the chunk
           // loaded last decides the value.
           DeveloperLicense.DeveloperLicenseContent = initChunk.TLLLicense;
        }
        /// <summary>
        /// Accepts either license text or a path to a license file. It returns the success lookup
        /// text, another lookup text, the string "False", or an exception message, and because of
        /// the outer catch it never throws.
        /// </summary>
        public string Register(string strLicense)
        {
            string result;
            try
            {
                string verificationMessage = string.Empty;
                if (System.IO.File.Exists(strLicense))
                {
                    try
                    {
                        // Spaces are turned back into '+' because base64 text often has its '+'
                        // signs turned into spaces in transit. The FromBase64String call only
                        // tests whether the file content is valid base64.
                        string fileContent = System.IO.File.ReadAllText(strLicense).Replace(' ', '+');
                        Convert.FromBase64String(fileContent);
                        strLicense = fileContent;
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        // A file that is not valid base64 text is treated as raw license bytes and
                        // encoded here instead.
                        strLicense = Convert.ToBase64String(System.IO.File.ReadAllBytes(strLicense)).Replace(' ', '+');
                        ProjectData.ClearProjectError();
                    }
                }
                // On success, the verifier also fills the license field by reference.
                bool isValid = LicenseVerificator.VerifyLicenseString(strLicense, ref verificationMessage, ref license);
                if (isValid)
                {
                    byte[] licenseBytes = Convert.FromBase64String(strLicense.Replace(' ', '+'));
                    // Writes to the same storage choice that IsLicenseValid reads, so a later
                    // check finds this license.
                    if (Operators.CompareString(initChunk.LicenseFilePath, string.Empty, false) != 0)
                    {
                        string licpath = System.IO.Path.GetDirectoryName(Conversions.ToString(CurrentLicenseFilePath));
                        if (!System.IO.Directory.Exists(licpath))
                        {
                            // Creates a missing parent folder of the license file, so the write
                            // below does not fail for that reason.
                            System.IO.Directory.CreateDirectory(licpath);
                        }
                        System.IO.File.WriteAllBytes(Conversions.ToString(CurrentLicenseFilePath), licenseBytes);
                    }
                    else
                    {
                        // Written as REG_BINARY, because IsLicenseValid only accepts a byte[]
                        // value.
                        Microsoft.Win32.Registry.SetValue(initChunk.LicenseRegistryFullPath, initChunk.RegistryValueName, licenseBytes, Microsoft.Win32.RegistryValueKind.Binary);
                    }
                    result = StringResources.Lookup(-204928445);
                }
                else
                {
                    // Sorts failures into two kinds. Text that decodes as base64 (a license that
                    // failed verification) gets a lookup message. Anything else, such as a server
                    // error sentence like "Serial not found", makes FromBase64String throw and
                    // yields Conversions.ToString(false), which is "False".
                    try
                    {
                        Convert.FromBase64String(strLicense.Replace(' ', '+'));
                        result = StringResources.Lookup(-204928343);
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        result = Conversions.ToString(isValid);
                        ProjectData.ClearProjectError();
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                // Any IO, registry or decoding exception is returned as its message text, so
                // callers compare strings instead of catching exceptions.
                result = ex.Message;
                ProjectData.ClearProjectError();
            }
            return result;
        }
        //Entry point for online customer integration scenario
        public string ActivateTrial(string Email = "")
        {
            string result;
            // The request is built from lookup fragments joined with the hardware ID, product ID
            // and host name; the Email part is appended only when it is non-empty.
            string request = StringResources.Lookup(-204928307) + HWID[false] + StringResources.Lookup(-204928273) + Conversions.ToString(initChunk.ProductID) + StringResources.Lookup(-204928259) + GetMachineName();
            if (Operators.CompareString(Email, string.Empty, false) != 0)
            {
                request = request + StringResources.Lookup(-204928244) + Email;
            }
            string response = WebApiClient.Send(initChunk.APIURL, request, StringResources.Lookup(-204928226));
            // The server's answer goes straight to Register. On success the caller gets the
            // success lookup text; on failure it gets the raw response rather than Register's own
            // result.
            if (Operators.CompareString(Register(response), StringResources.Lookup(-204928445), false) == 0)
            {
                result = StringResources.Lookup(-204928445);
            }
            else
            {
                result = response;
            }
            return result;
        }
        /// <summary>
        /// Runs ActivateHWID on a new thread and returns at once. The result string is dropped, so
        /// the caller sees the outcome only through MyLicense or a later IsLicenseValid.
        /// </summary>
        public void AsyncSilentReactivation()
        {
            System.Threading.Thread thread = new System.Threading.Thread(SilentReactivationWorker);
            // TrySetApartmentState must come before Start, and it returns false instead of
            // throwing when the state cannot be set.
            thread.TrySetApartmentState(System.Threading.ApartmentState.STA);
            thread.Start();
        }
        private void SilentReactivationWorker()
        {
            ActivateHWID();
        }
        //Entry point for online customer integration scenario
        public string ActivateHWID()
        {
            string result;
            // Same request shape as ActivateTrial, with a different leading fragment and no email
            // part.
            string request = StringResources.Lookup(-204928215) + HWID[false] + StringResources.Lookup(-204928273) + Conversions.ToString(initChunk.ProductID) + StringResources.Lookup(-204928259) + GetMachineName();
            string response = WebApiClient.Send(initChunk.APIURL, request, StringResources.Lookup(-204928226));
            if (Operators.CompareString(Register(response), StringResources.Lookup(-204928445), false) == 0)
            {
                result = StringResources.Lookup(-204928445);
            }
            else
            {
                result = response;
            }
            return result;
        }
        /// <summary>
        /// DNS failures are turned into a fixed lookup text, so activation requests can still be
        /// built without a resolvable host name.
        /// </summary>
        private string GetMachineName()
        {
            string result;
            try
            {
                result = System.Net.Dns.GetHostName();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                result = StringResources.Lookup(-204928204);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        /// <summary>
        /// Writes its arguments into RegistrationFormConfig, so they persist and are reused by
        /// later calls to the parameterless overload. An empty title or URL, or a null icon, keeps
        /// the form's own default. Unlike the parameterless overload, it does not pass
        /// DisableAutomaticOnlineActivation to the form.
        /// </summary>
        public DialogResult ShowRegistrationForm(Form Owner, string Title = "", string BuyNowURL = "", Image Icon = null, bool HideAdvancedOptions = false)
        {
            LicenseForm form = new LicenseForm();
            RegistrationFormConfig.Title = Title;
            RegistrationFormConfig.Owner = Owner;
            RegistrationFormConfig.BuyNowURL = BuyNowURL;
            RegistrationFormConfig.HideAdvancedOptions = HideAdvancedOptions;
            RegistrationFormConfig.Icon = Icon;
            if (Operators.CompareString(RegistrationFormConfig.Title, string.Empty, false) != 0)
            {
                form.Text = RegistrationFormConfig.Title;
            }
            if (Operators.CompareString(RegistrationFormConfig.BuyNowURL, string.Empty, false) != 0)
            {
                form.WebsiteUrl(RegistrationFormConfig.BuyNowURL);
            }
            if (RegistrationFormConfig.Icon != null)
            {
                form.LogoBox().Image = RegistrationFormConfig.Icon;
            }
            if (RegistrationFormConfig.HideAdvancedOptions)
            {
                form.ExpandBox().Visible = false;
            }
            form.Owner = RegistrationFormConfig.Owner;
            // Gives the form this instance, plus the current translation list on the next line,
            // before it is shown modally.
            form.Licensing(this);
            form.Messages(RegistrationFormTranslations);
            return form.ShowDialog();
        }
        //Entry point for online customer integration scenario
        public DialogResult ShowRegistrationForm()
        {
            // Reads every setting from RegistrationFormConfig as it stands, including any Owner
            // and title left there by an earlier call to the overload with parameters.
            LicenseForm form = new LicenseForm();

            if (Operators.CompareString(RegistrationFormConfig.Title, string.Empty, false) != 0)
            {
                form.Text = RegistrationFormConfig.Title;
            }
            if (Operators.CompareString(RegistrationFormConfig.BuyNowURL, string.Empty, false) != 0)
            {
                form.WebsiteUrl(RegistrationFormConfig.BuyNowURL);
            }
            if (RegistrationFormConfig.Icon != null)
            {
                form.LogoBox().Image = RegistrationFormConfig.Icon;
            }
            if (RegistrationFormConfig.HideAdvancedOptions)
            {
                form.ExpandBox().Visible = false;
            }
            form.HasLicense(RegistrationFormConfig.DisableAutomaticOnlineActivation);
            form.Owner = RegistrationFormConfig.Owner;
            form.Licensing(this);
            form.Messages(RegistrationFormTranslations);
            return form.ShowDialog();
        }

        /// <summary>
        /// Sends the serial and the optional name fields along with the hardware ID and host name.
        /// A returned license is then registered through Register.
        /// </summary>
        public string ActivateSerial(string serial,string name="",string surname="",string email="")
        {
            string result = null;
            string request;
            request = StringResources.Lookup(-204928186) + HWID[false] + StringResources.Lookup(-204928153) + serial + StringResources.Lookup(-204928144) + name + StringResources.Lookup(-204928126) + surname + StringResources.Lookup(-204928111) + email;
            request = request + StringResources.Lookup(-204928259) + GetMachineName();
            string response = WebApiClient.Send(initChunk.APIURL, request, StringResources.Lookup(-204928226));
            string registrationResult = this.Register(response);
            // Returns the success lookup text on success. Otherwise, if the response is valid
            // base64 (a license that failed checks), it returns Register's message; if not (for
            // example a server error sentence), the FromBase64String call throws and the raw
            // response is returned.
            if (Operators.CompareString(registrationResult, StringResources.Lookup(-204928445), false) == 0)
            {
                result = StringResources.Lookup(-204928445);
            }
            else
            {
                try
                {
                    Convert.FromBase64String(response);
                    result = registrationResult;
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    result = response;
                    ProjectData.ClearProjectError();
                }
            }
            return result;
        }
        public string DeactivateLicense()
        {
            string result;
            // The request carries only the hardware ID and product ID, with no host name.
            string request = StringResources.Lookup(-204928094) + HWID[false] + StringResources.Lookup(-204928273) + Conversions.ToString(initChunk.ProductID);
            string response = WebApiClient.Send(initChunk.APIURL, request, StringResources.Lookup(-204928226));
            // Local cleanup happens only when the server's reply exactly equals the success text.
            // DeleteLicenseInRegistry touches the registry value only, and its boolean result is
            // ignored here.
            if (Operators.CompareString(response, StringResources.Lookup(-204928445), false) == 0)
            {
                DeleteLicenseInRegistry();
                result = StringResources.Lookup(-204928445);
            }
            else
            {
                result = response;
            }
            return result;
        }
        /// <summary>
        /// Returns false only for three exact server replies, and deletes the registry value in
        /// those cases. A reply starting with the same lookup text that is passed to Send, or any
        /// other reply, counts as still valid.
        /// </summary>
        public bool OnlineRevocationCheck()
        {
            bool result;
            string request = StringResources.Lookup(-204928064) + HWID[false] + StringResources.Lookup(-204928273) + Conversions.ToString(initChunk.ProductID);
            string response = WebApiClient.Send(initChunk.APIURL, request, StringResources.Lookup(-204928226));
            if (response.StartsWith(StringResources.Lookup(-204928226)))
            {
                result = true;
            }
            else
            {
                // The non-short-circuit | evaluates all three comparisons; the result is the same
                // as with OrElse.
                if (Operators.CompareString(response, StringResources.Lookup(-204928032), false) == 0 | Operators.CompareString(response, StringResources.Lookup(-204929015), false) == 0 | Operators.CompareString(response, StringResources.Lookup(-204928979), false) == 0)
                {
                    DeleteLicenseInRegistry();
                    result = false;
                }
                else
                {
                    result = true;
                }
            }
            return result;
        }
        //Sends usage information to the API endpoint in a background thread.
        //strUsageStatus is included in the report together with the license status and product version.
        public void AsyncSendUsageInfo(string strUsageStatus = "")
        {
            // The field is set before the thread starts, and the worker copies it as its first
            // step.
            usageStatus = strUsageStatus;
            System.Threading.Thread thread = new System.Threading.Thread(SendUsageInfoWorker);
            thread.TrySetApartmentState(System.Threading.ApartmentState.STA);
            thread.Start();
        }

        private void SendUsageInfoWorker()
        {
            string currentStatus = usageStatus;
            string licenseStatus = GetLicenseStatus();
            // Falls back to a lookup text when the version cannot be read. GetEntryAssembly
            // returns null when the entry point is not managed code, and the resulting
            // NullReferenceException is caught just below.
            string productVersion = StringResources.Lookup(-204928970);
            try
            {
                productVersion = System.Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            // Joins the hardware ID, product ID, license status, version and caller status into
            // one request. The server's reply is ignored.
            string request = StringResources.Lookup(-204928930) + HWID[false] + StringResources.Lookup(-204928273) + Conversions.ToString(initChunk.ProductID) + StringResources.Lookup(-204928898);
            request = request + licenseStatus + StringResources.Lookup(-204928882);
            request = request + productVersion + StringResources.Lookup(-204928866);
            request = request + currentStatus;
            WebApiClient.Send(initChunk.APIURL, request, StringResources.Lookup(-204928226));
        }
        /// <summary>
        /// Maps the license field to one of three lookup texts: none loaded, demo license, or full
        /// license.
        /// </summary>
        private string GetLicenseStatus()
        {
            string result;
            if (MyLicense == null)
            {
                result = StringResources.Lookup(-204928855);
            }
            else if (MyLicense.IsDemo)
            {
                result = StringResources.Lookup(-204928848);
            }
            else
            {
                result = StringResources.Lookup(-204928801);
            }
            return result;
        }
        /// <summary>
        /// Deletes the stored license value in the hive chosen by RegistryScope and clears the
        /// license field. It returns false on any failure instead of throwing.
        /// </summary>
        public bool DeleteLicenseInRegistry()
        {
            bool result;
            try
            {
                Microsoft.Win32.RegistryKey regKey = null;
                if (Operators.CompareString(InitChunk.RegistryScope, StringResources.Lookup(-204928788), false) == 0)
                {
                    // Substring(1) drops the first character of RegistryKey, so "\Software\App"
                    // becomes "Software\App" relative to the hive root.
                    regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(initChunk.RegistryKey.Substring(1), true);
                }
                else
                {
                    regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(initChunk.RegistryKey.Substring(1), true);
                }
                // OpenSubKey returns null for a missing key, and DeleteValue throws
                // ArgumentException for a missing value; the catch turns both into false. The
                // license field is cleared only when the delete succeeds.
                regKey.DeleteValue(initChunk.RegistryValueName);
                license = null;
                result = true;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                result = false;
                ProjectData.ClearProjectError();
            }
            return result;
        }
        #region "Demo-trial nag method"
        // Show nag screen with the parameters specified in NagScreenConfig
        public DialogResult ShowNagScreen()
        {
            // Builds a new form on every call, copying the current NagScreenConfig values into it,
            // so changes made to the config between calls take effect.
            NagScreenForm nsf = new NagScreenForm()
            {
                Owner = NagScreenConfig.WindowParent,
                Text = NagScreenConfig.WindowTitle
            };
            nsf.TitleLabel().Text = NagScreenConfig.MainLabelText;
            // The config's CloseTimeout sets the form's countdown length in seconds.
            nsf.CountdownSeconds = NagScreenConfig.CloseTimeout;
            nsf.MessageLabel().Text = NagScreenConfig.MoreInformationText;
            nsf.MoreInfoUrl = NagScreenConfig.PurchaseLink;
            nsf.RegisterButton().Visible = NagScreenConfig.ShowEnterLicenseButton;
            nsf.MoreInfoLabel().Text = NagScreenConfig.PurchaseLinkText;
            nsf.RegisterButton().Text = NagScreenConfig.EnterLicenseButtonText;
            nsf.DetailsGroupBox().Text = NagScreenConfig.MoreInformationGroupboxHeaderText;
            // Gives the form this instance before it is shown modally.
            nsf.licensing = this;
            return nsf.ShowDialog();
        }
        #endregion



    }
}
