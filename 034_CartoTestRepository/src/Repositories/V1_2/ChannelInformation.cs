/*
 * Maps a row of the ChannelInformation table, holding a channel's name and unit. The channel is
 * the parent of two one-to-many links, ChannelTestDocuments and Errors, each keyed on this Id.
 * Each set gets attach and detach callbacks, so adding or removing a child also sets or clears
 * that child's ChannelInformation reference. Column setters raise changing and changed events only
 * on a real change, and the DataContext uses them to mark the row for update.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.ChannelInformation")]
	public class ChannelInformation : INotifyPropertyChanging, INotifyPropertyChanged {
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private string _ChannelName;
		
		private string _Unit;
		
		private EntitySet<ChannelTestDocument> _ChannelTestDocuments;
		
		private EntitySet<Error> _Errors;
		
		public ChannelInformation() {
			// Both sets are created with their callbacks in place, so children added right after
			// construction are already linked back.
			this._ChannelTestDocuments = new EntitySet<ChannelTestDocument>(new Action<ChannelTestDocument>(this.attach_ChannelTestDocuments), new Action<ChannelTestDocument>(this.detach_ChannelTestDocuments));
			this._Errors = new EntitySet<Error>(new Action<Error>(this.attach_Errors), new Action<Error>(this.detach_Errors));
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Id {
			get {
				return this._Id;
			}
			set {
				// ChannelTestDocument copies this Id into its own key when it is linked, so assign
				// Id before adding children.
				if ((this._Id != value)) {
					this.SendPropertyChanging();
					this._Id = value;
					this.SendPropertyChanged("Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ChannelName", DbType="NVarChar(MAX)")]
		public string ChannelName {
			get {
				return this._ChannelName;
			}
			set {
				if ((this._ChannelName != value)) {
					this.SendPropertyChanging();
					this._ChannelName = value;
					this.SendPropertyChanged("ChannelName");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Unit", DbType="NVarChar(MAX)")]
		public string Unit {
			get {
				return this._Unit;
			}
			set {
				if ((this._Unit != value)) {
					this.SendPropertyChanging();
					this._Unit = value;
					this.SendPropertyChanged("Unit");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="ChannelInformation_ChannelTestDocument", Storage="_ChannelTestDocuments", ThisKey="Id", OtherKey="Channel_Id")]
		public System.Data.Linq.EntitySet<ChannelTestDocument> ChannelTestDocuments {
			get {
				return this._ChannelTestDocuments;
			}
			set {
				this._ChannelTestDocuments.Assign(value);
			}
		}
		
		/// <summary>
		/// Errors point at this channel through their ChannelInformation_Id column.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="ChannelInformation_Error", Storage="_Errors", ThisKey="Id", OtherKey="ChannelInformation_Id")]
		public System.Data.Linq.EntitySet<Error> Errors {
			get {
				return this._Errors;
			}
			set {
				this._Errors.Assign(value);
			}
		}
		
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		protected virtual void SendPropertyChanging() {
			if ((this.PropertyChanging != null)) {
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		protected virtual void SendPropertyChanged(String propertyName) {
			if ((this.PropertyChanged != null)) {
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
		
		/// <summary>
		/// Adding a document runs its ChannelInformation setter, which also writes this Id into its
		/// Channel_Id key.
		/// </summary>
		private void attach_ChannelTestDocuments(ChannelTestDocument entity) {
			this.SendPropertyChanging();
			entity.ChannelInformation = this;
		}
		
		/// <summary>
		/// Removing a document sets its reference to null; that association has DeleteOnNull, so
		/// the orphaned link row is deleted on submit rather than updated.
		/// </summary>
		private void detach_ChannelTestDocuments(ChannelTestDocument entity) {
			this.SendPropertyChanging();
			entity.ChannelInformation = null;
		}
		
		private void attach_Errors(Error entity) {
			this.SendPropertyChanging();
			entity.ChannelInformation = this;
		}
		
		/// <summary>
		/// Removing an Error clears its back-reference in the same way.
		/// </summary>
		private void detach_Errors(Error entity) {
			this.SendPropertyChanging();
			entity.ChannelInformation = null;
		}
	}
}
