/*
 * Maps a row of the dbo.TestMethods table to an object that LINQ to SQL can load and track. Each
 * column is a property, and the links to nominal targets, test documents, an axis definition, a
 * target template and a trigger setting are association properties. Every column setter compares
 * the new value with the stored one and, only when it differs, raises PropertyChanging before the
 * write and PropertyChanged after it. The association setters keep both ends in step: they move
 * this method between the other entities' TestMethods sets and copy that entity's Id into the
 * matching foreign key field. The part program input repository reads the axis name, overrun, run
 * count, direction flag, sequence kind, trigger dwell and nominal target values from here.
 */
using System;
using System.ComponentModel;
using System.Data.Linq;
using System.Data.Linq.Mapping;

namespace CartoTestRepository.Repositories.V1_2
{
	[Table(Name="dbo.TestMethods")]
	public class TestMethod : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		/// <summary>
		/// One shared args instance with an empty property name is sent on every PropertyChanging,
		/// so that event never says which property is about to change; a listener can only treat it
		/// as a notice that the whole object is changing.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private int _NumberOfRuns;
		
		private bool _IsBidirectional;
		
		private double _Overrun;
		
		private string _TargetSequenceKind;
		
		private double _MaterialExpansionCoefficient;
		
		private System.Nullable<System.Guid> _TriggerSettings_Id;
		
		private double _AveragingPeriod;
		
		private System.Nullable<System.Guid> _AxisDefinition_Id;
		
		private int _MeasurementMode;
		
		/// <summary>
		/// Unlike the other two foreign keys this one is not nullable, so clearing TargetTemplate
		/// leaves Guid.Empty here rather than null.
		/// </summary>
		private System.Guid _TargetTemplate_Id;
		
		private bool _IsMaterialTemperatureFixed;
		
		private double _FixedMaterialTemperature;
		
		/// <summary>
		/// Child collections matched on this Id through the TestMethod_Id key of NominalTarget and
		/// TestDocument rows.
		/// </summary>
		private EntitySet<NominalTarget> _NominalTargets;
		
		private EntitySet<TestDocument> _TestDocuments;
		
		/// <summary>
		/// Single references behind the three foreign keys; each starts as the default struct,
		/// meaning nothing has been loaded or assigned until the DataContext or a setter fills it.
		/// </summary>
		private EntityRef<AxisDefinition> _AxisDefinition;
		
		private EntityRef<TargetTemplate> _TargetTemplate;
		
		private EntityRef<TriggerSetting> _TriggerSetting;
		
		public TestMethod()
		{
			// The attach and detach callbacks run when an entity is added to or removed from a
			// set, so each child's TestMethod back-reference follows its membership.
			this._NominalTargets = new EntitySet<NominalTarget>(new Action<NominalTarget>(this.attach_NominalTargets), new Action<NominalTarget>(this.detach_NominalTargets));
			this._TestDocuments = new EntitySet<TestDocument>(new Action<TestDocument>(this.attach_TestDocuments), new Action<TestDocument>(this.detach_TestDocuments));
			this._AxisDefinition = default(EntityRef<AxisDefinition>);
			this._TargetTemplate = default(EntityRef<TargetTemplate>);
			this._TriggerSetting = default(EntityRef<TriggerSetting>);
		}
		
