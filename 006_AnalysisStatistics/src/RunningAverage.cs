using System.Collections.Generic;

namespace Analysis.Statistics
{
    /// <summary>
    /// Average of the last N values pushed. Pushing past N drops the oldest value.
    /// </summary>
    public class RunningAverage
    {
        private readonly int _size;
        private readonly Queue<double> _values = new Queue<double>();
        private double _sum;

        public RunningAverage(int size)
        {
            _size = size;
        }

        /// <summary>
        /// 0 while no value is held.
        /// </summary>
        public double Average
        {
            get { return _values.Count > 0 ? _sum / _values.Count : 0; }
        }

        public void Push(double value)
        {
            _values.Enqueue(value);
            _sum += value;
            while (_values.Count > _size) Pop();
        }

        /// <summary>
        /// Removes and returns the oldest value; 0 when none is held.
        /// </summary>
        public double Pop()
        {
            if (_values.Count == 0) return 0;
            double value = _values.Dequeue();
            _sum -= value;
            return value;
        }
    }
}
