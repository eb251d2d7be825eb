/*
 * Holds a parameter's label and a used flag. The label comes from a managed string or from native
 * characters through uu.StringConvert. op_Equality returns 1 when labels match under ordinal
 * case-insensitive comparison, else 0.
 */
using System;
using System.Runtime.ExceptionServices;
using Microsoft.Win32;
using Microsoft.VisualC;
using Microsoft.VisualBasic;
using Microsoft.CSharp;
using System.Windows.Forms;
internal class CParameter {
    private string m_label;
    /// <summary>
    /// 0 until setUsed sets it to 1; the copy constructor carries it over.
    /// </summary>
    private int m_used;

    public string label() {
        return m_label;
    }

    public unsafe void setLabel(char* s) {
        m_label = uu.StringConvert(s);
    }

    public int used() {
        return m_used;
    }

    public void setUsed() {
        m_used = 1;
    }

    public CParameter(CParameter c) {
        m_label = string.Copy(c.m_label);
        m_used = c.m_used;
    }

    public CParameter() {
        m_label = "";
        m_used = 0;
    }

    public CParameter(string s) {
        m_label = string.Copy(s);
        m_used = 0;
    }

    public unsafe CParameter(char* s) {
        m_label = uu.StringConvert(s);
        m_used = 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public int op_Equality(CParameter a) {
        // Only the label counts, so "A1" and "a1" are equal whatever their used flags.
        if (string.Equals(m_label, a.m_label, StringComparison.OrdinalIgnoreCase)) {
            return 1;
        }
        return 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public int op_LessThan(CParameter a) {
        return 1;
    }
}
