/*
 * Describes a keyword record and a lookup that returns Keyword lists. The record holds a Word,
 * administration and creditor fields, target ledger, VAT code and row description values, and
 * flags named after each of those targets.
 */
using System.Collections.Generic;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using System.Data.Linq;
using System.Data.Common;

namespace SELVINIA.Common.Model
{
	public interface IKeyword
	{
		string AdministratieCode {get;set;}
		string CreditorNumber {get;set;}
		string CreditorType {get;set;}
		string ExtraCreditorNumber {get;set;}
		string FilterType {get;set;}
		bool GenerateSplitRow {get;set;}
		bool GenerateSplitRowVAT {get;set;}
		long ID {get;set;}
		string JournalRowDescription {get;set;}
		string KeywordType {get;set;}
		string KingVATCode {get;set;}
		string LedgerNumber {get;set;}
		bool SetCreditor {get;set;}
		bool SetJournalRowDescription {get;set;}
		bool SetLedger {get;set;}
		bool SetVATCode {get;set;}
		bool SetWarehouseCreditor {get;set;}
		string Word {get;set;}

		/// <summary>
		/// Returns the concrete Keyword type, not IKeyword, filtered by administration code,
		/// creditor number, creditor type and keyword type.
		/// </summary>
		List<Keyword> GetKeywordsByAdministratieCodeAndCreditorNumber(string AdministratieCode, string CreditorNumber, string CreditorType, string KeywordType);
	}
}
