// Stand-in for Meltazo.UI.WPFStyles (WPF_Styles.*): the controls that the XAML names (AnimatedExpander,
// AnimatedTreeView, AnimatedTreeViewItem, MultiSwitch) as plain WPF controls without animation, a message box
// on the WPF one, and the style switch between the Onyx and Opal styles.
using System.Windows;
using System.Windows.Controls;

namespace WPF_Styles
{
    public enum MeltazoStyles
    {
        Onyx,
        Opal
    }

    /// <summary>The style the controls follow.</summary>
    public static class StyleSwitch
    {
        public static MeltazoStyles Style { get; set; }
    }
}

namespace WPF_Styles.Extensions
{
    /// <summary>Namespace that 073's views import; the project calls nothing in it.</summary>
    internal static class NamespaceMarker
    {
    }
}

namespace WPF_Styles.CustomControls.Skia
{
    /// <summary>Namespace that 073's views import; the project calls nothing in it.</summary>
    internal static class NamespaceMarker
    {
    }
}

namespace WPF_Styles.CustomControls
{
    public class AnimatedExpander : Expander
    {
    }

    public class AnimatedTreeView : TreeView
    {
    }

    public class AnimatedTreeViewItem : TreeViewItem
    {
    }

    /// <summary>A switch with several positions: one item of its list is selected.</summary>
    public class MultiSwitch : ListBox
    {
    }

    public enum MeltazoMessageBoxButton
    {
        OK,
        YesNo,
        YesNoCancel
    }

    public enum MeltazoMessageBoxResult
    {
        None,
        OK,
        Cancel,
        Yes,
        No,
        Close
    }

    public enum MeltazoMessageBoxImage
    {
        None,
        Asterisk,
        Error,
        Exclamation,
        Hand,
        Information,
        Question,
        Stop,
        Warning
    }

    /// <summary>Shows the WPF message box; closing it without a choice answers Close.</summary>
    public static class MessageBox
    {
        public static MeltazoMessageBoxResult Show(string message, string caption, MeltazoMessageBoxButton button)
        {
            return Show(message, caption, button, MeltazoMessageBoxImage.None, null);
        }

        public static MeltazoMessageBoxResult Show(string message, string caption, MeltazoMessageBoxButton button, Window owner)
        {
            return Show(message, caption, button, MeltazoMessageBoxImage.None, owner);
        }

        public static MeltazoMessageBoxResult Show(string message, string caption, MeltazoMessageBoxButton button, MeltazoMessageBoxImage image, Window owner)
        {
            var buttons = button == MeltazoMessageBoxButton.YesNo ? MessageBoxButton.YesNo
                        : button == MeltazoMessageBoxButton.YesNoCancel ? MessageBoxButton.YesNoCancel
                        : MessageBoxButton.OK;
            var icon = (MessageBoxImage)System.Enum.Parse(typeof(MessageBoxImage), image.ToString());
            var result = owner == null
                ? System.Windows.MessageBox.Show(message, caption, buttons, icon)
                : System.Windows.MessageBox.Show(owner, message, caption, buttons, icon);
            switch (result)
            {
                case MessageBoxResult.OK:
                    return MeltazoMessageBoxResult.OK;
                case MessageBoxResult.Cancel:
                    return MeltazoMessageBoxResult.Cancel;
                case MessageBoxResult.Yes:
                    return MeltazoMessageBoxResult.Yes;
                case MessageBoxResult.No:
                    return MeltazoMessageBoxResult.No;
                default:
                    return MeltazoMessageBoxResult.Close;
            }
        }
    }
}
