/*
 * Keeps objects in order alongside an optional string key for each position, using one-based
 * positions like Visual Basic's Collection. Two parallel lists share each index, so every insert
 * and removal touches both. Add turns a before/after argument, given as a key or a one-based
 * number, into a zero-based insert index.
 */
using System.Collections.Generic;

   public class VBCollection : System.Collections.IEnumerable
   {
       private List<object> objects = new List<object>();
       private List<string> keys = new List<string>();

       public void Add(object newObject, string key = null, object before = null, object after = null)
       {
           if (after != null)
           {
               // A numeric after n is one-based, so index n lands right behind item n (after=2
               // inserts at index 2, third place). A key inserts just past that key's item.
               if (after is string) Insert(newObject, KeyIndex(after as string) + 1, key); else Insert(newObject, (int)after, key);
           }
           else if (before != null)
           {
               // A numeric before n maps to index n-1 and takes position n itself. A key inserts
               // at that key's index, pushing the keyed item back.
               if (before is string) Insert(newObject, KeyIndex(before as string), key); else Insert(newObject, (int)before - 1, key);
           }
           else Insert(newObject, objects.Count, key);
       }

       // Keys are compared without regard to case, as in Visual Basic's Collection.
       private int KeyIndex(string key)
       {
           return keys.FindIndex(k => string.Equals(k, key, System.StringComparison.OrdinalIgnoreCase));
       }

       private void Insert(object newObject, int index, string key)
       {
           objects.Insert(index, newObject);
           keys.Insert(index, key);
       }

       public void Clear()
       {
           objects.Clear();
           keys.Clear();
       }

       public bool Contains(string key)
       {
           return KeyIndex(key) >= 0;
       }

       public int Count
       {
           get { return objects.Count; }
       }

       public void Remove(string key)
       {
           // An unknown key gives index -1, which makes List.RemoveAt throw.
           RemoveAt(KeyIndex(key));
       }

       public void Remove(int positionOneBased)
       {
           RemoveAt(positionOneBased - 1);
       }

       private void RemoveAt(int index)
       {
           objects.RemoveAt(index);
           keys.RemoveAt(index);
       }

       public object this[int positionOneBased]
       {
           get { return objects[positionOneBased - 1]; }
       }

       public object this[string key]
       {
           get { return objects[KeyIndex(key)]; }
       }

       public System.Collections.IEnumerator GetEnumerator()
       {
           return objects.GetEnumerator();
       }
   }
