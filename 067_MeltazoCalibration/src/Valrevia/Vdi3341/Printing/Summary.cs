namespace Meltazo.Calibration.Valrevia.Vdi3341.Printing
{
   /// <summary>
   /// Class to hold print data for the Statistics report
   /// </summary>
   public class Summary
   {
      /// <summary>
      /// Gets or sets the index.
      /// </summary>
      public string Index { get; set; }

      /// <summary>
      /// Gets or sets the target.
      /// </summary>
      public string Target { get; set; }

      /// <summary>
      /// Gets or sets the forward scatter.
      /// </summary>
      public string FwScatter { get; set; }

      /// <summary>
      /// Gets or sets the forward mean.
      /// </summary>
      public string FwMean { get; set; }

      /// <summary>
      /// Gets or sets the positional deviation.
      /// </summary>
      public string PositionalDeviation { get; set; }

      /// <summary>
      /// Gets or sets the backward mean.
      /// </summary>
      public string BwMean { get; set; }

      /// <summary>
      /// Gets or sets the backward scatter.
      /// </summary>
      public string BwScatter { get; set; }
   }
}
