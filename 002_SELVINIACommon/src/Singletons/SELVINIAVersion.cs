/*
 * Holds version and start-screen display settings in one lazily created instance derived from
 * ViewModelBase, so views can bind to it. The private constructor fills in the version text, names
 * built from it, title styling, the program type, the database type and two license file paths.
 * Only the name, title, font size and margin setters raise change notifications.
 */
using System;
using SELVINIA.Helpers;
using DevExpress.Mvvm;
using SELVINIA.Enums;

namespace SELVINIA.Common.Singletons
{
    public sealed class SELVINIAVersion : ViewModelBase
    {
        public static SELVINIAVersion Instance { get { return lazy.Value; } }
        public readonly string AzureADApplicationClientID = "YOUR_AZURE_AD_CLIENT_ID";

        private static readonly Lazy<SELVINIAVersion> lazy = new Lazy<SELVINIAVersion>(() => new SELVINIAVersion());

        public string Version { get; set; }
        public string SELVINIAReleaseDate { get; set; }

        private string _selviNiaName;
        public string SELVINIAName
        {
            get { return _selviNiaName; }
            set
            {
                // Raising PropertyChanged through ViewModelBase lets bound views refresh when the
                // name changes; Version and SELVINIAReleaseDate have no such notification.
                _selviNiaName = value;
                RaisePropertyChanged(nameof(SELVINIAName));
            }
        }

        private string _startScreenTitle;
        public string StartScreenTitle
        {
            get { return _startScreenTitle; }
            set
            {
                _startScreenTitle = value;
                RaisePropertyChanged(nameof(StartScreenTitle));
            }
        }

        private int _StartScreenTitleFontSize;
        public int StartScreenTitleFontSize
        {
            get { return _StartScreenTitleFontSize; }
            set
            {
                _StartScreenTitleFontSize = value;
                RaisePropertyChanged(nameof(StartScreenTitleFontSize));
            }
        }

        private string _StartScreenVersionMargin;
        public string StartScreenVersionMargin
        {
            get { return _StartScreenVersionMargin; }
            set
            {
                _StartScreenVersionMargin = value;
                RaisePropertyChanged(nameof(StartScreenVersionMargin));
            }
        }

        /// <summary>
        /// Runs once, on the first read of Instance, and sets every default shown here.
        /// </summary>
        private SELVINIAVersion()
        {
            Version = "v2.6";
            SELVINIAReleaseDate = "februari 2020";

            // Replace("v", "") turns "v2.6" into "2.6", so the name ends in "2.6".
            SELVINIAName = "Factuur2King " + Version.Replace("v", "");
            // The title applies the Left(3) helper to the same stripped version text, while
            // SELVINIAName uses that text whole.
            StartScreenTitle = "Factuur2King " + Version.Replace("v", "").Left(3);
            StartScreenTitleFontSize = 68;
            StartScreenVersionMargin = "390,-15,0,0";

            Type = Enums.Enums.SELVINIAType.MU;
            DBType = Enums.Enums.DatabaseType.SQLServer;
            // The older license path is under the per-user ApplicationData folder and the current
            // one under CommonApplicationData, which all users share; both end in the same
            // relative path.
            OldKingLicenseFile = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\King\Factuur2King20\Factuur2King20MU.lic";
            KingLicenseFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\King\Factuur2King20\Factuur2King20MU.lic";
        }

        #region instance fields

        public Enums.Enums.SELVINIAType Type { get; set; }

        public Enums.Enums.DatabaseType DBType { get; set; }

        public string OldKingLicenseFile { get; set; }

        public string KingLicenseFile { get; set; }

        /// <summary>
        /// The constructor does not set this, so it stays null until a caller assigns it.
        /// </summary>
        public string ConnectionString { get; set; }

        #endregion
    }
}
