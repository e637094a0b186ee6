/*
 * Handler signature that passes only the sender, with no event data and no way to return a value.
 */
namespace Galtarix.AscentCapture.Scripting
{
    public delegate void RecognitionBatchUnloadingHandler(object sender);
}
