/*
 * Declares a tracing contract for reporting crashes, caught exceptions, failed assertions, message
 * box outcomes, user actions and method entry and exit. Many members take CallerMemberName or
 * CallerFilePath parameters, so the compiler fills in the calling method's name and source file
 * path when the caller omits them.
 */
using System;
using System.Runtime.CompilerServices;

namespace AlleVia.Common.UserInterfaces.Controls
{
	public interface ITrace
	{
        void Crash(Exception Ex);
        void MessageBoxError(string Text, string Result);
        void MessageBoxWarning(string Text, string Result);
        void Function(string NS, string ID, string Default, params object[] Args);
        void MessageBoxInfo(string Text, string Result);
        void MessageBoxQuestion(string Text, string Result);
        void AssertFail(string Text, Exception Ex);

        /// <summary>
        /// Callers normally pass only Parameters. Passing MethodName or FNFull explicitly replaces
        /// the values the compiler would insert.
        /// </summary>
        void MethodStartDetailed(string Parameters = null, [CallerMemberName] string MethodName = null, [CallerFilePath] string FNFull = null);
        void MethodExitDetailed(string Return = null, [CallerMemberName] string MethodName = null, [CallerFilePath] string FNFull = null);

        void MethodStartVerbose(string Parameters = null, [CallerMemberName] string MethodName = null, [CallerFilePath] string FNFull = null);
        void MethodExitVerbose(string Return = null, [CallerMemberName] string MethodName = null, [CallerFilePath] string FNFull = null);

        void Trace(string Text, [CallerMemberName] string MethodName = null, [CallerFilePath] string FNFull = null);

        /// <summary>
        /// Only the file path is captured here, not the calling member's name.
        /// </summary>
        void UserAction(string Text, [CallerFilePath] string FNFull = null);

        void Catch(Exception Ex);

        void Event3rdPartyVerbose(string Details = null, [CallerMemberName] string MethodName = null);

        /// <summary>
        /// Because TraceEventSeverity is a flags enum, Severity may hold a combination such as
        /// Error | Warning.
        /// </summary>
        void Other(TraceEventSeverity Severity, Exception Detail, string NS, string ID, string Default, params object[] Args);
	}
}
