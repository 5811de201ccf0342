/*
 * Pairs an assembly file path with a type name so an add-in page can be created from them later.
 */
using System;
using Tormeria.EmuTools.Interface.Addin;

namespace Tormeria.EmuTools
{
    internal class AddinEntry
    {
        public string Assembly;
        public string TypeName;

        public AddinEntry(string assembly, string typeName)
        {
            this.Assembly = assembly;
            this.TypeName = typeName;
        }

        public Interface.Addin.IAddinPage CreateObject()
        {
            // Loads the type from the assembly file and calls its parameterless constructor; the
            // cast throws for a non-page type.
            return (Interface.Addin.IAddinPage)System.Activator.CreateInstanceFrom(Assembly, TypeName).Unwrap();
        }
    }
}
