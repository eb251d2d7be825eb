/*
 * Empty marker class with default and copy constructors; the copy constructor ignores its
 * argument.
 */
using System.Runtime.ExceptionServices;
using Microsoft.Win32;
using Microsoft.VisualC;
using Microsoft.VisualBasic;
using Microsoft.CSharp;
using System.Windows.Forms;

namespace cliext {
    internal class input_iterator_tag {
        public input_iterator_tag(input_iterator_tag right) {
        }

        public input_iterator_tag() {
        }
    }
}
