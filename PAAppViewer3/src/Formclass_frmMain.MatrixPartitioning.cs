/*
 * Splits a matrix element's column layout into several partitions and can merge them back again.
 * The matrix must begin with a nonpersist element followed by a scroll container, whose three
 * children hold the column list, the header row and the body rows. PartitionMatrix clones the
 * nonpersist element and makes a shallow copy of the scroll container for each partition, then
 * moves Module1.Nonpersist.columns columns into each copy. It marks the first and last scroll
 * containers with a "partition" attribute. UnpartitionMatrix reads those marks to fold every later
 * partition back into the first one, and RepartitionMatrix runs the two in that order.
 */
using System;
using System.Windows.Forms;
using mshtml;

namespace PAAppViewer3
{
    internal partial class Formclass_frmMain : Form
    {
        /// <summary>
        /// Rebuilds the partitions, for example after Module1.Nonpersist.columns has changed.
        /// </summary>
        private void RepartitionMatrix(IHTMLElement eMatrix)
        {
            IHTMLElement eNonpersist, eScrollContainer;

            eNonpersist = (IHTMLElement)((IHTMLDOMNode)eMatrix).firstChild;
            eScrollContainer = (IHTMLElement)((IHTMLDOMNode)eNonpersist).nextSibling;
            // Only a partitioned matrix has "first" on this scroll container, so an unpartitioned
            // matrix skips straight to PartitionMatrix.
            string partitionAttr = ModUtilities.GetTheAttribute(eScrollContainer, "partition");
            if (string.Equals(partitionAttr, "first", StringComparison.OrdinalIgnoreCase))
            {
                UnpartitionMatrix(eMatrix);
            }

            PartitionMatrix(eMatrix);
        }


        /// <summary>
        /// Expects the layout that PartitionMatrix leaves: after the first scroll container come
        /// pairs of a nonpersist clone and a scroll container, and the last pair carries "last".
        /// Afterwards only the first pair remains, holding every column.
        /// </summary>
        private void UnpartitionMatrix(IHTMLElement eMatrix)
        {
            IHTMLElement eNonpersist, eScrollContainer, eInner, eTable;

            eNonpersist = (IHTMLElement)((IHTMLDOMNode)eMatrix).firstChild;
            eScrollContainer = (IHTMLElement)((IHTMLDOMNode)eNonpersist).nextSibling;
            while (true)
            {
                // The nonpersist element of the next pair comes first, followed by that pair's
                // scroll container.
                eInner = (IHTMLElement)((IHTMLDOMNode)eScrollContainer).nextSibling;
                eTable = (IHTMLElement)((IHTMLDOMNode)eInner).nextSibling;
                AppendTableColumns(eScrollContainer, eTable);
                string partitionAttr = ModUtilities.GetTheAttribute(eTable, "partition");
                // Both branches remove the merged pair; only the "last" mark ends the walk.
                if (string.Equals(partitionAttr, "last", StringComparison.OrdinalIgnoreCase))
                {
                    ((IHTMLDOMNode)eInner).removeNode(true);
                    ((IHTMLDOMNode)eTable).removeNode(true);
                    break;
                }
                else
                {
                    ((IHTMLDOMNode)eInner).removeNode(true);
                    ((IHTMLDOMNode)eTable).removeNode(true);
                }
            }

            // Clearing the mark lets a later RepartitionMatrix treat the matrix as unpartitioned.
            eScrollContainer.removeAttribute("partition", 1);
        }

