/*
 * Plain data holder pairing a KingConfigID with one integer count, ToApproveInvoices; it has no
 * logic.
 */
using System;
using System.Data.SqlClient;
using SELVINIA.Helpers;
using SELVINIA.DAL;

namespace SELVINIA.Common.Model
{
    public class ToApproveCount
    {
        public Int64 KingConfigID { get; set; }
        public int ToApproveInvoices { get; set; }
    }
}
