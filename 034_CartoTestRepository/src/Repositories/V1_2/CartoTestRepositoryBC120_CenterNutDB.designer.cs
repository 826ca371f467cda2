namespace CartoTestRepository.Repositories.V1_2
{
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Collections.Generic;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.Targets")]
	public class Target : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private double _Value;
		
		private int _RunIndex;
		
		private int _TargetIndex;
		
		private int _ApproachDirection;
		
		private int _Order;
		
		private EntitySet<Error> _Errors;

		public Target()
		{
			this._Errors = new EntitySet<Error>(new Action<Error>(this.attach_Errors), new Action<Error>(this.detach_Errors));
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Id
		{
			get
			{
				return this._Id;
			}
			set
			{
				if ((this._Id != value))
				{
					this.SendPropertyChanging();
					this._Id = value;
					this.SendPropertyChanged("Id");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Value", DbType="Float NOT NULL")]
		public double Value
		{
			get
			{
				return this._Value;
			}
			set
			{
				if ((this._Value != value))
				{
					this.SendPropertyChanging();
					this._Value = value;
					this.SendPropertyChanged("Value");
				}
			}
		}

		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_RunIndex", DbType="Int NOT NULL")]
		public int RunIndex
		{
			get
			{
				return this._RunIndex;
			}
			set
			{
				if ((this._RunIndex != value))
				{
					this.SendPropertyChanging();
					this._RunIndex = value;
					this.SendPropertyChanged("RunIndex");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TargetIndex", DbType="Int NOT NULL")]
		public int TargetIndex
		{
			get
			{
				return this._TargetIndex;
			}
			set
			{
				if ((this._TargetIndex != value))
				{
					this.SendPropertyChanging();
					this._TargetIndex = value;
					this.SendPropertyChanged("TargetIndex");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_ApproachDirection", DbType="Int NOT NULL")]
		public int ApproachDirection
		{
			get
			{
				return this._ApproachDirection;
			}
			set
			{
				if ((this._ApproachDirection != value))
				{
					this.SendPropertyChanging();
					this._ApproachDirection = value;
					this.SendPropertyChanged("ApproachDirection");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Order", Name="[Order]", DbType="Int NOT NULL")]
		public int Order
		{
			get
			{
				return this._Order;
			}
			set
			{
				if ((this._Order != value))
				{
					this.SendPropertyChanging();
					this._Order = value;
					this.SendPropertyChanged("Order");
				}
			}
		}

		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="Target_Error", Storage="_Errors", ThisKey="Id", OtherKey="Target_Id")]
		public EntitySet<Error> Errors
		{
			get
			{
				return this._Errors;
			}
			set
			{
				this._Errors.Assign(value);
			}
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
		
		protected virtual void SendPropertyChanged(String propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
		
		private void attach_Errors(Error entity)
		{
			this.SendPropertyChanging();
			entity.Target = this;
		}
		
		private void detach_Errors(Error entity)
		{
			this.SendPropertyChanging();
			entity.Target = null;
		}
	}

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.TargetTemplates")]
	public class TargetTemplate : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private double _FirstTarget;
		
		private double _LastTarget;
		
		private double _TargetInterval;
		
		private double _TargetResolution;
		
		private EntitySet<TestMethod> _TestMethods;

		public TargetTemplate()
		{
			this._TestMethods = new EntitySet<TestMethod>(new Action<TestMethod>(this.attach_TestMethods), new Action<TestMethod>(this.detach_TestMethods));
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Id
		{
			get
			{
				return this._Id;
			}
			set
			{
				if ((this._Id != value))
				{
					this.SendPropertyChanging();
					this._Id = value;
					this.SendPropertyChanged("Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_FirstTarget", DbType="Float NOT NULL")]
		public double FirstTarget
		{
			get
			{
				return this._FirstTarget;
			}
			set
			{
				if ((this._FirstTarget != value))
				{
					this.SendPropertyChanging();
					this._FirstTarget = value;
					this.SendPropertyChanged("FirstTarget");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_LastTarget", DbType="Float NOT NULL")]
		public double LastTarget
		{
			get
			{
				return this._LastTarget;
			}
			set
			{
				if ((this._LastTarget != value))
				{
					this.SendPropertyChanging();
					this._LastTarget = value;
					this.SendPropertyChanged("LastTarget");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TargetInterval", DbType="Float NOT NULL")]
		public double TargetInterval
		{
			get
			{
				return this._TargetInterval;
			}
			set
			{
				if ((this._TargetInterval != value))
				{
					this.SendPropertyChanging();
					this._TargetInterval = value;
					this.SendPropertyChanged("TargetInterval");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TargetResolution", DbType="Float NOT NULL")]
		public double TargetResolution
		{
			get
			{
				return this._TargetResolution;
			}
			set
			{
				if ((this._TargetResolution != value))
				{
					this.SendPropertyChanging();
					this._TargetResolution = value;
					this.SendPropertyChanged("TargetResolution");
				}
			}
		}

		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TargetTemplate_TestMethod", Storage="_TestMethods", ThisKey="Id", OtherKey="TargetTemplate_Id")]
		public EntitySet<TestMethod> TestMethods
		{
			get
			{
				return this._TestMethods;
			}
			set
			{
				this._TestMethods.Assign(value);
			}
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
		
		protected virtual void SendPropertyChanged(String propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
		
		private void attach_TestMethods(TestMethod entity)
		{
			this.SendPropertyChanging();
			entity.TargetTemplate = this;
		}
		
		private void detach_TestMethods(TestMethod entity)
		{
			this.SendPropertyChanging();
			entity.TargetTemplate = null;
		}
	}

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.TestDocuments")]
	public class TestDocument : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private System.DateTime _StartDate;
		
		private string _TestInfo_Operator;
		
		private string _TestInfo_TestTitle;
		
		private string _TestInfo_TestNotes;
		
		private System.Nullable<System.Guid> _SoftwareRecord_Id;
		
		private System.Guid _TestMethod_Id;
		
		private System.Guid _MachineDefinition_Id;
		
		private EntitySet<ChannelTestDocument> _ChannelTestDocuments;
		
		private EntitySet<EnvironmentalReading> _EnvironmentalReadings;
		
		private EntitySet<EquipmentItem> _EquipmentItems;
		
		private EntitySet<Error> _Errors;
		
		private EntitySet<TestDocumentTag> _TestDocumentTags;
		
		private EntityRef<MachineDefinition> _MachineDefinition;
		
		private EntityRef<SoftwareRecord> _SoftwareRecord;
		
		private EntityRef<TestMethod> _TestMethod;

		public TestDocument()
		{
			this._ChannelTestDocuments = new EntitySet<ChannelTestDocument>(new Action<ChannelTestDocument>(this.attach_ChannelTestDocuments), new Action<ChannelTestDocument>(this.detach_ChannelTestDocuments));
			this._EnvironmentalReadings = new EntitySet<EnvironmentalReading>(new Action<EnvironmentalReading>(this.attach_EnvironmentalReadings), new Action<EnvironmentalReading>(this.detach_EnvironmentalReadings));
			this._EquipmentItems = new EntitySet<EquipmentItem>(new Action<EquipmentItem>(this.attach_EquipmentItems), new Action<EquipmentItem>(this.detach_EquipmentItems));
			this._Errors = new EntitySet<Error>(new Action<Error>(this.attach_Errors), new Action<Error>(this.detach_Errors));
			this._TestDocumentTags = new EntitySet<TestDocumentTag>(new Action<TestDocumentTag>(this.attach_TestDocumentTags), new Action<TestDocumentTag>(this.detach_TestDocumentTags));
			this._MachineDefinition = default(EntityRef<MachineDefinition>);
			this._SoftwareRecord = default(EntityRef<SoftwareRecord>);
			this._TestMethod = default(EntityRef<TestMethod>);
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Id
		{
			get
			{
				return this._Id;
			}
			set
			{
				if ((this._Id != value))
				{
					this.SendPropertyChanging();
					this._Id = value;
					this.SendPropertyChanged("Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_StartDate", DbType="DateTime NOT NULL")]
		public System.DateTime StartDate
		{
			get
			{
				return this._StartDate;
			}
			set
			{
				if ((this._StartDate != value))
				{
					this.SendPropertyChanging();
					this._StartDate = value;
					this.SendPropertyChanged("StartDate");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TestInfo_Operator", DbType="NVarChar(MAX)")]
		public string TestInfo_Operator
		{
			get
			{
				return this._TestInfo_Operator;
			}
			set
			{
				if ((this._TestInfo_Operator != value))
				{
					this.SendPropertyChanging();
					this._TestInfo_Operator = value;
					this.SendPropertyChanged("TestInfo_Operator");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TestInfo_TestTitle", DbType="NVarChar(MAX)")]
		public string TestInfo_TestTitle
		{
			get
			{
				return this._TestInfo_TestTitle;
			}
			set
			{
				if ((this._TestInfo_TestTitle != value))
				{
					this.SendPropertyChanging();
					this._TestInfo_TestTitle = value;
					this.SendPropertyChanged("TestInfo_TestTitle");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TestInfo_TestNotes", DbType="NVarChar(MAX)")]
		public string TestInfo_TestNotes
		{
			get
			{
				return this._TestInfo_TestNotes;
			}
			set
			{
				if ((this._TestInfo_TestNotes != value))
				{
					this.SendPropertyChanging();
					this._TestInfo_TestNotes = value;
					this.SendPropertyChanged("TestInfo_TestNotes");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SoftwareRecord_Id", DbType="UniqueIdentifier")]
		public System.Nullable<System.Guid> SoftwareRecord_Id
		{
			get
			{
				return this._SoftwareRecord_Id;
			}
			set
			{
				if ((this._SoftwareRecord_Id != value))
				{
					if (this._SoftwareRecord.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._SoftwareRecord_Id = value;
					this.SendPropertyChanged("SoftwareRecord_Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TestMethod_Id", DbType="UniqueIdentifier NOT NULL")]
		public System.Guid TestMethod_Id
		{
			get
			{
				return this._TestMethod_Id;
			}
			set
			{
				if ((this._TestMethod_Id != value))
				{
					if (this._TestMethod.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._TestMethod_Id = value;
					this.SendPropertyChanged("TestMethod_Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MachineDefinition_Id", DbType="UniqueIdentifier NOT NULL")]
		public System.Guid MachineDefinition_Id
		{
			get
			{
				return this._MachineDefinition_Id;
			}
			set
			{
				if ((this._MachineDefinition_Id != value))
				{
					if (this._MachineDefinition.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._MachineDefinition_Id = value;
					this.SendPropertyChanged("MachineDefinition_Id");
				}
			}
		}

		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestDocument_ChannelTestDocument", Storage="_ChannelTestDocuments", ThisKey="Id", OtherKey="TestDocument_Id")]
		public EntitySet<ChannelTestDocument> ChannelTestDocuments
		{
			get
			{
				return this._ChannelTestDocuments;
			}
			set
			{
				this._ChannelTestDocuments.Assign(value);
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestDocument_EnvironmentalReading", Storage="_EnvironmentalReadings", ThisKey="Id", OtherKey="TestDocument_Id")]
		public EntitySet<EnvironmentalReading> EnvironmentalReadings
		{
			get
			{
				return this._EnvironmentalReadings;
			}
			set
			{
				this._EnvironmentalReadings.Assign(value);
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestDocument_EquipmentItem", Storage="_EquipmentItems", ThisKey="Id", OtherKey="TestDocument_Id")]
		public EntitySet<EquipmentItem> EquipmentItems
		{
			get
			{
				return this._EquipmentItems;
			}
			set
			{
				this._EquipmentItems.Assign(value);
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestDocument_Error", Storage="_Errors", ThisKey="Id", OtherKey="TestDocument_Id")]
		public EntitySet<Error> Errors
		{
			get
			{
				return this._Errors;
			}
			set
			{
				this._Errors.Assign(value);
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestDocument_TestDocumentTag", Storage="_TestDocumentTags", ThisKey="Id", OtherKey="TestDocument_Id")]
		public EntitySet<TestDocumentTag> TestDocumentTags
		{
			get
			{
				return this._TestDocumentTags;
			}
			set
			{
				this._TestDocumentTags.Assign(value);
			}
		}

		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="MachineDefinition_TestDocument", Storage="_MachineDefinition", ThisKey="MachineDefinition_Id", OtherKey="Id", IsForeignKey=true)]
		public MachineDefinition MachineDefinition
		{
			get
			{
				return this._MachineDefinition.Entity;
			}
			set
			{
				MachineDefinition previousValue = this._MachineDefinition.Entity;
				if (((previousValue != value) 
							|| (this._MachineDefinition.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._MachineDefinition.Entity = null;
						previousValue.TestDocuments.Remove(this);
					}
					this._MachineDefinition.Entity = value;
					if ((value != null))
					{
						value.TestDocuments.Add(this);
						this._MachineDefinition_Id = value.Id;
					}
					else
					{
						this._MachineDefinition_Id = default(System.Guid);
					}
					this.SendPropertyChanged("MachineDefinition");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="SoftwareRecord_TestDocument", Storage="_SoftwareRecord", ThisKey="SoftwareRecord_Id", OtherKey="Id", IsForeignKey=true)]
		public SoftwareRecord SoftwareRecord
		{
			get
			{
				return this._SoftwareRecord.Entity;
			}
			set
			{
				SoftwareRecord previousValue = this._SoftwareRecord.Entity;
				if (((previousValue != value) 
							|| (this._SoftwareRecord.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._SoftwareRecord.Entity = null;
						previousValue.TestDocuments.Remove(this);
					}
					this._SoftwareRecord.Entity = value;
					if ((value != null))
					{
						value.TestDocuments.Add(this);
						this._SoftwareRecord_Id = value.Id;
					}
					else
					{
						this._SoftwareRecord_Id = default(Nullable<System.Guid>);
					}
					this.SendPropertyChanged("SoftwareRecord");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestMethod_TestDocument", Storage="_TestMethod", ThisKey="TestMethod_Id", OtherKey="Id", IsForeignKey=true, DeleteRule="CASCADE", DeleteOnNull=true)]
		public TestMethod TestMethod
		{
			get
			{
				return this._TestMethod.Entity;
			}
			set
			{
				TestMethod previousValue = this._TestMethod.Entity;
				if (((previousValue != value) 
							|| (this._TestMethod.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._TestMethod.Entity = null;
						previousValue.TestDocuments.Remove(this);
					}
					this._TestMethod.Entity = value;
					if ((value != null))
					{
						value.TestDocuments.Add(this);
						this._TestMethod_Id = value.Id;
					}
					else
					{
						this._TestMethod_Id = default(System.Guid);
					}
					this.SendPropertyChanged("TestMethod");
				}
			}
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
		
		protected virtual void SendPropertyChanged(String propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
		
		private void attach_ChannelTestDocuments(ChannelTestDocument entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = this;
		}
		
		private void detach_ChannelTestDocuments(ChannelTestDocument entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = null;
		}
		
		private void attach_EnvironmentalReadings(EnvironmentalReading entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = this;
		}
		
		private void detach_EnvironmentalReadings(EnvironmentalReading entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = null;
		}
		
		private void attach_EquipmentItems(EquipmentItem entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = this;
		}
		
		private void detach_EquipmentItems(EquipmentItem entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = null;
		}
		
		private void attach_Errors(Error entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = this;
		}
		
		private void detach_Errors(Error entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = null;
		}
		
		private void attach_TestDocumentTags(TestDocumentTag entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = this;
		}
		
		private void detach_TestDocumentTags(TestDocumentTag entity)
		{
			this.SendPropertyChanging();
			entity.TestDocument = null;
		}
	}

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.TestDocumentTags")]
	public class TestDocumentTag : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _TestDocument_Id;
		
		private System.Guid _Tag_Id;
		
		private EntityRef<Tag> _Tag;
		
		private EntityRef<TestDocument> _TestDocument;

		public TestDocumentTag()
		{
			this._Tag = default(EntityRef<Tag>);
			this._TestDocument = default(EntityRef<TestDocument>);
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TestDocument_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid TestDocument_Id
		{
			get
			{
				return this._TestDocument_Id;
			}
			set
			{
				if ((this._TestDocument_Id != value))
				{
					if (this._TestDocument.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._TestDocument_Id = value;
					this.SendPropertyChanged("TestDocument_Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Tag_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Tag_Id
		{
			get
			{
				return this._Tag_Id;
			}
			set
			{
				if ((this._Tag_Id != value))
				{
					if (this._Tag.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._Tag_Id = value;
					this.SendPropertyChanged("Tag_Id");
				}
			}
		}

		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="Tag_TestDocumentTag", Storage="_Tag", ThisKey="Tag_Id", OtherKey="Id", IsForeignKey=true, DeleteRule="CASCADE", DeleteOnNull=true)]
		public Tag Tag
		{
			get
			{
				return this._Tag.Entity;
			}
			set
			{
				Tag previousValue = this._Tag.Entity;
				if (((previousValue != value) 
							|| (this._Tag.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._Tag.Entity = null;
						previousValue.TestDocumentTags.Remove(this);
					}
					this._Tag.Entity = value;
					if ((value != null))
					{
						value.TestDocumentTags.Add(this);
						this._Tag_Id = value.Id;
					}
					else
					{
						this._Tag_Id = default(System.Guid);
					}
					this.SendPropertyChanged("Tag");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestDocument_TestDocumentTag", Storage="_TestDocument", ThisKey="TestDocument_Id", OtherKey="Id", IsForeignKey=true, DeleteRule="CASCADE", DeleteOnNull=true)]
		public TestDocument TestDocument
		{
			get
			{
				return this._TestDocument.Entity;
			}
			set
			{
				TestDocument previousValue = this._TestDocument.Entity;
				if (((previousValue != value) 
							|| (this._TestDocument.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._TestDocument.Entity = null;
						previousValue.TestDocumentTags.Remove(this);
					}
					this._TestDocument.Entity = value;
					if ((value != null))
					{
						value.TestDocumentTags.Add(this);
						this._TestDocument_Id = value.Id;
					}
					else
					{
						this._TestDocument_Id = default(System.Guid);
					}
					this.SendPropertyChanged("TestDocument");
				}
			}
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
		
		protected virtual void SendPropertyChanged(String propertyName)
		{
			if ((this.PropertyChanged != null))
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
}
#pragma warning restore 1591
