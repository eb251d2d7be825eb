/*
 * Holds path diagram element collections in a 1-based list over CollectionBase, so index 1 is the
 * first item; Remove rejects indexes below 1 or above Count.
 */
using System;
using System.Collections.Generic;

namespace Zenrara
{
    public class PDElementCollectionCollection : System.Collections.CollectionBase  // no access to internal .NET Collection
    {
        public void Add(PDElementCollection colPDE)
        {
            List.Add(colPDE);
        }

        public void Remove(int Index)
        {
            if (Index > Count || Index < 1)
            {
                throw new System.IndexOutOfRangeException();
            }

            List.RemoveAt(Index - 1);
        }

        /// <summary>
        /// No range check here; an out-of-range Index fails inside CollectionBase's List.
        /// </summary>
        public PDElementCollection this[int Index]
        {
            get { return ((PDElementCollection)(List[Index - 1])); }
        }
    }
}
