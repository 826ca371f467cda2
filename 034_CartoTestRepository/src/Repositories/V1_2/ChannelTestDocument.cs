/*
 * Maps the join table that links channels to test documents. Each row is one channel-document
 * pair, and the two foreign keys together form the composite primary key. The ChannelInformation
 * and TestDocument references keep the key fields in step with the objects they point to, and they
 * add or remove this row from each parent's ChannelTestDocuments set. Both associations delete on
 * null, so unlinking from either side removes the row at submit.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Collections.Generic;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.ChannelTestDocuments")]
	public class ChannelTestDocument : INotifyPropertyChanging, INotifyPropertyChanged {
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		/// <summary>
		/// First half of the composite key; the ChannelInformation setter keeps it equal to
		/// ChannelInformation.Id.
		/// </summary>
		private System.Guid _Channel_Id;
		
		/// <summary>
		/// Second half of the composite key; the TestDocument setter keeps it equal to
		/// TestDocument.Id.
		/// </summary>
		private System.Guid _TestDocument_Id;
		
		private EntityRef<ChannelInformation> _ChannelInformation;
		
		private EntityRef<TestDocument> _TestDocument;
		
		public ChannelTestDocument() {
			this._ChannelInformation = default(EntityRef<ChannelInformation>);
			this._TestDocument = default(EntityRef<TestDocument>);
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Channel_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Channel_Id {
			get {
				return this._Channel_Id;
			}
			set {
				if ((this._Channel_Id != value)) {
					// Editing part of the primary key after the reference is loaded would split
					// the key from the object, so it throws; re-point the link through
					// ChannelInformation instead.
					if (this._ChannelInformation.HasLoadedOrAssignedValue) {
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._Channel_Id = value;
					this.SendPropertyChanged("Channel_Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TestDocument_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid TestDocument_Id {
			get {
				return this._TestDocument_Id;
			}
			set {
				if ((this._TestDocument_Id != value)) {
					if (this._TestDocument.HasLoadedOrAssignedValue) {
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._TestDocument_Id = value;
					this.SendPropertyChanged("TestDocument_Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="ChannelInformation_ChannelTestDocument", Storage="_ChannelInformation", ThisKey="Channel_Id", OtherKey="Id", IsForeignKey=true, DeleteOnNull=true, DeleteRule="CASCADE")]
		public ChannelInformation ChannelInformation {
			get {
				return this._ChannelInformation.Entity;
			}
			set {
				ChannelInformation previousValue = this._ChannelInformation.Entity;
				// The block runs on a real change, or on the first assignment to an unloaded
				// reference even when the value is the same.
				if (((previousValue != value) 
							|| (this._ChannelInformation.HasLoadedOrAssignedValue == false))) {
					this.SendPropertyChanging();
					if ((previousValue != null)) {
						// Entity is nulled before removal, so the call that ChannelInformation's
						// detach handler makes back into this setter sees no previous value and
						// returns at once.
						this._ChannelInformation.Entity = null;
						previousValue.ChannelTestDocuments.Remove(this);
					}
					this._ChannelInformation.Entity = value;
					if ((value != null)) {
						// ChannelInformation's attach handler sets this property again; Entity
						// already equals value, so that nested call changes nothing.
						value.ChannelTestDocuments.Add(this);
						this._Channel_Id = value.Id;
					}
					else {
						// The key is reset because a Guid cannot be null; with DeleteOnNull set,
						// clearing the reference marks the row for deletion on submit.
						this._Channel_Id = default(System.Guid);
					}
					this.SendPropertyChanged("ChannelInformation");
				}
			}
		}
		
		/// <summary>
		/// DeleteRule describes the database constraint used when the schema is created from this
		/// mapping. DeleteOnNull makes a link that is cleared from this side get deleted.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestDocument_ChannelTestDocument", Storage="_TestDocument", ThisKey="TestDocument_Id", OtherKey="Id", IsForeignKey=true, DeleteOnNull=true, DeleteRule="CASCADE")]
		public TestDocument TestDocument {
			get {
				return this._TestDocument.Entity;
			}
			set {
				TestDocument previousValue = this._TestDocument.Entity;
				if (((previousValue != value) 
							|| (this._TestDocument.HasLoadedOrAssignedValue == false))) {
					this.SendPropertyChanging();
					if ((previousValue != null)) {
						this._TestDocument.Entity = null;
						previousValue.ChannelTestDocuments.Remove(this);
					}
					this._TestDocument.Entity = value;
					if ((value != null)) {
						// The document's set is updated before the key is copied, which keeps both
						// directions consistent.
						value.ChannelTestDocuments.Add(this);
						this._TestDocument_Id = value.Id;
					}
					else {
						this._TestDocument_Id = default(System.Guid);
					}
					this.SendPropertyChanged("TestDocument");
				}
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
	}
}
