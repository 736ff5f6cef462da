' Prepares and queries the application's license. Initialize loads an embedded assembly through
' AssemblyLoader and copies an embedded license resource to a temp file, keeping its path in
' LicenseFilePath. It should run first, since every LicenseChecker built here receives that path
' and would otherwise get an empty string. GetLicenseStatus maps the checker's result to
' LicenseStatus. The HasFeatureFlag methods repeat that check, RSA-decode a description field into
' a Long bitmask and each test one bit. Other members verify a file's hash in the startup folder
' and show dialogs for the checker's result.
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports DevExpress.XtraEditors
Imports synoTro

Public NotInheritable Class LicenseManager
    ''' <summary>
    ''' Built once by Initialize; the query methods below construct a fresh LicenseChecker on every
    ''' call instead.
    ''' </summary>
    Private Shared _licenseChecker As LicenseChecker = Nothing
    ''' <summary>
    ''' Empty until Initialize stores the extracted temp path; every checker in this class is
    ''' constructed with this value.
    ''' </summary>
    Friend Shared LicenseFilePath As String = String.Empty


    Public Shared Sub Initialize()
        ' The file name key here is the same one VerifyApplicationIdentity looks for in the
        ' startup folder; AssemblyLoader writes a temp copy only if loading from memory fails.
        AssemblyLoader.LoadEmbeddedAssembly(ResourceStrings.LookupString(-270347305), ResourceStrings.LookupString(-270347279))
        ' Runs on every call, so the temp copy is re-checked against the resource each time, while
        ' the checker itself is created only once.
        LicenseFilePath = ExtractLicenseFile()
        If _licenseChecker Is Nothing Then
            _licenseChecker = New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        End If
    End Sub

    Public Shared Function ExtractLicenseFile() As String
        Dim dll_name As String = ResourceStrings.LookupString(-270348263)
        Dim an As String = ResourceStrings.LookupString(-270348247)
        ' A missing resource throws from getResourceBytes and propagates out of Initialize.
        Dim resource() As Byte = getResourceBytes(an)
        Return Check_and_create_library(dll_name, resource)
    End Function

    Friend Shared Function LicenseFileExists() As Boolean
        ' Looks in the startup folder, not at LicenseFilePath in the temp folder.
        Dim file_path As String = Path.Combine(Application.StartupPath, ResourceStrings.LookupString(-270348214))
        Return (File.Exists(file_path))
    End Function

    Private Shared Function getResourceBytes(ByVal ResName As String) As Byte()
        Dim ret() As Byte = Nothing
        Using stream As IO.Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream(ResName)
            If IsNothing(stream) Then Throw New Exception(ResName & Convert.ToString(ResourceStrings.LookupString(-270348195)))
            ' A zero-length resource gives ReDim ret(-1), which is an empty array.
            ReDim ret(CInt(stream.Length) - 1)
            stream.Read(ret, 0, CInt(stream.Length))
        End Using
        Return ret
    End Function


    ''' <summary>
    ''' Uses the same hash-and-compare approach as AssemblyLoader but with its own temp subfolder.
    ''' It writes only when the file is absent or its SHA-1 differs from resourceBytes, and returns
    ''' the path whether or not it wrote.
    ''' </summary>
    Private Shared Function Check_and_create_library(ByVal libName As String, ByVal resourceBytes As Byte()) As String
        Dim found_file As Boolean = False
        Dim file_name_full As String = String.Empty
        Dim bytes_hash As String = String.Empty
        Using sha As New SHA1CryptoServiceProvider
            bytes_hash = BitConverter.ToString(sha.ComputeHash(resourceBytes)).Replace(ResourceStrings.LookupString(-270349862), String.Empty)
            file_name_full = IO.Path.Combine(IO.Path.GetTempPath(), ResourceStrings.LookupString(-270348149), libName)

            ' Directory creation failures are swallowed, so such a problem surfaces later as an
            ' exception from WriteAllBytes.
            Try
                If Not (Directory.Exists(Path.GetDirectoryName(file_name_full))) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(file_name_full))
                End If
            Catch
            End Try


            If (File.Exists(file_name_full)) Then
                Dim t_bytes() As Byte = AssemblyLoader.ReadFileBytes(file_name_full)
                Dim t_hash As String = BitConverter.ToString(sha.ComputeHash(t_bytes)).Replace(ResourceStrings.LookupString(-270349862), String.Empty)
                If (bytes_hash = t_hash) Then
                    found_file = True
                Else
                    found_file = False
                End If
            Else
                found_file = False
            End If


        End Using

        If Not (found_file) Then
            File.WriteAllBytes(file_name_full, resourceBytes)
        End If

        Return file_name_full
    End Function

    Friend Shared Function GetLicenseeName() As String
        ' Only NO_LICENSE short-circuits here; LICENSE_EXIPRED still goes on to read the
        ' description.
        If GetLicenseStatus() = LicenseStatus.NO_LICENSE Then Return String.Empty
        Dim version_name As String = String.Empty
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        version_name = _checker._readDescription(ResourceStrings.LookupString(-270348126))
        ' Worked case: a matching value of 10 characters returns its last 4. One of exactly 6
        ' characters returns the fixed fallback string instead of an empty Substring.
        If (version_name.StartsWith(ResourceStrings.LookupString(-270348105))) Then
            If version_name.Length > 6 Then
                Return version_name.Substring(6)
            Else
                Return ResourceStrings.LookupString(-270348088)
            End If
        End If
        Return String.Empty
    End Function

    Friend Shared Function HasValidLicense() As Boolean
        Dim status As LicenseStatus = GetLicenseStatus()
        ' True for LICENSE_OK and EXT_SUPPORT_EXPIRED; LICENSE_EXIPRED and NO_LICENSE give False.
        Return (status = LicenseStatus.LICENSE_OK Or status = LicenseStatus.EXT_SUPPORT_EXPIRED)
    End Function

    ''' <summary>
    ''' Any exception while building or running the checker counts as no license. An allowed result
    ''' then splits on IsUpdateRequired: no update needed gives LICENSE_OK, otherwise
    ''' LICENSE_EXIPRED.
    ''' </summary>
    Friend Shared Function GetLicenseStatus() As LicenseStatus
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Try
            Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
            ' Every HasFeatureFlag method passes the same arguments (20, 14, True, False), so they
            ' all judge the license the same way this method does.
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
            Return LicenseStatus.NO_LICENSE
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                Return LicenseStatus.LICENSE_OK
            Else
                Return LicenseStatus.LICENSE_EXIPRED
            End If
        Else
            Return LicenseStatus.NO_LICENSE
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the license is allowed, no update is required and bit 1 of the
    ''' decoded description value is set. prerequisiti_superati starts True and is cleared only on
    ''' that path, so a failed check, a disallowed result or a required update all return False
    ''' before any decoding.
    ''' </summary>
    Friend Shared Function HasFeatureFlag1() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Try
            Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim _checker_bis As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        ' A second checker reads the description. Blank values, or values shorter than 3
        ' characters, are rejected before get_flag is called.
        Dim version_name As String = _checker_bis._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            ' Example: a decoded value of 5 (binary 101) gives 5 And 1 = 1, so this returns True,
            ' while HasFeatureFlag2 would compute 5 And 2 = 0 and return False.
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 1
            If test_bin_AND = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, ResourceStrings.LookupString(-270348051), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same gate as HasFeatureFlag1 but tests bit 2. Here the checker is created outside the Try,
    ''' so an exception from its constructor reaches the caller instead of counting as LIC_NOK; the
    ''' same instance then reads the description.
    ''' </summary>
    Friend Shared Function HasFeatureFlag2() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 2
            If test_bin_AND = 2 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Errors go to clsErrorHandler rather than a message box, with a message key specific
            ' to this flag.
            Call New clsErrorHandler(ResourceStrings.LookupString(-270348046), ex).handleError(True)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Bit 4 variant built like HasFeatureFlag1: the checker is constructed inside the Try, so
    ''' constructor failures count as LIC_NOK, and a second checker reads the description.
    ''' </summary>
    Friend Shared Function HasFeatureFlag4() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Try
            Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim _checker_bis As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Dim version_name As String = _checker_bis._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 4
            ' Example: 12 (binary 1100) And 4 = 4, so bit 4 is reported as set.
            If test_bin_AND = 4 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, ResourceStrings.LookupString(-270348051), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bit 8 check, with the checker constructed outside the Try as in HasFeatureFlag2.
    ''' </summary>
    Friend Shared Function HasFeatureFlag8() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 8
            ' 12 And 8 = 8 as well, so a decoded value of 12 enables both this flag and
            ' HasFeatureFlag4.
            If test_bin_AND = 8 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270348007), ex).handleError(True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bit 16 check. The And result equals the mask exactly when that single bit is set: 48 And 16
    ''' = 16, while 32 And 16 = 0.
    ''' </summary>
    Friend Shared Function HasFeatureFlag16() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 16
            If test_bin_AND = 16 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270347965), ex).handleError(True)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Public bit 32 check sharing the same gate; 48 (binary 110000) And 32 = 32 makes this return
    ''' True.
    ''' </summary>
    Public Shared Function HasFeatureFlag32() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 32
            If test_bin_AND = 32 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270347891), ex).handleError(True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bit 64 check. A description that decodes to a negative number still goes through the And;
    ''' -1, for example, has every bit set and would enable all of these flags.
    ''' </summary>
    Public Shared Function HasFeatureFlag64() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 64
            If test_bin_AND = 64 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270347849), ex).handleError(True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bit 128 check; its error handler receives an extra looked-up caption alongside the message
    ''' and exception.
    ''' </summary>
    Friend Shared Function HasFeatureFlag128() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 128
            If test_bin_AND = 128 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270347807), ex, ResourceStrings.LookupString(-270348051)).handleError(True)
            Return False
        End Try
    End Function

    Friend Shared Function HasFeatureFlag256() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 256
            If test_bin_AND = 256 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Unlike the other flags, this handler also sets the Log property before handleError
            ' runs.
            Dim handler As New clsErrorHandler(ResourceStrings.LookupString(-270347807), ex, ResourceStrings.LookupString(-270348051)) With {
                .Log = ResourceStrings.LookupString(-270346747)
            }
            handler.handleError(True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bit 512 check with the same gate; 768 (512 + 256) enables this flag and HasFeatureFlag256
    ''' but not HasFeatureFlag128.
    ''' </summary>
    Friend Shared Function HasFeatureFlag512() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 512
            If test_bin_AND = 512 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270346689), ex).handleError(True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bit 1024 check, public like the 32 and 64 variants and otherwise identical in flow.
    ''' </summary>
    Public Shared Function HasFeatureFlag1024() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 1024
            If test_bin_AND = 1024 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270346650), ex).handleError(True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bit 2048 check; for 3072 (2048 + 1024), both this method and HasFeatureFlag1024 return True.
    ''' </summary>
    Public Shared Function HasFeatureFlag2048() As Boolean
        Dim main_lic As LicenseResult = LicenseResult.LIC_NOK
        Dim prerequisiti_superati As Boolean = True
        Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
        Try
            main_lic = _checker._Check_license(20, 14, True, False)
        Catch
            main_lic = LicenseResult.LIC_NOK
        End Try

        If AppPaths.IsStatusAllowed(main_lic) Then
            If Not (AppPaths.IsUpdateRequired()) Then
                prerequisiti_superati = False
            Else
                prerequisiti_superati = True
            End If
        End If
        If prerequisiti_superati = True Then Return False

        Dim version_name As String = _checker._readDescription(ResourceStrings.LookupString(-270348069))
        If String.IsNullOrWhiteSpace(version_name) Then Return False
        If version_name.Length < 3 Then Return False

        Try
            Dim flag_value As Long = get_flag(version_name)
            Dim test_bin_AND As Long = flag_value And 2048
            If test_bin_AND = 2048 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270346607), ex).handleError(True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns an encoded description into a Long by RSA-decrypting it with the embedded public key,
    ''' read as UTF-8 PEM text. It throws if the PEM does not load, the key does not import, or
    ''' Long.Parse rejects the plaintext; the callers catch these exceptions and return False.
    ''' </summary>
    Private Shared Function get_flag(ByVal code As String) As Long
        Using _RSA As New Chilkat.Rsa()
            Using pubKey As New Chilkat.PublicKey
                Dim success As Boolean = pubKey.LoadOpenSslPem(System.Text.Encoding.UTF8.GetString(EmbeddedResources.GetPublicKeyBytes()))
                If (success <> True) Then Throw New Exception(ResourceStrings.LookupString(-270346536))
                _RSA.EncodingMode = ResourceStrings.LookupString(-270346503)
                ' ImportPublicKey returns False on failure, which this line inverts. The False
                ' passed to DecryptStringENC then selects the public key for decryption.
                Dim bUsePrivateKey As Boolean = Not _RSA.ImportPublicKey(pubKey.GetXml())
                If (bUsePrivateKey = True) Then Throw New Exception(ResourceStrings.LookupString(-270346486))
                Dim numero_stringa As String = _RSA.DecryptStringENC(code, False)
                Return Long.Parse(numero_stringa)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Checks that the named file exists in the startup folder and that its CryptoHelper hash
    ''' matches a stored value. A missing file or a mismatch is reported through handleError(True),
    ''' and an exception during hashing is handled silently; all three cases return False.
    ''' </summary>
    Friend Shared Function VerifyApplicationIdentity() As Boolean
        Dim app_path As String = IO.Path.Combine(Application.StartupPath, ResourceStrings.LookupString(-270347279))
        If Not (File.Exists(app_path)) Then
            Call New clsErrorHandler(ResourceStrings.LookupString(-270346480), Nothing, ResourceStrings.LookupString(-270346427)).handleError(True)
            Return False
        End If
        Try
            ' String.Compare with ignoreCase True returns 0 for equal text, so a hash differing
            ' only in letter case still matches.
            If (String.Compare(CryptoHelper.ComputeFileHash(app_path), ResourceStrings.LookupString(-270347241), True) = 0) Then
                Return True
            Else
                Call New clsErrorHandler(ResourceStrings.LookupString(-270346480), Nothing, ResourceStrings.LookupString(-270347154)).handleError(True)
                Return False
            End If
        Catch ex As Exception
            Call New clsErrorHandler(ResourceStrings.LookupString(-270346952), ex, ResourceStrings.LookupString(-270346913)).handleErrorSilently()
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uses the no-argument _Check_license overload, unlike the status methods. It shows a specific
    ''' dialog for deactivated, error and not-found results, and any other result gets a generic
    ''' dialog whose caption ends with the numeric result value. An exception from the checker shows
    ''' a separate error dialog.
    ''' </summary>
    Friend Shared Sub ShowLicenseStatus()
        Try
            Dim _checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseFilePath)
            Dim lic_level_t As LicenseResult = _checker._Check_license()
            If lic_level_t = LicenseResult.LIC_DISATTIVATA Then
                XtraMessageBox.Show(ResourceStrings.LookupString(-270346862), ResourceStrings.LookupString(-270341587), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            If lic_level_t = LicenseResult.LIC_ERR Then
                ' This branch uses the standard WinForms MessageBox with an information icon,
                ' while the other branches use XtraMessageBox.
                MessageBox.Show(ResourceStrings.LookupString(-270341583), ResourceStrings.LookupString(-270341464), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return
            End If
            If lic_level_t = LicenseResult.LIC_NOT_FOUND Then
                XtraMessageBox.Show(ResourceStrings.LookupString(-270341430), ResourceStrings.LookupString(-270341327), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            XtraMessageBox.Show(ResourceStrings.LookupString(-270341265), ResourceStrings.LookupString(-270341161) & CInt(lic_level_t), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch
            XtraMessageBox.Show(ResourceStrings.LookupString(-270341127), ResourceStrings.LookupString(-270341977), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Values returned by GetLicenseStatus, which GetLicenseeName and HasValidLicense compare
    ''' against.
    ''' </summary>
    Friend Enum LicenseStatus
        NO_LICENSE = 0
        LICENSE_EXIPRED = 1
        LICENSE_OK = 2
        EXT_SUPPORT_EXPIRED = 3
    End Enum
End Class
