Imports System.Windows.Forms

Namespace JalteVex.EasyIntegration

''' <summary>
''' This is the basis of a project which throws together all the functions you need to license a product using TLL.
''' It includes several more advanced functions, as well as a ready-made registration window and many more useful
''' functions.
''' </summary>
Public Class TLLInterface

    Private isFirstInitialization As Boolean = True
    Private initChunkValue As TLLInitChunk = Nothing
    Private hardwareIdValue As New HardwareID
    Private licenseVerificatorValue As LicenseVerification = New LicenseVerification
    Private lastVerificationResultValue As String = String.Empty
    Private registrationFormConfigValue As New RegistrationFormConfiguration
    Private registrationFormTranslationsValue As New List(Of String)
    Private nagScreenConfigValue As New NagScreenConfiguration
    Private currentLicense As License
    Private usageStatus As String = String.Empty
    Private rijndaelCrypto As New Rijndael

    ''' <summary>
    ''' DPI awareness is switched on before anything else, so it is in effect before any form from
    ''' this component is created. The chunk is then loaded and the stored license checked, so
    ''' MyLicense and LastVerificationResult are already filled when the constructor returns.
    ''' </summary>
    Public Sub New(initchunk As Byte(), Optional ChunkKey As String = "CHUNK_KEY_PLACEHOLDER", Optional MakeAppDPIAware As Boolean = False)
        If MakeAppDPIAware Then
            DpiAwareness.Enable()
        End If
        SetDefaultTranslations()
        ComInitializeBytes(initchunk, ChunkKey)
    End Sub

    Public Sub New(chunk As TLLInitChunk, Optional MakeAppDPIAware As Boolean = False)
        If MakeAppDPIAware Then
            DpiAwareness.Enable()
        End If
        SetDefaultTranslations()
        ComInitializeObj(chunk)
    End Sub

    ''' <summary>
    ''' No init chunk is loaded by this constructor. ComInitializeObj or ComInitializeBytes must run
    ''' before any member that reads the chunk, or those members fail on a null chunk.
    ''' </summary>
    Public Sub New(Optional MakeAppDPIAware As Boolean = False)
        If MakeAppDPIAware Then
            DpiAwareness.Enable()
        End If
        SetDefaultTranslations()
    End Sub

    Public Sub New()
        SetDefaultTranslations()
    End Sub

    ''' <summary>
    ''' Represents the product's hardware ID.
    ''' Used in the generation of the hardware ID
    ''' </summary>
    ''' <returns></returns>
    Public Property HWID As HardwareID
        Get
            Return hardwareIdValue
        End Get
        Set(value As HardwareID)
            hardwareIdValue = value
        End Set
    End Property

    ''' <summary>
    ''' Used to verify licenses.
    ''' </summary>
    ''' <returns></returns>
    Public Property LicenseVerificator As LicenseVerification
        Get
            Return licenseVerificatorValue
        End Get
        Set(value As LicenseVerification)
            licenseVerificatorValue = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the answer string about the verification result of the license.
    ''' </summary>
    Public Property LastVerificationResult As String
        Get
            Return lastVerificationResultValue
        End Get
        Set(value As String)
            lastVerificationResultValue = value
        End Set
    End Property

    ''' <summary>
    ''' Used to configure the built-in registration form.
    ''' </summary>
    Public Property RegistrationFormConfig As RegistrationFormConfiguration
        Get
            Return registrationFormConfigValue
        End Get
        Set(value As RegistrationFormConfiguration)
            registrationFormConfigValue = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the texts of the built-in registration form, in the order the form expects them.
    ''' </summary>
    Public Property RegistrationFormTranslations As List(Of String)
        Get
            Return registrationFormTranslationsValue
        End Get
        Set(value As List(Of String))
            registrationFormTranslationsValue = value
        End Set
    End Property

    ''' <summary>
    ''' Configure the properties of the built-in nag screen window.
    ''' </summary>
    Public Property NagScreenConfig As NagScreenConfiguration
        Get
            Return nagScreenConfigValue
        End Get
        Set(value As NagScreenConfiguration)
            nagScreenConfigValue = value
        End Set
    End Property

    Public ReadOnly Property InitChunk As TLLInitChunk
        Get
            Return initChunkValue
        End Get
    End Property

    ''' <summary>
    ''' Resolved again on every read, from the chunk's LicenseFilePath. It throws while no chunk is
    ''' loaded.
    ''' </summary>
    Public ReadOnly Property CurrentLicenseFilePath
        Get
            Return PathResolver.ExpandPath(initChunkValue.LicenseFilePath)
        End Get
    End Property

#Region "Private ComInitialize"

    ''' <summary>
    ''' Initialization may happen only once per instance, and a second call throws. The flag is set
    ''' only after the license check returns, so if the check throws, a later call is still allowed.
    ''' The developer license is applied before the stored license is verified.
    ''' </summary>
    Public Sub ComInitializeObj(chunk As TLLInitChunk)
        If Not isFirstInitialization Then
            Throw New Exception(EncodedStrings.GetString(691089902))
        End If

        initChunkValue = chunk
        LicenseVerificator.SetPublicKey(initChunkValue.PublicKey)
        LicenseVerificator.ObfuscationPassword = initChunkValue.ObfuscationPass
        ApplyDeveloperLicense()
        IsLicenseValid()

        isFirstInitialization = False
    End Sub

    Public Sub ComInitializeBytes(initchunk As Byte(), Optional ChunkKey As String = "CHUNK_KEY_PLACEHOLDER")
        If Not isFirstInitialization Then
            Throw New Exception(EncodedStrings.GetString(691089902))
        End If

        LoadInitChunk(initchunk, ChunkKey)
        ApplyDeveloperLicense()
        IsLicenseValid()


        isFirstInitialization = False
    End Sub

    ''' <summary>
    ''' The bytes are turned into Base64 only because DecryptString takes a string. The key must be
    ''' the one the chunk was encrypted with. If decryption or deserialization throws, the previous
    ''' chunk and the verifier's key stay unchanged.
    ''' </summary>
    Private Sub LoadInitChunk(chunkBytes As Byte(), key As String)
        Dim encoded As String = Convert.ToBase64String(chunkBytes)
        Dim decrypted As String = rijndaelCrypto.DecryptString(encoded, key)
        initChunkValue = JsonHelper.JsonDeserialize(Of TLLInitChunk)(decrypted)

        LicenseVerificator.SetPublicKey(initChunkValue.PublicKey)
        LicenseVerificator.ObfuscationPassword = initChunkValue.ObfuscationPass
    End Sub

#End Region

    ''' <summary>
    ''' Clear first, so calling this again replaces the texts instead of appending a second set.
    ''' Entries are matched by position, so all 36 must keep this order.
    ''' </summary>
    Private Sub SetDefaultTranslations()
        RegistrationFormTranslations.Clear()
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089724))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089777))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089750))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089736))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089547))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089627))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089615))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089416))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089485))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089308))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089195))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089263))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089241))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089055))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089024))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089148))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089121))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089104))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089102))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088931))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088926))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691089020))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088982))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088975))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088825))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088791))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088775))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088851))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088675))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088758))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088765))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088704))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088542))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088638))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088580))
        RegistrationFormTranslations.Add(EncodedStrings.GetString(691088473))
    End Sub

    Public ReadOnly Property MyLicense As License
        Get
            Return currentLicense
        End Get
    End Property

    ''' <summary>
    ''' Figure out what the license situation of the current user is.
    ''' </summary>
    ''' <returns></returns>
    Public Function IsLicenseValid() As Boolean
        ' The license comes from the file when LicenseFilePath is set, otherwise from the registry
        ' value. A missing registry key, or a value that is not binary, gives Nothing. A missing
        ' file also gives Nothing. An empty file gives a zero-length array, which still goes to
        ' the verifier as an empty string.
        Dim licenseData As Byte()
        If initChunkValue.LicenseFilePath <> String.Empty Then
            If System.IO.File.Exists(CurrentLicenseFilePath) Then
                licenseData = System.IO.File.ReadAllBytes(CurrentLicenseFilePath)
            Else
                licenseData = Nothing
            End If
        Else
            licenseData = TryCast(Microsoft.Win32.Registry.GetValue(initChunkValue.LicenseRegistryFullPath, initChunkValue.RegistryValueName, Nothing), Byte())
        End If

        Dim encoded As String
        ' After a failed verification this method writes no text of its own into
        ' LastVerificationResult. The "not found" text below is set only when no license data
        ' existed at all.
        If licenseData IsNot Nothing Then
            encoded = Convert.ToBase64String(licenseData)
            If LicenseVerificator.VerifyLicenseString(encoded, LastVerificationResult, currentLicense) Then
                LastVerificationResult = EncodedStrings.GetString(691088382)
                Return True
            Else
                Return False
            End If
        End If

        LastVerificationResult = EncodedStrings.GetString(691088359)
        Return False
    End Function

    ''' <summary>
    ''' Gets the ACTUAL hardware ID.
    ''' Obfuscation of the hardware ID is only performed when reading the HardwareID.ID property.
    ''' </summary>
    Public Function GetActualHardwareID() As String
        Return HWID(False)
    End Function

    Private Sub ApplyDeveloperLicense()
        ' This is assigned on DeveloperLicense, not on this instance.
        DeveloperLicense.DeveloperLicenseContent = initChunkValue.TLLLicense
    End Sub

    Private Function GetLicensePathInAppFolder() As String
        Dim folder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        If Not folder.EndsWith(EncodedStrings.GetString(691088334)) Then folder = folder & EncodedStrings.GetString(691088334)
        Return folder & Convert.ToString(EncodedStrings.GetString(691088182))
    End Function

    ''' <summary>
    ''' Register the license! Pass either a license file or string license.
    ''' </summary>
    ''' <param name="strLicense">The license that you want to activate or a file which contains the license to activate.</param>
    ''' <returns>Returns the result of the operation as a string.</returns>
    Public Function Register(strLicense As String) As String
        ' Any exception is turned into its message text, so callers detect success only by
        ' comparing the result with the success text.
        Try
            Dim info As String = String.Empty
            ' This is for import of Base64 encoded string files.
            If System.IO.File.Exists(strLicense) Then
                Try
                    Dim fileText As String = System.IO.File.ReadAllText(strLicense).Replace(" "c, "+"c)
                    ' Called only to validate the text; the decoded bytes are discarded.
                    Convert.FromBase64String(fileText)
                    strLicense = fileText
                Catch
                    ' If not a text file, try to import a binary file content as base64
                    strLicense = Convert.ToBase64String(System.IO.File.ReadAllBytes(strLicense)).Replace(" "c, "+"c)
                End Try
            End If
            Dim isValid As Boolean
            isValid = LicenseVerificator.VerifyLicenseString(strLicense, info, currentLicense)
            If isValid Then
                Dim licenseBytes As Byte() = Convert.FromBase64String(strLicense.Replace(" "c, "+"c))
                Dim licenseFolder As String
                ' The same file-or-registry rule as in IsLicenseValid, so a license stored here is
                ' the one found on the next check. A missing folder is created first.
                If initChunkValue.LicenseFilePath <> String.Empty Then
                    licenseFolder = System.IO.Path.GetDirectoryName(CurrentLicenseFilePath)
                    If Not System.IO.Directory.Exists(licenseFolder) Then System.IO.Directory.CreateDirectory(licenseFolder)
                    System.IO.File.WriteAllBytes(CurrentLicenseFilePath, licenseBytes)
                Else
                    Microsoft.Win32.Registry.SetValue(initChunkValue.LicenseRegistryFullPath, initChunkValue.RegistryValueName, licenseBytes, Microsoft.Win32.RegistryValueKind.Binary)
                End If

                Return EncodedStrings.GetString(691088382)
            Else
                Try
                    Convert.FromBase64String(strLicense.Replace(" "c, "+"c))
                    Return EncodedStrings.GetString(691088148)
                Catch
                    Return isValid
                End Try
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Activates a trial through the official online activation.
    ''' </summary>
    ''' <returns>Status message as string.</returns>
    Public Function ActivateTrial(Optional Email As String = "") As String
        ' The request always carries the hardware ID, product ID and machine name. The email is
        ' added only when it is not empty.
        Dim paramStr As String = EncodedStrings.GetString(691088240) & HWID(False) & EncodedStrings.GetString(691088210) & initChunkValue.ProductID & EncodedStrings.GetString(691088192) & GetMachineName()
        If Email <> String.Empty Then
            paramStr &= EncodedStrings.GetString(691088049) & Email
        End If

        Dim answer As String
        answer = OnlineApi.Send(initChunkValue.APIURL, paramStr, EncodedStrings.GetString(691088035))

        ' The server answer is passed to Register. On success the shared success text is returned;
        ' otherwise the raw server answer is returned, and callers can show it.
        If Register(answer) = EncodedStrings.GetString(691088382) Then
            Return EncodedStrings.GetString(691088382)
        Else
            Return answer
        End If
    End Function