        /// <summary>
        /// Treats the three children of each scroll container as column list, header holder and
        /// body. For each one, it moves the second container's cells, apart from the first cell,
        /// onto the end of the first container's matching parent.
        /// </summary>
        private void AppendTableColumns(IHTMLElement eTable1, IHTMLElement eTable2)
        {
            IHTMLElement eColgroup1, eThead1, eTbody1;
            IHTMLElement eColgroup2, eThead2, eTbody2;

            eColgroup1 = (IHTMLElement)((IHTMLDOMNode)eTable1).firstChild;
            eThead1 = (IHTMLElement)((IHTMLDOMNode)eColgroup1).nextSibling;
            eTbody1 = (IHTMLElement)((IHTMLDOMNode)eThead1).nextSibling;
            eColgroup2 = (IHTMLElement)((IHTMLDOMNode)eTable2).firstChild;
            eThead2 = (IHTMLElement)((IHTMLDOMNode)eColgroup2).nextSibling;
            eTbody2 = (IHTMLElement)((IHTMLDOMNode)eThead2).nextSibling;

            AppendElements(eColgroup1, eColgroup2);
            AppendElements((IHTMLElement)((IHTMLDOMNode)eThead1).firstChild, (IHTMLElement)((IHTMLDOMNode)eThead2).firstChild);
            // Rows are matched from the bottom: with 5 rows in the first and 3 in the second, the
            // second's rows 0, 1 and 2 join rows 2, 3 and 4.
            int rows = ((IHTMLDOMNode)eTbody1).childNodes.length;
            for (int i = 0, limit = ((IHTMLDOMNode)eTbody2).childNodes.length; i < limit; i++)
            {
                object nodeFromT = ((IHTMLDOMNode)eTbody1).childNodes.item(rows - limit + i);
                IHTMLElement eParent1 = (IHTMLElement)nodeFromT;
                object nodeFromT2 = ((IHTMLDOMNode)eTbody2).childNodes.item(i);
                IHTMLElement eParent2 = (IHTMLElement)nodeFromT2;
                AppendElements(eParent1, eParent2);
            }
        }


        /// <summary>
        /// appendChild moves the node, so item(1) is always the next remaining child. With 4
        /// children, 3 are moved and child 0 stays. With 0 or 1 child, nothing is moved.
        /// </summary>
        private void AppendElements(IHTMLElement eParent1, IHTMLElement eParent2)
        {
            for (int i = 1, loopTo = ((IHTMLDOMNode)eParent2).childNodes.length - 1; i <= loopTo; i++)
            {
                ((IHTMLDOMNode)eParent1).appendChild(((IHTMLDOMNode)eParent2).childNodes.item(1));
            }
        }

