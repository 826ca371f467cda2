/*
 * Maps a row of dbo.TriggerSettings for LINQ to SQL: an id, a free-text trigger mode and four
 * float trigger values, plus the set of test methods whose TriggerSettings_Id refers to this row.
 * Column setters raise PropertyChanging and PropertyChanged only when the value actually changes.
 * The TestMethods set's callbacks call back into TestMethod.TriggerSetting, so adding or removing
 * a method here also updates that method's reference and foreign key.
 */
using System;
using System.ComponentModel;
using System.Data.Linq;
using System.Data.Linq.Mapping;

namespace CartoTestRepository.Repositories.V1_2
{
	[Table(Name="dbo.TriggerSettings")]
	public class TriggerSetting : INotifyPropertyChanging, INotifyPropertyChanged
	{
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private string _TriggerMode;
		
		private double _TriggerWidth;
		
		private double _TriggerStability;
		
		/// <summary>
		/// The part program input repository copies this value into the input's Dwell.
		/// </summary>
		private double _TriggerDwell;
		
		private double _TriggerPeriod;
		
		/// <summary>
		/// Inverse side of TestMethod.TriggerSetting, joined on the method's TriggerSettings_Id.
		/// </summary>
		private EntitySet<TestMethod> _TestMethods;
		
		public TriggerSetting()
		{
			this._TestMethods = new EntitySet<TestMethod>(new Action<TestMethod>(this.attach_TestMethods), new Action<TestMethod>(this.detach_TestMethods));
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
		
		[Column(Storage="_TriggerMode", DbType="NVarChar(MAX)")]
		public string TriggerMode
		{
			get
			{
				return this._TriggerMode;
			}
			set
			{
				if ((this._TriggerMode != value))
				{
					this.SendPropertyChanging();
					this._TriggerMode = value;
					this.SendPropertyChanged("TriggerMode");
				}
			}
		}
		
		[Column(Storage="_TriggerWidth", DbType="Float NOT NULL")]
		public double TriggerWidth
		{
			get
			{
				return this._TriggerWidth;
			}
			set
			{
				if ((this._TriggerWidth != value))
				{
					this.SendPropertyChanging();
					this._TriggerWidth = value;
					this.SendPropertyChanged("TriggerWidth");
				}
			}
		}
		
		[Column(Storage="_TriggerStability", DbType="Float NOT NULL")]
		public double TriggerStability
		{
			get
			{
				return this._TriggerStability;
			}
			set
			{
				if ((this._TriggerStability != value))
				{
					this.SendPropertyChanging();
					this._TriggerStability = value;
					this.SendPropertyChanged("TriggerStability");
				}
			}
		}
		
		[Column(Storage="_TriggerDwell", DbType="Float NOT NULL")]
		public double TriggerDwell
		{
			get
			{
				return this._TriggerDwell;
			}
			set
			{
				if ((this._TriggerDwell != value))
				{
					this.SendPropertyChanging();
					this._TriggerDwell = value;
					this.SendPropertyChanged("TriggerDwell");
				}
			}
		}
		
		[Column(Storage="_TriggerPeriod", DbType="Float NOT NULL")]
		public double TriggerPeriod
		{
			get
			{
				return this._TriggerPeriod;
			}
			set
			{
				if ((this._TriggerPeriod != value))
				{
					this.SendPropertyChanging();
					this._TriggerPeriod = value;
					this.SendPropertyChanged("TriggerPeriod");
				}
			}
		}
		
		[Association(Name="TriggerSetting_TestMethod", Storage="_TestMethods", ThisKey="Id", OtherKey="TriggerSettings_Id")]
		public EntitySet<TestMethod> TestMethods
		{
			get
			{
				return this._TestMethods;
			}
			set
			{
				// Assign refills this set in place, so the attach and detach callbacks still run
				// for each method.
				this._TestMethods.Assign(value);
			}
		}
		
		#region INotifyPropertyChanging, INotifyPropertyChanged members
		
		public event PropertyChangingEventHandler PropertyChanging;

		public event PropertyChangedEventHandler PropertyChanged;

		protected virtual void SendPropertyChanging()
		{
			if ((this.PropertyChanging != null))
			{
				// The shared args carry an empty property name, so this notice does not say which
				// property is changing.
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
		
		private void attach_TestMethods(TestMethod entity)
		{
			this.SendPropertyChanging();
			// Runs TestMethod's TriggerSetting setter. That setter removes the method from any
			// previous trigger setting's set and copies this Id into the method's
			// TriggerSettings_Id.
			entity.TriggerSetting = this;
		}
	
		private void detach_TestMethods(TestMethod entity)
		{
			this.SendPropertyChanging();
			// Clearing the reference also sets the method's TriggerSettings_Id to null, because
			// that key is nullable.
			entity.TriggerSetting = null;
		}
	}
}
