/*
 * A base for settings pages that validate their input: subclasses implement Validate and record
 * per-field messages in Errors, keyed by field name, through AddError and RemoveError.
 */
using System.Collections.Generic;
using Microsoft.Practices.Prism.Mvvm;

namespace Meltazo.Calibration.Valrevia.SettingsModule.ViewModel
{
    public abstract class PageValidator : BindableBase
    {
        protected PageValidator()
        {
            Errors = new Dictionary<string, string>();
        }

        protected Dictionary<string, string> Errors { get; set; }

        public abstract bool Validate();

        protected void AddError(string name, string error)
        {
            if (Errors != null)
            {
                // Dictionary.Add throws if the name is already present, so a field's old error
                // must be removed before a new one is added.
                Errors.Add(name, error);
            }
        }

        protected void RemoveError(string name)
        {
            if (Errors != null)
            {
                // Removing a name that has no entry just returns false, so clearing a field that
                // never failed is harmless.
                Errors.Remove(name);
            }
        }
    }
}
