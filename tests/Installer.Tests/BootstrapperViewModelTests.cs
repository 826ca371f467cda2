/*
 * Drives the installer's view models directly, building the engine's event arguments in the test
 * instead of running the engine. The tests cover the completion page's title and launch option,
 * how the exit event carries the launch choice, and the progress page's cancel command. The
 * language tests rewrite SupportedCultures.xml beside the assembly and change the thread cultures,
 * and they restore both afterwards.
 */
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using Xunit;

// The bootstrapper application and its WPF views do not load under Mono; these tests drive the
// view models with the engine's own event data (BootstrapperCore's event args).
public class BootstrapperViewModelTests
{
    /// <summary>
    /// These hex literals exceed int.MaxValue, so unchecked is needed to turn them into the
    /// negative int statuses that the event args take.
    /// </summary>
    private const int InstallFailed = unchecked((int)0x80070643);
    private const int UserExit = unchecked((int)0x80070642);

    /// <summary>
    /// In the last row the status is 0 but the result is Cancel, and the page still reads
    /// "Cancelled" with launch hidden; the result, not the status alone, decides those rows.
    /// </summary>
    [Theory]
    [InlineData(LaunchAction.Install, 0, Result.Ok, "Installation Successful", "Visible")]
    [InlineData(LaunchAction.Repair, InstallFailed, Result.Ok, "Repairing Failed", "Visible")]
    [InlineData(LaunchAction.Uninstall, UserExit, Result.Cancel, "Uninstallation Cancelled", "Hidden")]
    [InlineData(LaunchAction.Uninstall, 0, Result.Cancel, "Uninstallation Cancelled", "Hidden")]
    public void CompletionPageReportsTheApplyOutcome(LaunchAction action, int status, Result result, string title, string launch)
    {
        var e = new ApplyCompleteEventArgs(status, ApplyRestart.None) { Result = result };
        var vm = new ApplyCompleteVM(new InstallerModel { Action = action }, e);
        Assert.Equal(title, vm.Title);
        Assert.Equal(launch, vm.ShowAppLaunch);
    }

    [Fact]
    public void ExitFromCompletionPagePassesTheLaunchChoice()
    {
        var vm = new ApplyCompleteVM(new InstallerModel { Action = LaunchAction.Install }, new ApplyCompleteEventArgs(0, ApplyRestart.None));
        var launches = new List<bool>();
        vm.ExitInitiated += (s, e) => launches.Add(e.LaunchApp);
        // The first exit uses the page's default launch choice, which the expected list shows as
        // true.
        vm.ExitCommand.Execute(null);
        vm.LaunchAppCommand = false;
        vm.ExitCommand.Execute(null);
        Assert.Equal(new[] { true, false }, launches);
    }

    [Fact]
    public void ProgressPageTracksProgressAndDisablesCancelOnceCancelled()
    {
        var vm = new ProgressWindowVM(new InstallerModel { Action = LaunchAction.Install });
        var changed = new List<string>();
        vm.PropertyChanged += (s, e) => changed.Add(e.PropertyName);
        int raised = 0;
        vm.CancelCommand.CanExecuteChanged += (s, e) => raised++;

        // Only "Progress" may be raised; the IsInstalling check right after relies on the Install
        // action, not on the progress value.
        vm.Progress = 70;
        Assert.True(vm.IsInstalling);
        Assert.Equal(new[] { "Progress" }, changed);
        Assert.True(vm.CancelCommand.CanExecute(null));
        // Cancelling must make CanExecute false and raise CanExecuteChanged exactly once.
        vm.IsCanceled = true;
        Assert.False(vm.CancelCommand.CanExecute(null));
        Assert.Equal(1, raised);
        Assert.False(new ProgressWindowVM(new InstallerModel { Action = LaunchAction.Uninstall }).IsInstalling);
    }

    /// <summary>
    /// fr-CA falls back to its neutral "fr" and de-DE to "de", while an unlisted it-IT gives "en".
    /// With an entry that is not a culture name in the list, even de-DE gives "en".
    /// </summary>
    [Theory]
    [InlineData("de:German, fr", "fr-CA", "fr")]
    [InlineData("de:German, fr", "de-DE", "de")]
    [InlineData("de:German, fr", "it-IT", "en")]
    [InlineData("de, xx-notaculture", "de-DE", "en")]
    public void InstallerLanguageFallsBackToEnglish(string languages, string culture, string expected)
    {
        string file = Path.Combine(Path.GetDirectoryName(typeof(InstallerCulture).Assembly.Location), "SupportedCultures.xml");
        string shipped = File.ReadAllText(file);
        CultureInfo current = Thread.CurrentThread.CurrentCulture, currentUI = Thread.CurrentThread.CurrentUICulture;
        try
        {
            // The test edits the file in the build output, so the finally block must restore it
            // and both cultures, or later tests would see the altered list.
            File.WriteAllText(file, shipped.Replace("en:English", languages));
            Thread.CurrentThread.CurrentCulture = new CultureInfo(culture);
            InstallerCulture.SetInstallerCulture();
            Assert.Equal(expected, Thread.CurrentThread.CurrentUICulture.Name);
        }
        finally
        {
            File.WriteAllText(file, shipped);
            Thread.CurrentThread.CurrentCulture = current;
            Thread.CurrentThread.CurrentUICulture = currentUI;
        }
    }
}
