using System;

namespace Galtarix.ACIS.ACISInterface
{
  /// <summary>
  /// This interface wraps an exported file result with the date file modified. It is
  /// used between the infrastructure common code and its exposure to the implementation
  /// in an adapter explicitly for file export, but can be used for other things as well
  /// such as non file contents describing what the file should be. 
  /// </summary>
  public interface IACIFile
  // PUBLIC: version
  {
    /// <summary>
    /// The file contents
    /// </summary>
    byte[] Contents { get; }

    /// <summary>
    /// The date file last modified 
    /// </summary>
    DateTime Modified { get; }
  }
}
