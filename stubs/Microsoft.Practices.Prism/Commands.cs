// Stand-in for Prism 5's Microsoft.Practices.Prism.Commands (DelegateCommand, DelegateCommand<T>) and IActiveAware.
using System;
using System.Windows.Input;

namespace Microsoft.Practices.Prism
{
    public interface IActiveAware
    {
        bool IsActive { get; set; }
        event EventHandler IsActiveChanged;
    }
}

namespace Microsoft.Practices.Prism.Commands
{
    public abstract class DelegateCommandBase : ICommand, IActiveAware
    {
        private readonly Action<object> m_executeMethod;
        private readonly Func<object, bool> m_canExecuteMethod;
        private bool m_isActive;

        protected DelegateCommandBase(Action<object> executeMethod, Func<object, bool> canExecuteMethod)
        {
            if (executeMethod == null || canExecuteMethod == null)
                throw new ArgumentNullException("executeMethod", "Neither the executeMethod nor the canExecuteMethod delegates can be null.");
            m_executeMethod = executeMethod;
            m_canExecuteMethod = canExecuteMethod;
        }

        public event EventHandler CanExecuteChanged;

        public event EventHandler IsActiveChanged;

        public bool IsActive
        {
            get { return m_isActive; }
            set
            {
                if (m_isActive == value)
                    return;
                m_isActive = value;
                var handler = IsActiveChanged;
                if (handler != null)
                    handler(this, EventArgs.Empty);
            }
        }

        public void RaiseCanExecuteChanged()
        {
            var handler = CanExecuteChanged;
            if (handler != null)
                handler(this, EventArgs.Empty);
        }

        bool ICommand.CanExecute(object parameter) { return m_canExecuteMethod(parameter); }

        void ICommand.Execute(object parameter) { m_executeMethod(parameter); }

        protected bool CanExecute(object parameter) { return m_canExecuteMethod(parameter); }

        protected void Execute(object parameter) { m_executeMethod(parameter); }
    }

    public class DelegateCommand : DelegateCommandBase
    {
        public DelegateCommand(Action executeMethod)
            : this(executeMethod, () => true)
        {
        }

        public DelegateCommand(Action executeMethod, Func<bool> canExecuteMethod)
            : base(o => executeMethod(), o => canExecuteMethod())
        {
            if (executeMethod == null || canExecuteMethod == null)
                throw new ArgumentNullException("executeMethod", "Neither the executeMethod nor the canExecuteMethod delegates can be null.");
        }

        public void Execute() { Execute(null); }

        public bool CanExecute() { return CanExecute(null); }
    }

    public class DelegateCommand<T> : DelegateCommandBase
    {
        public DelegateCommand(Action<T> executeMethod)
            : this(executeMethod, o => true)
        {
        }

        public DelegateCommand(Action<T> executeMethod, Func<T, bool> canExecuteMethod)
            : base(o => executeMethod((T)o), o => canExecuteMethod((T)o))
        {
            if (executeMethod == null || canExecuteMethod == null)
                throw new ArgumentNullException("executeMethod", "Neither the executeMethod nor the canExecuteMethod delegates can be null.");
        }

        public void Execute(T parameter) { base.Execute(parameter); }

        public bool CanExecute(T parameter) { return base.CanExecute(parameter); }
    }
}
