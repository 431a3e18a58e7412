using System;
using System.Collections;
using System.Collections.Generic;

namespace LORDATIX.Collections
{

	/// <summary>
	/// Acts as its own enumerator because GetEnumerator returns this, reset, so a second pass
	/// starts over, but two loops running at once share one position.
	/// </summary>
	public sealed class CollectionReverseEnumerator<T> : IEnumerable<T>, IEnumerator<T>
	{

		public CollectionReverseEnumerator(IList<T> aoList)
		{
			Source = aoList;
			Position = Source.Count;
		}

		#region Implementing the IEnumerator interface

		private int Position { get; set; }

		private IList<T> Source { get; }

		public T Current
		{
			get
			{
				try
				{
					return Source[Position];
				}
				catch (Exception ex) when (ex is IndexOutOfRangeException || ex is ArgumentOutOfRangeException)
				{
					throw new InvalidOperationException();
				}
			}
		}

		object IEnumerator.Current
		{
			get
			{
				try
				{
					return Source[Position];
				}
				catch (Exception ex) when (ex is IndexOutOfRangeException || ex is ArgumentOutOfRangeException)
				{
					throw new InvalidOperationException();
				}
			}
		}

		public void Dispose()
		{
		}

		public IEnumerator<T> GetEnumerator()
		{
			Reset();
			return this;
		}

		/// <summary>
		/// Position starts at Count, so the first MoveNext lands on the last element and an empty
		/// list gives false at once.
		/// </summary>
		public bool MoveNext()
		{
			Position -= 1;
			return Position > -1;
		}

		public void Reset()
		{
			Position = Source.Count;
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			Reset();
			return this;
		}

		#endregion

	}

}
