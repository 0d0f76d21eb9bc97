Imports Microsoft.Win32
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports Xunit

''' <summary>
''' The database settings the program keeps in the registry, encrypted, per edition.
''' </summary>
Public Class RegistrySettingsTests

    <Fact>
    Public Sub AnEncryptedSettingIsReadBackUnderItsEditionOnly()
        ' A fresh GUID-based name keeps the test from touching any existing setting.
        Dim Name = "Test" & Guid.NewGuid.ToString("N")
        ' The value is saved under the SU edition, which the later reads compare against.
        SELVINIAVersion.Instance.Type = SELVINIAType.SU
        Try
            Assert.True(RegistrySettings.SaveRegistrySetting(Name, RegistrySettings.EncryptValue("Data Source=C:\F2K\Factuur2King.sdf")))

            ' The stored registry value must differ from the plain text, which shows it was
            ' encrypted.
            Assert.NotEqual("Data Source=C:\F2K\Factuur2King.sdf", RegistrySettings.GetRegistryValue(Name))
            Assert.Equal("Data Source=C:\F2K\Factuur2King.sdf", RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue(Name)))
            SELVINIAVersion.Instance.Type = SELVINIAType.MU
            ' Once the edition is switched to MU, the same name must not be found.
            Assert.Null(RegistrySettings.GetRegistryValue(Name))
        Finally
            ' SU is restored before cleanup, and the test expects the value to sit under this key.
            SELVINIAVersion.Instance.Type = SELVINIAType.SU
            Registry.LocalMachine.OpenSubKey("SOFTWARE\LanvaNo Business Software\Factuur2King 2.0", True).DeleteValue(Name)
        End Try
    End Sub

End Class
