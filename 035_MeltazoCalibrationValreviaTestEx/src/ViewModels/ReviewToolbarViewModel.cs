/*
 * Builds the ordered list of commands shown on a review toolbar and reports which one the user
 * picks. The constructor puts an optional RAW entry first, then every selected module ordered by
 * PositionRank, and wraps them in a collection view. When the view's current item changes, the
 * handler stores that command's name in CurrentCommand and raises CommandExecute with the same
 * name.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity.Utility;
using System.Linq;
using System.Windows.Data;


namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    public class ReviewToolbarViewModel : BindableBase
    {
        private string m_currentCommand;

        public ReviewToolbarViewModel(IEnumerable<ReviewCommand> analysisModules, bool addRawViewCommand)
        {
            // Guard throws on a null sequence before any query is built over it.
            Guard.ArgumentNotNull(analysisModules, "analysisModules");
            
            // Order by rank everytime a view is added (overkill but doesn't take long)
            var ordered = analysisModules.Where(module => module.IsSelected).OrderBy(module => module.PositionRank);
            var viewTypes = new List<ReviewCommand>();

            if (addRawViewCommand)
            {
                var module = new ReviewCommand("RAW", "../Images/Raw.png");
                viewTypes.Add(module);
            }

            //Add enabled analysis modules
            for (int i = 0; i < ordered.Count(); i++)
            {
                // The deferred query re-runs its filter and sort on every Count and ElementAt
                // call, so modules ranked 2 and 1 end up as RAW, rank 1, rank 2.
                viewTypes.Add(ordered.ElementAt(i));
            }

            AnalysisCommands = new ListCollectionView(viewTypes.ToList());
            // The handler is attached after the view is built, so its initial current item raises
            // no CommandExecute.
            AnalysisCommands.CurrentChanged += AnalysisCommands_CurrentChanged;
        }

        void AnalysisCommands_CurrentChanged(object sender, EventArgs e)
        {
            var currentView = AnalysisCommands.CurrentItem as ReviewCommand;

            if (currentView != null )
            {
                CurrentCommand = currentView.Name;
                if (CommandExecute != null) CommandExecute(sender, new UniqueItemSelectedEventArgs(currentView.Name));
            }
            
        }

        public string CurrentCommand
        {
            get{return m_currentCommand;}
            set
            {
                if (m_currentCommand != value)
                {
                    m_currentCommand = value;
                    OnPropertyChanged("CurrentCommand");
                }
            }
        }


        public event EventHandler<UniqueItemSelectedEventArgs> CommandExecute;

        public ICollectionView AnalysisCommands { get; set; }

        
    }
}
