using System.Collections.Generic;
using SELVINIA.Helpers;
using SELVINIA.DAL;
using System.ComponentModel;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Model
{
    // Actie op meerdere facturen
    // Bedoeld voor het doorvoeren van bulk acties op facturen
    public class InvoiceBulkAction : ObjectBase
    {
        /// <summary>
        /// Free-form action kind; the shown code never restricts which values are accepted.
        /// </summary>
        public string type { get; set; }
        public List<Invoice> InvoicesCollection { get; set; }
        public string FileLocation { get; set; }
        public string AdministratieCode { get; set; }
        public string Description { get; set; }        
    }
}
