/*
 * Maps one row of the ApproverGroups table for LINQ to SQL: a database-generated ID, the
 * KingConfigID it belongs to and a required name of at most 100 characters. Each setter raises
 * PropertyChanging before a change and PropertyChanged after it, and raises neither when the value
 * is the same.
 */
namespace SQL
{
	using System.ComponentModel;
	using System.Data.Linq.Mapping;

	/// <summary>
	/// A named group of approvers of an administration.
	/// </summary>
	[global::System.Data.Linq.Mapping.TableAttribute(Name="ApproverGroups")]
	public class ApproverGroup : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		/// <summary>
		/// PropertyChanging always uses this one shared instance with an empty property name,
		/// whereas PropertyChanged names the property.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(string.Empty);

		private long _ID;

		private long _KingConfigID;

		private string _Name;

		/// <summary>
		/// The database fills in ID on insert and AutoSync.OnInsert reads it back, so before the
		/// insert it is 0.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ID", AutoSync=AutoSync.OnInsert, DbType="BigInt NOT NULL IDENTITY", IsPrimaryKey=true, IsDbGenerated=true)]
		public long ID
		{
			get { return this._ID; }
			set { if ((this._ID != value)) { this.SendPropertyChanging(); this._ID = value; this.SendPropertyChanged("ID"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_KingConfigID", DbType="BigInt NOT NULL")]
		public long KingConfigID
		{
			get { return this._KingConfigID; }
			set { if ((this._KingConfigID != value)) { this.SendPropertyChanging(); this._KingConfigID = value; this.SendPropertyChanged("KingConfigID"); } }
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Name", DbType="NVarChar(100) NOT NULL", CanBeNull=false)]
		public string Name
		{
			get { return this._Name; }
			set { if ((this._Name != value)) { this.SendPropertyChanging(); this._Name = value; this.SendPropertyChanged("Name"); } }
		}
		
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		protected virtual void SendPropertyChanging()
		{
			if ((this.PropertyChanging != null))
			{
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		protected virtual void SendPropertyChanged(string propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
}
