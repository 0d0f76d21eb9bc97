/*
 * Pairs a type code with a description. Each setter stores the value and then raises
 * OnPropertyChanged with its property name, with no check for an unchanged value.
 */
using System;

namespace SELVINIA.Common.Model
{
    public class LineType : ObjectBase
    {
        private string _TypeCode;

        private string _Description;

        public string TypeCode
        {
            get { return _TypeCode; }
            set
            {
                _TypeCode = value;
                OnPropertyChanged("TypeCode");
            }
        }

        public string Description
        {
            get { return _Description; }
            set
            {
                _Description = value;
                OnPropertyChanged("Description");
            }
        }
    }
}
