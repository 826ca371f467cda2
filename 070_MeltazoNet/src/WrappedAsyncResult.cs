/*
 * Pairs a caller's callback and state with an operation-specific object and the inner IAsyncResult
 * of an underlying Begin call, so that the matching End method can reach both. Completion queries
 * forward to the inner result, which is recorded through EnsureInitialized. Both the Begin method
 * and the completion callback call it, since either may run first.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace Meltazo.Net
{
	internal class WrappedAsyncResult : IAsyncResult
	{
		private object m_localState;
		private AsyncCallback m_userCallback;
		private object m_userState;
		private IAsyncResult m_result;

		/// <summary>
		/// 
		/// </summary>
		/// <param name="localState"></param>
		/// <param name="userCallback"></param>
		/// <param name="userState"></param>
		public WrappedAsyncResult(object localState, AsyncCallback userCallback,
			object userState)
		{
			m_localState = localState;
			m_userCallback = userCallback;
			m_userState = userState;
		}

		/// <summary>
		/// 
		/// </summary>
		public AsyncCallback UserCallback
		{
			get
			{
				return m_userCallback;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public object LocalState
		{
			get
			{
				return m_localState;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public IAsyncResult InternalAsyncResult
		{
			get
			{
				return m_result;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="value"></param>
		public void EnsureInitialized(IAsyncResult value)
		{
			// Stores the inner result only on the first call. A repeat call with the same result
			// does nothing, and a different result throws.
			IAsyncResult origValue = Interlocked.CompareExchange(ref m_result, value, null);


			if (!ReferenceEquals(origValue, null) && !ReferenceEquals(value, origValue))
				throw new InvalidOperationException();
		}

		/// <summary>
		/// 
		/// </summary>
		public virtual object AsyncState
		{
			get
			{
				return m_userState;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public virtual WaitHandle AsyncWaitHandle
		{
			get
			{
				// Requires EnsureInitialized to have run first, because until then m_result is
				// null.
				return m_result.AsyncWaitHandle;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public virtual bool CompletedSynchronously
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_result.CompletedSynchronously;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public virtual bool IsCompleted
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_result.IsCompleted;
			}
		}
	}
}
