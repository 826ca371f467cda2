// Stand-in for GongSolutions.Wpf.DragDrop: IDropTarget/IDropInfo and the attached properties IsDragSource,
// IsDropTarget and DropHandler. A drag starts on an item of a source ItemsControl; on drop the item is moved
// to the drop position of the target's IList ItemsSource, then the drop handler's Drop is called.
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace GongSolutions.Wpf.DragDrop
{
    public interface IDropInfo
    {
        object Data { get; }
        IEnumerable TargetCollection { get; }
        int InsertIndex { get; }
    }

    public interface IDropTarget
    {
        void DragOver(IDropInfo dropInfo);
        void Drop(IDropInfo dropInfo);
    }

    internal class DropInfo : IDropInfo
    {
        public object Data { get; set; }
        public IEnumerable TargetCollection { get; set; }
        public int InsertIndex { get; set; }
        public IList SourceCollection { get; set; }
    }

    public static class DragDrop
    {
        private const string Format = "GongSolutions.Wpf.DragDrop";
        private static Point s_dragStart;
        private static object s_dragItem;

        public static readonly DependencyProperty IsDragSourceProperty =
            DependencyProperty.RegisterAttached("IsDragSource", typeof(bool), typeof(DragDrop), new UIPropertyMetadata(false, OnIsDragSourceChanged));

        public static readonly DependencyProperty IsDropTargetProperty =
            DependencyProperty.RegisterAttached("IsDropTarget", typeof(bool), typeof(DragDrop), new UIPropertyMetadata(false, OnIsDropTargetChanged));

        public static readonly DependencyProperty DropHandlerProperty =
            DependencyProperty.RegisterAttached("DropHandler", typeof(IDropTarget), typeof(DragDrop));

        public static bool GetIsDragSource(UIElement target) { return (bool)target.GetValue(IsDragSourceProperty); }
        public static void SetIsDragSource(UIElement target, bool value) { target.SetValue(IsDragSourceProperty, value); }
        public static bool GetIsDropTarget(UIElement target) { return (bool)target.GetValue(IsDropTargetProperty); }
        public static void SetIsDropTarget(UIElement target, bool value) { target.SetValue(IsDropTargetProperty, value); }
        public static IDropTarget GetDropHandler(UIElement target) { return (IDropTarget)target.GetValue(DropHandlerProperty); }
        public static void SetDropHandler(UIElement target, IDropTarget value) { target.SetValue(DropHandlerProperty, value); }

        private static void OnIsDragSourceChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var element = (UIElement)d;
            element.PreviewMouseLeftButtonDown -= OnMouseDown;
            element.PreviewMouseMove -= OnMouseMove;
            if ((bool)e.NewValue)
            {
                element.PreviewMouseLeftButtonDown += OnMouseDown;
                element.PreviewMouseMove += OnMouseMove;
            }
        }

        private static void OnIsDropTargetChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var element = (UIElement)d;
            element.AllowDrop = (bool)e.NewValue;
            element.PreviewDragOver -= OnDragOver;
            element.PreviewDrop -= OnDrop;
            if ((bool)e.NewValue)
            {
                element.PreviewDragOver += OnDragOver;
                element.PreviewDrop += OnDrop;
            }
        }

        private static void OnMouseDown(object sender, MouseButtonEventArgs e)
        {
            var control = (ItemsControl)sender;
            var container = ContainerAt(control, e.OriginalSource as DependencyObject);
            s_dragItem = container == null ? null : control.ItemContainerGenerator.ItemFromContainer(container);
            s_dragStart = e.GetPosition(control);
        }

        private static void OnMouseMove(object sender, MouseEventArgs e)
        {
            var control = (ItemsControl)sender;
            if (s_dragItem == null || e.LeftButton != MouseButtonState.Pressed)
                return;
            var delta = e.GetPosition(control) - s_dragStart;
            if (System.Math.Abs(delta.X) < SystemParameters.MinimumHorizontalDragDistance && System.Math.Abs(delta.Y) < SystemParameters.MinimumVerticalDragDistance)
                return;
            var info = new DropInfo { Data = s_dragItem, SourceCollection = control.ItemsSource as IList };
            s_dragItem = null;
            System.Windows.DragDrop.DoDragDrop(control, new DataObject(Format, info), DragDropEffects.Move);
        }

        private static DropInfo Describe(ItemsControl control, DragEventArgs e)
        {
            var info = e.Data.GetData(Format) as DropInfo;
            if (info == null)
                return null;
            info.TargetCollection = control.ItemsSource;
            var container = ContainerAt(control, e.OriginalSource as DependencyObject);
            info.InsertIndex = container == null ? control.Items.Count : control.ItemContainerGenerator.IndexFromContainer(container);
            return info;
        }

        private static void OnDragOver(object sender, DragEventArgs e)
        {
            var control = (ItemsControl)sender;
            var info = Describe(control, e);
            // Any drag carrying this stub's data is allowed as a move, whatever the drop handler
            // does in DragOver; in the library the drop handler must set the effects in DragOver,
            // and a drop it leaves at None is refused.
            e.Effects = info == null ? DragDropEffects.None : DragDropEffects.Move;
            if (info != null && GetDropHandler(control) != null)
                GetDropHandler(control).DragOver(info);
            e.Handled = true;
        }

        private static void OnDrop(object sender, DragEventArgs e)
        {
            var control = (ItemsControl)sender;
            var info = Describe(control, e);
            if (info == null)
                return;
            // The item is always moved here, before a drop handler is called; in the library a
            // DropHandler replaces the default handler, so its Drop must insert the item itself.
            var target = info.TargetCollection as IList;
            if (target != null && info.SourceCollection != null)
            {
                int index = info.InsertIndex;
                int oldIndex = info.SourceCollection.IndexOf(info.Data);
                if (ReferenceEquals(target, info.SourceCollection) && oldIndex < index)
                    index--;
                info.SourceCollection.RemoveAt(oldIndex);
                target.Insert(System.Math.Min(System.Math.Max(index, 0), target.Count), info.Data);
            }
            if (GetDropHandler(control) != null)
                GetDropHandler(control).Drop(info);
            e.Handled = true;
        }

        private static DependencyObject ContainerAt(ItemsControl control, DependencyObject element)
        {
            while (element != null && element != control)
            {
                if (control.ItemContainerGenerator.IndexFromContainer(element) >= 0)
                    return element;
                element = element is Visual ? VisualTreeHelper.GetParent(element) : LogicalTreeHelper.GetParent(element);
            }
            return null;
        }
    }
}
