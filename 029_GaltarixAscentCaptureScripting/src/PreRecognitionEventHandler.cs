/*
 * Handler signature that takes the sender and a PreRecognitionEventArgs instance.
 */
namespace Galtarix.AscentCapture.Scripting
{
    public delegate void PreRecognitionEventHandler(object sender, PreRecognitionEventArgs e);
}
