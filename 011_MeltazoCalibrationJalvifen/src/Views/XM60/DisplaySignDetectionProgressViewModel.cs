namespace Meltazo.Calibration.Jalvifen.Views.XM60
{
    using System;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Windows;
    using System.Threading;
    using System.Windows.Input;
    using System.Threading.Tasks;
    using Meltazo.Calibration.Jalvifen.Models.XM60;
    using Meltazo.Calibration.Jalvifen.Properties;
    using Meltazo.Calibration.Jalvifen.Infrastructure;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Meltazo.Calibration.Jalvifen.Services;
    using Meltazo.Calibration.Jalvifen.Views.Commands;
    using System.Windows.Media.Media3D;

    /// <summary>
    /// Drives the sign detection progress window and the accept step that resolves the pending
    /// orientation task.
    /// </summary>
    public class DisplaySignDetectionProgressViewModel : ViewModelBase, IDisplaySignDetectionProgressViewModel
    {
        private SignDetectionProgressView m_view;
        private SynchronizationContext m_context;
        private IEventAggregator m_eventAggregator;
        private IInteractionService m_interactionService;
        private TaskCompletionSource<OrientationRecord> m_tcs;
        private OrientationRecord m_orientationRecord;
        private bool m_invertXAxis;
        private bool m_invertYAxis;
        private bool m_invertZAxis;
        private StartTestCommand m_startTestCommand;
        private ConfirmationAxis m_toConfirm;

        public DisplaySignDetectionProgressViewModel(IEventAggregator eventAggregator, IInteractionService interactionService, StartTestCommand startTestCommand)
        {
            Guard.ArgumentNotNull(interactionService);

            Initialize();

            m_startTestCommand = startTestCommand;
            m_eventAggregator = eventAggregator;
            m_interactionService = interactionService;
            this.Instructions = new ObservableCollection<Instruction>();
            // Without a UI context, posts run on the thread pool, so view and collection updates
            // may leave the UI thread.
            m_context = SynchronizationContext.Current ?? new SynchronizationContext();

            SkipStepCommand = new StrongRefDelegateCommand(() => this.HandleSkipStep(), () => { return this.CanSkipOrFlipStep(); });
            FlipStepCommand = new StrongRefDelegateCommand(() => this.HandleFlipStep(), () => { return this.CanSkipOrFlipStep(); });
            AcceptOrientationCommand = new StrongRefDelegateCommand(() => this.HandleAccept(), () => { return this.CanAccept(); });
            RotateUnlockedAxesCommand = new StrongRefDelegateCommand(() => this.HandleRotateUnlockedAxes(), () => { return this.CanRotateUnlockedAxes(); });
        }

        /// <summary>
        /// ConfirmationAxis is treated as flags; rotation is allowed only when two or more axes are
        /// still unconfirmed.
        /// </summary>
        private bool CanRotateUnlockedAxes()
        {
            // If there are axes to confirm but not X, Y or Z, then we can rotate
            return ToConfirm != ConfirmationAxis.None &&
                ToConfirm != ConfirmationAxis.X && 
                ToConfirm != ConfirmationAxis.Y && 
                ToConfirm != ConfirmationAxis.Z;
        }

        private void HandleRotateUnlockedAxes()
        {
            // A 90 degree turn about Z maps X to Y and Y to minus X, for example (1,0,0) becomes
            // (0,1,0); four presses return to the start.
            RotateTransform3D rtZ = new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(0,0,1), 90.0));

            m_orientationRecord.X = rtZ.Transform(m_orientationRecord.X);
            m_orientationRecord.Y = rtZ.Transform(m_orientationRecord.Y);
            m_orientationRecord.Z = rtZ.Transform(m_orientationRecord.Z);

            // Ask for 3D model to update
            RaiseOrientationChanged();
        }

        public void Initialize()
        {
            ToConfirm = ConfirmationAxis.None;
            m_invertXAxis = false;
            m_invertYAxis = false;
            m_invertZAxis = false;
  
            OrientationRecord = OrientationRecord.DefaultZOrientation;
        }

        public ICommand RotateUnlockedAxesCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Rows hold the X, Y and Z axis vectors with no translation, so the 3D view can use the
        /// record as a pure rotation.
        /// </summary>
        public Matrix3D OrientationRecordMatrix
        {
            get
            {
                Matrix3D matrix = new Matrix3D();

                matrix.M11 = m_orientationRecord.X.X;
                matrix.M12 = m_orientationRecord.X.Y;
                matrix.M13 = m_orientationRecord.X.Z;
                matrix.M14 = 0.0;
                matrix.M21 = m_orientationRecord.Y.X;
                matrix.M22 = m_orientationRecord.Y.Y;
                matrix.M23 = m_orientationRecord.Y.Z;
                matrix.M24 = 0.0;
                matrix.M31 = m_orientationRecord.Z.X;
                matrix.M32 = m_orientationRecord.Z.Y;
                matrix.M33 = m_orientationRecord.Z.Z;
                matrix.M34 = 0.0;
                matrix.OffsetX = 0.0;
                matrix.OffsetY = 0.0;
                matrix.OffsetZ = 0.0;
                matrix.M44 = 1.0;

                return matrix;
            }
        }

        private OrientationRecord OrientationRecord
        {
            set
            {
                m_orientationRecord = value;
                RaiseOrientationChanged();
            }
        }

        private ConfirmationAxis ToConfirm
        {
            get 
            {
                return m_toConfirm;
            }
            set
            {
                m_toConfirm = value;
                RaisePropertyChanged("ToConfirm");
                RaisePropertyChanged("IsXDetermined");
                RaisePropertyChanged("IsYDetermined");
                RaisePropertyChanged("IsZDetermined");
            }
        }

        public bool IsXDetermined
        {
            get
            {
                // An axis counts as determined when its flag bit is clear in ToConfirm.
                return
                    (ToConfirm & ConfirmationAxis.X) == ConfirmationAxis.None;
            } 
        }

        public bool IsYDetermined
        {
            get
            {
                return
                    (ToConfirm & ConfirmationAxis.Y) == ConfirmationAxis.None;
            } 
        }

        public bool IsZDetermined
        {
            get
            {
                return
                    (ToConfirm & ConfirmationAxis.Z) == ConfirmationAxis.None;
            } 
        }

        public bool InvertXAxis
        {
            get
            {
                return m_invertXAxis;
            }

            set
            {
                // Each real change negates the stored vector, so toggling twice restores it;
                // setting the same value leaves the record alone.
                if (m_invertXAxis != value)
                {
                    m_invertXAxis = value;

                    m_orientationRecord.X = new Vector3D(
                        m_orientationRecord.X.X * -1.0,
                        m_orientationRecord.X.Y * -1.0,
                        m_orientationRecord.X.Z * -1.0);

                    RaisePropertyChanged("InvertXAxis");
                    RaiseOrientationChanged();
                }
            }
        }

        public bool InvertYAxis
        {
            get
            {
                return m_invertYAxis;
            }

            set
            {
                if (m_invertYAxis != value)
                {
                    m_invertYAxis = value;

                    m_orientationRecord.Y = new Vector3D(
                        m_orientationRecord.Y.X * -1.0,
                        m_orientationRecord.Y.Y * -1.0,
                        m_orientationRecord.Y.Z * -1.0);

                    RaisePropertyChanged("InvertYAxis");
                    RaiseOrientationChanged();
                }
            }
        }

        public bool InvertZAxis
        {
            get
            {
                return m_invertZAxis;
            }

            set
            {
                if (m_invertZAxis != value)
                {
                    m_invertZAxis = value;

                    m_orientationRecord.Z = new Vector3D(
                        m_orientationRecord.Z.X * -1.0,
                        m_orientationRecord.Z.Y * -1.0,
                        m_orientationRecord.Z.Z * -1.0);

                    RaisePropertyChanged("InvertZAxis");
                    RaiseOrientationChanged();
                }
            }
        }

        private bool CanSkipOrFlipStep()
        {
            // Only the newest outward step still waiting to run can be skipped or flipped; rewinds
            // and finished steps cannot.
            return (Instructions.Count > 0 && Instructions.Last().IsOutwardMove && Instructions.Last().Complete == SignDetectionState.NotRun);
        }

        private void RaiseOrientationChanged()
        {
            RaisePropertyChanged("Orientation");
            RaisePropertyChanged("OrientationRecord");
            RaisePropertyChanged("OrientationRecordMatrix");
        }

        // Used to control hit visibility of prompt for manual orientation
        public bool DisplaySelectSignDetectionPrompt
        {
            get
            {
                return CanAccept();
            }
        }

        private bool CanAccept()
        {
            // True only while a confirmation request is waiting for the operator and has not been
            // accepted or cancelled.
            return m_tcs != null && !m_tcs.Task.IsCompleted;
        }

        private void HandleAccept() 
        {
            // TrySetResult ignores a second accept or one arriving after cancellation.
            m_tcs.TrySetResult(m_orientationRecord);
        }

        private void HandleSkipStep()
        {
            // The event is published before the step is marked so listeners act on the step that
            // is still current.
            m_eventAggregator.GetEvent<SkipXM60SignDetectionStep>().Publish(EventArgs.Empty);
            Instructions.Last().Complete = SignDetectionState.Skipped;
        }

        private void HandleFlipStep()
        {
            m_eventAggregator.GetEvent<FlipXM60SignDetectionStep>().Publish(EventArgs.Empty);
            Instructions.Last().Flip();
        }

        public ICommand SkipStepCommand
        {
            get;
            private set;
        }

        public ICommand FlipStepCommand
        {
            get;
            private set;
        }

        public ICommand AcceptOrientationCommand
        {
            get;
            private set;
        }

        public ICommand StopCommand 
        { 
            get 
            { 
                return m_startTestCommand.CancelCommand; 
            } 
        }

        private void EnsureViewCreated()
        {
            if (m_view != null)
            {
                return;
            }

            // Without a WPF application there is no main window to own the view, so no window is
            // shown.
            if(null == Application.Current)
            {
                //This check is for white box testing.
                return;
            }

            // Clearing the list and ToConfirm happens inside the post, so a new window opens with
            // no steps from an earlier run.
            m_context.Post(x =>
                {
                    this.Instructions.Clear();
                    this.ToConfirm = ConfirmationAxis.None;
                    this.m_view = new SignDetectionProgressView(this);
                    this.m_view.Owner = Application.Current.MainWindow;
                    this.m_view.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                    this.m_view.Show();
                }, null);
        }

        public void RequestAxisMove(string axis, DirectionSense direction)
        {
            EnsureViewCreated();
            // The previous step is marked finished before the next one is queued, so at most the
            // last step is pending.
            CompleteCurrentInstruction();
            AddInstruction(axis, direction, true);
            RefreshButtons();
        }

        private void RefreshButtons()
        {
            (this.SkipStepCommand as StrongRefDelegateCommand).RaiseCanExecuteChanged();
            (this.FlipStepCommand as StrongRefDelegateCommand).RaiseCanExecuteChanged();
            (this.AcceptOrientationCommand as StrongRefDelegateCommand).RaiseCanExecuteChanged();
        }

        public void RequestAxisRewind(string axis, DirectionSense direction)
        {
            // Rewinds do not create the view, so they appear only in a window already opened by an
            // outward move.
            CompleteCurrentInstruction();
            AddInstruction(axis, direction, false);
            RefreshButtons();
        }

        public void NotifyComplete()
        {
            m_context.Post(x =>
            {
                if (m_view != null)
                {
                    m_view.Close();
                    m_view = null;
                }
            }, null);
        }

        private void CompleteCurrentInstruction()
        {
            if (this.Instructions.Count > 0 && this.Instructions.Last().Complete == SignDetectionState.NotRun)
            {
                this.Instructions.Last().Complete = SignDetectionState.Complete;
            }
        }

        /// <summary>
        /// Posted to the UI context because the ObservableCollection is bound to the window's
        /// table.
        /// </summary>
        private void AddInstruction(string text, DirectionSense direction, bool isOutwardMove)
        {
            m_context.Post(x =>
                {                    
                    Instructions.Add(new Instruction(direction == DirectionSense.Positive, isOutwardMove) { Text = text, Complete = SignDetectionState.NotRun } ); 
                }, null);
        }

        public ObservableCollection<Instruction> Instructions { get; private set; }

        public Task<OrientationRecord> ConfirmXM60Orientation(ConfirmationAxis toConfirm, OrientationRecord orientationRecord, CancellationToken token)
        {
            Guard.ArgumentNotNull(orientationRecord, "orientationRecord");
            Guard.ArgumentNotNull(token, "token");

            // A fresh completion source per request; accept and cancel act only on the latest one.
            m_tcs = new TaskCompletionSource<OrientationRecord>();

            OrientationRecord = orientationRecord;

            // Cancellation ends the pending task as cancelled unless the operator has already
            // accepted.
            token.Register(() => m_tcs.TrySetCanceled());
            // Fields are reset directly so the setters do not negate the newly supplied record.
            m_invertXAxis = false;
            m_invertYAxis = false;
            m_invertZAxis = false;
            ToConfirm = toConfirm;

            m_context.Post(x =>
                {
                    CompleteCurrentInstruction();                    
                }, null);

            RefreshButtons();
            this.RaisePropertyChanged("Orientation");
            this.RaisePropertyChanged("DisplaySelectSignDetectionPrompt");
            return m_tcs.Task;
        }

        public bool ConfirmAxisUnderTestChange(string detectedAxis, string selectedAxis)
        {
            bool res = false;

            // Send blocks the caller until the operator answers, so the result is known before
            // returning.
            m_context.Send(x =>
            {
                string dialogText = string.Format(System.Globalization.CultureInfo.CurrentCulture, Resources.Format_DetectedAxisWarning, detectedAxis, selectedAxis);
                MessageBoxResult selection = m_interactionService.ShowMessageBox(dialogText, Resources.Title_Warning, MessageBoxButton.YesNo, MessageBoxImage.Exclamation);
                res = (selection == MessageBoxResult.Yes) ? true : false;
            }, null);

            return res;
        }
    }
}
