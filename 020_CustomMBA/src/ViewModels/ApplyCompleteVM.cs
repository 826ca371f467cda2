/*
 * Builds the view model for the final installer screen once the bootstrapper reports that applying
 * a package has finished. The constructor reads the action held by the InstallerModel and the
 * completion event arguments. From them it sets the title text, whether the launch option is
 * shown, and whether the launch flag starts on. When ExitCommand runs, HandleExit raises
 * ExitInitiated with an ApplyCompletedEventArgs carrying the current launch flag, and a subscriber
 * then decides whether to start the application before closing.
 */
using System;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using Microsoft.Practices.Prism.Commands;
using System.Windows.Input;
using Microsoft.Practices.Prism.ViewModel;
using CustomMBA.Model;
using CustomMBA.Properties;

namespace CustomMBA.ViewModels
{
  public class ApplyCompleteVM : NotificationObject
  {
    #region Private Fields

    #region Members

    private InstallerModel m_model;
    private string m_title;
    private int m_progress;
    private bool m_launchApplication;
    private string m_showAppLaunch = "Hidden";
    #endregion

    #endregion

    #region Construction

    public ApplyCompleteVM(InstallerModel model, ApplyCompleteEventArgs e)
    {
      m_model = model;
      ExitCommand = new DelegateCommand(HandleExit);
      // Only Install, Repair and Uninstall are handled; any other LaunchAction leaves Title null
      // and the launch option hidden.
      switch (model.Action)
      {
        case LaunchAction.Install:
          // Install is the only branch that turns the launch flag on, so after a repair or
          // uninstall the exit event reports false unless LaunchAppCommand is set from the view.
          m_launchApplication = true;
          IsInstalling = true;
          Title = Resources.LblInstallation + " " + GetActionStatus(e);
          ShowAppLaunch = "Visible";
          RaisePropertyChanged(() => ShowAppLaunch);
          break;

        case LaunchAction.Repair:
          Title = Resources.LblReapiring + " " + GetActionStatus(e); 
          ShowAppLaunch = "Visible";
          RaisePropertyChanged(() => ShowAppLaunch);
          break;

        case LaunchAction.Uninstall:
          Title = Resources.LblUninstallation  + " " + GetActionStatus(e);
          break;
      }
    }
    #endregion

    #region Property

    public bool IsInstalling { get; private set; }

    public string ShowAppLaunch
    {
        get { return m_showAppLaunch; }
        set
        {
            if (value != m_showAppLaunch)
            {
                m_showAppLaunch = value;
                ShowAppLaunch = value;
                RaisePropertyChanged(()=> ShowAppLaunch);
            }
        }
    }
    public string Title
    {
      get { return m_title; }
      set
      {
        m_title = value;
        RaisePropertyChanged(() => Title);
      }
    }

    public int Progress
    {
      get { return m_progress; }
      set
      {
        m_progress = value;
        RaisePropertyChanged(() => Progress);
      }
    }

    public ICommand ExitCommand { get; private set; }

    public bool LaunchAppCommand
    {
        get { return m_launchApplication; }
        set
        {
            m_launchApplication = value;
            RaisePropertyChanged(()=>LaunchAppCommand);
        }
            
    }
    #endregion

    #region Event Handling

    public event EventHandler<ApplyCompletedEventArgs> ExitInitiated;

    #endregion

    #region Private Methods

    /// <summary>
    /// Cancellation is tested before the HRESULT, so a cancelled run gets the cancelled label
    /// whatever its status code; otherwise a status that Hresult.Succeeded accepts gives the
    /// success label and any other gives the failed label, e.g. a successful Install yields the
    /// installation label, a space, then the success label.
    /// </summary>
    private string GetActionStatus(ApplyCompleteEventArgs e)
    {
      string status = Resources.LblCompleted;

      if (e.Result == Result.Cancel)
      {
        return Resources.LblCancelled;
      }

      if (Hresult.Succeeded(e.Status))
      {
        return Resources.LblSuccessful;
      }

      return Resources.LblFailed;

    }


    private void HandleExit()
    {
      string FolderPath = "";
      if (ExitInitiated != null)
          this.ExitInitiated(this, new ApplyCompletedEventArgs(m_launchApplication, FolderPath));

    }

    #endregion
 }

  #region Application launching handlers

  public class ApplyCompletedEventArgs : EventArgs
  {
      # region Constructor

      public ApplyCompletedEventArgs(bool launch, String path)
      {
          this.LaunchApp = launch;
          this.AppPath = path;
      }

      #endregion

      #region Properties

      public bool LaunchApp { get; private set; }
      public string AppPath { get; private set; }
      #endregion
  }
  #endregion
}
