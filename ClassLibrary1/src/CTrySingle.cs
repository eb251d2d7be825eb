/*
 * Hands out one lazily created shared instance through Instance, whose static counter Increment
 * raises with checked addition, throwing OverflowException when an int would overflow.
 */
using System.Windows.Forms;
namespace ClassLibrary1{
	internal class CTrySingle {
		private static CTrySingle FInstance = null;
		private  static int XCounter;
		private CTrySingle() {
		}
		public static CTrySingle Instance  {
			get {
				if ((FInstance == null)) {
					FInstance = new CTrySingle();
				}
				return FInstance;
			}
		}

		public void Increment(int k) {
			XCounter =checked( XCounter+k);
		}
		public int GetCounter() {
			return XCounter;
		}
	}
}
