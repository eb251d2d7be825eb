/*
 * A list of boxed integers on CollectionBase that removes items by position.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace ClassLibrary1
{
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class IntegerCollection : CollectionBase
    {
        public void Add(int i)
        {
            List.Add(i);
        }

        /// <summary>
        /// Takes a position, not a value; on an empty collection Count - 1 is -1, so every index
        /// throws IndexOutOfRangeException.
        /// </summary>
        public void Remove(int Index)
        {
            // Check to see if there is an item at the supplied index.
            if (Index > checked(Count - 1) || Index < 0)
            {
                throw new System.IndexOutOfRangeException();
            }
            else
            {
                List.RemoveAt(Index);
            }
        }

        public int this[int Index]
        {
            get
            {
                return Convert.ToInt32(List[Index]);
            }
        }
    }
}
