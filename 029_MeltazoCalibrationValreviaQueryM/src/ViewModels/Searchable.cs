/*
 * Holds the state of an advanced search form for test runs and turns each chosen filter into a
 * readable summary. Each Selected* setter stores its value and re-queries both commands. It then
 * keeps one entry in SearchCriteriaDictionary, keyed by the property name, whose contents drive
 * CanSearch and GetSearchCriteriaString. Initialise builds four localized pick lists, each with
 * "Any" at position 0. Their CurrentChanged handlers turn the list position into an English key or
 * enum name and write it back through the matching setter, which shows localized text in the
 * summary. The date setters validate the range and can throw, and ClearSearchFields resets
 * everything through the same setters.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;

namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
	/// <summary>
	/// Base view model for the search form. Every criteria setter follows one pattern: store the
	/// value, re-query both commands, notify, then add, replace or remove that field's entry in
	/// SearchCriteriaDictionary.
	/// </summary>
	public class Searchable : BindableBase
	{
		#region Readonly Backing Fields
		/// <summary>
		/// Localized validation messages currently in force. While any are present, CanClearSearch
		/// stays true. AddError keeps each message at most once.
		/// </summary>
		private readonly List<string> m_errors = new List<string>();
		#endregion

		#region Private Data Members
		/// <summary>
		/// Run-direction filter set by TestRunTypes_CurrentChanged: null for no filter, false for
		/// the unidirectional label and true for the bidirectional label.
		/// </summary>
		private bool? m_bidirectional;
		private DelegateCommand m_clearSearchCommand;
		private DelegateCommand m_searchCommand;
		private string m_searchCriteria;
		private bool m_searchedState;
		private string m_selectedAxis;
		private string m_selectedEndDate;
		private string m_selectedEquipmentKind;
		private string m_selectedMachineName;
		private string m_selectedMachineSerial;
		private string m_selectedOperator;
		private string m_selectedRunType;
		private string m_selectedStartDate;
		private string m_selectedTag;
		private string m_selectedTargetType;
		private string m_selectedTitle;
		private IStringService m_stringService;
		private ListCollectionView m_testRunTypes;
		private ListCollectionView m_testTargetTypes;
		private ListCollectionView m_testTriggerModes;
		private string m_selectedTriggerMode;
		private ListCollectionView m_testMeasurementModes;
		private string m_selectedMeasurementMode;
		/// <summary>
		/// English trigger-mode keys kept in the same order as
		/// GetTriggerModeValuesForCurrentCulture, so one index serves both lists.
		/// </summary>
		private List<string> m_triggerModesKeys = new List<string>();
		/// <summary>
		/// Maps MeasurementModes names to enum values; SelectedMeasurementMode uses it to fill
		/// SelectedMeasurementModeValue.
		/// </summary>
		private Dictionary<string, MeasurementModes> measurementKindValuesDictionary = new Dictionary<string, MeasurementModes>();
		#endregion

		#region Constructors and Destructors
		public Searchable(IUnityContainer container)
		{
			// Throws when the container is null, before any other state is set.
			Guard.ArgumentNotNull(container, "container");

			// Must be resolved before Initialise, because every list entry and criteria label is
			// looked up through this service.
			m_stringService = container.Resolve<IStringService>();

			SearchCriteriaDictionary = new Dictionary<string, string>();

			CanSearch = false;

			// Initialise creates both commands before assigning any list property; those setters
			// call RaiseCanExecuteChanged and would fail on null commands.
			Initialise();
		}
		#endregion

		#region Public Properties

		public bool? Bidirectional
		{
			get { return m_bidirectional; }
			// Plain setter with no notification; the run-type handler writes the field directly.
			set { m_bidirectional = value; }
		}

		public ICommand ClearSearchCommand
		{
			get { return m_clearSearchCommand; }
			// Stored with "as", so only a DelegateCommand is kept and any other ICommand leaves
			// the field null. The criteria setters call RaiseCanExecuteChanged on this field.
			set { m_clearSearchCommand = value as DelegateCommand; }
		}

		public ICommand SearchCommand
		{
			get { return m_searchCommand; }
			set { m_searchCommand = value as DelegateCommand; }
		}

		public string SearchCriteria
		{
			get { return m_searchCriteria; }

			set
			{
				m_searchCriteria = value;
				OnPropertyChanged("SearchCriteria");
			}
		}

		/// <summary>
		/// Feeds CanClearSearch. Setting it does not re-query the commands; UpdateSearchState
		/// raises that separately.
		/// </summary>
		public bool SearchedState
		{
			get { return m_searchedState; }

			set
			{
				m_searchedState = value;

				OnPropertyChanged("SearchedState");
			}
		}

		/// <summary>
		/// A non-empty value replaces this field's entry and sets CanSearch. Null or empty removes
		/// the entry, and CanSearch falls to false only when that removal empties the dictionary.
		/// For example, value "X" with label text "Axis" stores "Axis: X".
		/// </summary>
		public string SelectedAxis
		{
			get { return m_selectedAxis; }

			set
			{
				m_selectedAxis = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedAxis");

				if (!string.IsNullOrEmpty(value))
				{
					CanSearch = true;

					// The entry is removed before Add, because Dictionary.Add throws on an
					// existing key.
					if (SearchCriteriaDictionary.ContainsKey("SelectedAxis"))
					{
						SearchCriteriaDictionary.Remove("SelectedAxis");
					}

					SearchCriteriaDictionary.Add("SelectedAxis", m_stringService.GetString("SearchAxis") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedAxis"))
					{
						SearchCriteriaDictionary.Remove("SelectedAxis");

						// Clearing a field that had no entry leaves CanSearch as it was, even if
						// the dictionary is empty.
						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedEquipmentKind
		{
			get { return m_selectedEquipmentKind; }

			set
			{
				m_selectedEquipmentKind = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedEquipmentKind");

				if (!string.IsNullOrEmpty(value))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedEquipmentKind"))
					{
						SearchCriteriaDictionary.Remove("SelectedEquipmentKind");
					}

					SearchCriteriaDictionary.Add("SelectedEquipmentKind", m_stringService.GetString("SearchEquipmentType") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedEquipmentKind"))
					{
						SearchCriteriaDictionary.Remove("SelectedEquipmentKind");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedEndDate
		{
			get { return m_selectedEndDate; }

			set
			{
				m_selectedEndDate = value;
				// Validation runs before anything else. If it throws, the new value is already in
				// the field, but the commands, notification and criteria entry are left unchanged.
				ValidateDateSelection();
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedEndDate");

				if (!string.IsNullOrEmpty(value))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedEndDate"))
					{
						SearchCriteriaDictionary.Remove("SelectedEndDate");
					}

					SearchCriteriaDictionary.Add("SelectedEndDate", m_stringService.GetString("SearchEndDate") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedEndDate"))
					{
						SearchCriteriaDictionary.Remove("SelectedEndDate");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedMachineName
		{
			get { return m_selectedMachineName; }

			set
			{
				m_selectedMachineName = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedMachineName");

				if (!string.IsNullOrEmpty(value))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedMachineName"))
					{
						SearchCriteriaDictionary.Remove("SelectedMachineName");
					}

					SearchCriteriaDictionary.Add("SelectedMachineName", m_stringService.GetString("LblMachineName") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedMachineName"))
					{
						SearchCriteriaDictionary.Remove("SelectedMachineName");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedMachineSerial
		{
			get { return m_selectedMachineSerial; }

			set
			{
				m_selectedMachineSerial = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedMachineSerial");

				if (!string.IsNullOrEmpty(value))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedMachineSerial"))
					{
						SearchCriteriaDictionary.Remove("SelectedMachineSerial");
					}

					SearchCriteriaDictionary.Add("SelectedMachineSerial", m_stringService.GetString("SearchMachineSerialNumber") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedMachineSerial"))
					{
						SearchCriteriaDictionary.Remove("SelectedMachineSerial");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedOperator
		{
			get { return m_selectedOperator; }

			set
			{
				m_selectedOperator = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedOperator");

				if (!string.IsNullOrEmpty(value))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedOperator"))
					{
						SearchCriteriaDictionary.Remove("SelectedOperator");
					}

					SearchCriteriaDictionary.Add("SelectedOperator", m_stringService.GetString("LblOperator") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedOperator"))
					{
						SearchCriteriaDictionary.Remove("SelectedOperator");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedRunType
		{
			get { return m_selectedRunType; }

			set
			{
				m_selectedRunType = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedRunType");

				// The localized "Any" text counts as no filter, the same as an empty value.
				if (!string.IsNullOrEmpty(value) && value != m_stringService.GetString("UI_Any"))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedRunType"))
					{
						SearchCriteriaDictionary.Remove("SelectedRunType");
					}

					SearchCriteriaDictionary.Add("SelectedRunType", m_stringService.GetString("SearchRunType") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedRunType"))
					{
						SearchCriteriaDictionary.Remove("SelectedRunType");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedStartDate
		{
			get { return m_selectedStartDate; }

			set
			{
				m_selectedStartDate = value;
				// Same ordering as the end date: the field is stored first, and a thrown range
				// error skips the rest of the setter.
				ValidateDateSelection();
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedStartDate");

				if (!string.IsNullOrEmpty(value))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedStartDate"))
					{
						SearchCriteriaDictionary.Remove("SelectedStartDate");
					}

					SearchCriteriaDictionary.Add("SelectedStartDate", m_stringService.GetString("SearchStartDate") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedStartDate"))
					{
						SearchCriteriaDictionary.Remove("SelectedStartDate");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		/// <summary>
		/// Has no criteria entry, so it never changes CanSearch or the summary string.
		/// </summary>
		public string SelectedTag
		{
			get { return m_selectedTag; }

			set
			{
				m_selectedTag = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedTag");
			}
		}

		public string SelectedTargetType
		{
			get { return m_selectedTargetType; }

			set
			{
				m_selectedTargetType = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedTargetType");


				// Gets the string values of the TargetSequenceKind enum
				var strValues = GetLocalizedStrings(Enum.GetNames(typeof(TargetSequenceKind)), true);

				// The value coming from TestTargetTypes_CurrentChanged is an enum name; strValues
				// holds the localized names in the same order.
				if (!string.IsNullOrEmpty(value) && value != m_stringService.GetString("UI_Any"))
				{
					CanSearch = true;


					if (SearchCriteriaDictionary.ContainsKey("SelectedTargetType"))
					{
						SearchCriteriaDictionary.Remove("SelectedTargetType");
					}


					// Position 0 is "Any", so position minus one indexes strValues. For example,
					// position 2 shows strValues[1].
					if (TestTargetTypes.CurrentPosition > 0)
					{
						// Selected TargetType location in GUI does not include "Any" offset it by -1
						SearchCriteriaDictionary.Add("SelectedTargetType", m_stringService.GetString("SearchTargetType") + ": " + strValues[TestTargetTypes.CurrentPosition - 1]);
					}
					else
					{
						// When the view has no position past "Any", the raw value itself is shown.
						SearchCriteriaDictionary.Add("SelectedTargetType", m_stringService.GetString("SearchTargetType") + ": " + value);
					}

					
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedTargetType"))
					{
						SearchCriteriaDictionary.Remove("SelectedTargetType");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedTriggerMode
		{
			get { return m_selectedTriggerMode; }

			set
			{
				m_selectedTriggerMode = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();

				OnPropertyChanged("SelectedTriggerMode");

				// Rebuilt on every change, so the summary follows the current culture.
				var strValues = GetTriggerModeValuesForCurrentCulture();

				if (!string.IsNullOrEmpty(value) && value != m_stringService.GetString("UI_Any"))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedTriggerMode"))
					{
						SearchCriteriaDictionary.Remove("SelectedTriggerMode");
					}

					// For example, position 2 means the handler stored the key "TimeBased", and
					// the summary shows the localized text at index 1 of strValues.
					if (TestTriggerModes.CurrentPosition > 0)
					{
						// Selected TriggerMode location in GUI does not include "Any" offset it by -1
						var searchTriggerMode = strValues[TestTriggerModes.CurrentPosition - 1];
						SearchCriteriaDictionary.Add("SelectedTriggerMode", m_stringService.GetString("SearchTriggerMode") + ": " + searchTriggerMode);
					}
					else
					{
						SearchCriteriaDictionary.Add("SelectedTriggerMode", m_stringService.GetString("SearchTriggerMode") + ": " + value);
					}
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedTriggerMode"))
					{
						SearchCriteriaDictionary.Remove("SelectedTriggerMode");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public string SelectedMeasurementMode
		{
			get { return m_selectedMeasurementMode; }

			set
			{
				m_selectedMeasurementMode = value;

				// Translates the enum name into the typed value. A name missing from the map
				// leaves the previous typed value unchanged.
				if (m_selectedMeasurementMode != null && measurementKindValuesDictionary.ContainsKey(m_selectedMeasurementMode))
				{
					SelectedMeasurementModeValue = measurementKindValuesDictionary[m_selectedMeasurementMode];
				}

				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();
				// Notification and criteria key both use the name SelectedMeasurementKind, not the
				// property name.
				OnPropertyChanged("SelectedMeasurementKind");

				var strValues = GetLocalizedStrings(Enum.GetNames(typeof(MeasurementModes)), false);

				if (!string.IsNullOrEmpty(value) && value != m_stringService.GetString("UI_Any"))
				{
					CanSearch = true;
					if (SearchCriteriaDictionary.ContainsKey("SelectedMeasurementKind"))
					{
						SearchCriteriaDictionary.Remove("SelectedMeasurementKind");
					}

					if (TestMeasurementModes.CurrentPosition > 0)
					{
						// Same offset as the other lists: position minus one skips "Any" to reach
						// the localized name.
						SearchCriteriaDictionary.Add("SelectedMeasurementKind", m_stringService.GetString("MeasurementKind") + ": " + strValues[TestMeasurementModes.CurrentPosition - 1]);
					}
					else
					{
						SearchCriteriaDictionary.Add("SelectedMeasurementKind", m_stringService.GetString("MeasurementKind") + ": " + value);
					}

				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedMeasurementKind"))
					{
						SearchCriteriaDictionary.Remove("SelectedMeasurementKind");
						// The typed value is cleared here only when an existing entry is removed;
						// ClearSearchFields also nulls it directly.
						SelectedMeasurementModeValue = null;

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		/// <summary>
		/// Typed measurement filter; null means no measurement-mode filter.
		/// </summary>
		public MeasurementModes? SelectedMeasurementModeValue { get; set; }

		public string SelectedTitle
		{
			get { return m_selectedTitle; }

			set
			{
				m_selectedTitle = value;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();
				
				OnPropertyChanged("SelectedTitle");

				if (!string.IsNullOrEmpty(value))
				{
					CanSearch = true;

					if (SearchCriteriaDictionary.ContainsKey("SelectedTitle"))
					{
						SearchCriteriaDictionary.Remove("SelectedTitle");
					}

					SearchCriteriaDictionary.Add("SelectedTitle", m_stringService.GetString("SearchTestTitle") + ": " + value);
				}
				else
				{
					if (SearchCriteriaDictionary.ContainsKey("SelectedTitle"))
					{
						SearchCriteriaDictionary.Remove("SelectedTitle");

						if (SearchCriteriaDictionary.Count == 0)
						{
							CanSearch = false;
						}
					}
				}
			}
		}

		public ICollectionView TestRunTypes
		{
			get
			{
				return m_testRunTypes;
			}

			set
			{
				// Kept only if the value is a ListCollectionView. The command re-query requires
				// the commands to exist before the first assignment.
				m_testRunTypes = value as ListCollectionView;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();
				OnPropertyChanged("TestRunTypes");
			}
		}

		public ICollectionView TestTargetTypes
		{
			get { return m_testTargetTypes; }

			set
			{
				m_testTargetTypes = value as ListCollectionView;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();
				OnPropertyChanged("TestTargetTypes");
			}
		}

		public ICollectionView TestTriggerModes
		{
			get { return m_testTriggerModes; }

			set
			{
				m_testTriggerModes = value as ListCollectionView;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();
				OnPropertyChanged("TestTriggerModes");
			}
		}

		public ICollectionView TestMeasurementModes
		{
			get { return m_testMeasurementModes; }

			set
			{
				m_testMeasurementModes = value as ListCollectionView;
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();
				OnPropertyChanged("TestMeasurementKinds");
			}
		}
		#endregion

		#region Data, Constants and Enumerations
		/// <summary>
		/// Criteria display texts keyed by property name. GetSearchCriteriaString reads it, and the
		/// setters use its count to decide CanSearch.
		/// </summary>
		public Dictionary<string, string> SearchCriteriaDictionary { get; set; }

		/// <summary>
		/// Set true whenever an entry is added, and false only when the last entry is removed. It
		/// raises no notification.
		/// </summary>
		public bool CanSearch { get; set; }
		#endregion

		#region Public Methods

		/// <summary>
		///   Determines if clear search button can be used
		///   
		/// </summary>
		public bool CanClearSearch()
		{
			// True after a search, while any criterion is set, or while a validation message is
			// pending.
			return m_searchedState || CanSearch || m_errors.Count > 0;
		}

		/// <summary>
		///   Determines if advanaced search button can be used
		///   
		/// </summary>
		public bool CanApplyAdvancedSearch()
		{
			return CanSearch;
		}

		/// <summary>
		///   Gets search Criteria to be displayed as string
		///   
		/// </summary>
		public string GetSearchCriteriaString()
		{
			// Joins the entry texts with ", " in the dictionary's enumeration order. For example,
			// "Axis: X" and "Operator: Y" give "Axis: X, Operator: Y"; an empty dictionary gives
			// "".
			var separator = "";

			var sb = new StringBuilder();

			foreach (var val in SearchCriteriaDictionary.Values)
			{
				sb.Append(separator + val);
				separator = ", ";
			}

			return sb.ToString();
		}

		# endregion
		#region Protected Methods
		/// <summary>
		///   Clears all the search fields
		///   
		/// </summary>
		protected void ClearSearchFields()
		{
			// Errors are cleared first, so the date setters below start from an empty error list.
			m_errors.Clear();

			// The end date is nulled before the start date, so both ValidateDateSelection calls
			// see an empty date and skip parsing.
			SelectedEndDate = null;
			SelectedStartDate = null;
			SelectedOperator = null;
			SelectedAxis = null;
			SelectedTitle = null;
			SelectedMachineName = null;
			SelectedMachineSerial = null;
			SelectedEquipmentKind = null;
			// Each assignment runs through its setter and drops that criteria entry. Removing the
			// last one turns CanSearch false.
			SelectedTag = null;

			SelectedRunType = null;
			// Moving the view back to "Any" raises CurrentChanged when the position actually
			// moves, and the handler then sets the selection to empty.
			m_testRunTypes.MoveCurrentToFirst();

			SelectedTargetType = null;
			m_testTargetTypes.MoveCurrentToFirst();

			SelectedTriggerMode = null;
			m_testTriggerModes.MoveCurrentToFirst();

			SelectedMeasurementMode = null;
			m_testMeasurementModes.MoveCurrentToFirst();
			// Cleared directly, because the measurement setter clears it only when an entry
			// existed.
			SelectedMeasurementModeValue = null;

			// Notifies bindings under the name Errors, since the error list was emptied above.
			OnPropertyChanged("Errors");
		}

		/// <summary>
		///   Updates the search state
		///   
		/// </summary>
		protected void UpdateSearchState()
		{
			// Raises CanExecuteChanged on the clear command only.
			m_clearSearchCommand.RaiseCanExecuteChanged();
		}

		/// <summary>
		///   Checks start date is before end date and adds appropriate error
		///   if not
		///   
		/// </summary>
		protected void ValidateDateSelection()
		{
			// Runs only when both dates are non-empty. DateTime.Parse uses the current culture and
			// throws FormatException on text it cannot read.
			if (!string.IsNullOrEmpty(m_selectedStartDate) && !string.IsNullOrEmpty(m_selectedEndDate))
			{
				var d1 = DateTime.Parse(m_selectedStartDate);
				var d2 = DateTime.Parse(m_selectedEndDate);

				// The end date must be strictly later, so equal dates fall into the error branch.
				if (d2 > d1)
				{
					// On success the range message is dropped and both date properties are
					// re-notified, so their bindings re-read.
					RemoveError(m_stringService.GetString("SearchMsgDateRange"));
					OnPropertyChanged("SelectedStartDate");
					OnPropertyChanged("SelectedEndDate");
					OnPropertyChanged("Errors");
				}
				else
				{
					// Removing first means AddError always finds the message absent. It is
					// therefore added again, and both commands are re-queried each time.
					RemoveError(m_stringService.GetString("SearchMsgDateRange"));
					AddError(m_stringService.GetString("SearchMsgDateRange"));
					OnPropertyChanged("Errors");
					// The exception leaves the calling date setter before that setter notifies or
					// updates its criteria entry.
					throw new InvalidInputException(m_stringService.GetString("SearchMsgDateRange"));
				}
			}
		}
		#endregion

		#region Private Methods
		/// <summary>
		///   Adds an Error to the list of errors
		///   
		/// </summary>
		private void AddError(string ruleName)
		{
			// A message already present is ignored, and notifications are raised only for a new
			// message.
			if (!m_errors.Contains(ruleName))
			{
				m_errors.Add(ruleName);
				m_searchCommand.RaiseCanExecuteChanged();
				m_clearSearchCommand.RaiseCanExecuteChanged();
			}
		}

		/// <summary>
		/// Returns an array the same length as the input, filled from the front; names with no
		/// localized text are skipped and leave null slots at the end. Positions line up with the
		/// enum names only when every name has text. For target sequences the key "_" plus the
		/// lowercased name is tried first, so "Foo" tries "_foo", then "Foo".
		/// </summary>
		private string[] GetLocalizedStrings(string[] strArray, bool isTargetSequence)
		{
			var retStr = new string[strArray.Length];

			int i = 0;
			foreach (string val in strArray)
			{
				if (!string.IsNullOrEmpty(val))
				{
					if (isTargetSequence && !string.IsNullOrEmpty(m_stringService.GetString("_" + val.ToLower())))
					{
						retStr[i] = m_stringService.GetString("_" + val.ToLower());
						i++;
					}
					else if (!string.IsNullOrEmpty(m_stringService.GetString(val)))
					{
						retStr[i] = m_stringService.GetString(val);
						i++;
					}
				}
			}

			return retStr;
		}

		/// <summary>
		///   Initialisation Setup
		///   
		/// </summary>
		private void Initialise()
		{
			m_searchedState = false;

			// The commands must exist before the list properties below are assigned, since those
			// setters re-query them.
			m_searchCommand = new DelegateCommand(Search);

			m_clearSearchCommand = new DelegateCommand(Search);

			/// Add RunTypes View to collection, with "Any" first and the rest being from the enum
			var strValues = new List<string>();
			// "Any" always takes position 0 in each list, which is why every handler subtracts one
			// from the position.
			strValues.Add(m_stringService.GetString("UI_Any"));
			strValues.AddRange(GetLocalizedStrings(Enum.GetNames(typeof(RunSequenceKind)), false));
			TestRunTypes = new ListCollectionView(strValues);
			// The handler is attached before positioning the view, so a change to the current item
			// goes through it.
			TestRunTypes.CurrentChanged += TestRunTypes_CurrentChanged;
			TestRunTypes.MoveCurrentToPosition(0);

			/// Add TargetTypes View to collection, with "Any" first and the rest being from the enum
			var strEnumTargetValues = new List<string>();
			strEnumTargetValues.Add(m_stringService.GetString("UI_Any"));
			strEnumTargetValues.AddRange(GetLocalizedStrings(Enum.GetNames(typeof(TargetSequenceKind)), true));
			TestTargetTypes = new ListCollectionView(strEnumTargetValues);
			TestTargetTypes.CurrentChanged += TestTargetTypes_CurrentChanged;
			TestTargetTypes.MoveCurrentToPosition(0);

			/// Add TestTriggerModes View to collection, with "Any" first and the rest being stored in an external dictionary. 
			/// Culture String values depend on user selected culture. Keys will always be english for query comparison    
			InitialiseTriggerModesKeys();
			var strDictValues = new List<string>();
			strDictValues.Add(m_stringService.GetString("UI_Any"));
			strDictValues.AddRange(GetTriggerModeValuesForCurrentCulture());

			TestTriggerModes = new ListCollectionView(strDictValues);
			TestTriggerModes.CurrentChanged += TestTriggerModes_CurrentChanged;
			TestTriggerModes.MoveCurrentToPosition(0);

			/// Add MeasurementKinds View to collection, with "Any" first and the rest being from the enum
			InitialiseMeasurementKindValuesDictionary();
			var strMeasurementKindValues = new List<string>();
			strMeasurementKindValues.Add(m_stringService.GetString("UI_Any"));
			strMeasurementKindValues.AddRange(GetLocalizedStrings(Enum.GetNames(typeof(MeasurementModes)), false));
			TestMeasurementModes = new ListCollectionView(strMeasurementKindValues);
			TestMeasurementModes.CurrentChanged += TestMeasurementKinds_CurrentChanged;
			TestMeasurementModes.MoveCurrentToPosition(0);
			// Cleared explicitly, so the typed filter starts empty whatever the initial selection
			// did.
			SelectedMeasurementModeValue = null;
		}

		private void InitialiseTriggerModesKeys()
		{
			// The order must match GetTriggerModeValuesForCurrentCulture, because both are indexed
			// by the same position minus one.
			m_triggerModesKeys = new List<string>();
			// For query comparison keys need to always match the TriggerMode entry
			m_triggerModesKeys.Add("PositionBased");
			m_triggerModesKeys.Add("TimeBased");
			m_triggerModesKeys.Add("TPin");
			m_triggerModesKeys.Add("Manual");
		}

		private List<string> GetTriggerModeValuesForCurrentCulture()
		{
			// Localized texts for the four trigger-mode keys, in key order.
			return new List<string>()
			{
				m_stringService.GetString("PositionBased"),
				m_stringService.GetString("TimeBased"),
				m_stringService.GetString("TPin"),
				m_stringService.GetString("Manual")
			};
		}

		private void InitialiseMeasurementKindValuesDictionary()
		{
			// The keys are the MeasurementModes names that the measurement handler writes into
			// SelectedMeasurementMode.
			measurementKindValuesDictionary = new Dictionary<string, MeasurementModes>();
			measurementKindValuesDictionary.Add("Linear", MeasurementModes.Linear);
			measurementKindValuesDictionary.Add("Angular", MeasurementModes.Angular);
			measurementKindValuesDictionary.Add("StraightnessShort", MeasurementModes.StraightnessShort);
			measurementKindValuesDictionary.Add("StraightnessLong", MeasurementModes.StraightnessLong);
			measurementKindValuesDictionary.Add("StraightnessAny", MeasurementModes.StraightnessAny);
			measurementKindValuesDictionary.Add("SixDoF", MeasurementModes.SixDoF);

		}

		/// <summary>
		///   Remove the specified error from the list
		///   
		/// </summary>
		private void RemoveError(string ruleName)
		{
			// An absent message is ignored. The search command is re-queried only when the list
			// becomes empty; the clear command is not re-queried.
			if (m_errors.Contains(ruleName))
			{
				m_errors.Remove(ruleName);

				if (m_errors.Count == 0)
				{
					m_searchCommand.RaiseCanExecuteChanged();
				}
			}
		}
		#endregion

		#region Event Handlers
		private void Search()
		{
		}

		/// <summary>
		///   Run Sequence changed
		///   
		/// </summary>
		private void TestRunTypes_CurrentChanged(object sender, EventArgs e)
		{
			// Get the current selection
			SelectedRunType = Convert.ToString(TestRunTypes.CurrentItem);

			// If "Any" is selected make sure the search string is reset and the bidirectional value is empty
			if (SelectedRunType.Equals(m_stringService.GetString("UI_Any")))
			{
				// "Any" becomes empty, which the setter treats as no filter and which sets
				// Bidirectional to null below.
				SelectedRunType = string.Empty;
			}

			// Apply the appropriate search to the bidirectional flag, only one or the other can be true
			if (String.IsNullOrEmpty(SelectedRunType))
			{
				m_bidirectional = null;
			}

			// Compared against localized labels. A non-empty run type matching neither label
			// leaves Bidirectional at its previous value.
			if (SelectedRunType.Equals(m_stringService.GetString("RunTypeUnidirectional")))
			{
				m_bidirectional = false;
			}
			if (SelectedRunType.Equals(m_stringService.GetString("RunTypeBidirectional")))
			{
				m_bidirectional = true;
			}
		}

		/// <summary>
		///   Target type changed
		///   
		/// </summary>
		private void TestTargetTypes_CurrentChanged(object sender, EventArgs e)
		{
			// Gets the string values of the TargetSequenceKind enum, we'll use these to return the english CurrentItem values
			var strValues = Enum.GetNames(typeof(TargetSequenceKind));

			// Reads the current SelectedTargetType, not the view's item. An empty value or "Any"
			// resets it to empty and stops. Setting the property does not move the view, so the
			// handler is not re-entered.
			if (string.IsNullOrWhiteSpace(SelectedTargetType) || SelectedTargetType.Equals(m_stringService.GetString("UI_Any")))
			{
				SelectedTargetType = string.Empty;
				return;
			}
			// Position minus one skips "Any" and picks the enum name in declaration order. For
			// example, position 1 gives the first TargetSequenceKind name.
			int index = TestTargetTypes.CurrentPosition-1;
			SelectedTargetType = strValues[index];
		}

		/// <summary>
		///   Trigger mode changed
		///   
		/// </summary>
		private void TestTriggerModes_CurrentChanged(object sender, EventArgs e)
		{
			// If "Any" is selected make sure the search string is reset
			if (string.IsNullOrWhiteSpace(SelectedTriggerMode) || SelectedTriggerMode.Equals(m_stringService.GetString("UI_Any")))
			{
				// An empty value or "Any" becomes empty, and the setter then removes the
				// trigger-mode entry.
				SelectedTriggerMode = string.Empty;
				return;
			}

			// Position minus one indexes the English keys. For example, position 1 gives
			// "PositionBased", and the setter shows its localized text.
			int position = TestTriggerModes.CurrentPosition - 1;
			SelectedTriggerMode = m_triggerModesKeys[position];
		}

		/// <summary>
		///   Measurement Kind changed
		///   
		/// </summary>
		private void TestMeasurementKinds_CurrentChanged(object sender, EventArgs e)
		{
			// Gets the string values of the MeasurementModes enum, we'll use these to return the english CurrentItem values
			var strValues = Enum.GetNames(typeof(MeasurementModes));

			// An empty value or "Any" becomes empty and stops here, and the setter drops the entry
			// and typed value.
			if (string.IsNullOrWhiteSpace(SelectedMeasurementMode) || SelectedMeasurementMode.Equals(m_stringService.GetString("UI_Any")))
			{
				SelectedMeasurementMode = string.Empty;
				return;
			}

			// Guards position 0 ("Any") and -1 (no current item). Position 3 gives the third
			// MeasurementModes name, which the setter turns into SelectedMeasurementModeValue.
			if (TestMeasurementModes.CurrentPosition > 0)
			{
				// Selected MeasurementMode location in GUI does not include "Any" offset it by -1
				var index = TestMeasurementModes.CurrentPosition - 1;
				SelectedMeasurementMode = strValues[index];
			}
		}
		#endregion
	}
}
