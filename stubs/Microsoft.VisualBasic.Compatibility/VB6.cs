// Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which the reference
// pack only describes and Mono does not ship: the control arrays that 091's designer files create and
// the mouse-button constants that 042's LED control passes on.
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Microsoft.VisualBasic.Compatibility.VB6
{
    /// <summary>VB6 mouse-button flags.</summary>
    public enum MouseButtonConstants
    {
        LeftButton = 1,
        RightButton = 2,
        MiddleButton = 4
    }

    /// <summary>Controls of one kind addressed by the index SetIndex gave them.</summary>
    public class ControlArray<T> : Component, ISupportInitialize where T : Control
    {
        private readonly SortedDictionary<short, T> items = new SortedDictionary<short, T>();

        public ControlArray(IContainer container) { container?.Add(this); }

        public T this[short index] => items[index];

        public void SetIndex(T control, short index) => items[index] = control;

        public void BeginInit() { }

        public void EndInit() { }
    }

    public class ButtonArray : ControlArray<Button>
    {
        public ButtonArray(IContainer container) : base(container) { }
    }

    public class LabelArray : ControlArray<Label>
    {
        public LabelArray(IContainer container) : base(container) { }
    }
}
