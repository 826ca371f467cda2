/*
 * Contract for a device that runs an acquisition. The caller starts it with parameters, may
 * trigger or cancel it, and reads the samples back, while events report the pre-trigger capture,
 * the trigger, progress and completion.
 */
using System;
using System.Collections.Generic;

namespace Meltazo.IO.Acquisition
{
	public interface IAcquisitionProvider
	{
		void StartAcquisition(AcquisitionParams parameters);

		void TriggerAcquisition();

		void CancelAcquisition();

		/// <summary>
		/// Copies up to count samples from acquisitionOffset into buffer at bufferOffset and
		/// returns an int.
		/// </summary>
		int ReadAcquisition(double[] buffer, int bufferOffset, int acquisitionOffset, int count);

		AcquisitionInfo AcquisitionInfo { get; }

		IList<double> Acquisition { get; }

		double MaxSamplingRate { get; }

		bool IsBusy { get; }

		event EventHandler AcquisitionPreTriggerAcquired;

		event EventHandler AcquisitionTriggered;

		event EventHandler AcquisitionCompleted;

		event EventHandler<AcquisitionProgressEventArgs> AcquisitionProgressChanged;
	}
}
