/*
 * Reads, inserts, updates and deletes rows of the SQL.Keyword table and converts them to and from
 * flat KeywordDAL objects, using a data context from DatabaseDAL.Context with GetTable,
 * InsertOnSubmit, DeleteOnSubmit and SubmitChanges. Two query methods filter on administration
 * code, creditor type and keyword type, and one of them also matches a creditor number or the
 * wildcard values "ALLCREDITORS" and "ALLDEBTORS". Saving and updating pass Keyword and
 * JournalRowDescription through the Left helper with limits of 4000 and 50. UpdateKeyword calls
 * SaveKeyword when no row has the given ID. Each method wraps the context in a using block, so it
 * is disposed when the method returns.
 */
using SELVINIA.Enums;
using SELVINIA.Helpers;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace SELVINIA.DAL
{
    /// <summary>
    /// One keyword rule with a property for each mapped SQL.Keyword column. The text itself lives
    /// in the column property Keyword1. Several flags are nullable in the table but plain bools
    /// here: reads turn NULL into false, and writes store the bool.
    /// </summary>
    public class KeywordDAL
    {
        /// <summary>
        /// Key used by UpdateKeyword and DeleteKeyword to find the row. SaveKeyword never copies it
        /// and returns the stored row's ID instead.
        /// </summary>
        public long ID { get; set; }
        public string FilterType { get; set; }
        public string CreditorType { get; set; }
        public string Keyword { get; set; }
        public string CreditorNumber { get; set; }
        public string ExtraCreditorNumber { get; set; }
        public string LedgerNumber { get; set; }
        public string AdministratieCode { get; set; }
        public bool SetCreditor { get; set; }
        public bool SetWarehouseCreditor { get; set; }
        public bool SetLedger { get; set; }
        public bool GenerateSplitrow { get; set; }
        public bool SetVATCode { get; set; }
        public bool GenerateSplitRowVAT { get; set; }
        public string KingVATCode { get; set; }
        public bool SetJournalRowDescription { get; set; }
        public string JournalRowDescription { get; set; }
        public string KeywordType { get; set; }

        /// <summary>
        /// Returns the rows that match all three arguments exactly. If nothing matches, the result
        /// is an empty list, never null.
        /// </summary>
        public static List<KeywordDAL> GetKeywordsByAdministratieCode(string AdministratieCode, string CreditorType, string KeywordType)
        {
            var enumResult = new List<KeywordDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    // The select runs inside the query, so each row becomes a new KeywordDAL.
                    // GetValueOrDefault on the nullable flag columns maps database NULL to false.
                    enumResult = (from keyword in context.GetTable<SQL.Keyword>()
                                  where keyword.AdministratieCode == AdministratieCode &&
                                        keyword.CreditorType == CreditorType &&
                                        keyword.KeywordType == KeywordType
                                  select new KeywordDAL
                                  {
                                      ID = keyword.ID,
                                      AdministratieCode = keyword.AdministratieCode,
                                      CreditorNumber = keyword.CreditorNumber,
                                      ExtraCreditorNumber = keyword.ExtraCreditorNumber,
                                      FilterType = keyword.FilterType,
                                      Keyword = keyword.Keyword1,
                                      LedgerNumber = keyword.LedgerNumber,
                                      SetCreditor = keyword.SetCreditor,
                                      SetLedger = keyword.SetLedger,
                                      GenerateSplitrow = keyword.GenerateSplitrow,
                                      CreditorType = keyword.CreditorType,
                                      GenerateSplitRowVAT = keyword.GenerateSplitRowVAT.GetValueOrDefault(),
                                      JournalRowDescription = keyword.JournalRowDescription,
                                      KingVATCode = keyword.KingVATCode,
                                      SetJournalRowDescription = keyword.SetJournalRowDescription.GetValueOrDefault(),
                                      SetVATCode = keyword.SetVATCode.GetValueOrDefault(),
                                      KeywordType = keyword.KeywordType,
                                      SetWarehouseCreditor = keyword.SetWarehouseCreditor.GetValueOrDefault()
                                  }).ToList();               
                }
                catch
                {
                    // A bare throw passes the exception on to the caller with its stack trace. The
                    // using block still disposes the context.
                    throw;
                }
                
            }
            return enumResult;
        }

        /// <summary>
        /// Same filter and mapping as GetKeywordsByAdministratieCode, plus a creditor-number test
        /// that also accepts the two wildcard values. For example, CreditorNumber "1001" returns
        /// rows stored with "1001", "ALLCREDITORS" or "ALLDEBTORS", but not rows stored with
        /// "1002". Both wildcards are accepted whatever CreditorType is passed.
        /// </summary>
        public static List<KeywordDAL> GetKeywordsByAdministratieCodeAndCreditorNumber(string AdministratieCode, string CreditorNumber, string CreditorType, string KeywordType)
        {
            var enumResult = new List<KeywordDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    enumResult = (from keyword in context.GetTable<SQL.Keyword>()
                                  where keyword.AdministratieCode == AdministratieCode &&
                                        keyword.CreditorType == CreditorType &&
                                        keyword.KeywordType == KeywordType && ((keyword.CreditorNumber == CreditorNumber) || (keyword.CreditorNumber == "ALLCREDITORS") || (keyword.CreditorNumber == "ALLDEBTORS"))                    
                                  select new KeywordDAL
                                  {
                                      ID = keyword.ID,
                                      AdministratieCode = keyword.AdministratieCode,
                                      CreditorNumber = keyword.CreditorNumber,
                                      ExtraCreditorNumber = keyword.ExtraCreditorNumber,
                                      FilterType = keyword.FilterType,
                                      Keyword = keyword.Keyword1,
                                      LedgerNumber = keyword.LedgerNumber,
                                      SetCreditor = keyword.SetCreditor,
                                      SetLedger = keyword.SetLedger,
                                      GenerateSplitrow = keyword.GenerateSplitrow,
                                      CreditorType = keyword.CreditorType,
                                      GenerateSplitRowVAT = keyword.GenerateSplitRowVAT.GetValueOrDefault(),
                                      JournalRowDescription = keyword.JournalRowDescription,
                                      KingVATCode = keyword.KingVATCode,
                                      SetJournalRowDescription = keyword.SetJournalRowDescription.GetValueOrDefault(),
                                      SetVATCode = keyword.SetVATCode.GetValueOrDefault(),
                                      KeywordType = keyword.KeywordType,
                                      SetWarehouseCreditor = keyword.SetWarehouseCreditor.GetValueOrDefault()
                                  }).ToList();
                }
                catch
                {
                    throw;                    
                }                
            }
            return enumResult;
        }

        /// <summary>
        /// Inserts a new row built from the argument's fields and returns the new row's ID. The
        /// argument's own ID is ignored, so calling this twice with the same object stores two
        /// rows.
        /// </summary>
        public static long SaveKeyword(KeywordDAL keyword)
        {
            using (var context = DatabaseDAL.Context)
            {
                // Keyword goes through Left(4000) and JournalRowDescription through Left(50).
                // UpdateKeyword applies the same limits, so inserts and updates store these
                // columns the same way.
                var newKeyword = new SQL.Keyword
                {
                    CreditorNumber = keyword.CreditorNumber,
                    ExtraCreditorNumber = keyword.ExtraCreditorNumber,
                    AdministratieCode = keyword.AdministratieCode,
                    FilterType = keyword.FilterType,
                    Keyword1 = keyword.Keyword.Left(4000),
                    LedgerNumber = keyword.LedgerNumber,
                    SetCreditor = keyword.SetCreditor,
                    SetLedger = keyword.SetLedger,
                    GenerateSplitrow = keyword.GenerateSplitrow,
                    CreditorType = keyword.CreditorType,
                    GenerateSplitRowVAT = keyword.GenerateSplitRowVAT,
                    JournalRowDescription = keyword.JournalRowDescription.Left(50),
                    KingVATCode = keyword.KingVATCode,
                    SetJournalRowDescription = keyword.SetJournalRowDescription,
                    SetVATCode = keyword.SetVATCode,
                    KeywordType = keyword.KeywordType,
                    SetWarehouseCreditor = keyword.SetWarehouseCreditor
                };
                context.GetTable<SQL.Keyword>().InsertOnSubmit(newKeyword);
                context.SubmitChanges();
                // The ID is read only after SubmitChanges, so it reflects whatever the insert put
                // in the entity.
                return newKeyword.ID;
            } 
        }

        /// <summary>
        /// Works as an upsert. If a row with keyword.ID exists, every mapped column is overwritten
        /// from the argument; if not, the call is passed to SaveKeyword. The returned ID equals
        /// keyword.ID only in the first case.
        /// </summary>
        public static long UpdateKeyword(KeywordDAL keyword)
        {
            long newKeywordID = 0;
            using (var context = DatabaseDAL.Context)
            {
                // SingleOrDefault returns null when no row has this ID and throws if more than one
                // does.
                var foundKeyword = context.GetTable<SQL.Keyword>().Where(kw => kw.ID == keyword.ID).SingleOrDefault();
                if (foundKeyword != null)
                {
                    foundKeyword.CreditorNumber = keyword.CreditorNumber;
                    foundKeyword.ExtraCreditorNumber = keyword.ExtraCreditorNumber;
                    foundKeyword.AdministratieCode = keyword.AdministratieCode;
                    foundKeyword.FilterType = keyword.FilterType;
                    // Uses the same Left limits as SaveKeyword.
                    foundKeyword.Keyword1 = keyword.Keyword.Left(4000);
                    foundKeyword.LedgerNumber = keyword.LedgerNumber;
                    foundKeyword.SetCreditor = keyword.SetCreditor;
                    foundKeyword.SetLedger = keyword.SetLedger;
                    foundKeyword.GenerateSplitrow = keyword.GenerateSplitrow;
                    foundKeyword.CreditorType = keyword.CreditorType;
                    foundKeyword.GenerateSplitRowVAT = keyword.GenerateSplitRowVAT;
                    foundKeyword.JournalRowDescription = keyword.JournalRowDescription.Left(50);
                    foundKeyword.KingVATCode = keyword.KingVATCode;
                    foundKeyword.SetJournalRowDescription = keyword.SetJournalRowDescription;
                    foundKeyword.SetVATCode = keyword.SetVATCode;
                    foundKeyword.KeywordType = keyword.KeywordType;
                    foundKeyword.SetWarehouseCreditor = keyword.SetWarehouseCreditor;
                    // One SubmitChanges writes all the assigned columns together.
                    context.SubmitChanges();
                    newKeywordID = foundKeyword.ID;     
                }
                else
                    newKeywordID = SaveKeyword(keyword);
            }            
            return newKeywordID; 
        }

        /// <summary>
        /// Deletes a keyword from the database
        /// </summary>
        public static bool DeleteKeyword(long keywordrowid)
        {
            using (var context = DatabaseDAL.Context)
            {
                // If no row has this ID, the method returns false and changes nothing. It returns
                // true only after SubmitChanges has run the delete.
                var foundKeyword = context.GetTable<SQL.Keyword>().FirstOrDefault(change => change.ID == keywordrowid);
                if (foundKeyword != null)
                {
                    context.GetTable<SQL.Keyword>().DeleteOnSubmit(foundKeyword);
                    context.SubmitChanges();
                    return true;
                }
                else
                    return false;

            }
        }
    }
}
