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
    internal class output_iterator_tag {
        public output_iterator_tag(output_iterator_tag right) {
        }

        public output_iterator_tag() {
        }
    }
}
