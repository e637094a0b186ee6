using System;

namespace Galtarix.AscentCapture.Scripting
{
    // The base classes that the .NET script projects of 065 derive from. The script hosts (the
    // Validation and Recognition modules) that load and drive the scripts are not here.

    /// <summary>Base of a document class's validation script.</summary>
    public class DocumentValidationScript
    {
    }

    /// <summary>Base of a folder class's validation script.</summary>
    public class FolderValidationScript
    {
    }

    /// <summary>Base of a recognition profile's script.</summary>
    public class RecognitionScript
    {
    }

    /// <summary>An index field as a validation script sees it.</summary>
    public class FieldScript
    {
    }

    /// <summary>Binds a script's FieldScript variable to the index field of this name.</summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public sealed class IndexFieldVariableAttribute : Attribute
    {
        public IndexFieldVariableAttribute(string strFieldName)
        {
            FieldName = strFieldName;
        }

        public string FieldName { get; private set; }
    }
}
