/*
 * Supplies an HttpClient through ApiClient, and implementers must also be disposable.
 */
using System;
using System.Net.Http;

namespace RalteDex.Maps
{
	public interface IHttpService : IDisposable
	{
		HttpClient	ApiClient{ get; }
	}
}