#Region "Activation Related Procedures"

    ''' <summary>
    ''' Launches one thread which silently reactivates the product if a valid license is present in the system.
    ''' This should only be used on the main project window or similar, and should NOT be used from console applications.
    ''' </summary>
    Public Sub AsyncSilentReactivation()
        ' STA is requested because the activation path may touch COM or UI. TrySetApartmentState
        ' returns False rather than throwing if the state cannot be set. The thread is a
        ' foreground thread, so the process stays alive until it finishes, and its result is
        ' discarded.
        Dim backgroundThread As New System.Threading.Thread(AddressOf SilentReactivation)
        backgroundThread.TrySetApartmentState(System.Threading.ApartmentState.STA)
        backgroundThread.Start()
    End Sub

    Private Sub SilentReactivation()
        ActivateHWID()
    End Sub

    ''' <summary>
    ''' Automatically activate via secure online procedure.
    ''' </summary>
    ''' <returns>Returns the success message on a successful activation. If it failed, returns a string explaining the error.</returns>
    Public Function ActivateHWID() As String
        ' Same flow as ActivateTrial, with a different request prefix and no email.
        Dim paramStr As String = EncodedStrings.GetString(691088020) & HWID(False) & EncodedStrings.GetString(691088210) & initChunkValue.ProductID & EncodedStrings.GetString(691088192) & GetMachineName()


        Dim answer As String = OnlineApi.Send(initChunkValue.APIURL, paramStr, EncodedStrings.GetString(691088035))

        If Register(answer) = EncodedStrings.GetString(691088382) Then
            Return EncodedStrings.GetString(691088382)
        Else
            Return answer
        End If
    End Function

    ''' <summary>
    ''' Falls back to a fixed name when the DNS host name lookup throws, so request building never
    ''' fails here.
    ''' </summary>
    Private Function GetMachineName() As String
        Try
            GetMachineName = Net.Dns.GetHostName()
            Exit Function
        Catch
            Return EncodedStrings.GetString(691088009)
        End Try
    End Function

