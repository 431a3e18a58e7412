/*
 * A growable array wrapper: a backing array plus a Count of used slots, whose live prefix can be
 * read as a segment or a copy. Capacity follows the backing length set by Resize. Add grows it
 * only when AutoExpand is on, while AddRange and CopyFrom resize to exactly the size they need.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace LORDATIX.Collections
{

	public class FixedList<T>
	{

		private T[] mArray = Array.Empty<T>();

		public FixedList()
		{
		}

		public FixedList(int aiCapacity)
		{
			Resize(aiCapacity);
		}

		public FixedList(T[] aoSource, bool abOwnsSource)
		{
			if (aoSource != null && aoSource.Length > 0)
			{
				// When owned, the caller's array becomes the backing store itself, so writes
				// through either reference are seen by both; otherwise a copy is taken.
				if (abOwnsSource)
				{
					Capacity = aoSource.Length;
					mArray = aoSource;
				}
				else
				{
					Resize(aoSource.Length);
					aoSource.CopyTo(mArray, 0);
				}
				Count = mArray.Length;
			}
		}

		public FixedList(ICollection<T> aoSource)
		{
			if (aoSource != null && aoSource.Count > 0)
			{
				Resize(aoSource.Count);
				aoSource.CopyTo(mArray, 0);
				Count = mArray.Length;
			}
		}

		public void AddRange(ICollection<T> aoSource)
		{
			if (aoSource != null && aoSource.Count > 0)
			{
				var minCapacity = Count + aoSource.Count;
				if (minCapacity > Capacity)
				{
					Resize(minCapacity);
				}
				aoSource.CopyTo(mArray, Count);
				Count = minCapacity;
			}
		}

		public void Add(T Value)
		{
			if (Count == mArray.Length)
			{
				if (AutoExpand)
				{
					// Grows by about 20 percent and by at least one slot: capacity 0 becomes 1, 2
					// becomes 3, and 10 becomes 12.
					Resize(Math.Max(Convert.ToInt32(Capacity * 1.2), Capacity + 1));
				}
				else
				{
					throw new System.InvalidOperationException("List is full. Call Resize or set AutoExpand to True.");
				}
			}

			mArray[Count] = Value;
			Count += 1;
		}

		public void Sort()
		{
			Array.Sort(mArray, 0, Count);
		}

		public void UnsafeAdd(T Value)
		{
			mArray[Count] = Value;
			Count += 1;
		}

		public int Capacity { get; private set; }

		public int Count { get; private set; }

		public void Resize(int aiCapacity)
		{
			Array.Resize(ref mArray, aiCapacity);

			// Shrinking below Count drops the trailing elements from the list.
			if (Count > aiCapacity)
			{
				Count = aiCapacity;
			}
			Capacity = aiCapacity;
		}

		/// <summary>
		/// Returns the whole backing array, including unused slots past Count.
		/// </summary>
		public T[] SourceArray
		{
			get
			{
				return mArray;
			}
		}

		public bool AutoExpand { get; set; }

		public void Clear()
		{
			Count = 0;
			Array.Clear(mArray, 0, mArray.Length);
		}

		public ArraySegment<T> AsSegment()
		{
			return new ArraySegment<T>(mArray, 0, Count);
		}

		public T[] ToArray()
		{
			T[] ret;
			if (Count > 0)
			{
				ret = new T[Count];
				Array.Copy(mArray, ret, Count);
			}
			else
			{
				ret = Array.Empty<T>();
			}

			return ret;
		}

		public void CopyFrom(Stream aoSource, int aiByteCount, int aiElementCount)
		{
			if (aiElementCount > Capacity)
			{
				Resize(aiElementCount);
			}

			Arrays.CopyFrom(aoSource, aiByteCount, mArray, 0);

			Count = aiElementCount;
		}

		/// <summary>
		/// Only ever lowers Count: a larger size is ignored, a negative one empties the list, and
		/// the backing array keeps its length.
		/// </summary>
		public void Truncate(int aiNewSize)
		{
			if (aiNewSize < 0)
			{
				Count = 0;
			}
			else
			{
				if (aiNewSize < Count)
				{
					Count = aiNewSize;
				}
			}
		}
	}

}
