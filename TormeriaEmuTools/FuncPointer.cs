using System;

namespace Tormeria.EmuTools {
    // Delegate Declaration:
    internal delegate void FuncPointer();
}
