/*
 * Holds a single name that raises OnPropertyChanged with "Name" every time it is set.
 */
namespace SELVINIA.Common.Model
{
    public class KingVrijeRubriek : ObjectBase
    {
        private string _Name;

        public string Name
        {
            get { return _Name; }
            set
            {
                _Name = value;
                OnPropertyChanged("Name");
            }
        }
    }
}