#End Region

#Region "Automated Registration Forms"

    ''' <summary>
    ''' Shows the built-in registration form dialog for the most basic registration needs.
    ''' </summary>
    ''' <returns></returns>
    ''' <param name="Owner">Contains the parent form of this window.</param>
    ''' <param name = "Title">Contains the title to display in the window.
    ''' If the parameter is empty, no title is set on the window.</param>
    ''' <param name = "BuyNowURL">Contains the URL opened by the Buy Now button contained in the registration window.
    ''' If the parameter is empty, no link is set on the window.</param>
    Public Function ShowRegistrationForm(Owner As Form, Optional Title As String = "", Optional BuyNowURL As String = "", Optional Icon As System.Drawing.Image = Nothing, Optional HideAdvancedOptions As Boolean = False) As DialogResult
        ' The arguments are written into RegistrationFormConfig, so a later call to the
        ' parameterless overload reuses them.
        Dim form As New RegistrationForm
        RegistrationFormConfig.Title = Title
        RegistrationFormConfig.Owner = Owner
        RegistrationFormConfig.BuyNowURL = BuyNowURL
        RegistrationFormConfig.HideAdvancedOptions = HideAdvancedOptions
        RegistrationFormConfig.Icon = Icon

        ' An empty title, an empty URL or a missing icon leaves the form's designer defaults in
        ' place.
        If RegistrationFormConfig.Title <> String.Empty Then form.Text = RegistrationFormConfig.Title
        If RegistrationFormConfig.BuyNowURL <> String.Empty Then form.SetBuyNowURL(RegistrationFormConfig.BuyNowURL)
        If RegistrationFormConfig.Icon IsNot Nothing Then form.PictureBox1.Image = RegistrationFormConfig.Icon
        If RegistrationFormConfig.HideAdvancedOptions Then form.cmdDemo.Visible = False

        form.Owner = RegistrationFormConfig.Owner
        form.SetParentInterface(Me)
        form.SetFormTranslations(Me.RegistrationFormTranslations)
        Return form.ShowDialog()
    End Function

    ''' <summary>
    ''' Shows the built-in registration form dialog for the most basic registration needs,
    ''' using the settings stored in RegistrationFormConfig.
    ''' </summary>
    ''' <returns></returns>
    Public Function ShowRegistrationForm() As DialogResult
        Dim form As New RegistrationForm

        If RegistrationFormConfig.Title <> String.Empty Then form.Text = RegistrationFormConfig.Title
        If RegistrationFormConfig.BuyNowURL <> String.Empty Then form.SetBuyNowURL(RegistrationFormConfig.BuyNowURL)
        If RegistrationFormConfig.Icon IsNot Nothing Then form.PictureBox1.Image = RegistrationFormConfig.Icon
        If RegistrationFormConfig.HideAdvancedOptions Then form.cmdDemo.Visible = False

        form.SetDisableOnlineAct(RegistrationFormConfig.DisableAutomaticOnlineActivation)
        form.Owner = RegistrationFormConfig.Owner
        form.SetParentInterface(Me)
        form.SetFormTranslations(Me.RegistrationFormTranslations)
        Return form.ShowDialog()
    End Function

