/*
 * Shows s2, a blank line and the exception's message in a message box titled s1.
 */
using System;
using System.Windows.Forms;

namespace WellaVik
{
  class YHandler
  {
    public static void PushReport(string s1, string s2, Exception ex)
    {
      MessageBox.Show(s2 + "\r\n\r\n" + ex.Message, s1);
    }
  }
}
