/*
 * Handler signature that takes the sender and a PreDocumentEventArgs instance.
 */
namespace Galtarix.AscentCapture.Scripting
{
    public delegate void PreDocumentEventHandler(object sender, PreDocumentEventArgs e);
}
