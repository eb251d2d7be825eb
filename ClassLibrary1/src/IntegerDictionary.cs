/*
 * Maps case-sensitive string keys to integers on DictionaryBase.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace ClassLibrary1
{
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class IntegerDictionary : DictionaryBase
    {
        public void Add(string key, int intValue)
        {
            // Throws ArgumentException for a key that is already present; the indexer's setter
            // adds or replaces instead.
            Dictionary.Add(key, intValue);
        }

        public int this[string key]
        {
            get
            {
                // A missing key reads as 0, because the Hashtable returns null and
                // Convert.ToInt32(null) gives 0.
                return Convert.ToInt32(Dictionary[key]);
            }
            set
            {
                Dictionary[key] = value;
            }
        }

        public bool Contains(string key)
        {
            return Dictionary.Contains(key);
        }
    }
}
