/*
 * Maps keys to integers without regard to case by storing them lowercased, while TheKeys keeps
 * each key as first added, in order.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using Microsoft.VisualBasic;


namespace ClassLibrary1
{
    public class IntegerDictionaryAndKeyCollection : DictionaryBase
    {
        private StringCollection m_Keys;

        public void Add(string key, int intValue)
        {
            // The dictionary add runs first, so a duplicate such as "Ab" after "ab" throws before
            // TheKeys gets a second entry.
            Dictionary.Add(key.ToLower(), intValue);
            TheKeys.Add(key);
        }

        public int this[string key]
        {
            get
            {
                return Convert.ToInt32(Dictionary[key.ToLower()]);
            }
            set
            {
                // Setting an absent key adds it to the dictionary but not to TheKeys.
                Dictionary[key.ToLower()] = value;
            }
        }

        public bool Contains(string key)
        {
            return Dictionary.Contains(key.ToLower());
        }

        public IntegerDictionaryAndKeyCollection()
        {
            m_Keys = new StringCollection();
        }

        public StringCollection TheKeys
        {
            get => m_Keys;

            set => m_Keys = value;
        }
    }
}