        /// <summary>
        /// Columns are counted without the first child, which stays in every copy.
        /// </summary>
        private void PartitionMatrix(IHTMLElement eMatrix)
        {
            IHTMLElement eNonpersist, eScrollContainer, eTable1, eTable2;

            // A limit of zero, or a limit at or above the column count, leaves the matrix
            // untouched and unmarked.
            if (Module1.Nonpersist.columns == 0)
                return;
            eNonpersist = (IHTMLElement)((IHTMLDOMNode)eMatrix).firstChild;
            eScrollContainer = (IHTMLElement)((IHTMLDOMNode)eNonpersist).nextSibling;
            eTable1 = (IHTMLElement)((IHTMLDOMNode)eScrollContainer).firstChild;
            eTable2 = (IHTMLElement)((IHTMLDOMNode)eTable1).nextSibling;
            IHTMLElement eHeaderDiv;
            eHeaderDiv = (IHTMLElement)((IHTMLDOMNode)eTable2).nextSibling;
            int cols = (int)(eTable1.children.length - 1);
            if (Module1.Nonpersist.columns >= cols)
            {
                return;
            }

            // Each pass takes Module1.Nonpersist.columns columns until at most that many are left.
            // With 10 columns and a limit of 3, start goes 10, 7, 4, 1: three copies of 3, and 1
            // column stays in the original.
            int start = cols;
            while (start > Module1.Nonpersist.columns)
            {
                int count;
                count = Module1.Nonpersist.columns;
                if (count > start)
                    count = start;

                // Clone nonpersist
                {
                    // Each copy sits before the original nonpersist element, so copies keep the
                    // order in which they are made and the original pair ends up last.
                    IHTMLDOMNode withBlock = (IHTMLDOMNode)eNonpersist;
                    IHTMLElement eClone;
                    eClone = (IHTMLElement)((IHTMLDOMNode)eMatrix).insertBefore(withBlock.cloneNode(true), withBlock);
                }

                // Clone scrollcontainer.
                IHTMLElement eScrollClone;
                // Shallow clones keep the element's attributes but not its children; MoveChildren
                // then fills them.
                eScrollClone = (IHTMLElement)((IHTMLDOMNode)eScrollContainer).cloneNode(false);
                IHTMLElement eColumnTableClone;
                {
                    IHTMLDOMNode withBlock1 = (IHTMLDOMNode)eScrollClone;
                    IHTMLDOMNode withBlock2 = (IHTMLDOMNode)eTable1;
                    eColumnTableClone = (IHTMLElement)withBlock1.appendChild(withBlock2.cloneNode(false));
                    MoveChildren(eColumnTableClone, eTable1, count);
                    IHTMLElement eHeaderTableClone;
                    IHTMLElement eHeaderDivClone;
                    {
                        IHTMLDOMNode withBlock3 = (IHTMLDOMNode)eScrollClone;
                        eHeaderTableClone = (IHTMLElement)withBlock3.appendChild(((IHTMLDOMNode)eTable2).cloneNode(false));
                        IHTMLDOMNode withBlock4;
                        withBlock4 = ((IHTMLDOMNode)eTable2).firstChild;
                        IHTMLDOMNode withBlock5;
                        withBlock5 = (IHTMLDOMNode)eHeaderTableClone;
                        IHTMLDOMNode eTable2firstChild;
                        eTable2firstChild = withBlock4.cloneNode(false);
                        IHTMLDOMNode eTable2foo;
                        eTable2foo = withBlock5.appendChild(eTable2firstChild);
                        IHTMLElement eHeaderTableChildrenClone;
                        eHeaderTableChildrenClone = (IHTMLElement)eTable2foo;
                        MoveChildren(eHeaderTableChildrenClone, (IHTMLElement)((IHTMLDOMNode)eTable2).firstChild, count);
                        IHTMLDOMNode withBlock6;
                        withBlock6 = (IHTMLDOMNode)eScrollClone;
                        eHeaderDivClone = (IHTMLElement)withBlock6.appendChild(((IHTMLDOMNode)eHeaderDiv).cloneNode(false));
                        // After its cells move, a header row left with one child is removed. h is
                        // then lowered because the following rows shift down one index.
                        for (int h = 0; h < ((IHTMLDOMNode)eHeaderDiv).childNodes.length; h++)
                        {
                            IHTMLElement eTableHeader = (IHTMLElement)((IHTMLDOMNode)eHeaderDiv).childNodes.item(h);
                            IHTMLDOMNode withBlock7;
                            IHTMLDOMNode withBlock8;
                            withBlock7 = (IHTMLDOMNode)eHeaderDivClone;
                            withBlock8 = (IHTMLDOMNode)eTableHeader;
                            IHTMLElement eDiv1;
                            eDiv1 = (IHTMLElement)withBlock7.appendChild(withBlock8.cloneNode(false));
                            MoveChildren(eDiv1, eTableHeader, count);
                            if (((IHTMLDOMNode)eTableHeader).childNodes.length == 1)
                            {
                                withBlock8.removeNode(true);
                                h--;
                            }
                        }
                    }
                }
                {
                    IHTMLDOMNode withBlock9 = (IHTMLDOMNode)eMatrix;
                    withBlock9.insertBefore((IHTMLDOMNode)eScrollClone, (IHTMLDOMNode)eNonpersist);
                }

                start -= count;
            }
            {
                IHTMLElement withBlock10;
                // The first scroll container in the matrix is the first copy, which
                // UnpartitionMatrix and RepartitionMatrix look for.
                withBlock10 = (IHTMLElement)((IHTMLDOMNode)eMatrix).firstChild.nextSibling;
                withBlock10.setAttribute("partition", "first", 1);
                eScrollContainer.setAttribute("partition", "last", 1);
            }
        }
    }
}
