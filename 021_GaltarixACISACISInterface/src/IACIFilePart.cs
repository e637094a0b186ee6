namespace Galtarix.ACIS.ACISInterface
{
    /// <summary>
    /// This interface wraps an exported file part result and its setails
    /// </summary>
    public interface IACIFilePart : IACIFile
    // PUBLIC: version
    {
        /// <summary>
        /// The total file size 
        /// </summary>
        long Size { get; }
    }
}
