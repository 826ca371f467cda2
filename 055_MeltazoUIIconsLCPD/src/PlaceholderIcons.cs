/*
 * Placeholder icon classes, each handing IconPresenter four parallel lists from PlaceholderShapes:
 * state names, path data, brush keys and opacities. Each list has one entry per name in Names.
 * Index 0 and 2 carry a frame at opacity 0 with the default brush, and index 1 and 3 carry the
 * visible shape at opacity 1 with the class's tint. Tinted variants derive from a base whose
 * protected constructor takes the brush key, so only that key changes between them.
 */
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
  // Plain placeholders for icons that the capture and analysis programs name and this library does
  // not hold: the usual invisible frames with one simple shape at each size, tinted like their names.

  public class Humidity : IconPresenter
  {
    /// <summary>
    /// The public constructor supplies the default brush. HumidityOrange and HumidityRed reach the
    /// protected constructor with their own key.
    /// </summary>
    public Humidity() : this("UI.BrushesDefault") { }

    protected Humidity(string fill) : base(PlaceholderShapes.Names, PlaceholderShapes.Drop, PlaceholderShapes.Fills(fill), PlaceholderShapes.Opacities) { }
  }

  public class HumidityOrange : Humidity
  {
    public HumidityOrange() : base("UI.BrushesOrange") { }
  }

  public class HumidityRed : Humidity
  {
    public HumidityRed() : base("UI.BrushesRed") { }
  }

  public class ConnectionStatusWhite : IconPresenter
  {
    public ConnectionStatusWhite() : this("UI.BrushesDefault") { }

    protected ConnectionStatusWhite(string fill) : base(PlaceholderShapes.Names, PlaceholderShapes.Dot, PlaceholderShapes.Fills(fill), PlaceholderShapes.Opacities) { }
  }

  public class ConnectionStatusBlue : ConnectionStatusWhite
  {
    public ConnectionStatusBlue() : base("UI.BrushesBlue") { }
  }

  public class ConnectionStatusGreen : ConnectionStatusWhite
  {
    public ConnectionStatusGreen() : base("UI.BrushesGreen") { }
  }

  public class ConnectionStatusRed : ConnectionStatusWhite
  {
    public ConnectionStatusRed() : base("UI.BrushesRed") { }
  }

  public class WeatherStationWhite : IconPresenter
  {
    public WeatherStationWhite() : base(PlaceholderShapes.Names, PlaceholderShapes.Mast, PlaceholderShapes.Fills("UI.BrushesDefault"), PlaceholderShapes.Opacities) { }
  }

  public class Yaw : IconPresenter
  {
    public Yaw() : base(PlaceholderShapes.Names, PlaceholderShapes.Turn, PlaceholderShapes.Fills("UI.BrushesDefault"), PlaceholderShapes.Opacities) { }
  }

  public class Messages : IconPresenter
  {
    /// <summary>
    /// Unlike Humidity, the protected constructor also takes the shape. MessageError and
    /// MessageQuestion draw a Dot and MessageWarning a Warning shape, not the Bubble.
    /// </summary>
    public Messages() : this(PlaceholderShapes.Bubble, "UI.BrushesDefault") { }

    protected Messages(List<string> shape, string fill) : base(PlaceholderShapes.Names, shape, PlaceholderShapes.Fills(fill), PlaceholderShapes.Opacities) { }
  }

  public class MessageError : Messages
  {
    public MessageError() : base(PlaceholderShapes.Dot, "UI.BrushesRed") { }
  }

  public class MessageQuestion : Messages
  {
    public MessageQuestion() : base(PlaceholderShapes.Dot, "UI.BrushesBlue") { }
  }

  public class MessageWarning : Messages
  {
    public MessageWarning() : base(PlaceholderShapes.Warning, "UI.BrushesOrange") { }
  }

  internal static class PlaceholderShapes
  {
    /// <summary>
    /// Being expression-bodied, each read builds a new list, so a presenter that changes its copy
    /// leaves the next icon's lists untouched.
    /// </summary>
    internal static List<string> Names => new List<string> { "Default0", "Default1", "Compact0", "Compact1" };

    /// <summary>
    /// The zeros line up with the frame entries that Shape puts at index 0 and 2, keeping the
    /// frames invisible. The ones line up with the shapes.
    /// </summary>
    internal static List<double> Opacities => new List<double> { 0, 1, 0, 1 };

    internal static List<string> Drop => Shape("M16,4L24,18C24,23 20,27 16,27 12,27 8,23 8,18L16,4z", "M56,10L60,17C60,20 58,22 56,22 54,22 52,20 52,17L56,10z");

    internal static List<string> Dot => Shape("M16,6A10,10 0 1 1 15.9,6z", "M56,11A5,5 0 1 1 55.9,11z");

    internal static List<string> Mast => Shape("M15,4L17,4 17,28 15,28z M8,8L24,8 24,10 8,10z M10,14L22,14 22,16 10,16z", "M55,10L57,10 57,22 55,22z M51,12L61,12 61,13 51,13z M52,15L60,15 60,16 52,16z");

    internal static List<string> Turn => Shape("M6,16A10,10 0 1 1 16,26L16,23A7,7 0 1 0 9,16L12,16 7.5,21 3,16z", "M51,16A5,5 0 1 1 56,21L56,19.5A3.5,3.5 0 1 0 52.5,16L54,16 51.7,18.5 49.5,16z");

    internal static List<string> Bubble => Shape("M5,6L27,6 27,22 14,22 8,27 8,22 5,22z", "M50,10L62,10 62,19 55,19 52,22 52,19 50,19z");

    internal static List<string> Warning => Shape("M16,4L29,27 3,27z", "M56,9L63,22 49,22z");

    /// <summary>
    /// The frames keep the default brush and only the shapes take the given key, so
    /// Fills("UI.BrushesRed") gives default, red, default, red.
    /// </summary>
    internal static List<string> Fills(string fill) => new List<string> { "UI.BrushesDefault", fill, "UI.BrushesDefault", fill };

    /// <summary>
    /// Puts the fixed frame path before each size's shape, giving frame, full, frame, compact to
    /// match Default0, Default1, Compact0, Compact1 in Names.
    /// </summary>
    private static List<string> Shape(string full, string compact) => new List<string> { "M32,32L0,32 0,0 32,0 32,32z", full, "M64,24L48,24 48,8 64,8 64,24z", compact };
  }
}
