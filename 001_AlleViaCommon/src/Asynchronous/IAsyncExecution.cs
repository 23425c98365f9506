using System;

namespace AlleVia.Common.Asynchronous
{
	/// <summary>
	/// A job that runs asynchronously: Begin starts it and calls back when it is done; End gives its result or throws its error.
	/// </summary>
	public interface IAsyncExecution
	{
		IAsyncResult Begin(AsyncCallback callback, object state);

		object End(IAsyncResult asyncResult);
	}

	/// <summary>
	/// An asynchronous job with a typed result.
	/// </summary>
	public interface IAsyncExecution<TResult> : IAsyncExecution
	{
	}
}
