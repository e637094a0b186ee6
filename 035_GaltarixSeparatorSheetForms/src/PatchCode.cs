using System.ComponentModel;

namespace Galtarix.SeparatorSheet.Forms
{
    /// <summary>
    /// Patch separator sheet code.
    /// </summary>
    public enum PatchCode
    {
        /// <summary>No patch code.</summary>
        [Description("None")]
        None = 0,

        /// <summary>Patch code T.</summary>
        [Description("Patch T")]
        PatchT = 1 << 3 | 1 << 1,

        /// <summary>Patch code I.</summary>
        [Description("Patch I")]
        Patch1 = 1 << 1 | 1 << 0,

        /// <summary>Patch code II.</summary>
        [Description("Patch II")]
        Patch2 = 1 << 3 | 1 << 0,

        /// <summary>Patch code III.</summary>
        [Description("Patch III")]
        Patch3 = 1 << 2 | 1 << 0,

        /// <summary>Patch code IV.</summary>
        [Description("Patch IV")]
        Patch4 = 1 << 2 | 1 << 1,

        /// <summary>Patch code VI.</summary>
        [Description("Patch VI")]
        Patch6 = 1 << 3 | 1 << 2,

        // The names that the separator-sheet program (047) uses for the same codes.
        pcNone = None,
        pcPatchI = Patch1,
        pcPatchII = Patch2,
        pcPatchIII = Patch3,
        pcPatchIV = Patch4,
        pcPatchVI = Patch6,
        pcPatchT = PatchT,
    }
}
