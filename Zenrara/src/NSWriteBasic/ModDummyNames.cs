using System;
using System.Collections.Generic;

namespace Zenrara.NSWriteBasic
{
    /// <summary>
    /// Names for the unnamed variables of one group, so the written program can refer to them:
    /// unnamed observed variables get v1, v2, ... and other unnamed variables u1, u2, ..., skipping
    /// names (ignoring case) that the group already uses.
    /// </summary>
    internal static class ModDummyNames
    {
        private static Dictionary<int, string> dummyNames = new Dictionary<int, string>();

        public static void Init(PXMLPersist.CGroup group)
        {
            dummyNames = new Dictionary<int, string>();
            HashSet<string> used = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            for (int i = 1; i <= group.NElements; i++)
            {
                used.Add(group.Element(i).NameOrCaption.Trim());
            }
            int observed = 0;
            int unobserved = 0;
            for (int i = 1; i <= group.NElements; i++)
            {
                PXMLPersist.CElement e = group.Element(i);
                bool isObserved = e.O_type == PXMLPersist.CMultigroupModel.EnumElementType.OBS_VAR;
                if ((isObserved || e.O_type == PXMLPersist.CMultigroupModel.EnumElementType.CTRL_VAR) && e.NameOrCaption.Trim().Length == 0)
                {
                    string name;
                    do
                    {
                        name = isObserved ? "v" + (++observed) : "u" + (++unobserved);
                    } while (used.Contains(name));
                    used.Add(name);
                    dummyNames[i] = name;
                }
            }
        }

        /// <summary>The element's name or caption, or its dummy name when it has none.</summary>
        public static string DNameOrCaption(PXMLPersist.CElement e)
        {
            string name;
            return dummyNames.TryGetValue(e.MyIndex, out name) ? name : e.NameOrCaption;
        }
    }
}
