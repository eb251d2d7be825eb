/*
 * Keeps model records, each holding only a constraints string, in a collection that uses 1-based
 * indexes. Remove checks the index against 1..Count and throws IndexOutOfRangeException. The
 * indexer does no check of its own and just subtracts one, so index 0 fails inside the underlying
 * list.
 */
using ActiproSoftware.Windows.Controls;
using ClassLibrary1;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using MathNet.Numerics.Statistics;
using Brush = System.Windows.Media.Brush;
using Color = System.Windows.Media.Color;
using Control = System.Windows.Controls.Control;
using GroupBox = System.Windows.Controls.GroupBox;
using ListBox = System.Windows.Controls.ListBox;

namespace Zenrara
{
	// Collection holds a set of models:
	internal class CModel
	{
		public string Constraints;

		public void Initialize()
		{
			// Constraints is null until Initialize sets it to an empty string.
			Constraints = "";
		}
	}
	internal class CModelCollection : System.Collections.CollectionBase
	{
		public void Add(CModel objModel)
		{
			List.Add(objModel);
		}
		public void Remove(int Index)
		{
			// Check to see if there is a model at the supplied (1-based) index.
			if (Index > Count || Index < 1)
			{
				throw new IndexOutOfRangeException();
			}
			else
			{
				List.RemoveAt(Index - 1);
			}
		}
		public CModel this[int Index]
		{
			get
			{
				return ((CModel)(List[Index - 1]));
			}
		}
	}
}
