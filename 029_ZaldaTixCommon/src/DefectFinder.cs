/*
 * Scans a float array for runs of consecutive samples that pass a threshold test chosen by Method,
 * returning each run as a segment with start and stop indices. Samples flagged in LeaveOutStatus
 * never pass, so they split or block runs. When FindPeak is set, each segment also gets an extreme
 * value and its index. A positive OffsetIndex is then passed to every segment's AddLocationOffset.
 * Data must be set before Find is called.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace ZaldaTix.Common;

internal sealed class DefectFinder
{
	public enum DefectFinderMethod
	{
		Undefined,
		GreaterThanThreshold,
		LessThanThreshold,
		AbsoluteValue
	}

	public DefectFinderMethod Method { get; set; }

	public float Threshold { get; set; }

	public int OffsetIndex { get; set; }

	public bool FindPeak { get; set; }

	public float[] Data { get; set; }

	public bool[] LeaveOutStatus { get; set; }

	public Collection<SegmentStats> Find()
	{
		// Empty data returns before the LeaveOutStatus length check runs.
		if (Data.Length == 0) return new Collection<SegmentStats>();
		// A null or empty mask means no samples are left out, and any other mask length must equal
		// Data's length.
		if (LeaveOutStatus != null && LeaveOutStatus.Length != 0 && LeaveOutStatus.Length != Data.Length) throw new InvalidOperationException("LeaveOutStatus must be the same length as Data.");
		Collection<SegmentStats> defects = ((LeaveOutStatus != null && LeaveOutStatus.Length != 0) ? FindDefectsUsingLeaveOuts() : FindDefectsWithoutUsingLeaveOuts());
		// With Undefined, TestValue never passes, so there are no segments for a peak search to
		// update.
		if (FindPeak)
		{
			if (Method == DefectFinderMethod.GreaterThanThreshold)
			{
				FindMaximum(defects);
			}
			else if (Method == DefectFinderMethod.LessThanThreshold)
			{
				FindMinimum(defects);
			}
			else if (Method == DefectFinderMethod.AbsoluteValue)
			{
				FindPeakValue(defects);
			}
		}
		if (OffsetIndex > 0)
		{
			foreach (SegmentStats defect in defects)
			{
				defect.AddLocationOffset(OffsetIndex);
			}
		}
		return defects;
	}

	/// <summary>
	/// Example with Threshold 2: AbsoluteValue passes -3 and 3 but not 2, while LessThanThreshold
	/// passes -3 only.
	/// </summary>
	private bool TestValue(float value)
	{
		switch (Method)
		{
		case DefectFinderMethod.GreaterThanThreshold:
			return value > Threshold;
		case DefectFinderMethod.LessThanThreshold:
			return value < Threshold;
		case DefectFinderMethod.AbsoluteValue:
			return Math.Abs(value) > Threshold;
		default:
			return false;
		}
	}

	private Collection<SegmentStats> FindDefectsWithoutUsingLeaveOuts()
	{
		bool inDefect = false;
		SegmentStats defect = null;
		Collection<SegmentStats> defects = new Collection<SegmentStats>();
		int lastIndex = Data.Length - 1;
		for (int i = 0; i <= lastIndex; i++)
		{
			if (TestValue(Data[i]))
			{
				if (!inDefect)
				{
					defect = new SegmentStats();
					defect.StartIndex.SetValue(i);
					inDefect = true;
				}
			}
			else if (inDefect)
			{
				// Inside the loop, StopIndex is the first failing sample, one past the run; for
				// example, data 0,5,5,0 with GreaterThanThreshold and Threshold 1 gives start 1
				// and stop 3.
				defect.StopIndex.SetValue(i);
				defects.Add(defect);
				inDefect = false;
			}
		}
		// A run still open at the end is closed at lastIndex, which is itself a passing sample.
		if (inDefect)
		{
			defect.StopIndex.SetValue(lastIndex);
			defects.Add(defect);
		}
		return defects;
	}

	private Collection<SegmentStats> FindDefectsUsingLeaveOuts()
	{
		bool inDefect = false;
		SegmentStats defect = null;
		Collection<SegmentStats> defects = new Collection<SegmentStats>();
		int lastIndex = Data.Length - 1;
		for (int i = 0; i <= lastIndex; i++)
		{
			bool passes;
			// A left-out sample counts as failing, so it ends an open run and cannot start one.
			if (LeaveOutStatus[i])
			{
				passes = false;
			}
			else
			{
				passes = TestValue(Data[i]);
			}
			if (passes)
			{
				if (!inDefect)
				{
					defect = new SegmentStats();
					defect.StartIndex.SetValue(i);
					inDefect = true;
				}
			}
			else if (inDefect)
			{
				defect.StopIndex.SetValue(i);
				defects.Add(defect);
				inDefect = false;
			}
		}
		if (inDefect)
		{
			defect.StopIndex.SetValue(lastIndex);
			defects.Add(defect);
		}
		return defects;
	}

	private void FindMaximum(IReadOnlyList<SegmentStats> defects)
	{
		foreach (SegmentStats defect in defects)
		{
			// ValueIndex takes whatever index the library search reports for the segment's start
			// to stop range.
			LORDATIX.ArrayExtreme<float> arrayExtreme = LORDATIX.Arrays.Maximum(Data, defect.StartIndex.GetValue(), defect.StopIndex.GetValue());
			defect.Value.SetValue(arrayExtreme.Value);
			defect.ValueIndex = arrayExtreme.Index;
		}
	}

	private void FindMinimum(IReadOnlyList<SegmentStats> defects)
	{
		foreach (SegmentStats defect in defects)
		{
			LORDATIX.ArrayExtreme<float> arrayExtreme = LORDATIX.Arrays.Minimum(Data, defect.StartIndex.GetValue(), defect.StopIndex.GetValue());
			defect.Value.SetValue(arrayExtreme.Value);
			defect.ValueIndex = arrayExtreme.Index;
		}
	}

	private void FindPeakValue(IReadOnlyList<SegmentStats> defects)
	{
		foreach (SegmentStats defect in defects)
		{
			int defectStartPosition = defect.StartIndex.GetValue();
			int defectEndPosition = defect.StopIndex.GetValue();
			LORDATIX.ArrayExtreme<float> arrayExtreme;
			// The search direction comes from the run's first sample: above Threshold searches for
			// a maximum, otherwise a minimum; for example, with Threshold 2 and a run starting at
			// -4, the minimum is taken.
			if (Data[defectStartPosition] > Threshold)
			{
				arrayExtreme = LORDATIX.Arrays.Maximum(Data, defectStartPosition, defectEndPosition);
			}
			else
			{
				arrayExtreme = LORDATIX.Arrays.Minimum(Data, defectStartPosition, defectEndPosition);
			}
			defect.Value.SetValue(arrayExtreme.Value);
			defect.ValueIndex = arrayExtreme.Index;
		}
	}
}
