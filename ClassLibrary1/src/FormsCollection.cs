/*
 * Two typed lists built on CollectionBase, one holding forms and one holding controls.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.ComponentModel;

namespace ClassLibrary1
{

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class FormsCollection : CollectionBase
    {
        public void Add(Form f)
        {
            // Adding goes through InnerList and skips CollectionBase's OnInsert and OnValidate
            // hooks; the indexer reads through List and casts each item.
            InnerList.Add(f);
        }

        public void Remove(Form f)
        {
            // Removing an item that is not in the list does nothing.
            InnerList.Remove(f);
        }

        public Form this[int Index]
        {
            get
            {
                return (Form)List[Index];
            }
        }
    }

    //MyControlCollection
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class MyControlCollection : CollectionBase
    {
        public void Add(Control c)
        {
            InnerList.Add(c);
        }

        public void Remove(Control c)
        {
            InnerList.Remove(c);
        }

        public Control this[int Index]
        {
            get
            {
                return (Control)List[Index];
            }
        }
    }
}
