/*
 * Holds a variable's name and an integer role. The name can be set from a managed string or from
 * native characters, and cname returns it as native text through Module1.CstrFromString.
 * op_Equality returns 1 only when the names match under ordinal case-insensitive comparison and
 * the roles are equal.
 */
using System;
using System.Runtime.ExceptionServices;
using Microsoft.Win32;
using Microsoft.VisualC;
using Microsoft.VisualBasic;
using Microsoft.CSharp;
using System.Windows.Forms;
public class ZenraraVariable {
    private string m_name;
    private int m_role;

    public unsafe char* cname() {
        char* returnValue;

        // Each call builds a fresh native string from m_name.
        returnValue = Module1.CstrFromString(m_name);
        System.GC.KeepAlive(this);
        return returnValue;
    }

    public string sname() {
        return m_name;
    }

    public int role() {
        return m_role;
    }

    public void setName(string s) {
        m_name = string.Copy(s);
    }

    public unsafe void setName(char* s) {
        m_name = uu.StringConvert(s);
    }

    public void setRole(int role) {
        m_role = role;
    }

    public ZenraraVariable(ZenraraVariable a) {
        m_name = string.Copy(a.m_name);
        m_role = a.m_role;
    }

    public ZenraraVariable() {
        m_name = "";
        m_role = 0;
    }

    public unsafe ZenraraVariable(char* s) {
        m_name = uu.StringConvert(s);
        m_role = 0;
    }

    public ZenraraVariable(string s) {
        m_name = string.Copy(s);
        m_role = 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public int op_Equality(ZenraraVariable a) {
        // The same name with different roles compares unequal, so the role must match as well.
        if (string.Equals(m_name, a.m_name, StringComparison.OrdinalIgnoreCase) && m_role == a.m_role) {
            return 1;
        }
        return 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public int op_LessThan(ZenraraVariable a) {
        return 1;
    }
}
