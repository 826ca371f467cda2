/*
 * Carries the exit choice from ApplyCompleteVM's ExitCommand to ExitInitiated subscribers: whether
 * to launch the application, and a path.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    public class ApplyCompletedEventArgs : EventArgs
    {
        public ApplyCompletedEventArgs(bool launch, string path)
        {
            this.LaunchApp = launch;
            this.AppPath = path;
        }

        public string AppPath { get; private set; }

        public bool LaunchApp { get; private set; }
    }
}
