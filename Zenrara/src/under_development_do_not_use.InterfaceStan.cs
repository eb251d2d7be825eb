/*
 * Declares the Stan holder under InterfaceProperties, which has only an empty constructor and no
 * Show method or setting accessors.
 */
using static Zenrara_4.Interface;
using System.Windows.Controls;
using Zenrara_4;
namespace Zenrara
{
    public partial class under_development_do_not_use
    {
        public partial class View
        {
            public partial class InterfaceProperties
            {
                public class Stan
                {
                    public Stan() {
                    }
                }
            }
        }
    }
}
