' Stores database connection settings under a product key in HKEY_LOCAL_MACHINE and moves older
' values out of My.Settings into it. The key path is chosen from the SELVINIAVersion singleton's
' Type, MU or SU. Each read or write first makes sure that key exists, then walks Software, the
' vendor key and the product key, closing each parent once its child is open.
' CopyAndThenClearMySettings runs the migration only while the registry holds no connection
' string, and it writes the password and connection string through EncryptValue.
Imports Factuur2King20.Encryption
Imports System.Security
Imports System.Text.Encoding
Imports Microsoft.Win32
Imports SELVINIA
Imports SELVINIA.Common

Public Class RegistrySettings

    'The passphrase contains any value. Change it to strengthen encryption.
    Const passPhrase = "PASSPHRASE_PLACEHOLDER"

    'The salt is also an arbitrary value. Can be any string.
    Const saltValue = "SALT_PLACEHOLDER"

    'The hash algorithm used to generate passwords can be either "MD5" or "SHA1".
    Const hashAlgorithm = "SHA1"

    'The number of iterations used to generate passwords can be any integer (greater than zero).
    Const passwordIterations = 2

    'The initialization vector must be 16 characters long (128 bits).
    Const initVector = "IV_PLACEHOLDER16"

    'The size of the generated key in bits.
    Const keySize = 256


    Public Shared Function CopyAndThenClearMySettings() As String
        Dim connString = GetRegistryValue("ConnectionString")

        ' The raw stored value is tested, so an encrypted string counts as present. Example: a run
        ' with My.Settings.ConnectionString filled copies it and clears My.Settings; the next run
        ' finds the encrypted value here and skips the whole block.
        If String.IsNullOrWhiteSpace(connString) Then
            'Registry Empty but are there still settings? -> Copy them to the registry and then clear them (also the ConnectionString)
            If Not String.IsNullOrWhiteSpace(My.Settings.ConnectionString) Then

                ' Only SQLServer and SQLCeCompact write anything; for any other DBType no registry
                ' value is written, yet My.Settings is still cleared below.
                If Singletons.SELVINIAVersion.Instance.DBType = Enums.Enums.DatabaseType.SQLServer Then
                    'Save all my settings to the registry and reset to the default values that are (hopefully) standard
                    SaveRegistrySetting("DatabaseName", My.Settings.DatabaseName)
                    SaveRegistrySetting("DatabaseServer", My.Settings.DatabaseServer)
                    SaveRegistrySetting("DatabaseUserName", My.Settings.DatabaseUserName)
                    ' Only the password and the connection string are encrypted; name, server,
                    ' user name and license address are stored as plain text.
                    SaveRegistrySetting("DatabasePassword", EncryptValue(My.Settings.DatabasePassword))
                    SaveRegistrySetting("LicenseServerAddress", My.Settings.LicenseServerAddress)
                    SaveRegistrySetting("ConnectionString", EncryptValue(My.Settings.ConnectionString))
                ElseIf Singletons.SELVINIAVersion.Instance.DBType = Enums.Enums.DatabaseType.SQLCeCompact Then
                    SaveRegistrySetting("ConnectionString", EncryptValue(My.Settings.ConnectionString))
                End If

            Else
                'My.MySettings.ConnectionString is Empty and keep it like that in the registry.
                If Singletons.SELVINIAVersion.Instance.DBType = Enums.Enums.DatabaseType.SQLServer Then
                    ' Writes empty values so the registry entries exist. Because the check above
                    ' treats whitespace as missing, this branch and the clearing below repeat on
                    ' every call until a non-empty connection string is saved.
                    SaveRegistrySetting("DatabaseName", "")
                    SaveRegistrySetting("DatabaseServer", "")
                    SaveRegistrySetting("DatabaseUserName", "")
                    SaveRegistrySetting("DatabasePassword", "")
                    SaveRegistrySetting("LicenseServerAddress", "")
                    SaveRegistrySetting("ConnectionString", "")
                ElseIf Singletons.SELVINIAVersion.Instance.DBType = Enums.Enums.DatabaseType.SQLCeCompact Then
                    SaveRegistrySetting("ConnectionString", "")
                End If
            End If

            'reset the settings
            My.Settings.DatabaseName = ""
            My.Settings.DatabaseServer = ""
            My.Settings.DatabaseUserName = ""
            My.Settings.DatabasePassword = ""
            My.Settings.LicenseServerAddress = ""
            My.Settings.ConnectionString = ""
            ' The branch choice above reads DBType from the SELVINIAVersion singleton, not from this
            ' setting.
            My.Settings.DBType = 0
            ' Persists the cleared values, so the password and connection string no longer remain
            ' in My.Settings after migration.
            My.Settings.Save()
        End If

        ' Always returns String.Empty, whichever branch ran, so the result carries no status.
        Return String.Empty
    End Function


    ''' <summary>
    ''' Both wrappers pass the same class constants, so a value stored by EncryptValue can be read
    ''' back by Decryptvalue only while those constants keep the values they had when it was
    ''' written.
    ''' </summary>
    Public Shared Function EncryptValue(plainText As String) As String
        Return Encryption.Encrypt(plainText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
    End Function

    Public Shared Function Decryptvalue(encryptText As String) As String
        Return Encryption.Decrypt(encryptText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
    End Function

    ''' <summary>
    ''' Opens the key read-only to test whether it exists and creates it only when it is missing;
    ''' the handle is closed either way. It returns True in every case, so the callers' checks
    ''' always pass.
    ''' </summary>
    Private Shared Function CheckKeyExistsOrCreate(CheckKey As String) As Boolean
        Dim Key As RegistryKey
        Key = Registry.LocalMachine.OpenSubKey(CheckKey, False)
        If Key Is Nothing Then
            Key = Registry.LocalMachine.OpenSubKey(CheckKey, True)
            Key = Registry.LocalMachine.CreateSubKey(CheckKey)
        End If
        If Key IsNot Nothing Then Key.Close()
        Return True
    End Function

    ''' <summary>
    ''' Writes a string value under the product key for the current SELVINIAVersion Type, and writes
    ''' nothing for a Type other than MU or SU. It returns True even when a key along the path could
    ''' not be opened.
    ''' </summary>
    Public Shared Function SaveRegistrySetting(ValueName As String, Value As String) As Boolean

        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then

            If CheckKeyExistsOrCreate("SOFTWARE\LanvaNo Business Software\Factuur2King MU 2.0") Then
                Dim SW As RegistryKey
                ' Every level is opened writable because SetValue on the final key needs write
                ' access; each parent is closed right after its child is opened.
                SW = Registry.LocalMachine.OpenSubKey("Software", True)
                If SW IsNot Nothing Then
                    Dim Parent As RegistryKey = SW
                    SW = SW.OpenSubKey("LanvaNo Business Software", True)
                    Parent.Close()
                    If SW IsNot Nothing Then
                        Parent = SW
                        SW = SW.OpenSubKey("Factuur2King MU 2.0", True)
                        Parent.Close()
                        If SW IsNot Nothing Then
                            SW.SetValue(ValueName, Value)
                            SW.Close()
                        End If
                    End If
                End If
            End If
        ElseIf Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.SU Then

            If CheckKeyExistsOrCreate("SOFTWARE\LanvaNo Business Software\Factuur2King 2.0") Then

                Dim SW As RegistryKey
                SW = Registry.LocalMachine.OpenSubKey("Software", True)
                If SW IsNot Nothing Then
                    Dim Parent As RegistryKey = SW
                    SW = SW.OpenSubKey("LanvaNo Business Software", True)
                    Parent.Close()
                    If SW IsNot Nothing Then
                        Parent = SW
                        SW = SW.OpenSubKey("Factuur2King 2.0", True)
                        Parent.Close()
                        If SW IsNot Nothing Then
                            SW.SetValue(ValueName, Value)
                            SW.Close()
                        End If
                    End If
                End If
            End If

        End If

        Return True

    End Function
    ''' <summary>
    ''' Reads from the same key that SaveRegistrySetting writes, opening each level read-only. A
    ''' missing key, or a Type other than MU or SU, gives String.Empty. A missing value under an
    ''' existing key gives Nothing, because GetValue returns Nothing, and IsNullOrWhiteSpace in
    ''' CopyAndThenClearMySettings handles both cases.
    ''' </summary>
    Public Shared Function GetRegistryValue(ValueName As String) As String

        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then

            If CheckKeyExistsOrCreate("SOFTWARE\LanvaNo Business Software\Factuur2King MU 2.0") Then
                Dim SW As RegistryKey
                SW = Registry.LocalMachine.OpenSubKey("Software", False)
                If SW IsNot Nothing Then
                    Dim Parent As RegistryKey = SW
                    SW = SW.OpenSubKey("LanvaNo Business Software", False)
                    Parent.Close()
                    If SW IsNot Nothing Then
                        Parent = SW
                        SW = SW.OpenSubKey("Factuur2King MU 2.0", False)
                        Parent.Close()
                        If SW IsNot Nothing Then
                            ' The Object is converted to String on return, and values saved
                            ' through EncryptValue come back still encrypted and need
                            ' Decryptvalue.
                            Dim Result As Object = SW.GetValue(ValueName)
                            SW.Close()
                            Return Result
                        End If
                    End If
                End If
            End If

        ElseIf Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.SU Then

            If CheckKeyExistsOrCreate("SOFTWARE\LanvaNo Business Software\Factuur2King 2.0") Then
                Dim SW As RegistryKey
                SW = Registry.LocalMachine.OpenSubKey("Software", False)
                If SW IsNot Nothing Then
                    Dim Parent As RegistryKey = SW
                    SW = SW.OpenSubKey("LanvaNo Business Software", False)
                    Parent.Close()
                    If SW IsNot Nothing Then
                        Parent = SW
                        SW = SW.OpenSubKey("Factuur2King 2.0", False)
                        Parent.Close()
                        If SW IsNot Nothing Then
                            Dim Result As Object = SW.GetValue(ValueName)
                            SW.Close()
                            Return Result
                        End If
                    End If
                End If
            End If

        End If

        'Key does not exist, return empty string.
        Return String.Empty
    End Function

End Class
