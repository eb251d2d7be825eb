/*
 * Empty marker class with only a default constructor; it holds no state.
 */
using System.Runtime.ExceptionServices;
using Microsoft.Win32;
using Microsoft.VisualC;
using Microsoft.VisualBasic;
using Microsoft.CSharp;
using System.Windows.Forms;

namespace cliext {
    internal class ForwardIteratorTag {
        public ForwardIteratorTag() {
        }
    }
}
