/*
 * Keeps only the most recent values in a bounded queue and computes their mean, sample standard
 * deviation and spread lazily. Add just enqueues and sets a dirty flag. Reading Average, StdDev or
 * Spread runs Calculate once, which computes the mean inside the standard-deviation pass, then
 * scans for min and max, and clears the flag. FixedSizedQueue drops the oldest entries whenever an
 * enqueue pushes it past its size.
 */
using System;
using System.Collections.Concurrent;


namespace Vallerix.Math.Statistics
{
    public class MovingAverager
    {
        private int _Size;
        private int _Count;
        private FixedSizedQueue<double> _Values;

        /// <summary>
        /// Set by Add and cleared by Calculate; the cached statistics are refreshed only while it
        /// is set.
        /// </summary>
        private bool _RecalcRequired;
        private double _Average;
        private double _StdDev;
        private double _Spread;

        public double Average
        {
            get
            {
                if (_RecalcRequired)
                    Calculate();
                return _Average;
            }
        }

        public double StdDev
        {
            get
            {
                if (_RecalcRequired)
                    Calculate();
                return _StdDev;
            }
        }
        public double Spread
        {
            get
            {
                if (_RecalcRequired)
                    Calculate();
                return _Spread;
            }
        }

        public int Count
        {
            get
            {
                // While a recalculation is pending, Count is read straight from the queue, so it
                // includes values added since the last Calculate.
                if (_RecalcRequired)
                    _Count = _Values.Count;
                return _Count;
            }
        }

        public MovingAverager(int size)
        {
            _Average = 0.0;
            _Count = 0;
            _Size = size;
            _Values = new FixedSizedQueue<double>(size);
            _RecalcRequired = false;
        }

        /// <summary>
        /// Returns the cached mean from the last Calculate, before this value is included.
        /// </summary>
        public double Add(double val)
        {
            _Values.Enqueue(val);
            _RecalcRequired = true;
            return _Average;
        }

        public void Clear()
        {
            // A new queue with the same size replaces the old one, discarding every stored value.
            _Values = new FixedSizedQueue<double>(_Size);
            _Average = 0.0;
            _StdDev = 0.0;
            _Count = 0;
            _Spread = 0.0;
        }

        
        /// <summary>
        /// Runs CalcStdDev first because it also refreshes _Average and _Count through CalcAverage.
        /// </summary>
        public void Calculate()
        {
            CalcStdDev();
            CalcSpread();
            _RecalcRequired = false;
        }

        private double CalcAverage()
        {
            _Average = 0.0;
            _Count = _Values.Count;

            if (_Count == 0) return 0.0;

            foreach (double x in _Values)
            {
                double aval = x;
                _Average += aval;
            }
            _Average /= (double)_Count;
            
            return _Average;
        }

        private double CalcStdDev()
        {
            _Average = 0.0;
            _Count = _Values.Count;

            if (_Count == 0)
                return 0.0;

            CalcAverage();

            double sn = 0.0;

            foreach (double x in _Values)
            {
                double aval = x;
                sn += ((aval - _Average) * (aval - _Average));
            }
            // Squared deviations are divided by (Count - 1); e.g. values 1 and 3 give
            // sn = 2, 2 / 1 = 2, so the result is sqrt(2). A single value gives 0.
            _StdDev = _Count > 1 ? System.Math.Sqrt(sn / (double)(_Count - 1)) : 0.0;

            return _StdDev;
        }

        private double CalcSpread()
        {

            // Fewer than two values return 0 without changing the cached _Spread.
            if (_Values.Count < 2)
                return 0;

            double min = 9999999.0;
            double max = -9999999.0;

            foreach (double x in _Values)
            {
                double v = x;
                if (v < min)
                    min = v;
                if (v > max)
                    max = v;
            }
            _Spread = (max - min);
            return _Spread;
        }
    }

    public class FixedSizedQueue<T> : ConcurrentQueue<T>
    {
        public int Size { get; private set; }
        private readonly object syncObject = new object();

        public FixedSizedQueue(int size)
        {
            Size = size;
        }

        /// <summary>
        /// Hides the base Enqueue, so the size limit applies only when called through a
        /// FixedSizedQueue reference; e.g. with Size 3, enqueuing a fourth value dequeues the
        /// first.
        /// </summary>
        public new void Enqueue(T obj)
        {
            base.Enqueue(obj);
            lock (syncObject)
            {
                // Loops rather than dequeuing once, so the count returns to Size even if several
                // enqueues landed before the lock was taken.
                while (Count > Size)
                {
                    T outObj;
                    this.TryDequeue(out outObj); // deque 
                }
            }
        }
    }
}