		[Column(Storage="_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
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
		
		[Column(Storage="_NumberOfRuns", DbType="Int NOT NULL")]
		public int NumberOfRuns
		{
			get
			{
				return this._NumberOfRuns;
			}
			set
			{
				if ((this._NumberOfRuns != value))
				{
					this.SendPropertyChanging();
					this._NumberOfRuns = value;
					this.SendPropertyChanged("NumberOfRuns");
				}
			}
		}
		
		[Column(Storage="_IsBidirectional", DbType="Bit NOT NULL")]
		public bool IsBidirectional
		{
			get
			{
				return this._IsBidirectional;
			}
			set
			{
				if ((this._IsBidirectional != value))
				{
					this.SendPropertyChanging();
					this._IsBidirectional = value;
					this.SendPropertyChanged("IsBidirectional");
				}
			}
		}
		
		[Column(Storage="_Overrun", DbType="Float NOT NULL")]
		public double Overrun
		{
			get
			{
				return this._Overrun;
			}
			set
			{
				if ((this._Overrun != value))
				{
					this.SendPropertyChanging();
					this._Overrun = value;
					this.SendPropertyChanged("Overrun");
				}
			}
		}
		
		/// <summary>
		/// Free text. The repository maps only Linear, Pilgrim, Pendulum and ISO-10360, and treats
		/// any other value, null included, as Linear.
		/// </summary>
		[Column(Storage="_TargetSequenceKind", DbType="NVarChar(MAX)")]
		public string TargetSequenceKind
		{
			get
			{
				return this._TargetSequenceKind;
			}
			set
			{
				if ((this._TargetSequenceKind != value))
				{
					this.SendPropertyChanging();
					this._TargetSequenceKind = value;
					this.SendPropertyChanged("TargetSequenceKind");
				}
			}
		}
		
		[Column(Storage="_MaterialExpansionCoefficient", DbType="Float NOT NULL")]
		public double MaterialExpansionCoefficient
		{
			get
			{
				return this._MaterialExpansionCoefficient;
			}
			set
			{
				if ((this._MaterialExpansionCoefficient != value))
				{
					this.SendPropertyChanging();
					this._MaterialExpansionCoefficient = value;
					this.SendPropertyChanged("MaterialExpansionCoefficient");
				}
			}
		}
		
		[Column(Storage="_TriggerSettings_Id", DbType="UniqueIdentifier")]
		public System.Nullable<System.Guid> TriggerSettings_Id
		{
			get
			{
				return this._TriggerSettings_Id;
			}
			set
			{
				if ((this._TriggerSettings_Id != value))
				{
					// Once the TriggerSetting reference has been loaded or assigned, the key may
					// only change through that association; writing a different id here throws, so
					// the key and the loaded entity cannot disagree. Writing the same value skips
					// the whole block and does not throw.
					if (this._TriggerSetting.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._TriggerSettings_Id = value;
					this.SendPropertyChanged("TriggerSettings_Id");
				}
			}
		}
		
		[Column(Storage="_AveragingPeriod", DbType="Float NOT NULL")]
		public double AveragingPeriod
		{
			get
			{
				return this._AveragingPeriod;
			}
			set
			{
				if ((this._AveragingPeriod != value))
				{
					this.SendPropertyChanging();
					this._AveragingPeriod = value;
					this.SendPropertyChanged("AveragingPeriod");
				}
			}
		}
		
		[Column(Storage="_AxisDefinition_Id", DbType="UniqueIdentifier")]
		public System.Nullable<System.Guid> AxisDefinition_Id
		{
			get
			{
				return this._AxisDefinition_Id;
			}
			set
			{
				if ((this._AxisDefinition_Id != value))
				{
					// Same rule as TriggerSettings_Id: once this reference is loaded or assigned,
					// change the axis through AxisDefinition instead.
					if (this._AxisDefinition.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._AxisDefinition_Id = value;
					this.SendPropertyChanged("AxisDefinition_Id");
				}
			}
		}
		
		[Column(Storage="_MeasurementMode", DbType="Int NOT NULL")]
		public int MeasurementMode
		{
			get
			{
				return this._MeasurementMode;
			}
			set
			{
				if ((this._MeasurementMode != value))
				{
					this.SendPropertyChanging();
					this._MeasurementMode = value;
					this.SendPropertyChanged("MeasurementMode");
				}
			}
		}
		
		[Column(Storage="_TargetTemplate_Id", DbType="UniqueIdentifier NOT NULL")]
		public System.Guid TargetTemplate_Id
		{
			get
			{
				return this._TargetTemplate_Id;
			}
			set
			{
				if ((this._TargetTemplate_Id != value))
				{
					// Same rule as the other foreign keys: change the template through
					// TargetTemplate once that reference is loaded or assigned.
					if (this._TargetTemplate.HasLoadedOrAssignedValue)
					{
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._TargetTemplate_Id = value;
					this.SendPropertyChanged("TargetTemplate_Id");
				}
			}
		}
		
		[Column(Storage="_IsMaterialTemperatureFixed", DbType="Bit NOT NULL")]
		public bool IsMaterialTemperatureFixed
		{
			get
			{
				return this._IsMaterialTemperatureFixed;
			}
			set
			{
				if ((this._IsMaterialTemperatureFixed != value))
				{
					this.SendPropertyChanging();
					this._IsMaterialTemperatureFixed = value;
					this.SendPropertyChanged("IsMaterialTemperatureFixed");
				}
			}
		}
		
		[Column(Storage="_FixedMaterialTemperature", DbType="Float NOT NULL")]
		public double FixedMaterialTemperature
		{
			get
			{
				return this._FixedMaterialTemperature;
			}
			set
			{
				if ((this._FixedMaterialTemperature != value))
				{
					this.SendPropertyChanging();
					this._FixedMaterialTemperature = value;
					this.SendPropertyChanged("FixedMaterialTemperature");
				}
			}
		}
		
		[Association(Name="TestMethod_NominalTarget", Storage="_NominalTargets", ThisKey="Id", OtherKey="TestMethod_Id")]
		public EntitySet<NominalTarget> NominalTargets
		{
			get
			{
				return this._NominalTargets;
			}
			set
			{
				// Assign refills the existing set rather than replacing the set object, so the
				// callbacks wired in the constructor stay in place.
				this._NominalTargets.Assign(value);
			}
		}
		
		[Association(Name="TestMethod_TestDocument", Storage="_TestDocuments", ThisKey="Id", OtherKey="TestMethod_Id")]
		public EntitySet<TestDocument> TestDocuments
		{
			get
			{
				return this._TestDocuments;
			}
			set
			{
				this._TestDocuments.Assign(value);
			}
		}
		
		[Association(Name="AxisDefinition_TestMethod", Storage="_AxisDefinition", ThisKey="AxisDefinition_Id", OtherKey="Id", IsForeignKey=true)]
		public AxisDefinition AxisDefinition
		{
			get
			{
				return this._AxisDefinition.Entity;
			}
			set
			{
				AxisDefinition previousValue = this._AxisDefinition.Entity;
				// Runs when the entity differs, or when the reference was never loaded or
				// assigned; so even a first assignment of null goes through and marks the
				// reference as assigned.
				if (((previousValue != value) 
							|| (this._AxisDefinition.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					// Entity is cleared before the old side's removal and set before the new
					// side's add, so any callback from the other side that writes back into this
					// property finds the value already in place.
					if ((previousValue != null))
					{
						this._AxisDefinition.Entity = null;
						previousValue.TestMethods.Remove(this);
					}
					this._AxisDefinition.Entity = value;
					if ((value != null))
					{
						value.TestMethods.Add(this);
						// The key field is written directly; going through the AxisDefinition_Id
						// setter would throw, because the reference now holds a value.
						this._AxisDefinition_Id = value.Id;
					}
					else
					{
						this._AxisDefinition_Id = default(Nullable<System.Guid>);
					}
					this.SendPropertyChanged("AxisDefinition");
				}
			}
		}
		
		[Association(Name="TargetTemplate_TestMethod", Storage="_TargetTemplate", ThisKey="TargetTemplate_Id", OtherKey="Id", IsForeignKey=true)]
		public TargetTemplate TargetTemplate
		{
			get
			{
				return this._TargetTemplate.Entity;
			}
			set
			{
				TargetTemplate previousValue = this._TargetTemplate.Entity;
				if (((previousValue != value) 
							|| (this._TargetTemplate.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						this._TargetTemplate.Entity = null;
						previousValue.TestMethods.Remove(this);
					}
					this._TargetTemplate.Entity = value;
					if ((value != null))
					{
						value.TestMethods.Add(this);
						this._TargetTemplate_Id = value.Id;
					}
					else
					{
						// The key is a non-nullable Guid, so clearing the template stores
						// Guid.Empty.
						this._TargetTemplate_Id = default(System.Guid);
					}
					this.SendPropertyChanged("TargetTemplate");
				}
			}
		}
		
		[Association(Name="TriggerSetting_TestMethod", Storage="_TriggerSetting", ThisKey="TriggerSettings_Id", OtherKey="Id", IsForeignKey=true)]
		public TriggerSetting TriggerSetting
		{
			get
			{
				return this._TriggerSetting.Entity;
			}
			set
			{
				TriggerSetting previousValue = this._TriggerSetting.Entity;
				if (((previousValue != value) 
							|| (this._TriggerSetting.HasLoadedOrAssignedValue == false)))
				{
					this.SendPropertyChanging();
					if ((previousValue != null))
					{
						// Trace: Remove fires the old trigger setting's detach_TestMethods, which
						// sets this TriggerSetting to null. Because Entity is already null here
						// and the reference counts as assigned, that nested call sees previous
						// equals new and does nothing.
						this._TriggerSetting.Entity = null;
						previousValue.TestMethods.Remove(this);
					}
					this._TriggerSetting.Entity = value;
					if ((value != null))
					{
						// Add fires attach_TestMethods, which assigns this TriggerSetting = value.
						// Entity was set just above, so that nested setter call also finds nothing
						// to change.
						value.TestMethods.Add(this);
						this._TriggerSettings_Id = value.Id;
					}
					else
					{
						this._TriggerSettings_Id = default(Nullable<System.Guid>);
					}
					this.SendPropertyChanged("TriggerSetting");
				}
			}
		}
		
		#region INotifyPropertyChanging, INotifyPropertyChanged members
		
		public event PropertyChangingEventHandler PropertyChanging;

		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Both notifiers check for subscribers first; with no listener, a property write is just
		/// the field assignment.
		/// </summary>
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
		
		#endregion INotifyPropertyChanging, INotifyPropertyChanged members
		
		/// <summary>
		/// Called by the NominalTargets set on add. It raises PropertyChanging on this method, then
		/// points the child back at it.
		/// </summary>
		private void attach_NominalTargets(NominalTarget entity)
		{
			this.SendPropertyChanging();
			entity.TestMethod = this;
		}
	
		/// <summary>
		/// Called on removal from NominalTargets; it clears the child's back-reference.
		/// </summary>
		private void detach_NominalTargets(NominalTarget entity)
		{
			this.SendPropertyChanging();
			entity.TestMethod = null;
		}
		
		/// <summary>
		/// Same pattern for TestDocuments: on add, the document's TestMethod is pointed at this
		/// method.
		/// </summary>
		private void attach_TestDocuments(TestDocument entity)
		{
			this.SendPropertyChanging();
			entity.TestMethod = this;
		}
	
		private void detach_TestDocuments(TestDocument entity)
		{
			this.SendPropertyChanging();
			entity.TestMethod = null;
		}
	}
}
