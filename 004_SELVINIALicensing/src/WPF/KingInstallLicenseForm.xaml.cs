using System;
using System.IO;
using System.Windows;
using SELVINIA.Common.Singletons;

namespace SELVINIA.Licensing.WPF
{
    /// <summary>
    /// Asks for the licence code and PIN and registers this installation at the licence server.
    /// </summary>
    public partial class KingInstallLicenseForm : Window
    {
        private string[] _licenseFile;

        public KingInstallLicenseForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Returns the licence file's two lines (installation key, refresh token) once the server
        /// has accepted the code and PIN and the file is written; null when the user cancels.
        /// </summary>
        public string[] ShowInstallDialog()
        {
            return ShowDialog() == true ? _licenseFile : null;
        }

        /// <summary>
        /// A refusal or a fault keeps the dialog open with the reason shown, and writes nothing.
        /// </summary>
        private async void OkButton_Click(object sender, RoutedEventArgs e)
        {
            OkButton.IsEnabled = false;
            ReasonText.Text = "";
            try
            {
                NewInstallationResult result;
                using (var client = new LicenseServerClient())
                {
                    result = await client.TryToRegisterNewInstallationAsync(LicenseCodeTextBox.Text.Trim(), PincodeTextBox.Text.Trim());
                }

                if (!result.Succeeded)
                {
                    ReasonText.Text = result.ReasonFailed;
                    return;
                }

                var lines = new[] { result.InstallationKey.Key, result.RefreshToken };
                File.WriteAllLines(SELVINIAVersion.Instance.KingLicenseFile, lines);
                _licenseFile = lines;
                DialogResult = true;
            }
            catch (Exception ex)
            {
                ReasonText.Text = ex.Message;
            }
            finally
            {
                OkButton.IsEnabled = true;
            }
        }
    }
}
