/*
 * Holds a name string together with a VBCollection stored in cVariables.
 */
using ClassLibrary1;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Scripting;
using Microsoft.CodeAnalysis.CSharp.Scripting;


namespace PAAppViewer3
{
    internal class CGroup
    {
        public string Name;
        public VBCollection cVariables;
    }
}
