/*
 * Tracks the X and Y range of one plotted series held in a data item, keeps it current as points
 * arrive, and forwards each addition to its own listeners. The constructor checks for a duplicate,
 * looks up the data item, adds itself to a shared static registry and subscribes to the series'
 * point-added notifications, then computes the initial range. Each incoming point passes through
 * mPoints_ItemAdded, which widens the stored bounds, raises ItemAdded and, if any bound moved,
 * raises ExtremaChanged. Dispose unsubscribes from the series and removes the instance from the
 * registry.
 */
using System;
using System.Collections.Generic;
using Vallerix.Collections;
using Vallerix.BrileLin.Driver;
using System.Drawing;

namespace Vallerix.Cmm.Support.Forms
{
    /// <summary>
    /// Class which contains the chart axis and data
    /// </summary>
    public class ChartDataAxis
    {
        /// <summary>
        /// a dictionary of Chart data axes
        /// </summary>
        private static Dictionary<string, Vallerix.Cmm.Support.Forms.ChartDataAxis> cdas =
            new Dictionary<string, Vallerix.Cmm.Support.Forms.ChartDataAxis>();
        /// <summary>
        /// A dictionary of chart axii
        /// </summary>
        public static Dictionary<string, Vallerix.Cmm.Support.Forms.ChartDataAxis> ChartDataAxes
        {
            get
            {
                // The dictionary itself is returned, so callers can add or remove entries without
                // going through the constructor or Dispose.
                return Vallerix.Cmm.Support.Forms.ChartDataAxis.cdas;
            }
        }

        /// <summary>
        /// Gets the key to the data for this axis if it exists
        /// </summary>
        /// <param name="item_name">The Name of the data item</param>
        /// <param name="plot_name">the Plot name</param>
        /// <returns>a string containing the key</returns>
        public static string GetKey(string item_name, string plot_name)
        {
            // For example, ("Temp", "Line1") gives "Temp.Line1"; the set name is not part of this
            // key, so the same item and plot name from two different sets share one registry
            // entry.
            return (item_name + "." + plot_name);
        }
        /// <summary>
        /// The data item
        /// </summary>
        private IDataItem mPoints = null;
        /// <summary>
        /// Both bounds start at the origin and keep that value if the series is empty when
        /// FindExtrema runs.
        /// </summary>
        private System.Drawing.PointF mMin = new System.Drawing.PointF(0, 0);
        private System.Drawing.PointF mMax = new System.Drawing.PointF(0, 0);
        private string _name;
        private string _plot_name;

        public delegate void ItemAddedEvent(object sender, ItemEventArgs e);
        private ItemAddedEvent _ItemAddedEvent;
        
        /// <summary>
        /// Runs when a new item is added to data item
        /// </summary>
        public event ItemAddedEvent ItemAdded
        {
            // Lock-free subscription: the combined delegate is swapped in only if no other thread
            // has replaced the field since it was read, otherwise the loop retries with the fresh
            // value.
            add
            {
                ItemAddedEvent _OldHandler;
                ItemAddedEvent _NewHandler;

                do
                {
                    _OldHandler = _ItemAddedEvent;
                    _NewHandler = (ItemAddedEvent)System.Delegate.Combine(_OldHandler, value);
                } while (!ReferenceEquals(System.Threading.Interlocked.CompareExchange<ItemAddedEvent>(ref _ItemAddedEvent,
                    _NewHandler, _OldHandler), _OldHandler));
            }
            // Same compare-and-swap retry as add, using Delegate.Remove instead of Combine.
            remove
            {
                ItemAddedEvent _OldHandler;
                ItemAddedEvent _NewHandler;

                do
                {
                    _OldHandler = _ItemAddedEvent;
                    _NewHandler = (ItemAddedEvent)System.Delegate.Remove(_OldHandler, value);
                } while (!ReferenceEquals(System.Threading.Interlocked.CompareExchange<ItemAddedEvent>(ref _ItemAddedEvent,
                    _NewHandler, _OldHandler), _OldHandler));
            }
        }

        public delegate void ExtremaChangedEvent(object sender, EventArgs e);
        private ExtremaChangedEvent _ExtremaChangedEvent;
        /// <summary>
        /// Runs whenever the extrema are changed
        /// </summary>
        public event ExtremaChangedEvent ExtremaChanged
        {
            // Same lock-free retry pattern as ItemAdded.
            add
            {
                ExtremaChangedEvent _OldHandler;
                ExtremaChangedEvent _NewHandler;

                do
                {
                    _OldHandler = _ExtremaChangedEvent;
                    _NewHandler = (ExtremaChangedEvent)System.Delegate.Combine(_OldHandler, value);
                } while (!ReferenceEquals(System.Threading.Interlocked.CompareExchange<ExtremaChangedEvent>(ref _ExtremaChangedEvent,
                    _NewHandler, _OldHandler), _OldHandler));
            }
            remove
            {
                ExtremaChangedEvent _OldHandler;
                ExtremaChangedEvent _NewHandler;

                do
                {
                    _OldHandler = _ExtremaChangedEvent;
                    _NewHandler = (ExtremaChangedEvent)System.Delegate.Remove(_OldHandler, value);
                } while (!ReferenceEquals(System.Threading.Interlocked.CompareExchange<ExtremaChangedEvent>(ref _ExtremaChangedEvent,
                    _NewHandler, _OldHandler), _OldHandler));
            }
        }

