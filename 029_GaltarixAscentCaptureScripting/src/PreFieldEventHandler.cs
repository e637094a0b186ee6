/*
 * Handler signature that takes the sender and a PreFieldEventArgs instance.
 */
namespace Galtarix.AscentCapture.Scripting
{
    public delegate void PreFieldEventHandler(object sender, PreFieldEventArgs e);
}
