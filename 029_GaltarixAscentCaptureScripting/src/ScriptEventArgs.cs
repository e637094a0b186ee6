using System;

namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>What a script's PreDocument handler receives.</summary>
    public class PreDocumentEventArgs : EventArgs
    {
    }

    /// <summary>What a script's PreField handler receives.</summary>
    public class PreFieldEventArgs : EventArgs
    {
    }

    /// <summary>What a script's PreFolder handler receives.</summary>
    public class PreFolderEventArgs : EventArgs
    {
    }

    /// <summary>What a script's PreRecognition handler receives.</summary>
    public class PreRecognitionEventArgs : EventArgs
    {
    }
}
