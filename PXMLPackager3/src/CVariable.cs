/*
 * Holds a variable's name and label as two mutable strings, both null until assigned.
 */
namespace PXMLPackager3
{
    class CVariable
    {
        string m_VName;

        public string VName
        {
            get { return m_VName; }
            set { m_VName = value; }
        }
        string m_VLabel;

        public string VLabel
        {
            get { return m_VLabel; }
            set { m_VLabel = value; }
        }
    }
}
