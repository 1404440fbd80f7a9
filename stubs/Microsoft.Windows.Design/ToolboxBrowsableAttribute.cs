// Stand-in for an outside library (the Visual Studio designer assembly Microsoft.Windows.Design):
// the designer attribute that tells whether a control is listed in the designer's toolbox.
using System;

namespace Microsoft.Windows.Design
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ToolboxBrowsableAttribute : Attribute
    {
        public ToolboxBrowsableAttribute(bool browsable)
        {
            Browsable = browsable;
        }

        public bool Browsable { get; private set; }
    }
}
