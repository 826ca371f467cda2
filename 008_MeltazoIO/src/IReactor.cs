/*
 * Contract for an event loop that runs callbacks when wait handles are signaled, with optional
 * thread name and priority.
 */
using System.Threading;

namespace Meltazo.IO
{
	public interface IReactor
	{
		#region Methods

		void AddHandler(WaitHandle handle, SendOrPostCallback callback, object state);

		void RemoveHandler(WaitHandle handle);

		void RunEventLoop();

		void RunEventLoop(string name);

		void RunEventLoop(string name, ThreadPriority priority);

		#endregion

		#region Properties

		SynchronizationContext SynchronizationContext { get; }

		#endregion
	}
}