        public Vallerix.Collections.ObservableCollection<System.Drawing.PointF> Values
        {
            // Looks up the series by plot name each time instead of caching it, so the result
            // depends on mPoints still being set.
            get { return mPoints[_plot_name]; }
        }

        public string Name
        {
            get { return _name; }
        }
        public System.Drawing.PointF Min
        {
            get { return mMin; }
        }
        public System.Drawing.PointF Max
        {
            get { return mMax; }
        }

        /// <summary>
        /// Creates a new instance of the chart data axis class
        /// </summary>
        /// <param name="item_name">The item name</param>
        public ChartDataAxis(string set_name, string item_name, string plot_name)
        {
            string key = ChartDataAxis.GetKey(item_name, plot_name);
            // Rejects a second axis for the same item and plot before any state is touched.
            if (cdas.ContainsKey(key))
                throw new System.Exception("Can not create ChartDataAxis with key: " + key + ", because it already exists");

            _name = item_name;
            _plot_name = plot_name;

            string set_key = Vallerix.BrileLin.Driver.DataBaseItem.GetKey(set_name, item_name);
            // The data item must already exist under the set and item key; otherwise this throws
            // before the instance is registered.
            if (Vallerix.BrileLin.Driver.DataBaseItem.DataItems.ContainsKey(set_key) == false)
                throw new System.Exception("Can not create ChartDataAxis, because DataItem with key: " + set_key + " does not exist");
            cdas.Add(key, this);

            mPoints = Vallerix.BrileLin.Driver.DataBaseItem.DataItems[set_key];
            ObservableCollection<PointF> ops = mPoints[plot_name];
            // Hooks the series so each later point goes through mPoints_ItemAdded.
            ops.ItemAdded += new ObservableCollection<PointF>.ItemAddedEvent(mPoints_ItemAdded);
            // Computes bounds from the points already present; later points only widen these
            // bounds incrementally.
            this.FindExtrema();
        }

        /// <summary>
        /// Runs when an item points is added to mPoints
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void mPoints_ItemAdded(object sender, ItemEventArgs<System.Drawing.PointF> e)
        {
            // Each bound is compared independently, so one point can move several bounds. If the
            // series was empty at construction the bounds are still (0,0), so a first point (5,3)
            // sets Max to (5,3) while Min stays (0,0).
            bool ChangedExtrema = false;
            if (e.Value.X < mMin.X)
            {
                mMin.X = e.Value.X;
                ChangedExtrema = true;
            }
            if (e.Value.X > mMax.X)
            {
                mMax.X = e.Value.X;
                ChangedExtrema = true;
            }

            if (e.Value.Y < mMin.Y)
            {
                mMin.Y = e.Value.Y;
                ChangedExtrema = true;
            }
            if (e.Value.Y > mMax.Y)
            {
                mMax.Y = e.Value.Y;
                ChangedExtrema = true;
            }

            // ItemAdded is raised before ExtremaChanged, and it is raised whether or not the
            // bounds moved.
            if(_ItemAddedEvent != null)
                _ItemAddedEvent(this, new ItemEventArgs { Value = e.Value });

            // Raised only when at least one of the four bounds changed for this point.
            if ((ChangedExtrema == true) && (_ExtremaChangedEvent != null))
                _ExtremaChangedEvent(this, new EventArgs());
        }

        /// <summary>
        /// Findes the mindimum and maximum extrema of the data
        /// </summary>
        public void FindExtrema()
        {
            ObservableCollection<System.Drawing.PointF> points = mPoints[_plot_name];

            // On a null or empty series the existing bounds are left unchanged rather than reset.
            if ((points != null) && (points.Count > 0))
            {
                // Sentinel start values ensure the first point replaces all four bounds. For
                // points (1,4) and (3,2) the result is Min (1,2) and Max (3,4).
                mMin = new System.Drawing.PointF(float.MaxValue, float.MaxValue);
                mMax = new System.Drawing.PointF(float.MinValue, float.MinValue);

                // This full rescan does not raise ExtremaChanged.
                for (int index = 0; index < points.Count; index++)
                {
                    if (points[index].X < mMin.X)
                        mMin.X = points[index].X;

                    if (points[index].X > mMax.X)
                        mMax.X = points[index].X;

                    if (points[index].Y < mMin.Y)
                        mMin.Y = points[index].Y;

                    if (points[index].Y > mMax.Y)
                        mMax.Y = points[index].Y;
                }
            }
        }

        private void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                // Managed cleanup runs only on the explicit Dispose path; the finalizer passes
                // false and skips it.
                if (disposing)
                {
                    // dispose managed resources
                    if (mPoints != null)
                    {
                        ObservableCollection<PointF> _points = mPoints[this._plot_name];
                        // A new delegate for the same instance and method compares equal to the
                        // subscribed one, so this removes the original subscription.
                        _points.ItemAdded -= new ObservableCollection<PointF>.ItemAddedEvent(mPoints_ItemAdded);
                        mPoints = null;
                        // Frees the registry key so another axis with the same item and plot name
                        // can be constructed.
                        cdas.Remove(ChartDataAxis.GetKey(_name, _plot_name));
                    }
                }
                // Marking disposed makes repeat calls do nothing.
                disposed = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // Cleanup has already run, so the finalizer is not needed.
            GC.SuppressFinalize(this);
        }

        ~ChartDataAxis()
        {
            Dispose(false);
        }
        private bool disposed = false;

    }
}
