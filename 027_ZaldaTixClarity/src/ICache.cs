/*
 * Contract for a disposable cache whose items are keyed by file name and a UTC timestamp.
 */
using System;
using System.IO;

namespace ZaldaTix.Clarity
{
    public interface ICache : IDisposable
    {
        byte[] GetItem(string filename, DateTime timestampUtc);
        Stream CreateItem(string filename, DateTime timestampUtc);
    }
}
