namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model {
   /// <summary>
   /// This is a static helper, and the private constructor blocks instantiation.
   /// </summary>
   internal class Hresult {
      #region Construction

      /// <summary>
      /// Prevents a default instance of the Hresult class from being created.
      /// </summary>
      private Hresult() {
      }

      #endregion

      #region Methods

      /// <summary>
      /// Indicates whether Hresult value indicates success or failure.
      /// </summary>
      /// <param name="status">Status code.</param>
      /// <returns>True if status indicates success otherwise false.</returns>
      public static bool Succeeded(int status) {
         // HRESULT severity is the sign bit, so zero and any positive code count as success and
         // any negative code, e.g. 0x80070005 read as an int, counts as failure.
         return status >= 0;
      }
      #endregion
   }
}
