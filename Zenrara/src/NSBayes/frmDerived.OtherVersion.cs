/*
 * Shows Bayesian result matrices in a grid, chosen through three checked lists of groups, matrices
 * and properties. ShowMe fills the lists from the engine and the options and then selects the
 * first entries through DoInits. Load sets up the grid, styles and toolbars and then sets
 * formLoaded, which the list handlers need before they redraw through UpdateMatrixProp and
 * UpdatePosterior. Mouse presses on data cells keep up to two highlighted cells in clickedRC and
 * hilightedRC, and UpdatePosterior uses them to choose between clearing the posterior chart, a
 * single plot and a bivariate plot. Toolbar clicks are dispatched by tool key, and the inToolClick
 * and inSelChange flags stop nested runs of their handlers.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using SyleLia;
using CyveTia;
using ClassLibrary1;
using Infragistics;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using PImputerMC;
using static SyleLia.ZenraraEngine;
using static ClassLibrary1.GEHandlerModule;
using C1.Win.C1FlexGrid;

namespace Zenrara.NSBayes
{
	
	/// <summary>
	/// The attribute hides the class from editor member lists. Besides any instances created
	/// directly, one shared default instance is kept in the static fields near the end of the
	/// class.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)] 
	public class frmDerived : Form
	{
		/// <summary>
		/// Creates a new default form if none exists or the old one is disposed. While the flag is
		/// set, the constructor stores itself as the default.
		/// </summary>
		public static frmDerived DefInstance
		{
			get
			{
				// A disposed default counts as absent, so the next read after the form is closed
				// builds a new one.
				if (m_vb6FormDefInstance == null || m_vb6FormDefInstance.IsDisposed)
				{
					// The flag is raised only for this one construction so the constructor claims
					// the new object, and it is lowered right after so later constructions do not.
					m_InitializingDefInstance = true;
					m_vb6FormDefInstance = new frmDerived();
					m_InitializingDefInstance = false;
				}
				return m_vb6FormDefInstance;
			}
			set
			{
				// Assigning null makes the next read of the getter build a fresh form.
				m_vb6FormDefInstance = value;
			}
		}

		#region Windows Form Designer generated code 
		
		/// <summary>
		/// Outside DefInstance, an instance becomes the default only when this form's type declares
		/// the assembly entry point. Any failure in that check is ignored.
		/// </summary>
		public frmDerived() : base()
		{
			// Only a construction made while no default exists can claim the slot; every later
			// instance stays independent of DefInstance.
			if (m_vb6FormDefInstance == null)
			{
				if (m_InitializingDefInstance)
				{
					m_vb6FormDefInstance = this;
				}
				else
				{
					try
					{
						//For the start-up form, the first instance created is the default instance.
						if (System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.DeclaringType == this.GetType())
						{
							m_vb6FormDefInstance = this;
						}
					}
					catch
					{
					}
				}
			}
			//This call is required by the Windows Form Designer.
			InitializeComponent();
		}

		//Form overrides dispose to clean up the component list.
		protected override void Dispose(bool Disposing)
		{
			// Disposing is true on an explicit Dispose call; only then are the designer components
			// released before the base class runs.
			if (Disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(Disposing);
		}


		//Required by the Windows Form Designer 
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Gives the three lists their tooltips in Load.
		/// </summary>
		public System.Windows.Forms.ToolTip ToolTip1;
		/// <summary>
		/// Group names; list position i stands for group number i+1 in Matrices and in the engine.
		/// </summary>
		public System.Windows.Forms.CheckedListBox ListGroups;
		/// <summary>
		/// Matrix names read from the group 1 row of Matrices; position j stands for matrix number
		/// j+1.
		/// </summary>
		public System.Windows.Forms.CheckedListBox ListMatrices;
		/// <summary>
		/// Holds property objects in an order set by the BayesOptions flags; the checked items
		/// choose what PrintGrid prints.
		/// </summary>
		public System.Windows.Forms.CheckedListBox ListProperties;
		/// <summary>
		/// Shows group, matrix and property joined with colons after each UpdateMatrixProp call.
		/// </summary>
		public System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.Panel _ListsPanel_0;
        internal System.Windows.Forms.Splitter _Splitter1_1;
        internal System.Windows.Forms.Splitter _Splitter1_2;
        internal System.Windows.Forms.Splitter _Splitter1_0;
        internal System.Windows.Forms.Panel _ExtraPanel_2;
        /// <summary>
        /// Its tool keys are what ToolClick switches on and what SetCaption looks up.
        /// </summary>
        internal UltraToolbarsManager UltraToolbarsManager1;
        internal UltraToolbarsDockArea _UltraToolbarsDockArea1_0;
        internal UltraToolbarsDockArea _UltraToolbarsDockArea1_1;
        internal UltraToolbarsDockArea _UltraToolbarsDockArea1_2;
        internal UltraToolbarsDockArea _UltraToolbarsDockArea1_3;
        /// <summary>
        /// Holds one item and is shown only on a right press over a data cell.
        /// </summary>
        internal ContextMenu ContextMenu1;
        internal MenuItem MenuItem12;
		/// <summary>
		/// Rows 0 and 1 and columns 0 and 1 hold headers and labels, and data starts at row and
		/// column 2; the mouse, drag and name lookup code all rely on this layout.
		/// </summary>
		public C1FlexGrid GridDerived;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmDerived));
			Infragistics.Win.UltraWinToolbars.UltraToolbar UltraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("ViewToolBar");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiUpdateEngineReferences = new Infragistics.Win.UltraWinToolbars.StateButtonTool("UpdateEngineReferences_Tool", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiRowLabels = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Row Labels", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiAutoClipboard = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Auto Clipboard", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiColumnLabels = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Column Labels", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiManipulate = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Manipulate", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiCommand = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Command", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiClear = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Clear", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiCopy = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Copy", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiCut = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Cut", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiPaste = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Paste", "");
			Infragistics.Win.UltraWinToolbars.UltraToolbar UltraToolbar2 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("MenuToolbar");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool uiMFile = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("File");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool uiMView = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("View");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool uiMTools = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Tools");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool uiMConfigurations = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Configurations");
			Infragistics.Win.UltraWinToolbars.StateButtonTool StateButtonTool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("UpdateEngineReferences_Tool", "");
			Infragistics.Win.Appearance _Appearance1_0 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance1_1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiRowLabels_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Row Labels", "");
			Infragistics.Win.Appearance _Appearance2_0 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance2_1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiAutoClipboard_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Auto Clipboard", "");
			Infragistics.Win.Appearance _Appearance3_0 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance3_1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool uiColumnLabels_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Column Labels", "");
			Infragistics.Win.Appearance _Appearance4_0 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance4_1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool clear_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Clear", "");
			Infragistics.Win.Appearance _Appearance5_0 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance5_1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool copy_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Copy", "");
			Infragistics.Win.Appearance _Appearance6_0 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance6_1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool cut_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Cut", "");
			Infragistics.Win.Appearance _Appearance7_0 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance7_1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool paste_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Paste", "");
			Infragistics.Win.Appearance _Appearance8_0 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance8_1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool mFile_Tool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("File");
			Infragistics.Win.UltraWinToolbars.StateButtonTool autoClipboard_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Auto Clipboard", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool rowLabels_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Row Labels", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool updateEngineReferences_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("UpdateEngineReferences_Tool", "");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool mConfigurations_Tool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Configurations");
			Infragistics.Win.UltraWinToolbars.StateButtonTool paste_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Paste", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool cut_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Cut", "");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool mView_Tool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("View");
			Infragistics.Win.UltraWinToolbars.StateButtonTool columnLabels_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Column Labels", "");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool mTools_Tool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Tools");
			Infragistics.Win.UltraWinToolbars.StateButtonTool command_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Command", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool copy_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Copy", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool clear_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Clear", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool manipulate_Tool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Manipulate", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool manipulate_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Manipulate", "");
			Infragistics.Win.Appearance _Appearance1_2 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance1_3 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool uicommand_Tool = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Command", "");
			Infragistics.Win.Appearance _Appearance2_2 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance _Appearance2_3 = new Infragistics.Win.Appearance();
			ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			ListGroups = new System.Windows.Forms.CheckedListBox();
			ListMatrices = new System.Windows.Forms.CheckedListBox();
			ListProperties = new System.Windows.Forms.CheckedListBox();
			Label1 = new System.Windows.Forms.Label();
			_ListsPanel_0 = new System.Windows.Forms.Panel();
			_Splitter1_2 = new System.Windows.Forms.Splitter();
			_Splitter1_1 = new System.Windows.Forms.Splitter();
			_Splitter1_0 = new System.Windows.Forms.Splitter();
			_ExtraPanel_2 = new System.Windows.Forms.Panel();
			GridDerived = new C1.Win.C1FlexGrid.C1FlexGrid();
			_UltraToolbarsDockArea1_0 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			_UltraToolbarsDockArea1_1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			_UltraToolbarsDockArea1_2 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			_UltraToolbarsDockArea1_3 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			ContextMenu1 = new System.Windows.Forms.ContextMenu();
			MenuItem12 = new System.Windows.Forms.MenuItem();
			UltraToolbarsManager1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(components);
			_ListsPanel_0.SuspendLayout();
			_ExtraPanel_2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)GridDerived).BeginInit();
			((System.ComponentModel.ISupportInitialize)UltraToolbarsManager1).BeginInit();
			this.SuspendLayout();
			ListGroups.BackColor = System.Drawing.SystemColors.Window;
			ListGroups.Cursor = System.Windows.Forms.Cursors.Default;
			ListGroups.Dock = System.Windows.Forms.DockStyle.Top;
			ListGroups.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)0));
			ListGroups.ForeColor = System.Drawing.SystemColors.WindowText;
			ListGroups.IntegralHeight = false;
			ListGroups.Location = new System.Drawing.Point(0, 0);
			ListGroups.Name = "ListGroups";
			ListGroups.RightToLeft = System.Windows.Forms.RightToLeft.No;
			ListGroups.Size = new System.Drawing.Size(136, 36);
			ListGroups.TabIndex = 3;
			ListGroups.Tag = A.StringTable.Get(153778);
			ListMatrices.BackColor = System.Drawing.SystemColors.Window;
			ListMatrices.Cursor = System.Windows.Forms.Cursors.Default;
			ListMatrices.Dock = System.Windows.Forms.DockStyle.Top;
			ListMatrices.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)0));
			ListMatrices.ForeColor = System.Drawing.SystemColors.WindowText;
			ListMatrices.IntegralHeight = false;
			ListMatrices.Location = new System.Drawing.Point(0, 39);
			ListMatrices.Name = "ListMatrices";
			ListMatrices.RightToLeft = System.Windows.Forms.RightToLeft.No;
			ListMatrices.Size = new System.Drawing.Size(136, 47);
			ListMatrices.TabIndex = 2;
			ListMatrices.Tag = A.StringTable.Get(153778);
			ListProperties.BackColor = System.Drawing.SystemColors.Window;
			ListProperties.Cursor = System.Windows.Forms.Cursors.Default;
			ListProperties.Dock = System.Windows.Forms.DockStyle.Fill;
			ListProperties.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)0));
			ListProperties.ForeColor = System.Drawing.SystemColors.WindowText;
			ListProperties.IntegralHeight = false;
			ListProperties.Location = new System.Drawing.Point(0, 89);
			ListProperties.Name = "ListProperties";
			ListProperties.RightToLeft = System.Windows.Forms.RightToLeft.No;
			ListProperties.Size = new System.Drawing.Size(136, 436);
			ListProperties.TabIndex = 1;
			ListProperties.Tag = A.StringTable.Get(153778);
			Label1.BackColor = System.Drawing.SystemColors.Control;
			Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			Label1.Cursor = System.Windows.Forms.Cursors.Default;
			Label1.Dock = System.Windows.Forms.DockStyle.Top;
			Label1.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)0));
			Label1.ForeColor = System.Drawing.SystemColors.ControlText;
			Label1.Location = new System.Drawing.Point(0, 0);
			Label1.Name = "Label1";
			Label1.RightToLeft = System.Windows.Forms.RightToLeft.No;
			Label1.Size = new System.Drawing.Size(537, 17);
			Label1.TabIndex = 4;
			Label1.Tag = A.StringTable.Get(153845);
			Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			_ListsPanel_0.Controls.Add(ListProperties);
			_ListsPanel_0.Controls.Add(_Splitter1_2);
			_ListsPanel_0.Controls.Add(ListMatrices);
			_ListsPanel_0.Controls.Add(_Splitter1_1);
			_ListsPanel_0.Controls.Add(ListGroups);
			_ListsPanel_0.Dock = System.Windows.Forms.DockStyle.Left;
			_ListsPanel_0.Location = new System.Drawing.Point(0, 48);
			_ListsPanel_0.Name = "_ListsPanel_0";
			_ListsPanel_0.Size = new System.Drawing.Size(136, 525);
			_ListsPanel_0.TabIndex = 6;
			_Splitter1_2.Dock = System.Windows.Forms.DockStyle.Top;
			_Splitter1_2.Location = new System.Drawing.Point(0, 86);
			_Splitter1_2.Name = "_Splitter1_2";
			_Splitter1_2.Size = new System.Drawing.Size(136, 3);
			_Splitter1_2.TabIndex = 5;
			_Splitter1_2.TabStop = false;
			_Splitter1_1.Dock = System.Windows.Forms.DockStyle.Top;
			_Splitter1_1.Location = new System.Drawing.Point(0, 36);
			_Splitter1_1.Name = "_Splitter1_1";
			_Splitter1_1.Size = new System.Drawing.Size(136, 3);
			_Splitter1_1.TabIndex = 4;
			_Splitter1_1.TabStop = false;
			_Splitter1_0.Location = new System.Drawing.Point(136, 48);
			_Splitter1_0.Name = "_Splitter1_0";
			_Splitter1_0.Size = new System.Drawing.Size(4, 525);
			_Splitter1_0.TabIndex = 7;
			_Splitter1_0.TabStop = false;
			_ExtraPanel_2.Controls.Add(GridDerived);
			_ExtraPanel_2.Controls.Add(Label1);
			_ExtraPanel_2.Dock = System.Windows.Forms.DockStyle.Fill;
			_ExtraPanel_2.Location = new System.Drawing.Point(140, 48);
			_ExtraPanel_2.Name = "_ExtraPanel_2";
			_ExtraPanel_2.Size = new System.Drawing.Size(537, 525);
			_ExtraPanel_2.TabIndex = 8;
			GridDerived.ColumnInfo = "10,1,0,0,0,105,Columns:";
			GridDerived.Dock = System.Windows.Forms.DockStyle.Fill;
			GridDerived.Location = new System.Drawing.Point(0, 17);
			GridDerived.Name = "GridDerived";
			GridDerived.Rows.DefaultSize = 17;
			GridDerived.Size = new System.Drawing.Size(537, 508);
			GridDerived.StyleInfo = resources.GetString("GridDerived.StyleInfo");
			GridDerived.TabIndex = 5;
			_UltraToolbarsDockArea1_0.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			_UltraToolbarsDockArea1_0.BackColor = System.Drawing.SystemColors.Control;
			_UltraToolbarsDockArea1_0.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
			_UltraToolbarsDockArea1_0.ForeColor = System.Drawing.SystemColors.ControlText;
			_UltraToolbarsDockArea1_0.Location = new System.Drawing.Point(0, 0);
			_UltraToolbarsDockArea1_0.Name = "_UltraToolbarsDockArea1_0";
			_UltraToolbarsDockArea1_0.Size = new System.Drawing.Size(677, 48);
			_UltraToolbarsDockArea1_0.ToolbarsManager = UltraToolbarsManager1;
			_UltraToolbarsDockArea1_1.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			_UltraToolbarsDockArea1_1.BackColor = System.Drawing.SystemColors.Control;
			_UltraToolbarsDockArea1_1.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
			_UltraToolbarsDockArea1_1.ForeColor = System.Drawing.SystemColors.ControlText;
			_UltraToolbarsDockArea1_1.Location = new System.Drawing.Point(0, 573);
			_UltraToolbarsDockArea1_1.Name = "_UltraToolbarsDockArea1_1";
			_UltraToolbarsDockArea1_1.Size = new System.Drawing.Size(677, 0);
			_UltraToolbarsDockArea1_1.ToolbarsManager = UltraToolbarsManager1;
			_UltraToolbarsDockArea1_2.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			_UltraToolbarsDockArea1_2.BackColor = System.Drawing.SystemColors.Control;
			_UltraToolbarsDockArea1_2.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
			_UltraToolbarsDockArea1_2.ForeColor = System.Drawing.SystemColors.ControlText;
			_UltraToolbarsDockArea1_2.Location = new System.Drawing.Point(0, 48);
			_UltraToolbarsDockArea1_2.Name = "_UltraToolbarsDockArea1_2";
			_UltraToolbarsDockArea1_2.Size = new System.Drawing.Size(0, 525);
			_UltraToolbarsDockArea1_2.ToolbarsManager = UltraToolbarsManager1;
			_UltraToolbarsDockArea1_3.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			_UltraToolbarsDockArea1_3.BackColor = System.Drawing.SystemColors.Control;
			_UltraToolbarsDockArea1_3.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
			_UltraToolbarsDockArea1_3.ForeColor = System.Drawing.SystemColors.ControlText;
			_UltraToolbarsDockArea1_3.Location = new System.Drawing.Point(677, 48);
			_UltraToolbarsDockArea1_3.Name = "_UltraToolbarsDockArea1_3";
			_UltraToolbarsDockArea1_3.Size = new System.Drawing.Size(0, 525);
			_UltraToolbarsDockArea1_3.ToolbarsManager = UltraToolbarsManager1;
			ContextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {MenuItem12});
			MenuItem12.Index = 0;
			MenuItem12.Text = "Detail Profile";
			UltraToolbarsManager1.DesignerFlags = 1;
			UltraToolbarsManager1.DockWithinContainer = this;
			UltraToolbarsManager1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
			UltraToolbarsManager1.ImageTransparentColor = System.Drawing.Color.Silver;
			UltraToolbarsManager1.ShowFullMenusDelay = 500;
			UltraToolbarsManager1.ShowShortcutsInToolTips = true;
			UltraToolbar1.DockedColumn = 0;
			UltraToolbar1.DockedRow = 1;
			UltraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {uiUpdateEngineReferences, uiRowLabels, uiAutoClipboard, uiColumnLabels, uiManipulate, uiCommand, uiClear, uiCopy, uiCut, uiPaste});
			UltraToolbar1.Text = "View";
			UltraToolbar2.DockedColumn = 0;
			UltraToolbar2.DockedRow = 0;
			UltraToolbar2.IsMainMenuBar = true;
			UltraToolbar2.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {uiMFile, uiMView, uiMTools, uiMConfigurations});
			UltraToolbar2.Text = "Toolbar_Menu";
			UltraToolbarsManager1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {UltraToolbar1, UltraToolbar2});
			_Appearance1_0.Image = resources.GetObject("Appearance9.Image");
			StateButtonTool1.SharedProps.AppearancesLarge.Appearance = _Appearance1_0;
			_Appearance1_1.Image = resources.GetObject("Appearance10.Image");
			StateButtonTool1.SharedProps.AppearancesSmall.Appearance = _Appearance1_1;
			StateButtonTool1.SharedProps.Caption = "&Engine Update";
			StateButtonTool1.SharedProps.Category = "UpdateEngineReferences_Tool";
			StateButtonTool1.SharedProps.Shortcut = Shortcut.CtrlP;
			StateButtonTool1.SharedProps.Tag = "My";
			_Appearance2_0.Image = resources.GetObject("Appearance11.Image");
			uiRowLabels_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance2_0;
			_Appearance2_1.Image = resources.GetObject("Appearance12.Image");
			uiRowLabels_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance2_1;
			uiRowLabels_Tool.SharedProps.Caption = "Row Labels";
			uiRowLabels_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			uiRowLabels_Tool.SharedProps.Tag = "My";
			_Appearance3_0.Image = resources.GetObject("Appearance13.Image");
			uiAutoClipboard_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance3_0;
			_Appearance3_1.Image = resources.GetObject("Appearance14.Image");
			uiAutoClipboard_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance3_1;
			uiAutoClipboard_Tool.SharedProps.Caption = "Auto Clipboard";
			uiAutoClipboard_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			uiAutoClipboard_Tool.SharedProps.Tag = "My";
			_Appearance4_0.Image = resources.GetObject("Appearance15.Image");
			uiColumnLabels_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance4_0;
			_Appearance4_1.Image = resources.GetObject("Appearance16.Image");
			uiColumnLabels_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance4_1;
			uiColumnLabels_Tool.SharedProps.Caption = "Column Labels";
			uiColumnLabels_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			uiColumnLabels_Tool.SharedProps.Shortcut = Shortcut.CtrlC;
			_Appearance5_0.Image = resources.GetObject("Appearance17.Image");
			clear_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance5_0;
			_Appearance5_1.Image = resources.GetObject("Appearance18.Image");
			clear_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance5_1;
			clear_Tool.SharedProps.Caption = "Cl&ear";
			clear_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			_Appearance6_0.Image = resources.GetObject("Appearance19.Image");
			copy_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance6_0;
			_Appearance6_1.Image = resources.GetObject("Appearance20.Image");
			copy_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance6_1;
			copy_Tool.SharedProps.Caption = "&Copy";
			copy_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			_Appearance7_0.Image = resources.GetObject("Appearance21.Image");
			cut_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance7_0;
			_Appearance7_1.Image = resources.GetObject("Appearance22.Image");
			cut_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance7_1;
			cut_Tool.SharedProps.Caption = "Cu&t";
			cut_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			_Appearance8_0.Image = resources.GetObject("Appearance23.Image");
			paste_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance8_0;
			_Appearance8_1.Image = resources.GetObject("Appearance24.Image");
			paste_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance8_1;
			paste_Tool.SharedProps.Caption = "Paste";
			paste_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			mFile_Tool.SharedProps.Caption = "&File";
			mFile_Tool.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {autoClipboard_Tool1, rowLabels_Tool1, updateEngineReferences_Tool1});
			mConfigurations_Tool.SharedProps.Caption = "Configurations";
			mConfigurations_Tool.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {paste_Tool1, cut_Tool1});
			mView_Tool.SharedProps.Caption = "&View";
			mView_Tool.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {columnLabels_Tool1});
			mTools_Tool.SharedProps.Caption = "&Tools";
			mTools_Tool.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {command_Tool1, copy_Tool1, clear_Tool1, manipulate_Tool1});
			_Appearance1_2.Image = resources.GetObject("Appearance31.Image");
			manipulate_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance1_2;
			_Appearance1_3.Image = resources.GetObject("Appearance32.Image");
			manipulate_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance1_3;
			manipulate_Tool.SharedProps.Caption = "&Manipulate";
			manipulate_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			_Appearance2_2.Image = resources.GetObject("Appearance33.Image");
			uicommand_Tool.SharedProps.AppearancesLarge.Appearance = _Appearance2_2;
			_Appearance2_3.Image = resources.GetObject("Appearance34.Image");
			uicommand_Tool.SharedProps.AppearancesSmall.Appearance = _Appearance2_3;
			uicommand_Tool.SharedProps.Caption = "&Command";
			uicommand_Tool.SharedProps.Category = "UpdateEngineReferences_Tool";
			UltraToolbarsManager1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {StateButtonTool1, uiRowLabels_Tool, uiAutoClipboard_Tool, uiColumnLabels_Tool, clear_Tool, copy_Tool, cut_Tool, paste_Tool, mFile_Tool, mConfigurations_Tool, mView_Tool, mTools_Tool, manipulate_Tool, uicommand_Tool});
			AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			BackColor = System.Drawing.SystemColors.Control;
			ClientSize = new System.Drawing.Size(677, 573);
			Controls.Add(_ExtraPanel_2);
			Controls.Add(_Splitter1_0);
			Controls.Add(_ListsPanel_0);
			Controls.Add(_UltraToolbarsDockArea1_3);
			Controls.Add(_UltraToolbarsDockArea1_2);
			Controls.Add(_UltraToolbarsDockArea1_0);
			Controls.Add(_UltraToolbarsDockArea1_1);
			Cursor = System.Windows.Forms.Cursors.Default;
			Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)0));
			Icon = (System.Drawing.Icon)resources.GetObject("frmDerived.Icon");
			KeyPreview = true;
			Location = new System.Drawing.Point(3, 18);
			Name = "frmDerived";
			RightToLeft = System.Windows.Forms.RightToLeft.No;
			Text = "Financial Data Browser (provisional)";
			_ListsPanel_0.ResumeLayout(false);
			_ExtraPanel_2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)GridDerived).EndInit();
			((System.ComponentModel.ISupportInitialize)UltraToolbarsManager1).EndInit();
			this.ResumeLayout(false);

            Load += frmDerived_Load;
            ListGroups.SelectedIndexChanged += ListGroups_SelectedIndexChanged;
            ListMatrices.SelectedIndexChanged += ListMatrices_SelectedIndexChanged_1;
            ListProperties.SelectedIndexChanged += ListProperties_SelectedIndexChanged;
            GridDerived.BeforePageBreak += GridDerived_BeforePageBreak;
            Closed += frmDerived_Closed;
            GridDerived.StartDrag += GridDerived_StartDrag;
            KeyUp += frmDerived_KeyUp;
            UltraToolbarsManager1.ToolClick += UltraToolbarsManager1_ToolClick;
            GridDerived.BeforeMouseDown += GridDerived_BeforeMouseDown;
            MenuItem12.Click += MenuItem12_Click;
            GridDerived.AfterSelChange += GridDerived_AfterSelChange;
		}
		#endregion
		#region "Upgrade Support "
		/// <summary>
		/// The shared default form; null until DefInstance or the entry-point check in the
		/// constructor sets it.
		/// </summary>
		private static frmDerived m_vb6FormDefInstance;
		/// <summary>
		/// True only while DefInstance is building its own instance.
		/// </summary>
		private static bool m_InitializingDefInstance;
		#endregion

        /// <summary>
        /// Set for the length of one ToolClick run and cleared in its finally block.
        /// </summary>
        bool inToolClick;
        /// <summary>
        /// Set for the length of one AfterSelChange run and cleared in its finally block.
        /// </summary>
        bool inSelChange;
        /// <summary>
        /// Bound to GridDerived in Load; DoInits calls it after the lists are filled.
        /// </summary>
        internal A.type_GridLib myFormat;
        /// <summary>
        /// Set at the end of Load even when Load failed part way; the list handlers return early
        /// while it is false.
        /// </summary>
        bool formLoaded = false;
        /// <summary>
        /// The earlier cell of a Ctrl+click pair, with X as row and Y as column; it is not (0,0)
        /// only while two cells are highlighted.
        /// </summary>
        private System.Drawing.Point clickedRC = new System.Drawing.Point(0, 0);
        /// <summary>
        /// The most recently pressed data cell, with X as row and Y as column; (0,0) means no cell
        /// is highlighted.
        /// </summary>
        private System.Drawing.Point hilightedRC = new System.Drawing.Point(0, 0);
        /// <summary>
        /// The "no cell" value that the two cell fields are compared with and reset to.
        /// </summary>
        private System.Drawing.Point zeroP = new System.Drawing.Point(0, 0);

		/// <summary>
		/// Rebuilds all three lists on every call, so checks and selections made earlier are lost,
		/// and then selects the first entries through DoInits.
		/// </summary>
		public void ShowMe()
		{
			int i = 0;
			int iLast = 0;

			// lists

			ListGroups.Items.Clear();
			// Engine group numbers start at 1, so list index i holds group i+1.
			iLast = A.brmVB6Module4.theEngine.NumberOfGroups();
			for (i = 1; i <= iLast; i++)
				ListGroups.Items.Add(A.brmVB6Module4.theEngine.GetGroupName(i));

			ListMatrices.Items.Clear();
			// Uses the upper bound of dimension 1 of Matrices, so the matrix names come from the
			// group 1 row, starting at index 1.
			for (i = 1; i <= A.brmVB6Module4.Matrices.GetUpperBound(1); i++)
				ListMatrices.Items.Add(A.brmVB6Module4.Matrices[1, i].Name);

            ListProperties.Items.Clear();
            // Each property item pairs a string-table name with a description; UpdateMatrixProp
            // hands the item itself to ShowProperty and uses its text in Label1.
            if (A.brmVB6Module4.BayesOptions.ShowMean)
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151146), A.brmVB6Module4.MeanDescription()));

            if (A.brmVB6Module4.BayesOptions.ShowStandardError)
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151155),
                    ClassLibrary1.Rr.Xr(A.StringTable.Get(155089))));

            if (A.brmVB6Module4.BayesOptions.ShowStandardDeviation)
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151160), ClassLibrary1.Rr.Xr(A.StringTable.Get(155130))));

			if (A.brmVB6Module4.BayesOptions.ShowConvergence)
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151165), ClassLibrary1.Rr.Xr(A.StringTable.Get(155179))));

            if (A.brmVB6Module4.BayesOptions.ShowMedian)
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151170), A.brmVB6Module4.MedianDescription()));

            // The confidence interval adds two rows, lower and upper, each with the confidence
            // level filled into its description.
            if (A.brmVB6Module4.BayesOptions.ShowConfidenceInterval)
            {
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151183),
                    ClassLibrary1.Su.Macro(A.brmVB6Module4.LowerBoundDescription(), System.Convert.ToString(A.brmVB6Module4.BayesOptions.ConfidenceLevel))));
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151204), ClassLibrary1.Su.Macro(A.brmVB6Module4.UpperBoundDescription(), System.Convert.ToString(A.brmVB6Module4.BayesOptions.ConfidenceLevel))));
            }

			if (A.brmVB6Module4.BayesOptions.ShowSkewness)
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151225), A.brmVB6Module4.SkewnessDescription()));

			if (A.brmVB6Module4.BayesOptions.ShowKurtosis)
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151242), A.brmVB6Module4.KurtosisDescription()));

			// Min/max adds two rows. Because these lists are built conditionally, a property's
			// list index changes with the options that are on.
			if (A.brmVB6Module4.BayesOptions.ShowMinMax)
			{
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151259), A.brmVB6Module4.MinimumDescription()));
                ListProperties.Items.Add(new A.strPropertyNameAnddescription(A.StringTable.Get(151266), A.brmVB6Module4.MaximumDescription()));	
			}

			// Runs after the lists are filled so that index 0 exists. If a list is empty, setting
			// index 0 throws and the error is ignored.
			DoInits();
		}

		/// <summary>
		/// Selects index 0 in the group, matrix and property lists, in that order. Each assignment
		/// can raise that list's SelectedIndexChanged, which does the grid work only once
		/// formLoaded is set.
		/// </summary>
		private void DoInits()
		{
			try
			{
				// Each assignment has its own try, so an empty list does not stop the selections
				// after it.
				ListGroups.SelectedIndex = 0;
			}
			catch
			{
			}
			try
			{
				ListMatrices.SelectedIndex = 0;
			}
			catch
			{
			}
			try
			{
				ListProperties.SelectedIndex = 0;
			}
			catch
			{
			}
			try
			{
				// myFormat is created in Load. If ShowMe runs before the form has loaded, this
				// call fails and the failure is ignored.
				myFormat.SetGraphFormat();
			}
			catch
			{
			}

		}

		/// <summary>
		/// Null or empty captions are skipped, so the tool keeps the caption the designer gave it;
		/// name must be a key of UltraToolbarsManager1.Tools.
		/// </summary>
		private void SetCaption(string name, string newCaption)
		{
			if (!string.IsNullOrEmpty(newCaption))
			{
				UltraToolbarsManager1.Tools[name].SharedProps.Caption = ClassLibrary1.Rr.Xr(newCaption);
			}
		}


		/// <summary>
		/// Passes every tool key with its caption through SetCaption. Configurations gets an access
		/// key here that its designer caption lacks.
		/// </summary>
		private void LocalizeMenus()
		{
			SetCaption("File", "&File");
			SetCaption("Auto Clipboard", "Auto Clipboard");
			SetCaption("Row Labels", "Row Labels");
			SetCaption("UpdateEngineReferences_Tool", "&Engine Update");
			SetCaption("View", "&View");
			SetCaption("Column Labels", "Column Labels");
			SetCaption("Tools", "&Tools");
			SetCaption("Command", "&Command");
			SetCaption("Copy", "&Copy");
			SetCaption("Clear", "Cl&ear");
			SetCaption("Manipulate", "&Manipulate");
			SetCaption("Configurations", "Co&nfigurations");
			SetCaption("Paste", "Paste");
			SetCaption("Cut", "Cu&t");
		}


		/// <summary>
		/// The order matters: the grid is set up and styles are copied before the toolbars and
		/// localization run, and a failure in any step jumps to GEHandler and skips the steps after
		/// it.
		/// </summary>
		private void frmDerived_Load(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
                // Restores the window under the key "Derived", the same key Closed saves it under.
                A.brmVB6Module4.BayesOptions.RestoreFormPosition(this, "Derived", Left, Top, Width, Height);
			
				// Localize Grouplists

                ToolTip1.SetToolTip(ListGroups, ClassLibrary1.Rr.Xr("Bayesian data groups"));
                ToolTip1.SetToolTip(ListMatrices, ClassLibrary1.Rr.Xr("Parameters of group model"));
                ToolTip1.SetToolTip(ListProperties, ClassLibrary1.Rr.Xr("Properties/statistics"));
						
				// Grid initializations

				myFormat = new A.type_GridLib();
				myFormat.initType_GridLib(GridDerived);
				GridDerived.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Columns;
				// Spill lets long cell text run into empty cells beside it.
				GridDerived.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill;
				GridDerived.AllowEditing = false;
				GridDerived.AutoClipboard = true;
				// The built-in highlight and focus rectangle are turned off, so cells are marked
				// only through the Highlited style set in BeforeMouseDown.
				GridDerived.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never;
				GridDerived.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None;

				// Grid Styles
				
				GridDerived.Styles.Add("Highlited", GridDerived.Styles.Normal);
				// BeforeMouseDown looks the style up by this exact spelling.
				GridDerived.Styles["Highlited"].BackColor = System.Drawing.SystemColors.Highlight;
                GridDerived.Styles["Highlited"].ForeColor = System.Drawing.SystemColors.HighlightText;

				GridDerived.Styles.Add("Normal2", GridDerived.Styles.Normal);
				GridDerived.Styles["Normal2"].WordWrap = true;
				// Normal is changed after the copies are made, so the copied styles keep their
				// borders.
				GridDerived.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None;

				// In this mode a drag from the grid raises StartDrag, where the drag data is
				// filled.
				GridDerived.DragMode = C1.Win.C1FlexGrid.DragModeEnum.AutomaticMove;

                A.brmVB6Module4.SetupToolbars(UltraToolbarsManager1);
				
				LocalizeMenus();

                ClassLibrary1.Rr.LocalizeControls(this);

                // Set after LocalizeControls, so this title replaces the designer text.
                Text = ClassLibrary1.Rr.Xr("Detail Profile");
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}

			// This is set even when initialization threw, so the list handlers still run after a
			// partial Load.
			formLoaded = true;
		}

		/// <summary>
		/// A group change makes the stored cell coordinates stale, so the grid contents are redone
		/// as well as the label.
		/// </summary>
		private void ListGroups_SelectedIndexChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			// Selection events raised before Load finishes, such as those from DoInits, are
			// ignored until the grid is configured.
			if (! formLoaded) return;
			try
			{
				UpdateLabels();
				UpdateGridContents();
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Does the same work as the group handler, for a matrix change.
		/// </summary>
		private void ListMatrices_SelectedIndexChanged_1(System.Object eventSender, System.EventArgs eventArgs)
		{
			if (! formLoaded) return;
			try
			{
				UpdateLabels();
				UpdateGridContents();
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// A property change redraws only through UpdateLabels; highlights and the posterior plot
		/// stay as they are.
		/// </summary>
		private void ListProperties_SelectedIndexChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			if (! formLoaded) return;
			try
			{
				UpdateLabels();
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}

		}

		/// <summary>
		/// Reads all three current selections, so a change in one list redraws the combination of
		/// all three.
		/// </summary>
		internal void UpdateLabels()
		{
			// SelectedIndex is -1 when nothing is selected, so the number becomes 0.
			// UpdateMatrixProp treats 0 as "no selection" and does nothing.
			int iGroup = ListGroups.SelectedIndex + 1;
			int iMatrix = ListMatrices.SelectedIndex + 1;
			this.UpdateMatrixProp(iGroup, iMatrix, (A.strPropertyNameAnddescription)(ListProperties.SelectedItem));
		}

		private void UpdateGridContents()
		{
			// Highlights must be cleared before UpdatePosterior runs. Otherwise the plot would use
			// cell coordinates from the matrix that was shown before.
			ClearHighlight(ref clickedRC);
			ClearHighlight(ref hilightedRC);
			// Setting Row and Col to -1 removes the grid's current cell after new content is
			// loaded.
			GridDerived.Row = -1;
			GridDerived.Col = -1;
			// With both highlights just cleared, UpdatePosterior clears the posterior chart when
			// the Bayesian Context form is open.
			UpdatePosterior();
		}

		/// <summary>
		/// Takes the field by ref so the caller's own field is reset, not a copy.
		/// </summary>
		private void ClearHighlight(ref System.Drawing.Point cell)
		{
			// The style reset can fail when the old coordinates no longer exist in the grid, for
			// example after it shrinks. The failure is ignored and the cell is still reset to
			// zeroP.
			if (!cell.Equals(zeroP))
			{
				try
				{
					GridDerived.SetCellStyle(cell.X, cell.Y, GridDerived.Styles.Normal);
				}
				catch (Exception)
				{
				}
				cell = zeroP;
			}
		}

		private void UpdateMatrixProp(int iGroup, int iMatrix, A.strPropertyNameAnddescription aProp)
		{
			// Matrices is indexed from 1 in both dimensions; list index 0 maps to group or matrix
			// 1.
			if (iGroup != 0 && iMatrix != 0 && aProp != null)
			{
				// Example: list indexes 0 and 2 arrive as (1, 3), so Matrices[1, 3] is read and
				// the label uses ListGroups.Items[0] and ListMatrices.Items[2].
				var aMatrix = A.brmVB6Module4.Matrices[iGroup, iMatrix];

				aMatrix.ShowProperty(aProp);
				Label1.Text = ListGroups.Items[iGroup - 1].ToString() + ": " + ListMatrices.Items[iMatrix - 1].ToString() + ": " + aProp.ToString();
			}
		}

		/// <summary>
		/// Walks groups, then matrices, then properties in list order, so the print order follows
		/// that nesting; nothing prints unless each list has at least one checked item.
		/// </summary>
		internal void PrintGrid(PrintGridFlags flags)
		{
			int iGroup = 0;
			int iMatrix = 0;
			int iProperty = 0;
			string header = null;

			// The print window handle is set around the whole loop and set back to 0 when it ends.
			// An exception inside the loop would leave it set.
			A.brmVB6Module4.SetPrintWindow(Handle.ToInt32());
			// Prints one grid for every checked group, matrix and property combination. Each pass
			// first redraws the grid and label through UpdateMatrixProp, so the selection shown
			// afterwards is the last combination printed.
			for (iGroup = 0; iGroup < ListGroups.Items.Count; iGroup++)
			{
				if (ListGroups.GetItemChecked(iGroup))
				{
					for (iMatrix = 0; iMatrix < ListMatrices.Items.Count; iMatrix++)
					{
						if (ListMatrices.GetItemChecked(iMatrix))
						{
							for (iProperty = 0; iProperty < ListProperties.Items.Count; iProperty++)
							{
								if (ListProperties.GetItemChecked(iProperty))
								{
									this.UpdateMatrixProp(iGroup + 1, iMatrix + 1, (A.strPropertyNameAnddescription)(ListProperties.Items[iProperty]));

									// Repaints the label at once, without waiting for the message
									// loop, before the grid is printed.
									Label1.Refresh();

									// The header joins the parts with semicolons, while Label1
									// uses colons.
									header = ListGroups.Items[iGroup].ToString()  + "; " + ListMatrices.Items[iMatrix].ToString()  + "; " + ListProperties.Items[iProperty].ToString();

									GridDerived.PrintGrid(A.StringTable.Get(155943), flags, header, "");
								}
							}
						}
					}
				}
			}
			A.brmVB6Module4.SetPrintWindow(0);
		}


		/// <summary>
		/// Cancels each BeforePageBreak event the grid raises.
		/// </summary>
		private void GridDerived_BeforePageBreak(System.Object eventSender, C1.Win.C1FlexGrid.RowColEventArgs eventArgs)
		{
			try
			{
				eventArgs.Cancel = true;
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Saves the window position under "Derived" for RestoreFormPosition in Load.
		/// </summary>
		private void frmDerived_Closed(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
                A.brmVB6Module4.BayesOptions.SaveFormPosition(this, "Derived");
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Only a single-cell selection puts data on the drag; for a range the drag data is left as
		/// it is.
		/// </summary>
		private void GridDerived_StartDrag(System.Object eventSender, DragEventArgs eventArgs)
		{
			try
			{
				CellRange c = GridDerived.Selection;
				if (c.IsSingleCell)
				{
					c = GridDerived.Selection;
					int r1 = c.r1;
					c = GridDerived.Selection;
					int c1 = c.c1;
					// The matrix comes from the current list selections, with the same +1 mapping
					// UpdateLabels uses.
					var aMatrix = A.brmVB6Module4.Matrices[ListGroups.SelectedIndex + 1, ListMatrices.SelectedIndex + 1];
					// The ID text forms the matrix part of the drag string for the languages
					// handled below.
					TMatrixID aAID = aMatrix.MatrixID;

					string mts = "";
					// For any language not listed, mts stays empty.
					switch (CustomCode.defaultLanguage)
					{
						case CustomCode.Languages.VB:
						case CustomCode.Languages.CSharp:
							mts = aAID.ToString();
							break;
						case CustomCode.Languages.R:
							mts = A.StringTable.Get(155970) + aAID.ToString();
							break;
					}

					// Source is the row label from column 1 and Target is the column label from
					// row 1 of the dragged cell.
					string varactual = System.Convert.ToString(GridDerived[r1, 1]);
					string periodactual = System.Convert.ToString(GridDerived[1, c1]);

					IDataObject tClipboard = eventArgs.Data;
					// The data is one comma-separated string: a fixed tag, the matrix text,
					// Source= with the row label, Target= with the column label, then a
					// string-table suffix. Example for VB with ID text M, row label X and column
					// label Y: the tag, M, Source=X, Target=Y, then the suffix.
					tClipboard.SetData("ZenraraMatrixExpression" + "," + mts + "," + "Source=" + varactual + "," + "Target=" + periodactual + A.StringTable.Get(116759));
				}
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// KeyPreview is on, so F1 and Shift+F1 reach this handler from any child control.
		/// </summary>
		private void frmDerived_KeyUp(System.Object eventSender, System.Windows.Forms.KeyEventArgs eventArgs)
		{
			try
			{
				switch (eventArgs.KeyData)
				{
					case (Keys.F1 | Keys.Shift):
					case Keys.F1:
						// When context help takes the key, Handled stops further handling;
						// otherwise the general help page is opened.
						if (A.brmVB6Module4.ShowContextHelp(this, UltraToolbarsManager1, A.StringTable.Get(156010)))
						{
							eventArgs.Handled = true;
						}
						else
						{
                            ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this, "ZENRARA_Shell.html", eventArgs);
						}
						break;
				}
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Only StateButtonTool clicks are acted on; other tool types, such as the popup menus,
		/// pass through.
		/// </summary>
		private void UltraToolbarsManager1_ToolClick(System.Object eventSender, ToolClickEventArgs eventArgs)
		{
			// Guards against the handler running again while a tool action is in progress; the
			// finally block always clears the flag.
			if (inToolClick)
			{
				return;
			}

			inToolClick = true;
			try
			{
				if (eventArgs.Tool is StateButtonTool)
				{
					StateButtonTool uiT = (StateButtonTool)(eventArgs.Tool);
					string Key = uiT.Key;
					switch (Key)
					{
                        // Tool keys and the actions they run do not match their captions. Each
                        // case also unchecks the state button so it acts like a push button.
                        case "UpdateEngineReferences_Tool":
                            // Both print tools walk the checked combinations; None prints at once,
                            // while ShowPreviewDialog shows a preview first.
                            PrintGrid(PrintGridFlags.None);
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Row Labels":
                            PrintGrid(PrintGridFlags.ShowPreviewDialog);
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Auto Clipboard":
                            A.brmVB6Module4.SetupGridPage(GridDerived);
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Column Labels":
                            A.brmVB6Module4.CopyGridToClipboard(GridDerived);
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Manipulate":
                            A.brmVB6Module4.MainForm.ShowManipulateWindow();
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Command":
                            A.brmVB6Module4.MainForm.ShowPosteriorWindow();
                            // Opening the posterior window clears the highlights and refreshes the
                            // plot.
                            UpdateGridContents();
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Clear":
                            // Clear and Copy call ChangeDecimals with opposite signs, 1 and -1.
                            A.brmVB6Module4.MainForm.ChangeDecimals(1);
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Copy":
                            A.brmVB6Module4.MainForm.ChangeDecimals(-1);
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Paste":
                            ClassLibrary1.HelpHelper.ShowByControl(this, "ZENRARA_Shell.html");
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        case "Cut":
                            A.brmVB6Module4.ShowAbout();
                            A.brmVB6Module4.SetToolChecked(uiT, false);
                            break;
                        default:
                            // Keys not matched above are compared with one string-table entry at
                            // run time; a match opens the same help page as Paste.
                            if (Key == A.StringTable.Get(122918))
                            {
                                ClassLibrary1.HelpHelper.ShowByControl(this, "ZENRARA_Shell.html");
                                A.brmVB6Module4.SetToolChecked(uiT, false);
                            }
                            break;
					}
					
				}
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
			finally
			{
				inToolClick = false;
			}
			
		}

		private void GridDerived_BeforeMouseDown(System.Object eventSender, C1.Win.C1FlexGrid.BeforeMouseDownEventArgs eventArgs)
		{
			try
			{
				// Both are -1 when the pointer is past the last row or column.
				int r1 = GridDerived.MouseRow;
				int c1 = GridDerived.MouseCol;

				// Cancels any press on row 0, row 1, column 0 or column 1, and outside the cells.
				// Rows and columns 0 and 1 hold headers and labels, so only data cells (row and
				// column 2 and up) can be highlighted.
				if ((r1 < 2 | c1 < 2 | r1 == -1 | c1 == -1))
				{
					eventArgs.Cancel = true;
				}
				else
				{
					// Point (0,0) stands for "no cell", which is safe because a data cell is never
					// at row 0 or column 0. Here any previously clicked cell loses its highlight
					// before the new one is set.
					if (!(clickedRC.X == 0 & clickedRC.Y == 0))
					{
						GridDerived.SetCellStyle(clickedRC.X, clickedRC.Y, GridDerived.Styles.Normal);
					}
					// Ctrl+click keeps two cells highlighted: the old highlight becomes clickedRC
					// and the new cell becomes hilightedRC. Whatever was in clickedRC was reset
					// above, so at most two cells are ever styled.
					if (Control.ModifierKeys == Keys.Control)
					{
						// Example: a plain click at (3,4) leaves clickedRC at (0,0) and
						// hilightedRC at (3,4); a Ctrl+click at (5,2) then gives clickedRC (3,4)
						// and hilightedRC (5,2). A further Ctrl+click at (6,6) resets (3,4) and
						// moves (5,2) into clickedRC.
						clickedRC = hilightedRC;
						hilightedRC.X = r1;
						hilightedRC.Y = c1;
					}
					else
					{
						// A plain click drops both earlier highlights. Leaving clickedRC at zeroP
						// makes UpdatePosterior draw a single-parameter plot instead of a
						// bivariate one.
						if (!(hilightedRC.X == 0 & hilightedRC.Y == 0))
						{
							GridDerived.SetCellStyle(hilightedRC.X, hilightedRC.Y, GridDerived.Styles.Normal);
						}
						
						clickedRC = zeroP;
						
						hilightedRC.X = r1;
						hilightedRC.Y = c1;
					}
					// The new cell is styled on every accepted press, with a Ctrl key or without
					// one.
					GridDerived.SetCellStyle(r1, c1, GridDerived.Styles["Highlited"]);
					if (eventArgs.Button == MouseButtons.Right)
					{
						// Moves the selection to the pressed cell before the menu opens, so a
						// right press also changes the grid selection.
						GridDerived.Select(r1, c1);
                        MenuItem12.Text = ClassLibrary1.Rr.Xr("Detail Profile");
                        // The item is disabled whenever a Bayesian Context form is already open.
                        MenuItem12.Enabled = A.brmVB6Module4.MainForm.GetOpenForm("Bayesian Context") == null;
                        ContextMenu1.Show(GridDerived, GridDerived.PointToClient(System.Windows.Forms.Control.MousePosition));
					}
				}
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Opens the posterior window and then draws a single-cell plot for hilightedRC, leaving
		/// out clickedRC even after a Ctrl+click pair.
		/// </summary>
		private void MenuItem12_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				A.brmVB6Module4.MainForm.ShowPosteriorWindow();
				// The single-cell plot is drawn only when a cell is highlighted.
				if (! hilightedRC.Equals(zeroP))
				{
					showOldDerived();
				}
			}
			catch (Exception ex)
			{
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
			}
		}

		/// <summary>
		/// Reads the current list selections with the same +1 mapping; aNewInstance is this same
		/// form.
		/// </summary>
		internal void showOldDerived()
		{
			frmDerived aNewInstance = this;
			int r = ListGroups.SelectedIndex;
			int m = ListMatrices.SelectedIndex;
			object p = ListProperties.SelectedItem;
			aNewInstance.UpdateDerivedItem((r + 1), (m + 1), (A.strPropertyNameAnddescription)(p));
		}

		void UpdateDerivedItem(int groupNumber, int matrixNumber, A.strPropertyNameAnddescription intProp)
		{
			if (groupNumber != 0 && matrixNumber != 0 && intProp != null)
			{
				var aMatrix = A.brmVB6Module4.Matrices[groupNumber, matrixNumber];
				// Grid row and column X,Y are passed as X-1 and Y-1, so a click at row 2, column 3
				// becomes (1, 2). The index origin of ShowPosterior is not shown here; keep the
				// offset in step with the header layout.
				aMatrix.ShowPosterior(hilightedRC.X - 1, hilightedRC.Y - 1);
			}
		}



		/// <summary>
		/// The bivariate counterpart of showOldDerived, reading the same selections.
		/// </summary>
		internal void showItemDerived()
		{
			frmDerived aNewInstance = this;
			int r = ListGroups.SelectedIndex;
			int m = ListMatrices.SelectedIndex;
			object p = ListProperties.SelectedItem;
			aNewInstance.UpdateItemDerived((r + 1), (m + 1), (A.strPropertyNameAnddescription)(p));
		}

		void UpdateItemDerived(int groupNumber, int matrixNumber, A.strPropertyNameAnddescription intProp)
		{
			if (groupNumber != 0 && matrixNumber != 0 && intProp != null)
			{
				var aMatrix = A.brmVB6Module4.Matrices[groupNumber, matrixNumber];
				// The bivariate plot takes the earlier Ctrl-held cell first and the newest cell
				// second, with the same minus-one offset on both.
				aMatrix.ShowBivariatePosterior(clickedRC.X - 1, clickedRC.Y - 1, hilightedRC.X - 1, hilightedRC.Y - 1);
			}
		}

		/// <summary>
		/// Example: varIndex 2 reads cell (3, 1), grid row 3, which is the row whose X reached
		/// ShowPosterior as 2.
		/// </summary>
		internal string UpdateVariableName(int varIndex)
		{
			// Variable names are read from column 1 of row varIndex+1, the same offset
			// ShowPosterior gets. Returns null for an empty cell.
			object value = GridDerived.GetData(varIndex + 1, 1);
			string returnString = value != null ? System.Convert.ToString(value) : null;
			return returnString;
		}

		/// <summary>
		/// Example: periodIndex 3 reads cell (1, 4), matching the minus-one offset given to
		/// ShowPosterior.
		/// </summary>
		internal string UpdatePeriodName(int periodIndex)
		{
			// Period names are read from row 1 of column periodIndex+1.
			object value = GridDerived.GetData(1, periodIndex + 1);
			string returnString = value != null ? System.Convert.ToString(value) : null;
			return returnString;
		}

		/// <summary>
		/// Does nothing unless a "Bayesian Context" form is open. With no highlight it clears the
		/// posterior chart; with one cell it draws a single plot; with two cells it draws a
		/// bivariate plot.
		/// </summary>
		private void UpdatePosterior()
		{
			if (A.brmVB6Module4.MainForm.GetOpenForm("Bayesian Context") != null)
			{
				if (!hilightedRC.Equals(zeroP))
				{
					if (clickedRC.Equals(zeroP))
					{
						showOldDerived();
					}
					else
					{
						showItemDerived();
					}
				}
				else
				{
					// The posterior form comes from the shared PosteriorManager instance, not from
					// this form.
					PImputerMC.frmPosterior posterior = A.PosteriorManager.Instance.GetPosteriorForm();
					posterior.ClearChart();
				}
			}
		}

		private void GridDerived_AfterSelChange(object eventSender, C1.Win.C1FlexGrid.RangeEventArgs eventArgs)
		{
			// Drawing the posterior can change the grid selection again, so this flag drops nested
			// calls. Exceptions are swallowed so that selection changes never bring up the error
			// handler.
			if (inSelChange)
			{
				return;
			}

			inSelChange = true;

			try
			{
				UpdatePosterior();
			}
			catch (Exception)
			{
			}
			finally
			{
				inSelChange = false;
			}
		}
	}
}
