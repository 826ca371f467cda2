/*
 * Displays a vector icon that swaps between a full 32 by 32 drawing and a 16 by 16 compact drawing
 * depending on size, and recolours it for selected and disabled states. Subclasses feed parallel
 * lists of names, geometry text, fill keys and opacities to AddPathsToCanvas. That method builds
 * one Path per entry and sorts it onto one of two canvases, and the Viewbox scales whichever
 * canvas is the Child. Changes to IsEnabled and IsSelected both route through VisualStateManage,
 * which reads the Tag stored on each Path to restore its own fill when neither state applies.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;

namespace Meltazo.UI.Icons.LCPD
{
  public class IconPresenter : Viewbox
  {
    /// <summary>
    /// This is the size, in device-independent units, at or above which the full drawing is shown.
    /// It is also the side of the default canvas and twice the side of the compact one.
    /// </summary>
    private const double m_sizeThreshold = 32.0;

    public static readonly DependencyProperty IsSelectedProperty;

    public bool IsSelected
    {
      get => (bool) GetValue(IsSelectedProperty);
      set => SetValue(IsSelectedProperty, value);
    }

    /// <summary>
    /// Registers IsSelected with a false default and hooks IsEnabled for this type, so both
    /// properties feed the same state logic.
    /// </summary>
    static IconPresenter()
    {
      IsSelectedProperty = DependencyProperty.Register("IsSelected", typeof(bool), typeof(IconPresenter), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender, OnIsSelectedChanged));
      IsEnabledProperty.OverrideMetadata(typeof(IconPresenter), new UIPropertyMetadata(OnIsEnabledChanged));
    }

    /// <summary>
    /// Holds every path whose name lacks "Compact". The Viewbox scales this canvas's fixed 32 by 32
    /// size, not the bounds of its paths.
    /// </summary>
    internal Canvas m_canvasDefault = new Canvas
    {
      VerticalAlignment = VerticalAlignment.Center,
      HorizontalAlignment = HorizontalAlignment.Center,
      Width = m_sizeThreshold,
      Height = m_sizeThreshold
    };

    /// <summary>
    /// Holds the compact paths after they have been shifted to its origin, at a size of 16 by 16.
    /// </summary>
    internal Canvas m_canvasCompact = new Canvas
    {
      VerticalAlignment = VerticalAlignment.Center,
      HorizontalAlignment = HorizontalAlignment.Center,
      Width = m_sizeThreshold / 2,
      Height = m_sizeThreshold / 2
    };

    /// <summary>
    /// This is the top-left corner of the 48..64 by 8..24 source area in which compact geometry is
    /// drawn.
    /// </summary>
    readonly Point COMPACT_CANVAS_OFFSET = new Point(48, 8);

    /// <summary>
    /// Subclass constructors run this implicitly before they fill their lists, so the full drawing
    /// is shown until a size change says otherwise.
    /// </summary>
    public IconPresenter()
    {
      Child = m_canvasDefault;
    }

    public IconPresenter(List<string> nameData, List<string> pathData, List<string> fillData, List<double> opacityData)
    {
      Child = m_canvasDefault;

      AddPathsToCanvas(nameData: nameData, pathData: pathData, fillData: fillData, opacityData: opacityData);
    }

    /// <summary>
    /// Whichever of the four size properties changed last decides the canvas. For example, a width
    /// of 40 followed by a height of 20 leaves the compact canvas showing. Setting Width back to
    /// NaN compares false, so it also picks compact.
    /// </summary>
    protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
    {
      if (e.Property == ActualHeightProperty || e.Property == ActualWidthProperty || e.Property == WidthProperty || e.Property == HeightProperty)
      {
        // For example, an ActualWidth of 32 keeps the default canvas, while 31.9 switches to the
        // compact one.
        if ((double) e.NewValue >= m_sizeThreshold)
        {
          if (Child != m_canvasDefault)
            Child = m_canvasDefault;
        }
        else
        {
          if (Child != m_canvasCompact)
            Child = m_canvasCompact;
        }
      }
      base.OnPropertyChanged(e);
    }

    /// <summary>
    /// Combines the new IsEnabled value with the current IsSelected to choose one of four states.
    /// </summary>
    private static void OnIsEnabledChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
    {
      IconPresenter iconPresenter = (IconPresenter) sender;
      if ((bool) e.NewValue)
      {
        if (iconPresenter.IsSelected)
          iconPresenter.VisualStateManage(VisualState.Selected);
        else
          iconPresenter.VisualStateManage(VisualState.Default);
      }
      else if (iconPresenter.IsSelected)
        iconPresenter.VisualStateManage(VisualState.Disabled | VisualState.Selected);
      else
        iconPresenter.VisualStateManage(VisualState.Disabled);
    }

    /// <summary>
    /// Mirrors OnIsEnabledChanged: the new IsSelected value is combined with the current IsEnabled.
    /// </summary>
    private static void OnIsSelectedChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
    {
      IconPresenter iconPresenter = (IconPresenter) sender;
      if ((bool) e.NewValue)
      {
        if (iconPresenter.IsEnabled)
          iconPresenter.VisualStateManage(VisualState.Selected);
        else
          iconPresenter.VisualStateManage(VisualState.Disabled | VisualState.Selected);
      }
      else if (iconPresenter.IsEnabled)
        iconPresenter.VisualStateManage(VisualState.Default);
      else
        iconPresenter.VisualStateManage(VisualState.Disabled);
    }

    /// <summary>
    /// The two handlers only ever pass values 0 to 3, so they never reach the throwing branch.
    /// </summary>
    private void VisualStateManage(VisualState state)
    {
      switch (state)
      {
        case VisualState.Default:
          Opacity = 1.0;
          // Restores each path's own fill from the key kept in its Tag, undoing any state colour.
          foreach (Path compactHmiIcon in m_canvasCompact.Children)
            compactHmiIcon.SetResourceReference(Shape.FillProperty, compactHmiIcon.Tag.ToString());
          foreach (Path child in m_canvasDefault.Children)
            child.SetResourceReference(Shape.FillProperty, child.Tag.ToString());
          break;
        case VisualState.Selected:
          Opacity = 1.0;
          SetPathsFill("UI.BrushesSelected");
          break;
        case VisualState.Disabled:
          // Dims the whole control to 35 percent, and each path's own opacity still multiplies
          // with this.
          Opacity = 0.35;
          SetPathsFill("UI.BrushesDefault");
          break;
        case VisualState.Disabled | VisualState.Selected:
          Opacity = 0.35;
          SetPathsFill("UI.BrushesSelected");
          break;
        default:
          throw new ArgumentOutOfRangeException();
      }
    }

    /// <summary>
    /// Both canvases are recoloured, including the one not currently shown, so the state survives a
    /// size change that swaps the Child.
    /// </summary>
    private void SetPathsFill(string colour)
    {
      foreach (Path compactHmiIcon in m_canvasCompact.Children)
        compactHmiIcon.SetResourceReference(Shape.FillProperty, colour);
      foreach (Path child in m_canvasDefault.Children)
        child.SetResourceReference(Shape.FillProperty, colour);
    }

    /// <summary>
    /// Walks the lists by index up to nameData.Count, so the other three lists need at least that
    /// many entries. A hex fill is replaced inside fillData itself, which changes the caller's
    /// list.
    /// </summary>
    internal void AddPathsToCanvas(List<string> nameData, List<string> pathData, List<string> fillData, List<double> opacityData)
    {
      for (int i = 0; i < nameData.Count; i++)
      {
        Path path = new Path();
        try
        {
          // On a bad string the Path keeps null Data and is still configured below. The null check
          // then skips it, so the icon simply lacks that shape after the message box.
          path.Data = Geometry.Parse(pathData[i]);
        }
        catch (FormatException)
        {
          MessageBox.Show("The geometry: " + pathData[i] + " could not be parsed. The path will not be displayed");
        }

        // Any value lacking "UI." counts as a hex colour, and a value that matches nothing becomes
        // UI.BrushesDefault.
        if (!fillData[i].Contains("UI."))
          fillData[i] = GetResourceNameFromHex(fillData[i]);

        // Because this is a resource reference, the fill follows the brush if the resource is
        // replaced later.
        path.SetResourceReference(Shape.FillProperty, fillData[i]);
        // Tag keeps the key so the Default state can restore it after SetPathsFill has overwritten
        // the fill.
        path.Tag = fillData[i];
        path.Opacity = opacityData[i];
        path.Name = nameData[i];

        if (path.Data != null)
        {
          if (path.Name.Contains("Compact"))
          {
            // The bounds cancel out below: X = -bounds.X + (bounds.X - 48) = -48 and Y = -8 for
            // every compact path. For example, a path spanning 51..61 moves to 3..13.
            Rect bounds = path.Data.GetRenderBounds(new Pen(Brushes.Black, 0));
            double horOrigin = bounds.X;
            double verOrigin = bounds.Y;
            double horDistToOrigin = horOrigin - COMPACT_CANVAS_OFFSET.X;
            double verDistToOrigin = verOrigin - COMPACT_CANVAS_OFFSET.Y;
            
            TranslateTransform translateTransform = new TranslateTransform();
            translateTransform.X = -horOrigin + horDistToOrigin;
            translateTransform.Y = -verOrigin + verDistToOrigin;

            path.RenderTransformOrigin = new Point(0, 0);
            path.RenderTransform = translateTransform;

            m_canvasCompact.Children.Add(path);
          }
          else
          {
            m_canvasDefault.Children.Add(path);
          }
        }
      }
    }

    /// <summary>
    /// One path built by its icon (Play) goes in as one entry of the four lists, so it takes the
    /// same fill, Tag and canvas. Its name picks the canvas by "Compact" in any case.
    /// </summary>
    internal void AddPathToCanvas(Path path)
    {
      // AddPathsToCanvas tests names case-sensitively, so the name is normalised here to "Compact"
      // or "Default" rather than reusing the Path's own name.
      string name = path.Name.IndexOf("Compact", StringComparison.OrdinalIgnoreCase) >= 0 ? "Compact" : "Default";
      // The geometry goes out as invariant text and is parsed again into a new Path, so the given
      // Path object is never added. Data and Tag must be non-null here.
      AddPathsToCanvas(new List<string> { name }, new List<string> { path.Data.ToString(System.Globalization.CultureInfo.InvariantCulture) }, new List<string> { path.Tag.ToString() }, new List<double> { path.Opacity });
    }

    /// <summary>
    /// Matches exactly and case-sensitively on a "#RRGGBB" string, with two listed values leading
    /// to each brush key. Any other text, including lowercase hex or a value with an alpha part,
    /// gives UI.BrushesDefault.
    /// </summary>
    public static string GetResourceNameFromHex(string hexValue)
    {
      string key = hexValue;
      switch (key)
      {
          case "#84E3FF":
              return "UI.BrushesBlue";
          case "#8EE43F":
              return "UI.BrushesGreen";
          case "#FF983B":
              return "UI.BrushesOrange";
          case "#E081E8":
              return "UI.BrushesPurple";
          case "#FF626D":
              return "UI.BrushesRed";
          case "#939DCF":
              return "UI.BrushesSlateBlue";
          case "#5CBA9E":
              return "UI.BrushesSeaGreen";
          case "#C46B90":
              return "UI.BrushesMerlot";
          case "#F9EE80":
              return "UI.BrushesYellow";
          case "#CCD84F":
              return "UI.BrushesLime";
          case "#1C8BCA":
              return "UI.BrushesBlue";
          case "#6A932D":
              return "UI.BrushesGreen";
          case "#FF5600":
              return "UI.BrushesOrange";
          case "#92278F":
              return "UI.BrushesPurple";
          case "#D12B36":
              return "UI.BrushesRed";
          case "#4967AA":
              return "UI.BrushesSlateBlue";
          case "#238B6A":
              return "UI.BrushesSeaGreen";
          case "#962755":
              return "UI.BrushesMerlot";
          case "#F1C800":
              return "UI.BrushesYellow";
          case "#ADCA2E":
              return "UI.BrushesLime";
          default:
            return "UI.BrushesDefault";
      }
    }

    /// <summary>
    /// Flags lets Disabled | Selected, value 3, act as a state of its own in the switch.
    /// </summary>
    [Flags]
    private enum VisualState
    {
      Default = 0,
      Disabled = 1,
      Selected = 2,
    }
  }
}
