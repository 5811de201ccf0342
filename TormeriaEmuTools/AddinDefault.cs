/*
 * Stores an assembly file path and type name, then builds an add-in default page from them on
 * request.
 */
using System;

namespace Tormeria.EmuTools
{
    internal class AddinDefault
    {
        public string Assembly;
        public string TypeName;

        public AddinDefault(string assembly, string typeName)
        {
            this.Assembly = assembly;
            this.TypeName = typeName;
        }

        public Interface.Addin.Default.IAddinDefaultPage CreateObject()
        {
            // Each call makes a new instance; the cast throws if the named type is not a default
            // page.
            return (Interface.Addin.Default.IAddinDefaultPage)System.Activator.CreateInstanceFrom(Assembly, TypeName).Unwrap();
        }
    }
}
