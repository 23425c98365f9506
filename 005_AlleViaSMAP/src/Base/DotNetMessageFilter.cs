using System;
using System.Runtime.InteropServices;

namespace AlleVia.SMAP.Base.DotNetMessageFilter
{
	/// <summary>
	/// COM message filter of this thread: a call the CAD program rejects because it is busy is
	/// retried instead of failing.
	/// </summary>
	public class MessageFilter : IOleMessageFilter
	{
		/// <summary>
		/// Only Windows has COM's message filters; elsewhere there is nothing to register.
		/// </summary>
		public static void Register()
		{
			IOleMessageFilter oldFilter;
			if (Environment.OSVersion.Platform == PlatformID.Win32NT)
				CoRegisterMessageFilter(new MessageFilter(), out oldFilter);
		}

		public static void Revoke()
		{
			IOleMessageFilter oldFilter;
			if (Environment.OSVersion.Platform == PlatformID.Win32NT)
				CoRegisterMessageFilter(null, out oldFilter);
		}

		int IOleMessageFilter.HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo)
		{
			return 0; // SERVERCALL_ISHANDLED
		}

		int IOleMessageFilter.RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType)
		{
			// SERVERCALL_RETRYLATER: retry at once; any other rejection cancels the call.
			return dwRejectType == 2 ? 99 : -1;
		}

		int IOleMessageFilter.MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType)
		{
			return 2; // PENDINGMSG_WAITDEFPROCESS
		}

		[DllImport("Ole32.dll")]
		private static extern int CoRegisterMessageFilter(IOleMessageFilter newFilter, out IOleMessageFilter oldFilter);
	}

	[ComImport, Guid("00000016-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleMessageFilter
	{
		[PreserveSig]
		int HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo);

		[PreserveSig]
		int RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType);

		[PreserveSig]
		int MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType);
	}
}
