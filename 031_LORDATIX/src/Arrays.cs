/*
 * Static helpers for one-dimensional numeric arrays. They cover element-wise scalar addition and
 * multiplication, averages, sample standard deviation, minimum and maximum search returning both
 * index and value through ArrayExtreme, linear rescaling, peak finding, searches in sorted arrays,
 * text dumps to files, and raw binary copies between arrays and streams. Normalize builds on
 * Minimum, Maximum, AddScalar and MultiplyByScalar, applying a shift, a scale and a second shift
 * to one output array in that order. Many methods report failure through a bool result, an empty
 * array or an index of -1 rather than by throwing. The class has no fields, so no state is shared
 * between calls.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace LORDATIX
{
	/// <summary>
	/// Pairs the position and the value of a minimum or maximum. The setters are internal, so only
	/// code in this assembly fills them in. A default instance reads Index 0 with the type's
	/// default value.
	/// </summary>
	public struct ArrayExtreme<T>
		where T: IComparable<T>
	{
		public int Index
		{
			get;
			internal set;
		}

		public T Value
		{
			get;
			internal set;
		}

		/// <summary>
		/// Chaining to this() initialises every field first, which lets the struct constructor
		/// assign through the auto-property setters.
		/// </summary>
		public ArrayExtreme(int aiIndex, T aoValue)
			: this()
		{
			Index = aiIndex;
			Value = aoValue;
		}
	}

	public static class Arrays
	{
		#region Methods (55)

		// Public Methods (55) 

		public static bool AddScalar(
			int afValue,
			int[] aSource,
			int[] afTarget
		)
		{
			// Writes aSource[i] + afValue into afTarget and leaves aSource untouched. The two
			// arrays must have equal length; otherwise nothing is written and false is returned.
			// Passing the same array as both arguments adds in place.
			if(
				aSource?.Length == afTarget?.Length
			)
			{
				for(int i = 0; i < aSource.Length; i++)
				{
					afTarget[i] = aSource[i] + afValue;
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// In-place variant: every element gains afValue. A null array returns false, and an empty
		/// one returns true without doing any work.
		/// </summary>
		public static bool AddScalar(int afValue, int[] aArray)
		{
			if(null == aArray)
			{
				return false;
			}
			for(int i = 0;i < aArray.Length;i++)
			{
				aArray[i] += afValue;
			}
			return true;
		}

		public static bool AddScalar(float afValue, float[] afSource, float[] afTarget)
		{
			if(
				afSource?.Length == afTarget?.Length
			)
			{
				for(int i = 0;i < afSource.Length;i++)
				{
					afTarget[i] = afSource[i] + afValue;
				}
				return true;
			}
			return false;
		}

		public static bool AddScalar(float afValue, float[] afArray)
		{
			if(null == afArray)
			{
				return false;
			}
			for(int i = 0;i < afArray.Length;i++)
			{
				afArray[i] += afValue;
			}
			return true;
		}

		/// <summary>
		/// Normalize calls this with -sourceMin to shift the data toward zero, writing into its
		/// fresh output array before scaling.
		/// </summary>
		public static bool AddScalar(double afValue, double[] afSource, double[] afTarget)
		{
			if(
				afSource?.Length == afTarget?.Length
			)
			{
				for(int i = 0;i < afSource.Length;i++)
				{
					afTarget[i] = afSource[i] + afValue;
				}
				return true;
			}
			return false;
		}

		public static bool AddScalar(double afValue, double[] afArray)
		{
			if(null == afArray)
			{
				return false;
			}
			for(int i = 0;i < afArray.Length;i++)
			{
				afArray[i] += afValue;
			}
			return true;
		}

		/// <summary>
		/// Sums in double to limit rounding drift over long float arrays, then narrows the mean to
		/// float. A null or empty array sets 0 and returns false.
		/// </summary>
		public static bool Average(float[] afSource, out float afValue)
		{
			double lfTotal = 0;

			if(afSource?.Length > 0)
			{
				for(int index = 0; index < afSource.Length; index++)
				{
					lfTotal += afSource[index];
				}
				afValue = (float)(lfTotal / afSource.Length);
				return true;
			}
			afValue = 0;
			return false;
		}

		/// <summary>
		/// Reads only the Count elements starting at Offset in the segment's backing array. For
		/// example, Offset 2 and Count 3 over [9,9,1,2,3] average 1, 2 and 3 to 2.
		/// </summary>
		public static bool Average(ArraySegment<float> aSource, out float aAverage)
		{
			if(aSource.Count == 0)
			{
				aAverage = 0;
				return false;
			}
			double lfTotal = 0;
			for(var i = 0; i < aSource.Count; i++)
			{
				lfTotal += aSource.Array[aSource.Offset + i];
			}
			aAverage = (float)(lfTotal / aSource.Count);
			return true;
		}

		public static bool Average(ArraySegment<double> aSource, out double aAverage)
		{
			if(aSource.Count == 0)
			{
				aAverage = 0;
				return false;
			}
			double lfTotal = 0;
			for(var i = 0; i < aSource.Count; i++)
			{
				lfTotal += aSource.Array[aSource.Offset + i];
			}
			aAverage = lfTotal / aSource.Count;
			return true;
		}

		/// <summary>
		/// Accepts any indexable list; a null or empty list gives 0 and false.
		/// </summary>
		public static bool Average(IReadOnlyList<float> aSource, out float aAverage)
		{
			if(aSource?.Count > 0)
			{
				double lfTotal = 0;
				for(var i = 0; i < aSource.Count; i++)
				{
					lfTotal += aSource[i];
				}
				aAverage = (float)(lfTotal / aSource.Count);
				return true;
			}
			aAverage = 0;
			return false;
		}

		/// <summary>
		/// Unlike the out overloads, afValue is left unchanged when the array is null or empty, so
		/// the caller's prior value survives a false result.
		/// </summary>
		public static bool Average(double[] afSource, ref double afValue)
		{
			double lfTotal = 0;

			if(null != afSource && afSource.Length > 0)
			{
				for(int index = 0;index < afSource.Length;index++)
				{
					lfTotal += afSource[index];
				}
				afValue = lfTotal / afSource.Length;
				return true;
			}
			return false;
		}

		public static bool Average(long[] aiSource, ref long aiMean)
		{
			// Accumulates in decimal so that summing many large longs does not overflow long.
			// Convert.ToInt64 then rounds the decimal mean to the nearest integer, with ties going
			// to the even one: [1,2] gives 2 and [2,3] also gives 2. On null or empty input,
			// aiMean is left unchanged.
			decimal liTotal = 0;

			if(aiSource?.Length > 0)
			{
				for(int i = 0; i < aiSource.Length; i++)
				{
					liTotal += aiSource[i];
				}
				aiMean = Convert.ToInt64(liTotal / aiSource.Length);
				return true;
			}
			return false;
		}

		/// <summary>
		/// Compares element by element and returns false on the first length or value mismatch. The
		/// arguments are not null-checked, so a null array throws NullReferenceException.
		/// </summary>
		public static bool Compare(byte[] aoArray1, byte[] aoArray2)
		{
			if(aoArray1.Length != aoArray2.Length)
			{
				return false;
			}
			for(int i = 0; i < aoArray1.Length; i++)
			{
				if(aoArray1[i] != aoArray2[i])
				{
					return false;
				}
			}
			return true;
		}

		public static bool Compare(int[] aoArray1, int[] aoArray2)
		{
			if(aoArray1.Length != aoArray2.Length)
			{
				return false;
			}
			for(int i = 0; i < aoArray1.Length; i++)
			{
				if(aoArray1[i] != aoArray2[i])
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Fills consecutive integers starting at aStartingNumber; for example, (5, 3) gives [5, 6,
		/// 7]. A negative length throws at allocation.
		/// </summary>
		public static int[] CreateSequentialArrayInt32(int aStartingNumber, int aiLength)
		{
			int[] lArray = new int[aiLength];
			for(int i = 0; i < aiLength; i++)
			{
				lArray[i] = aStartingNumber + i;
			}
			return lArray;
		}

		/// <summary>
		/// Returns a new array holding aiLength copies of aoValue; the struct constraint means each
		/// slot holds its own copy.
		/// </summary>
		public static T[] Repeat<T>(int aiLength, T aoValue)
			where T:struct
		{
			T[] laValue = new T[aiLength];
			for(int i = 0;i < aiLength;i++)
			{
				laValue[i] = aoValue;
			}
			return laValue;
		}

		/// <summary>
		/// Returns, in ascending order, the indices of strict local peaks and troughs, where a
		/// value is greater than both neighbours or less than both. The first and last elements are
		/// never reported, and plateaus such as [1,3,3,1] yield nothing. For example, [1,3,2,4]
		/// gives [1,2]. The result grows by one slot per hit through Array.Resize.
		/// </summary>
		public static int[] FindInflectionPoints(float[] afSource)
		{
			int liIndex = -1;
			int[] liValues = Array.Empty<int>();
			for(int i = 1;i < afSource.Length - 1;i++)
			{
				if(afSource[i] > afSource[i - 1] & afSource[i] > afSource[i + 1])
				{
					liIndex++;
					Array.Resize< int>(ref liValues, liIndex + 1);
					liValues[liIndex] = i;
				}
				else if(afSource[i] < afSource[i - 1] & afSource[i] < afSource[i + 1])
				{
					liIndex++;
					Array.Resize<int>(ref liValues, liIndex + 1);
					liValues[liIndex] = i;
				}
			}
			return liValues;
		}

		/// <summary>
		/// The segment runs from aiStartIndex to the end of the array, so a start equal to Length
		/// gives an empty segment.
		/// </summary>
		public static ArraySegment<T> CreateSegment<T>(T[] aoSource, int aiStartIndex)
		{
			return new ArraySegment<T>(aoSource, aiStartIndex, aoSource.Length - aiStartIndex);
		}

		public static ArrayExtreme<T> Minimum<T>(T[] aoSource)
			where T: IComparable<T>
		{
			// GetLowerBound and GetUpperBound give 0 and Length-1 for a single-dimension array, so
			// the whole array is scanned. A null or empty array yields the default struct with
			// Index 0, whereas the ranged overload sets Index -1.
			return aoSource?.Length > 0
					? Minimum(
						aoSource,
						aoSource.GetLowerBound(0),
						aoSource.GetUpperBound(0)
					)
					: default(ArrayExtreme<T>);
		}

		/// <summary>
		/// aiStop is inclusive. Seeding with aoSource[aiStart] and using the strict &gt; test keeps
		/// the earliest index among equal minima; for example, [4,1,1] gives Index 1. The first
		/// pass compares the seed with itself, which never changes the result.
		/// </summary>
		public static ArrayExtreme<T> Minimum<T>(T[] aoSource, int aiStart, int aiStop)
			where T: IComparable<T>
		{
			ArrayExtreme<T> loReturn = new ArrayExtreme<T>();
			if(null != aoSource && aoSource.Length > 0)
			{
				loReturn.Index = aiStart;
				loReturn.Value = aoSource[aiStart];
				for(int i = aiStart; i <= aiStop; i++)
				{
					if(loReturn.Value.CompareTo(aoSource[i]) > 0)
					{
						loReturn.Index = i;
						loReturn.Value = aoSource[i];
					}
				}
			}
			else
			{
				loReturn.Index = -1;
			}
			return loReturn;
		}

		public static ArrayExtreme<float> Minimum(float[] source)
		{
			return source?.Length > 0
					? Minimum(
						source,
						source.GetLowerBound(0),
						source.GetUpperBound(0)
					)
					: default(ArrayExtreme<float>);
		}

		public static ArrayExtreme<float> Minimum(float[] data, int start, int stop)
		{
			ArrayExtreme<float> loReturn = new ArrayExtreme<float>();
			if(null != data && data.Length > 0)
			{
				loReturn.Index = start;
				loReturn.Value = data[start];
				// Comparison starts at start+1 because the seed already holds data[start]. Any
				// comparison with NaN is false, so a NaN element never replaces the seed, and a
				// NaN seed is never replaced.
				for(int i = start + 1;i <= stop;i++)
				{
					if(loReturn.Value > data[i])
					{
						loReturn.Index = i;
						loReturn.Value = data[i];
					}
				}
			}
			else
			{
				loReturn.Index = -1;
			}
			return loReturn;
		}

		public static ArrayExtreme<T> Maximum<T>(T[] aoSource)
			where T: IComparable<T>
		{
			return aoSource?.Length > 0
					? Maximum(
						aoSource,
						aoSource.GetLowerBound(0),
						aoSource.GetUpperBound(0)
					)
					: default(ArrayExtreme<T>);
		}

		/// <summary>
		/// Mirrors the ranged Minimum with a &lt; test, so the first of several equal maxima wins.
		/// </summary>
		public static ArrayExtreme<T> Maximum<T>(T[] aoSource, int aiStart, int aiStop)
			where T: IComparable<T>
		{
			ArrayExtreme<T> loReturn = new ArrayExtreme<T>();
			if(null != aoSource && aoSource.Length > 0)
			{
				loReturn.Index = aiStart;
				loReturn.Value = aoSource[aiStart];
				for(int i = aiStart;i <= aiStop;i++)
				{
					if(loReturn.Value.CompareTo(aoSource[i]) < 0)
					{
						loReturn.Index = i;
						loReturn.Value = aoSource[i];
					}
				}
			}
			else
			{
				loReturn.Index = -1;
			}
			return loReturn;
		}

		public static ArrayExtreme<float> Maximum(float[] source)
		{
			return source?.Length > 0
					? Maximum(
						source,
						source.GetLowerBound(0),
						source.GetUpperBound(0)
					)
					: default(ArrayExtreme<float>);
		}

		public static ArrayExtreme<float> Maximum(float[] data, int start, int stop)
		{
			ArrayExtreme<float> loReturn = new ArrayExtreme<float>();
			if(null != data && data.Length > 0)
			{
				loReturn.Index = start;
				loReturn.Value = data[start];
				for(int i = start + 1;i <= stop;i++)
				{
					if(loReturn.Value < data[i])
					{
						loReturn.Index = i;
						loReturn.Value = data[i];
					}
				}
			}
			else
			{
				loReturn.Index = -1;
			}
			return loReturn;
		}

		/// <summary>
		/// Same equal-length contract as AddScalar: writes afSource[i] * afValue into afTarget, and
		/// returns false without writing anything when the lengths differ.
		/// </summary>
		public static bool MultiplyByScalar(float afValue, float[] afSource, float[] afTarget)
		{
			if(
				afSource?.Length == afTarget?.Length
			)
			{
				for(int i = 0; i < afSource.Length; i++)
				{
					afTarget[i] = afSource[i] * afValue;
				}
				return true;
			}
			return false;
		}

		public static bool MultiplyByScalar(double afValue, double[] afSource, double[] afTarget)
		{
			if(
				afSource?.Length == afTarget?.Length
			)
			{
				for(int i = 0; i < afSource.Length; i++)
				{
					afTarget[i] = afSource[i] * afValue;
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Scales in place. A null array returns false; Normalize relies on the true result for its
		/// non-null output array.
		/// </summary>
		public static bool MultiplyByScalar(float afValue, float[] afArray)
		{
			if(null == afArray)
			{
				return false;
			}
			for(int i = 0; i < afArray.Length; i++)
			{
				afArray[i] *= afValue;
			}
			return true;
		}

		public static bool MultiplyByScalar(double afValue, double[] afArray)
		{
			if(null == afArray)
			{
				return false;
			}
			for(int i = 0; i < afArray.Length; i++)
			{
				afArray[i] *= afValue;
			}
			return true;
		}

		/// <summary>
		/// Takes the source range from the data's own minimum and maximum, so the smallest element
		/// maps to afNormalizedMin and the largest to afNormalizedMax.
		/// </summary>
		public static double[] Normalize(double[] afData, int afNormalizedMin, int afNormalizedMax)
		{
			double lfSourceMin =
				Minimum(afData).Value;
			double lfSourceMax =
				Maximum(afData).Value;
			return Normalize(
				afData,
				lfSourceMin,
				lfSourceMax,
				afNormalizedMin,
				afNormalizedMax
			);
		}

		public static double[] Normalize(double[] afData, double afSourceMin, double afSourceMax, int aiNormalizedMin, int aiNormalizedMax)
		{
			double[] lfReturn = new double[afData.Length];
			// Each element becomes (x - sourceMin) * (max - min) / (sourceMax - sourceMin) + min.
			// For example, [2,4,6] into 0..10 uses a multiplier of 10/4 = 2.5 and gives [0,5,10];
			// into 1..11 it gives [1,6,11]. The int difference is promoted to double, so the
			// division is not truncated.
			double lfRangeMultiplier =
				(aiNormalizedMax - aiNormalizedMin) /
				(afSourceMax - afSourceMin);
			// Shifts first into the new output array, leaving afData untouched, and then scales
			// that array in place. If either step returns false, the method returns an empty
			// array.
			if(
				true ==
					AddScalar(-afSourceMin, afData, lfReturn)
				&&
				true ==
					MultiplyByScalar(lfRangeMultiplier, lfReturn)
			)
			{
				// Adding zero would change nothing, so the final shift runs only for a non-zero
				// lower bound.
				if(aiNormalizedMin != 0)
				{
					AddScalar(aiNormalizedMin, lfReturn);
				}
			}
			else
			{
				lfReturn = Array.Empty<double>();
			}
			return lfReturn;
		}

		public static float[] Normalize(float[] afData, int afNormalizedMin, int afNormalizedMax)
		{
			float lfSourceMin =
				Minimum(afData).Value;
			float lfSourceMax =
				Maximum(afData).Value;
			return Normalize(
				afData,
				lfSourceMin,
				lfSourceMax,
				afNormalizedMin,
				afNormalizedMax
			);
		}

		public static float[] Normalize(float[] afData, float afSourceMin, float afSourceMax, int aiNormalizedMin, int aiNormalizedMax)
		{
			float[] lfReturn = new float[afData.Length];
			// The int range divided by a float difference is computed in float, so this path keeps
			// single precision throughout.
			float lfRangeMultiplier =
				(aiNormalizedMax - aiNormalizedMin) /
				(afSourceMax - afSourceMin);
			if(
				true == 
					AddScalar(-afSourceMin, afData, lfReturn)
				&&
				true ==
					MultiplyByScalar(lfRangeMultiplier, lfReturn)
			)
			{
				if(aiNormalizedMin != 0)
				{
					AddScalar(aiNormalizedMin, lfReturn);
				}
			}
			else
			{
				lfReturn = Array.Empty<float>();
			}
			return lfReturn;
		}

		/// <summary>
		/// Overwrites the caller's array using the same shift, scale, shift order as Normalize. The
		/// helpers' bool results are ignored because the null case has already thrown.
		/// </summary>
		public static void NormalizeInPlace(float[] afData, float afSourceMin, float afSourceMax, int aiNormalizedMin, int aiNormalizedMax)
		{
			if(null == afData)
			{
				throw new ArgumentNullException("afData");
			}
			float lfRangeMultiplier =
				(aiNormalizedMax - aiNormalizedMin) /
				(afSourceMax - afSourceMin);
			AddScalar(-afSourceMin, afData);
			MultiplyByScalar(lfRangeMultiplier, afData);
			if(aiNormalizedMin != 0)
			{
				AddScalar(aiNormalizedMin, afData);
			}
		}

		/// <summary>
		/// 	Normalizes the values in ARRAY in place to be between MIN and MAX.
		/// </summary>
		public static void NormalizeInPlace(double[] afData, double afSourceMin, double afSourceMax, int aiNormalizedMin, int aiNormalizedMax)
		{
			// The source range comes from the caller, so the mapping is purely linear and values
			// outside that range land outside the target range.
			if(null == afData)
			{
				throw new ArgumentNullException("afData");
			}
			double lfRangeMultiplier = 
				(aiNormalizedMax - aiNormalizedMin) / 
				(afSourceMax - afSourceMin);
			AddScalar(-afSourceMin, afData);
			MultiplyByScalar(lfRangeMultiplier, afData);
			if(aiNormalizedMin != 0)
			{
				AddScalar(aiNormalizedMin, afData);
			}
		}

		/// <summary>
		/// Creates or overwrites asFile and writes one entry per line; a null string element
		/// produces an empty line.
		/// </summary>
		public static void SaveToFile(string asFile, string[] asArray)
		{
			using(StreamWriter loOut = new StreamWriter(asFile, false))
			{
				foreach(string s in asArray)
				{
					loOut.WriteLine(s);
				}
			}
		}

		public static void SaveToFile(string asFile, byte[] aiArray)
		{
			using(StreamWriter loOut = new StreamWriter(asFile, false))
			{
				foreach(byte i in aiArray)
				{
					loOut.WriteLine(
						i.ToString(CultureInfo.CurrentCulture)
					);
				}
			}
		}

		public static void SaveToFile(string asFile, int[] aiArray)
		{
			using(StreamWriter loOut = new StreamWriter(asFile, false))
			{
				foreach(int i in aiArray)
				{
					loOut.WriteLine(
						i.ToString(CultureInfo.CurrentCulture)
					);
				}
			}
		}

		/// <summary>
		/// Numbers are formatted with the current culture, so the decimal separator written depends
		/// on the machine's regional settings.
		/// </summary>
		public static void SaveToFile(string asFile, float[] afArray)
		{
			using(StreamWriter loOut = new StreamWriter(asFile, false))
			{
				foreach(float f in afArray)
				{
					loOut.WriteLine(
						f.ToString(CultureInfo.CurrentCulture)
					);
				}
			}
		}

		public static void SaveToFile(string asFile, double[] afArray)
		{
			using(StreamWriter loOut = new StreamWriter(asFile, false))
			{
				foreach(double f in afArray)
				{
					loOut.WriteLine(
						f.ToString(CultureInfo.CurrentCulture)
					);
				}
			}
		}

		/// <summary>
		/// Dates use the current culture's general format, which varies between machines.
		/// </summary>
		public static void SaveToFile(string asFile, DateTime[] adArray)
		{
			using(StreamWriter loOut = new StreamWriter(asFile, false))
			{
				foreach(DateTime d in adArray)
				{
					loOut.WriteLine(d.ToString(CultureInfo.CurrentCulture));
				}
			}
		}

		/// <summary>
		/// Relies on each element's own ToString, so a null element throws.
		/// </summary>
		public static void SaveToFile<T>(string asFile, T[] aArray)
		{
			using(StreamWriter loOut = new StreamWriter(asFile, false))
			{
				foreach(T o in aArray)
				{
					loOut.WriteLine(o.ToString());
				}
			}
		}

		/// <summary>
		/// Computes the mean, replaces each copied element by its squared deviation, divides the
		/// sum of squares by n-1 and takes the square root. For example, [2,4,6] has mean 4,
		/// squares 4, 0 and 4, a sum of 8, and 8/2 = 4, giving 2. Working on a copy keeps the
		/// caller's array unchanged.
		/// </summary>
		public static bool SampleStandardDeviation(float[] afArray, ref float afValue)
		{
			float lfMean = 0;
			try
			{
				float[] lfTemp = new float[afArray.Length];
				Array.Copy(afArray, lfTemp, afArray.Length);
				for(int index = 0;index < lfTemp.Length;index++)
				{
					lfMean += lfTemp[index];
				}
				lfMean /= lfTemp.Length;
				for(int i = 0; i < lfTemp.Length; i++)
				{
					float lfDifference = lfTemp[i] - lfMean;
					lfTemp[i] = lfDifference * lfDifference;
				}
				lfMean = 0;
				for(int index = 0;index < lfTemp.Length;index++)
				{
					lfMean += lfTemp[index];
				}
				// With a single element n-1 is zero, and floating division does not throw, so the
				// result is NaN and true is still returned. Only exceptions, such as a null array,
				// reach the catch.
				lfMean /= lfTemp.Length - 1;
				afValue = Convert.ToSingle(Math.Sqrt(lfMean));
				return true;
			}
			catch
			{
				afValue = float.NaN;
				return false;
			}
		}

		public static bool SampleStandardDeviation(double[] afArray, ref double afValue)
		{
			double lfMean = 0;
			try
			{
				double[] lfTemp = new double[afArray.Length];
				Array.Copy(afArray, lfTemp, afArray.Length);
				for(int index = 0;index < lfTemp.Length;index++)
				{
					lfMean += lfTemp[index];
				}
				lfMean /= lfTemp.Length;
				for(int i = 0; i < lfTemp.Length; i++)
				{
					double lfDifference = lfTemp[i] - lfMean;
					lfTemp[i] = lfDifference * lfDifference;
				}
				lfMean = 0;
				for(int index = 0;index < lfTemp.Length;index++)
				{
					lfMean += lfTemp[index];
				}
				lfMean /= lfTemp.Length - 1;
				afValue = Math.Sqrt(lfMean);
				return true;
			}
			catch
			{
				afValue = double.NaN;
				return false;
			}
		}

		/// <summary>
		/// Reads exactly bytesToCopy bytes from the stream into target's raw memory, starting at
		/// element targetIndex. Element size is total byte length divided by element count, so a
		/// float[] gives 4 and targetIndex 10 starts at byte 40. Stream.Read may return fewer bytes
		/// than asked, so the loop continues until the count is met. It throws EndOfStreamException
		/// if the stream ends first. Buffer.BlockCopy requires target to be an array of primitives.
		/// </summary>
		public static void CopyFrom(Stream source, int bytesToCopy, Array target, int targetIndex)
		{
			if(bytesToCopy > 0)
			{
				int liTargetOffset = targetIndex * (Buffer.ByteLength(target) / target.Length);
				var buffer = new byte[32768];
				int count;
				int liBytesLeft = bytesToCopy;
				do
				{
					if(liBytesLeft > 32768)
					{
						count = 32768;
					}
					else
					{
						count = liBytesLeft;
					}
					int liBytesRead = source.Read(buffer, 0, count);
					if(liBytesRead == 0 && liBytesLeft > 0)
					{
						throw new EndOfStreamException();
					}
					Buffer.BlockCopy(buffer, 0, target, liTargetOffset, liBytesRead);
					liBytesLeft -= liBytesRead;
					liTargetOffset += liBytesRead;
				}
				while(liBytesLeft > 0);
			}
		}

		/// <summary>
		/// Writes the segment's elements as their raw in-memory bytes, in the machine's native byte
		/// order, in chunks of up to 32768 bytes (16384 shorts). The byte buffer is pinned so
		/// Marshal.Copy can write elements into it through its address. The handle is freed in
		/// finally even if a write throws. An empty segment writes nothing but still flushes.
		/// </summary>
		public static void CopyToStream(ArraySegment<short> aoSource, Stream aoTarget)
		{
			int count, liOffset, liCount, liMaxSize;
			byte[] loByteArray = new byte[32768];
			IntPtr pUnmanagedBytes;
			GCHandle loHandle = new GCHandle();
			try
			{
				loHandle = GCHandle.Alloc(loByteArray, GCHandleType.Pinned);
				pUnmanagedBytes = loHandle.AddrOfPinnedObject();
				liOffset = aoSource.Offset;
				liCount = aoSource.Count;
				liMaxSize = 32768 / sizeof(short);
				while(liCount != 0)
				{
					if(liCount > liMaxSize)
					{
						count = liMaxSize;
					}
					else
					{
						count = liCount;
					}
					liCount -= count;
					Marshal.Copy(
						aoSource.Array,
						liOffset,
						pUnmanagedBytes,
						count
					);
					aoTarget.Write(
						loByteArray,
						0,
						count * sizeof(short)
					);
					liOffset += count;
				}
				aoTarget.Flush();
			}
			finally
			{
				if(loHandle.IsAllocated)
				{
					loHandle.Free();
				}
			}
		}

		/// <summary>
		/// Uses the same pinned-buffer chunking as the short overload, with 8192 ints per write.
		/// </summary>
		public static void CopyToStream(ArraySegment<int> aoSource, Stream aoTarget)
		{
			int count, liOffset, liCount, liMaxSize;
			byte[] loByteArray = new byte[32768];
			IntPtr pUnmanagedBytes;
			GCHandle loHandle = new GCHandle();
			try
			{
				loHandle = GCHandle.Alloc(loByteArray, GCHandleType.Pinned);
				pUnmanagedBytes = loHandle.AddrOfPinnedObject();
				liOffset = aoSource.Offset;
				liCount = aoSource.Count;
				liMaxSize = 32768 / sizeof(int);
				while(liCount != 0)
				{
					if(liCount > liMaxSize)
					{
						count = liMaxSize;
					}
					else
					{
						count = liCount;
					}
					liCount -= count;
					Marshal.Copy(
						aoSource.Array,
						liOffset,
						pUnmanagedBytes,
						count
					);
					aoTarget.Write(
						loByteArray,
						0,
						count * sizeof(int)
					);
					liOffset += count;
				}
				aoTarget.Flush();
			}
			finally
			{
				if(loHandle.IsAllocated)
				{
					loHandle.Free();
				}
			}
		}

		/// <summary>
		/// Uses 4096 longs per chunk.
		/// </summary>
		public static void CopyToStream(ArraySegment<long> aoSource, Stream aoTarget)
		{
			int count, liOffset, liCount, liMaxSize;
			byte[] loByteArray = new byte[32768];
			IntPtr pUnmanagedBytes;
			GCHandle loHandle = new GCHandle();
			try
			{
				loHandle = GCHandle.Alloc(loByteArray, GCHandleType.Pinned);
				pUnmanagedBytes = loHandle.AddrOfPinnedObject();
				liOffset = aoSource.Offset;
				liCount = aoSource.Count;
				liMaxSize = 32768 / sizeof(long);
				while(liCount != 0)
				{
					if(liCount > liMaxSize)
					{
						count = liMaxSize;
					}
					else
					{
						count = liCount;
					}
					liCount -= count;
					Marshal.Copy(
						aoSource.Array,
						liOffset,
						pUnmanagedBytes,
						count
					);
					aoTarget.Write(
						loByteArray,
						0,
						count * sizeof(long)
					);
					liOffset += count;
				}
				aoTarget.Flush();
			}
			finally
			{
				if(loHandle.IsAllocated)
				{
					loHandle.Free();
				}
			}
		}

		/// <summary>
		/// Byte elements need no conversion, so each chunk is the full 32768 bytes.
		/// </summary>
		public static void CopyToStream(ArraySegment<byte> aoSource, Stream aoTarget)
		{
			int count, liOffset, liCount, liMaxSize;
			byte[] loByteArray = new byte[32768];
			IntPtr pUnmanagedBytes;
			GCHandle loHandle = new GCHandle();
			try
			{
				loHandle = GCHandle.Alloc(loByteArray, GCHandleType.Pinned);
				pUnmanagedBytes = loHandle.AddrOfPinnedObject();
				liOffset = aoSource.Offset;
				liCount = aoSource.Count;
				liMaxSize = 32768 / sizeof(byte);
				while(liCount != 0)
				{
					if(liCount > liMaxSize)
					{
						count = liMaxSize;
					}
					else
					{
						count = liCount;
					}
					liCount -= count;
					Marshal.Copy(
						aoSource.Array,
						liOffset,
						pUnmanagedBytes,
						count
					);
					aoTarget.Write(
						loByteArray,
						0,
						count * sizeof(byte)
					);
					liOffset += count;
				}
				aoTarget.Flush();
			}
			finally
			{
				if(loHandle.IsAllocated)
				{
					loHandle.Free();
				}
			}
		}

		/// <summary>
		/// Uses 8192 floats per chunk.
		/// </summary>
		public static void CopyToStream(ArraySegment<float> aoSource, Stream aoTarget)
		{
			int count, liOffset, liCount, liMaxSize;
			byte[] loByteArray = new byte[32768];
			IntPtr pUnmanagedBytes;
			GCHandle loHandle = new GCHandle();
			try
			{
				loHandle = GCHandle.Alloc(loByteArray, GCHandleType.Pinned);
				pUnmanagedBytes = loHandle.AddrOfPinnedObject();
				liOffset = aoSource.Offset;
				liCount = aoSource.Count;
				liMaxSize = 32768 / sizeof(float);
				while(liCount != 0)
				{
					if(liCount > liMaxSize)
					{
						count = liMaxSize;
					}
					else
					{
						count = liCount;
					}
					liCount -= count;
					Marshal.Copy(
						aoSource.Array,
						liOffset,
						pUnmanagedBytes,
						count
					);
					aoTarget.Write(
						loByteArray,
						0,
						count * sizeof(float)
					);
					liOffset += count;
				}
				aoTarget.Flush();
			}
			finally
			{
				if(loHandle.IsAllocated)
				{
					loHandle.Free();
				}
			}
		}

		/// <summary>
		/// Uses 4096 doubles per chunk.
		/// </summary>
		public static void CopyToStream(ArraySegment<double> aoSource, Stream aoTarget)
		{
			int count, liOffset, liCount, liMaxSize;
			byte[] loByteArray = new byte[32768];
			IntPtr pUnmanagedBytes;
			GCHandle loHandle = new GCHandle();
			try
			{
				loHandle = GCHandle.Alloc(loByteArray, GCHandleType.Pinned);
				pUnmanagedBytes = loHandle.AddrOfPinnedObject();
				liOffset = aoSource.Offset;
				liCount = aoSource.Count;
				liMaxSize = 32768 / sizeof(double);
				while(liCount != 0)
				{
					if(liCount > liMaxSize)
					{
						count = liMaxSize;
					}
					else
					{
						count = liCount;
					}
					liCount -= count;
					Marshal.Copy(
						aoSource.Array,
						liOffset,
						pUnmanagedBytes,
						count
					);
					aoTarget.Write(
						loByteArray,
						0,
						count * sizeof(double)
					);
					liOffset += count;
				}
				aoTarget.Flush();
			}
			finally
			{
				if(loHandle.IsAllocated)
				{
					loHandle.Free();
				}
			}
		}

		/// <summary>
		/// Copies with Buffer.BlockCopy instead of pinning. aiSourceItemSize must equal the real
		/// element size, and T must be a primitive type because BlockCopy rejects other arrays.
		/// Unlike the typed overloads, it does not flush the stream.
		/// </summary>
		public static void CopyToStream<T>(T[] aoSource, Stream aoTarget, int aiSourceItemSize)
			where T : struct
		{
			if(aoSource.Length == 0)
			{
				return;
			}
			int liOffset = 0;
			int elements, liCount;
			byte[] loByteArray = new byte[32768];
			// liOffset counts bytes, not elements.
			int liElementsLeftToWrite = aoSource.Length;
			int liMaxSize = 32768 / aiSourceItemSize;
			do
			{
				if(liElementsLeftToWrite > liMaxSize)
				{
					elements = liMaxSize;
				}
				else
				{
					elements = liElementsLeftToWrite;
				}
				// Bytes in this chunk: for 10000 ints of size 4, the first pass writes 8192
				// elements (32768 bytes) and the second 1808 elements (7232 bytes).
				liCount = elements * aiSourceItemSize;
				Buffer.BlockCopy(
					aoSource,
					liOffset,
					loByteArray,
					0,
					liCount
				);
				aoTarget.Write(loByteArray, 0, liCount);
				liOffset += liCount;
				liElementsLeftToWrite -= elements;
			}
			while(liElementsLeftToWrite != 0);
		}

		public static int BinarySearchFirst<T>(T[] aArray, T aValue)
			where T: IComparable<T>
		{
			// When values repeat, Array.BinarySearch returns some matching index but not
			// necessarily the first, so the loop walks left while elements still equal aValue. For
			// example, [1,3,3,3,5] searching 3 may land on 2 and ends at 1. The array must be
			// sorted. A miss returns the negative complement of the insertion point unchanged, and
			// a hit at 0 needs no walk.
			int liIndex = Array.BinarySearch<T>(aArray, aValue);
			if(liIndex > 0)
			{
				for(int i = liIndex - 1;i >= 0;i--)
				{
					if(!aArray[i].Equals(aValue))
					{
						break;
					}
					liIndex--;
				}
			}
			return liIndex;
		}

		/// <summary>
		/// Returns the index of the element closest to aValue in an array sorted either ascending
		/// or descending.
		/// </summary>
		public static int FindNearestIndex(float[] aArray, float aValue)
		{
			bool reverse = false;

			// Get out if we are empty
			if(aArray == null || aArray.Length <= 0)
			{
				return -1;
			}
			float[] items = aArray;
			// Descending arrays are reversed so that BinarySearch sees ascending order. items is
			// then a copy, so the caller's array keeps its original order.
			if(items.First() > items.Last())
			{
				reverse = true;
				items = (float[])aArray.Clone();
				Array.Reverse(items);
			}
			int index = Array.BinarySearch(items, aValue);
			if(index < 0)
			{
				// If not found negative number returned is the bitwise 
				// complement of the index of the first element that is
				// larger than the search value
				index = ~index;

				// Check upper boundary
				if(index >= aArray.Length)
				{
					// A value above every element clamps to the last index; a value below every
					// element keeps index 0.
					index = aArray.Length - 1;
				}
				else if(
					index != 0 &&
					Math.Abs(items[index] - aValue) > Math.Abs(aValue - items[index - 1])
				)
				{
					// The lower neighbour wins only when strictly closer, so an exact midpoint
					// goes to the higher element. In [1,4,6], 5 gives 2 and 4.9 gives 1.
					index--;
				}
			}
			// For example, [6,4,1] with 5 is searched as [1,4,6], finds 2, and maps back to 0.
			if(reverse)
			{
				// Shift index to side of array
				index = aArray.Length - 1 - index;
			}
			return index;
		}

		#endregion Methods
	}
}
