/*
 * Handlers may assign ImageFileRequired, and because it is passed by ref, the invoker reads the
 * changed value after the call.
 */
namespace Galtarix.AscentCapture.Scripting
{
    public delegate void RecognitionBatchLoadingHandler(object sender, ref bool ImageFileRequired);
}
