using System;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Persistence.Writers
{
  /// <summary>
  /// File Writer interface
  /// </summary>
  public interface IFileWriter
  {
    /// <summary>
    /// Writes a file
    /// </summary>
    /// <param name="path">The path.</param>
    /// <param name="test">The test.</param>
    /// <param name="channelName">Name of the channel.</param>
    void Write(Uri path, ITestDocument test, string channelName);
  }
}
