/*
 * Handler signature that takes the sender and a PreFolderEventArgs instance.
 */
namespace Galtarix.AscentCapture.Scripting
{
    public delegate void PreFolderEventHandler(object sender, PreFolderEventArgs e);
}