#End Region

    ''' <summary>
    ''' The request carries the hardware ID, serial, name, surname, email and machine name. Empty
    ''' optional values are still sent as empty fields.
    ''' </summary>
    Public Function ActivateSerial(serial As String, Optional name As String = "", Optional surname As String = "", Optional email As String = "") As String
        Dim paramStr As String = Convert.ToString(Convert.ToString(Convert.ToString(Convert.ToString(EncodedStrings.GetString(691088123) & HWID(False) & EncodedStrings.GetString(691088090)) & serial & EncodedStrings.GetString(691088077)) & name & EncodedStrings.GetString(691087935)) & surname & EncodedStrings.GetString(691087916)) & email
        paramStr = paramStr & EncodedStrings.GetString(691088192) & GetMachineName()

        Dim answer As String
        answer = OnlineApi.Send(initChunkValue.APIURL, paramStr, EncodedStrings.GetString(691088035))

        Dim registerResult As String = Register(answer)
        If registerResult = EncodedStrings.GetString(691088382) Then
            Return EncodedStrings.GetString(691088382)
        Else
            ' If the answer is valid Base64, it was a license that Register rejected, so
            ' Register's message is returned. Otherwise the server's own error text is returned
            ' unchanged. Spaces are not replaced with '+' before this check.
            Try
                Convert.FromBase64String(answer)
                Return registerResult
            Catch
                Return answer
            End Try
        End If
    End Function

    ''' <summary>
    ''' Deactivates the license in the user system so it may be reactivated in another system.
    ''' </summary>
    ''' <returns>Text result if the action was successful</returns>
    Public Function DeactivateLicense() As String
        ' Deactivate license in the online database:
        Dim paramStr As String = EncodedStrings.GetString(691087903) & HWID(False) & EncodedStrings.GetString(691088210) & initChunkValue.ProductID
        ' The local license value is removed only when the server answer equals the success text
        ' exactly. Any other answer is returned, and the local license is kept. The result of the
        ' removal is not checked.
        Dim answer As String = OnlineApi.Send(initChunkValue.APIURL, paramStr, EncodedStrings.GetString(691088035))

        If answer = EncodedStrings.GetString(691088382) Then
            DeleteLicenseInRegistry()
            Return EncodedStrings.GetString(691088382)
        End If

        Return answer
    End Function

    ''' <summary>
    ''' Perform an online revocation check.
    ''' </summary>
    ''' <returns>True if the license is still valid.
    ''' False if the license is now revoked or nonexistent. Takes care of deleting it from the system.</returns>
    Public Function OnlineRevocationCheck() As Boolean
        ' Perform an online revocation check
        Dim paramStr As String = EncodedStrings.GetString(691087997) & HWID(False) & EncodedStrings.GetString(691088210) & initChunkValue.ProductID
        ' An answer that starts with the success text counts as valid. Only the three listed
        ' answers remove the local license and return False. Any other answer, including transport
        ' errors returned as text, counts as still valid.
        Dim answer As String = OnlineApi.Send(initChunkValue.APIURL, paramStr, EncodedStrings.GetString(691088035))

        If answer.StartsWith(EncodedStrings.GetString(691088035)) Then
            Return True
        ElseIf answer = EncodedStrings.GetString(691087965) Or answer = EncodedStrings.GetString(691087796) Or answer = EncodedStrings.GetString(691087760) Then
            ' If license is found revoked, kill it from the system.
            DeleteLicenseInRegistry()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Launches a thread that silently sends usage information disregarding its result.
    ''' </summary>
    ''' <param name="strUsageStatus"></param>
    Public Sub AsyncSendUsageInfo(Optional strUsageStatus As String = "")
        ' The status is passed to the thread through a field, not as an argument. A second call
        ' before the first thread reads the field replaces the status both threads send.
        Me.usageStatus = strUsageStatus
        Dim backgroundThread As New System.Threading.Thread(AddressOf Me.SendUsageInfo)
        backgroundThread.TrySetApartmentState(System.Threading.ApartmentState.STA)
        backgroundThread.Start()
    End Sub

    Private Sub SendUsageInfo()
        ' Send usage analytics with the string given as the current operation.
        Dim currentStatus As String = Me.usageStatus

        ' The kind of license currently in use.
        Dim licenseStatus As String = GetLicenseStatus()

        ' This default version string is used when the entry assembly or its version cannot be
        ' read. GetEntryAssembly can return Nothing, for example under an unmanaged host.
        Dim PingProductVer As String = EncodedStrings.GetString(691087755)

        Try
            PingProductVer = System.Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString
        Catch
            ' No likely exceptions that aren't easily fixable by developer... keep going.
        End Try

        Dim paramStr As String = Convert.ToString(Convert.ToString(Convert.ToString(EncodedStrings.GetString(691087843) & HWID(False) & EncodedStrings.GetString(691088210) & initChunkValue.ProductID & EncodedStrings.GetString(691087811)) & licenseStatus & EncodedStrings.GetString(691087667)) & PingProductVer & EncodedStrings.GetString(691087651)) & currentStatus
        OnlineApi.Send(initChunkValue.APIURL, paramStr, EncodedStrings.GetString(691088035))
    End Sub

    ''' <summary>
    ''' Reports one of three states: no license loaded, demo license, or full license.
    ''' </summary>
    Private Function GetLicenseStatus() As String

        If MyLicense Is Nothing Then
            Return EncodedStrings.GetString(691087636)
        ElseIf MyLicense.IsDemo Then
            Return EncodedStrings.GetString(691087629)
        Else
            Return EncodedStrings.GetString(691087714)
        End If
    End Function

    ''' <summary>
    ''' Delete the product's license registry entry on the system.
    ''' </summary>
    ''' <returns></returns>
    Public Function DeleteLicenseInRegistry() As Boolean
        ' The first character of RegistryKey is skipped before opening the subkey. The scope
        ' string chooses HKLM, and any other value means HKCU. If the key is missing, OpenSubKey
        ' returns Nothing, and the throw that follows is caught as False. currentLicense is
        ' cleared only when the value was actually deleted.
        Try
            Dim reg As Microsoft.Win32.RegistryKey = Nothing
            If InitChunk.RegistryScope = EncodedStrings.GetString(691087697) Then
                reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(initChunkValue.RegistryKey.Substring(1), True)
            Else
                reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(initChunkValue.RegistryKey.Substring(1), True)
            End If
            reg.DeleteValue(initChunkValue.RegistryValueName)
            Me.currentLicense = Nothing
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the settings configurable in NagScreenConfig and displays the nag window.
    ''' </summary>
    ''' <returns></returns>
    Public Function ShowNagScreen() As DialogResult
        ' Every setting is copied from NagScreenConfig on each call, so changes to the config
        ' apply the next time the window is shown.
        Dim form As New NagScreen
        form.Owner = NagScreenConfig.WindowParent ' Sets the parent form of the nag window.
        form.Text = NagScreenConfig.WindowTitle

        form.Label1.Text = NagScreenConfig.MainLabelText
        form.CloseTimeout = NagScreenConfig.CloseTimeout
        form.lblMoreInformation.Text = NagScreenConfig.MoreInformationText
        form.PurchaseLink = NagScreenConfig.PurchaseLink
        form.cmdSerialNo.Visible = NagScreenConfig.ShowEnterLicenseButton
        form.cmdLink.Text = NagScreenConfig.PurchaseLinkText
        form.cmdSerialNo.Text = NagScreenConfig.EnterLicenseButtonText
        form.GroupBox1.Text = NagScreenConfig.MoreInformationGroupboxHeaderText

        form.ConfigOwner = Me

        Return form.ShowDialog()
    End Function

    ''' <summary>
    ''' Checks if the RegistryScope key in the JalteVex_init_chunk.json file 
    ''' is in fact in the current user.
    ''' </summary>
    ''' <returns></returns>
    Private Function IsCurrentUserScope() As Boolean
        If InitChunk.RegistryScope.StartsWith(EncodedStrings.GetString(691087542)) Then
            Return False
        Else
            Return True
        End If
    End Function
End Class

End Namespace
