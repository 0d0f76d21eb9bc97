/*
 * A plain settings object, created per use rather than shared, whose public fields carry a
 * webservice location, access and administration codes, invoice identifiers and date, message box
 * and splash screen services, and three boolean flags.
 */
using System;
using DevExpress.Mvvm;

namespace SELVINIA.Common
{
    public class WebserviceSettings
    {
        public string KingWebserviceLocation;
        public string AccessCode;
        public string AdministratieCode;
        public string ExternalInvoiceID;
        public string CreditorNumber;
        public DateTime InvoiceDate;
        public IMessageBoxService MessageBoxService;
        public ISplashScreenService SplashScreenService;
        public bool DeletedInvoiceInSELVINIA;
        public bool BlockInvoiceInKing;
        public bool ApproveInvoiceInKing;
    }
}
