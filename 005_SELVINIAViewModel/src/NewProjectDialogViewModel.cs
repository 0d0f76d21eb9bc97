/*
 * Runs a dialog where the user picks a project, sub-project and tariff from lists loaded through
 * KingDatabase, and edits a description and categories. The chosen values are then written into
 * the ProcessProject singleton, or that singleton is blanked. LoadedCommand fills the project and
 * tariff lists and copies the singleton's current values into the properties. Setting KingProject
 * fires this class's own PropertyChanged handler, which reloads the sub-project list. Choosing a
 * tariff overwrites Description. The export and stop commands both end by setting CloseWindow.
 */
using DevExpress.Mvvm;
using SELVINIA.Common;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace SELVINIA.ViewModel
{
    public class NewProjectDialogViewModel : ViewModelBase, IDataErrorInfo
    {
        private string kingProject;
        private string kingSubProject;
        private string description;
        private string categories;
        private string kingProjectTariff;

        public ICommand ExportToKingCommand { get; set; }
        public ICommand StopEditCommand { get; set; }
        private ICommand _LoadedCommand;

        private bool closeWindow;

        private void SetMouseNormalCursor()
        {
            Mouse.OverrideCursor = null;
        }

        /// <summary>
        /// Per-field validation for IDataErrorInfo bindings. It returns an empty string when the
        /// field is valid or is not one of the three checked codes. Otherwise it returns a message
        /// ending in a newline from AppendLine. Whitespace-only input such as "  " counts as
        /// missing.
        /// </summary>
        public string this[string property]
        {
            get
            {
                System.Text.StringBuilder error = new System.Text.StringBuilder();
                switch (property)
                {
                    case "KingProject":
                        if (String.IsNullOrWhiteSpace(this.KingProject))
                        {
                            error.AppendLine("Projectcode veld moet waarde bevatten");
                        }
                        break;
                    case "KingSubProject":
                        if (String.IsNullOrWhiteSpace(this.KingSubProject))
                        {
                            error.AppendLine("Projectonderdeel veld moet waarde bevatten");
                        }
                        break;
                    case "KingProjectTariff":
                        if (String.IsNullOrWhiteSpace(this.KingProjectTariff))
                        {
                            error.AppendLine("Overige kosten veld moet waarde bevatten");
                        }
                        break;
                }
                return error.ToString();
            }
        }

        /// <summary>
        /// Always empty, so errors only show through the indexer, field by field.
        /// </summary>
        public string Error
        {
            get { return string.Empty; }
        }


        public FullyObservableCollection<KingProject> KingProjectCollection { get; set; }
        public FullyObservableCollection<KingSubProject> KingSubProjectCollection { get; set; }
        public FullyObservableCollection<KingProjectTariff> KingProjectTariffCollection { get; set; }

        public string KingProject
        {
            get { return kingProject; }
            set 
            { 
                kingProject = value;
                // The raised name is the property name:
                // NewProjectDialogViewModel_PropertyChanged matches exactly "KingProject", so
                // change both together or sub-projects stop reloading.
                RaisePropertyChanged("KingProject");
            }
        }

        public string KingSubProject
        {
            get { return kingSubProject; }
            set 
            { 
                kingSubProject = value;
                RaisePropertyChanged("KingSubProject");
            }
        }

        public string Description
        {
            get { return description; }
            set 
            { 
                description = value;
                RaisePropertyChanged("Description");
            }
        }

        public string Categories
        {
            get { return categories; }
            set 
            { 
                categories = value;
                RaisePropertyChanged("Categories");
            }
        }


        public string KingProjectTariff
        {
            get { return kingProjectTariff; }
            set
            {
                kingProjectTariff = value;
                RaisePropertyChanged("KingProjectTariff");

                // Looks up the tariff by exact TariffCode. If nothing matches, or the value is
                // null, Description becomes null and any typed text is lost. LoadedCommand sets
                // Description after this, so the stored description wins over the tariff's.
                this.Description = this.KingProjectTariffCollection.FirstOrDefault(x => x.TariffCode == value)?.TariffDescription;
            }
        }


        public DelegateCommand ManualUpdateCommand { get; private set; }

        /// <summary>
        /// Kept in the DevExpress ViewModelBase property store rather than a backing field.
        /// SetProperty raises the change notification.
        /// </summary>
        public bool IsManualUpdateCommandEnabled
        {
            get { return GetProperty(() => IsManualUpdateCommandEnabled); }
            set { SetProperty(() => IsManualUpdateCommandEnabled, value); }
        }

        public NewProjectDialogViewModel()
        {
            this.StopEditCommand = new DelegateCommand(StopEditCommand_Execute);
            this.ExportToKingCommand = new DelegateCommand(ExportToKingCommand_Execute);

            this.KingProjectCollection = new FullyObservableCollection<KingProject>();
            this.KingSubProjectCollection = new FullyObservableCollection<KingSubProject>();
            this.KingProjectTariffCollection = new FullyObservableCollection<KingProjectTariff>();

            // Subscribing to its own event means every KingProject assignment reloads the
            // sub-projects. This includes the one LoadedCommand makes from the singleton.
            this.PropertyChanged += NewProjectDialogViewModel_PropertyChanged;
        }

        private void NewProjectDialogViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "KingProject")
            {
                // Only null skips the reload. An empty string still calls LoadKingSubProjects with
                // "". Setting null also leaves the previous sub-project list in place.
                if (this.kingProject != null)
                {
                    this.KingSubProjectCollection.Clear();
                    // Blanked so a sub-project code from the old project does not stay selected.
                    // In LoadedCommand the singleton's sub-project is assigned right after
                    // KingProject, so that value survives this reset.
                    this.KingSubProject = "";

                    var subProjects = KingDatabase.LoadKingSubProjects(this.KingProject);
                    foreach (var sub in subProjects.OrderBy(x => x.SubProjectDescription).ToList())
                    {
                        this.KingSubProjectCollection.Add(sub);
                    }
                }
            }
        }

        public ICommand LoadedCommand
        {
            get
            {
                // Created on first access; every later get returns the same command instance.
                if (_LoadedCommand == null)
                {
                    _LoadedCommand = new DelegateCommand(LoadedCommand_Execute);
                }
                return _LoadedCommand;
            }
        }


        /// <summary>
        /// Both lists are sorted by description and appended to without clearing first, so a second
        /// run adds every entry again. The five properties are then set in order: project,
        /// sub-project, tariff, description, categories. That order matters because of the reload
        /// and the tariff-to-description side effects.
        /// </summary>
        public void LoadedCommand_Execute()
        {
            var projects = KingDatabase.LoadKingProjects();
            foreach (var pro in projects.OrderBy(x=>x.ProjectDescription).ToList())
            {
                this.KingProjectCollection.Add(pro);
            }

            var tariffs = KingDatabase.LoadKingProjectTariffs();
            foreach (var tar in tariffs.OrderBy(x => x.TariffDescription).ToList())
            {
                this.KingProjectTariffCollection.Add(tar);
            }

            this.KingProject = ProcessProject.Instance.ProjectCode;
            this.KingSubProject = ProcessProject.Instance.SubProjectCode;
            this.KingProjectTariff = ProcessProject.Instance.ProjectTariffCode;
            this.Description = ProcessProject.Instance.ProjectDescription;
            this.Categories = ProcessProject.Instance.ProjectCategories;

            // Clearing Mouse.OverrideCursor restores the normal cursor once loading is done.
            this.SetMouseNormalCursor();
        }

        private void ExportToKingCommand_Execute()
        {
            try
            {
                // Copies the current values as they are, whether or not the indexer reports them
                // invalid, so null or blank codes reach the singleton.
                ProcessProject.Instance.ProjectCode = KingProject;
                ProcessProject.Instance.SubProjectCode = KingSubProject;
                ProcessProject.Instance.ProjectTariffCode = KingProjectTariff;
                ProcessProject.Instance.ProjectDescription = Description;
                ProcessProject.Instance.ProjectCategories = Categories;

                CloseWindow = true;
            }
            catch (ArgumentNullException ae)
            {
                throw ae;
            }

        }

        /// <summary>
        /// Cancel path: all five singleton fields are set to empty strings, not null, then the
        /// dialog is flagged to close.
        /// </summary>
        private void StopEditCommand_Execute()
        {
            ProcessProject.Instance.ProjectCode = "";
            ProcessProject.Instance.SubProjectCode = "";
            ProcessProject.Instance.ProjectTariffCode = "";
            ProcessProject.Instance.ProjectDescription = "";
            ProcessProject.Instance.ProjectCategories = "";

            CloseWindow = true;
        }

        /// <summary>
        /// DefaultValue is metadata only; the field starts false anyway. The setter raises a
        /// notification even when the value does not change.
        /// </summary>
        [DefaultValue(false)]
        public bool CloseWindow
        {
            get { return closeWindow; }
            set
            {
                closeWindow = value;
                RaisePropertyChanged("CloseWindow");
            }
        }

    }
}
