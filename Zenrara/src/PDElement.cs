using System;
using System.Globalization;

namespace Zenrara
{
    /// <summary>
    /// One object of the path diagram: an observed (rectangle) or unobserved (ellipse) variable, a
    /// path, a covariance or a caption. Geometry is in canvas pixels. A variable's Origin is its
    /// centre and its Term a corner, so the half-width is |TermX - OriginX|; an arrow runs from
    /// Origin (on Obj1) to Term (on Obj2); a caption's Origin is where its text is anchored.
    /// Each property with a ...Field twin redraws the object when set; the field itself does not.
    /// Serializable, because copies go to the clipboard file; the visuals are not copied there.
    /// </summary>
    [Serializable]
    public partial class PDElement
    {
        public enum TitlePositionEnum
        {
            Centered = 0,
            Left = 1,
            Right = 2,
            CenteredOnPage = 3,
        }

        #region Kind and links

        public Pd.PDElementType o_type;
        /// <summary>The object numbers of an arrow's ends: a path runs from Obj1 to Obj2.</summary>
        public int Obj1;
        public int Obj2;
        /// <summary>Position of this object in ADRAW.Objects (from 1), kept by Module1d.UpdateQQ.</summary>
        public int MyIndex;
        /// <summary>
        /// Position of this object's counterpart in the other groups' stored objects; 0 for an
        /// object that has none yet.
        /// </summary>
        public int xTag;
        /// <summary>Objects with the same nonzero Link are moved and selected together.</summary>
        public int Link;
        /// <summary>Number of paths into and out of this variable.</summary>
        public int Incoming;
        public int Outgoing;

        public PDElement Variable1
        {
            get { return ADRAW.Objects[Obj1]; }
        }

        public PDElement Variable2
        {
            get { return ADRAW.Objects[Obj2]; }
        }

        public bool IsVariable()
        {
            return o_type == Pd.PDElementType.o_type_rect || o_type == Pd.PDElementType.o_type_ellipse;
        }

        public bool IsObservedVariable()
        {
            return o_type == Pd.PDElementType.o_type_rect;
        }

        public bool IsUnobservedVariable()
        {
            return o_type == Pd.PDElementType.o_type_ellipse;
        }

        public bool IsPath()
        {
            return o_type == Pd.PDElementType.o_type_path;
        }

        public bool IsCovariance()
        {
            return o_type == Pd.PDElementType.o_type_covar;
        }

        public bool IsCaption()
        {
            return o_type == Pd.PDElementType.o_type_title;
        }

        public bool Isarrow()
        {
            return IsPath() || IsCovariance();
        }

        /// <summary>A variable with no path into it.</summary>
        public bool IsExogenousVariable()
        {
            return IsVariable() && !HasIncomingPath();
        }

        public bool IsEndogenousVariable()
        {
            return IsVariable() && HasIncomingPath();
        }

        /// <summary>A variable with a path out of it.</summary>
        public bool HasCausalEffect()
        {
            if (!IsVariable())
            {
                return false;
            }
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsPath() && pde.Obj1 == MyIndex)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// An unobserved, exogenous variable with a single path out of it, into an endogenous
        /// variable: the residual (unique) term of that variable.
        /// </summary>
        public bool IsUniqueVariable()
        {
            if (!IsUnobservedVariable() || HasIncomingPath())
            {
                return false;
            }
            int outgoing = 0;
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsPath() && pde.Obj1 == MyIndex)
                {
                    outgoing++;
                }
            }
            return outgoing == 1;
        }

        /// <summary>An unobserved variable that is not a unique variable.</summary>
        public bool IsLatentVariable()
        {
            return IsUnobservedVariable() && !IsUniqueVariable();
        }

        private bool HasIncomingPath()
        {
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsPath() && pde.Obj2 == MyIndex)
                {
                    return true;
                }
            }
            return false;
        }

        #endregion

        #region Geometry

        public double OriginXField;
        public double OriginYField;
        public double TermXField;
        public double TermYField;
        public double position1Field;
        public double position2Field;
        public double curvatureField;
        /// <summary>Angle (radians) at which a covariance leaves its ends; its sign is the side it bends to.</summary>
        public double phi;

        public double OriginX
        {
            get { return OriginXField; }
            set { OriginXField = value; LocationChanged(); }
        }

        public double OriginY
        {
            get { return OriginYField; }
            set { OriginYField = value; LocationChanged(); }
        }

        public double TermX
        {
            get { return TermXField; }
            set { TermXField = value; LocationChanged(); }
        }

        public double TermY
        {
            get { return TermYField; }
            set { TermYField = value; LocationChanged(); }
        }

        public void SetOrigin(double x, double y)
        {
            OriginXField = x;
            OriginYField = y;
            LocationChanged();
        }

        public void SetTerm(double x, double y)
        {
            TermXField = x;
            TermYField = y;
            LocationChanged();
        }

        /// <summary>Where an arrow leaves Obj1, as a position (0..1) around that variable's outline.</summary>
        public double Position1
        {
            get { return position1Field; }
            set { position1Field = value; ArrowEndsChanged(); }
        }

        public double Position2
        {
            get { return position2Field; }
            set { position2Field = value; ArrowEndsChanged(); }
        }

        /// <summary>How far a covariance bends, as a fraction of the distance between its ends.</summary>
        public double Curvature
        {
            get { return curvatureField; }
            set { curvatureField = value; ArrowEndsChanged(); }
        }

        public double CenterX
        {
            get { return GetCenterX(); }
        }

        public double CenterY
        {
            get { return GetCenterY(); }
        }

        /// <summary>A variable's or caption's centre; the middle of an arrow.</summary>
        public double GetCenterX()
        {
            return Isarrow() ? (OriginX + TermX) / 2 : OriginX;
        }

        public double GetCenterY()
        {
            return Isarrow() ? (OriginY + TermY) / 2 : OriginY;
        }

        #endregion

        #region Text

        public string NameOrCaptionField = "";
        public string LongLabelField = "";
        public string Value1Field = "";
        public string Value2Field = "";
        public double ParameterPositionField;
        public TitlePositionEnum TitlePositionField;
        /// <summary>Parameter formats of this object that differ from the styles: (style, row, format) triples.</summary>
        public string AlternateParameterFormats = "";
        /// <summary>Name-value pairs that plug-ins keep on the object, each as Delimiter1 name Delimiter2 value.</summary>
        public string CustomProperties = "";
        /// <summary>A parameter's value in all groups at once.</summary>
        public bool Value_Allgroups;
        /// <summary>The estimates shown on the output diagram: the parameter (1) and the mean or intercept (2).</summary>
        public double Estimate1;
        public double Estimate2;

        /// <summary>A variable's name or a caption's text.</summary>
        public string NameOrCaption
        {
            get { return NameOrCaptionField; }
            set { NameOrCaptionField = value ?? ""; TextChanged(); }
        }

        /// <summary>A variable's label, shown instead of the name when labels are displayed.</summary>
        public string LongLabel
        {
            get { return LongLabelField; }
            set { LongLabelField = value ?? ""; TextChanged(); }
        }

        /// <summary>An arrow's parameter, or a variable's variance; a name, a value or both.</summary>
        public string Value1
        {
            get { return Value1Field; }
            set { Value1Field = value ?? ""; ParametersChanged(); }
        }

        /// <summary>A variable's mean or intercept.</summary>
        public string Value2
        {
            get { return Value2Field; }
            set { Value2Field = value ?? ""; ParametersChanged(); }
        }

        /// <summary>Where the parameters are shown: a position around a variable or along an arrow.</summary>
        public double ParameterPosition
        {
            get { return ParameterPositionField; }
            set { ParameterPositionField = value; ParametersChanged(); }
        }

        public TitlePositionEnum TitlePosition
        {
            get { return TitlePositionField; }
            set { TitlePositionField = value; TextChanged(); }
        }

        /// <summary>The value stored under key, or defaultValue.</summary>
        public string PropertyGet(string key, string defaultValue)
        {
            string marker = ADRAW.Delimiter1 + key + ADRAW.Delimiter2;
            int start = CustomProperties.IndexOf(marker, StringComparison.OrdinalIgnoreCase);
            if (start < 0)
            {
                return defaultValue;
            }
            start += marker.Length;
            int end = CustomProperties.IndexOf(ADRAW.Delimiter1, start, StringComparison.Ordinal);
            return end < 0 ? CustomProperties.Substring(start) : CustomProperties.Substring(start, end - start);
        }

        public void PropertySave(string key, string value)
        {
            string marker = ADRAW.Delimiter1 + key + ADRAW.Delimiter2;
            int start = CustomProperties.IndexOf(marker, StringComparison.OrdinalIgnoreCase);
            if (start >= 0)
            {
                int end = CustomProperties.IndexOf(ADRAW.Delimiter1, start + marker.Length, StringComparison.Ordinal);
                CustomProperties = CustomProperties.Remove(start, (end < 0 ? CustomProperties.Length : end) - start);
            }
            CustomProperties = CustomProperties + marker + value;
        }

        #endregion

        #region Appearance

        public float NameFontSizeField;
        public int NameFontBoldField;
        public int NameFontItalicField;
        public float ParameterFontSizeField;
        public int ParameterFontBoldField;
        public int ParameterFontItalicField;
        /// <summary>0 horizontal, 1 along the arrow, -1 along the arrow and turned over.</summary>
        public int ParameterOrientationField;
        /// <summary>0 is the default pen width (ADRAW.PrinterPenPixels), 1..10 a width of its own.</summary>
        public int PenwidthField;
        public string FillColorField = "";
        public string FillColor2Field = "";
        public string BorderColorField = "";
        public string BorderColor2Field = "";
        public string NameColorField = "";
        public string ParameterColorField = "";
        public double FillAngleField;
        public double BorderAngleField;
        /// <summary>0 for a linear colour gradient, 1 for a radial one.</summary>
        public int FillLinearOrRadialField;
        public bool InvisiblePictureField;
        public bool InvisibleNameField;
        public bool InvisibleParametersField;
        public double UnusedTransparencyField;
        /// <summary>
        /// Set on a variable that a plug-in or the syntax view placed without a location of its
        /// own; Pd.Reposition lays such variables out.
        /// </summary>
        public bool RandomSizeAndLocation;

        public float NameFontSize
        {
            get { return NameFontSizeField; }
            set { NameFontSizeField = value; TextChanged(); }
        }

        /// <summary>Nonzero is bold.</summary>
        public int NameFontBold
        {
            get { return NameFontBoldField; }
            set { NameFontBoldField = value; TextChanged(); }
        }

        public int NameFontItalic
        {
            get { return NameFontItalicField; }
            set { NameFontItalicField = value; TextChanged(); }
        }

        public float ParameterFontSize
        {
            get { return ParameterFontSizeField; }
            set { ParameterFontSizeField = value; ParametersChanged(); }
        }

        public int ParameterFontBold
        {
            get { return ParameterFontBoldField; }
            set { ParameterFontBoldField = value; ParametersChanged(); }
        }

        public int ParameterFontItalic
        {
            get { return ParameterFontItalicField; }
            set { ParameterFontItalicField = value; ParametersChanged(); }
        }

        public int ParameterOrientation
        {
            get { return ParameterOrientationField; }
            set { ParameterOrientationField = value; ParametersChanged(); }
        }

        public int PenWidth
        {
            get { return PenwidthField; }
            set { PenwidthField = value; AppearanceChanged(); }
        }

        public string FillColor
        {
            get { return FillColorField; }
            set { FillColorField = value; AppearanceChanged(); }
        }

        public string FillColor2
        {
            get { return FillColor2Field; }
            set { FillColor2Field = value; AppearanceChanged(); }
        }

        public string BorderColor
        {
            get { return BorderColorField; }
            set { BorderColorField = value; AppearanceChanged(); }
        }

        public string BorderColor2
        {
            get { return BorderColor2Field; }
            set { BorderColor2Field = value; AppearanceChanged(); }
        }

        public string NameColor
        {
            get { return NameColorField; }
            set { NameColorField = value; TextChanged(); }
        }

        public string ParameterColor
        {
            get { return ParameterColorField; }
            set { ParameterColorField = value; ParametersChanged(); }
        }

        /// <summary>Gradient angle of the fill, in degrees.</summary>
        public double FillAngle
        {
            get { return FillAngleField; }
            set { FillAngleField = value; AppearanceChanged(); }
        }

        public double BorderAngle
        {
            get { return BorderAngleField; }
            set { BorderAngleField = value; AppearanceChanged(); }
        }

        public int FillLinearOrRadial
        {
            get { return FillLinearOrRadialField; }
            set { FillLinearOrRadialField = value; AppearanceChanged(); }
        }

        public bool InvisiblePicture
        {
            get { return InvisiblePictureField; }
            set { InvisiblePictureField = value; UpdateUI(); }
        }

        public bool InvisibleName
        {
            get { return InvisibleNameField; }
            set { InvisibleNameField = value; UpdateUI(); }
        }

        public bool InvisibleParameters
        {
            get { return InvisibleParametersField; }
            set { InvisibleParametersField = value; UpdateUI(); }
        }

        /// <summary>Kept in the file; nothing draws with it.</summary>
        public double UnusedTransparency
        {
            get { return UnusedTransparencyField; }
            set { UnusedTransparencyField = value; }
        }

        /// <summary>The object now has a size and place of its own, which Pd.Reposition leaves alone.</summary>
        public void FreezeSizeAndLocation()
        {
            RandomSizeAndLocation = false;
        }

        #endregion

        #region State

        public bool IsSelectedField;
        public bool IsHighlightedField;
        /// <summary>Set while the object's properties are shown in the object properties window.</summary>
        public bool UnderInspectionField;

        public bool IsSelected
        {
            get { return IsSelectedField; }
            set { IsSelectedField = value; UpdateUIHighlightedOrSelected(); }
        }

        /// <summary>
        /// The highlighted object is the one under the pointer, which the tools act on; setting
        /// this makes the object ADRAW.highlighted_object, clearing it clears that.
        /// </summary>
        public bool IsHighlighted
        {
            get { return IsHighlightedField; }
            set
            {
                if (value)
                {
                    if (ADRAW.highlighted_object != MyIndex && ADRAW.highlighted_object > 0 && ADRAW.highlighted_object <= ADRAW.NObjects
                        && !ReferenceEquals(ADRAW.qq[ADRAW.highlighted_object], this))
                    {
                        ADRAW.qq[ADRAW.highlighted_object].IsHighlighted = false;
                    }
                    ADRAW.highlighted_object = MyIndex;
                }
                else if (ADRAW.highlighted_object == MyIndex)
                {
                    ADRAW.highlighted_object = 0;
                }
                IsHighlightedField = value;
                UpdateUIHighlightedOrSelected();
            }
        }

        public bool Highlighted
        {
            get { return IsHighlighted; }
            set { IsHighlighted = value; }
        }

        public bool UnderInspection
        {
            get { return UnderInspectionField; }
            set { UnderInspectionField = value; UpdateUIHighlightedOrSelected(); }
        }

        #endregion

        #region Copy and compare

        /// <summary>
        /// Makes this object a copy of source, visuals and state included; the callers drop or
        /// rebuild the visual references where the copy needs its own.
        /// </summary>
        public void OpEquals(PDElement source)
        {
            o_type = source.o_type;
            Obj1 = source.Obj1;
            Obj2 = source.Obj2;
            MyIndex = source.MyIndex;
            xTag = source.xTag;
            Link = source.Link;
            Incoming = source.Incoming;
            Outgoing = source.Outgoing;
            OriginXField = source.OriginXField;
            OriginYField = source.OriginYField;
            TermXField = source.TermXField;
            TermYField = source.TermYField;
            position1Field = source.position1Field;
            position2Field = source.position2Field;
            curvatureField = source.curvatureField;
            phi = source.phi;
            NameOrCaptionField = source.NameOrCaptionField;
            LongLabelField = source.LongLabelField;
            Value1Field = source.Value1Field;
            Value2Field = source.Value2Field;
            ParameterPositionField = source.ParameterPositionField;
            TitlePositionField = source.TitlePositionField;
            AlternateParameterFormats = source.AlternateParameterFormats;
            CustomProperties = source.CustomProperties;
            Value_Allgroups = source.Value_Allgroups;
            Estimate1 = source.Estimate1;
            Estimate2 = source.Estimate2;
            NameFontSizeField = source.NameFontSizeField;
            NameFontBoldField = source.NameFontBoldField;
            NameFontItalicField = source.NameFontItalicField;
            ParameterFontSizeField = source.ParameterFontSizeField;
            ParameterFontBoldField = source.ParameterFontBoldField;
            ParameterFontItalicField = source.ParameterFontItalicField;
            ParameterOrientationField = source.ParameterOrientationField;
            PenwidthField = source.PenwidthField;
            FillColorField = source.FillColorField;
            FillColor2Field = source.FillColor2Field;
            BorderColorField = source.BorderColorField;
            BorderColor2Field = source.BorderColor2Field;
            NameColorField = source.NameColorField;
            ParameterColorField = source.ParameterColorField;
            FillAngleField = source.FillAngleField;
            BorderAngleField = source.BorderAngleField;
            FillLinearOrRadialField = source.FillLinearOrRadialField;
            InvisiblePictureField = source.InvisiblePictureField;
            InvisibleNameField = source.InvisibleNameField;
            InvisibleParametersField = source.InvisibleParametersField;
            UnusedTransparencyField = source.UnusedTransparencyField;
            RandomSizeAndLocation = source.RandomSizeAndLocation;
            IsSelectedField = source.IsSelectedField;
            IsHighlightedField = source.IsHighlightedField;
            UnderInspectionField = source.UnderInspectionField;
            CopyVisualReferences(source);
        }

        /// <summary>
        /// 0 when the two objects are the same; 3 when they differ in what the model is (kind, ends,
        /// names, parameters); 1 when they differ only in how they look. The level goes to
        /// Module1d.Make_dirty.
        /// </summary>
        public int Compare(PDElement other)
        {
            if (other == null)
            {
                return 3;
            }
            if (o_type != other.o_type || Obj1 != other.Obj1 || Obj2 != other.Obj2
                || NameOrCaptionField != other.NameOrCaptionField || Value1Field != other.Value1Field
                || Value2Field != other.Value2Field || Value_Allgroups != other.Value_Allgroups)
            {
                return 3;
            }
            if (OriginXField != other.OriginXField || OriginYField != other.OriginYField
                || TermXField != other.TermXField || TermYField != other.TermYField
                || position1Field != other.position1Field || position2Field != other.position2Field
                || curvatureField != other.curvatureField || phi != other.phi
                || LongLabelField != other.LongLabelField || ParameterPositionField != other.ParameterPositionField
                || TitlePositionField != other.TitlePositionField || AlternateParameterFormats != other.AlternateParameterFormats
                || CustomProperties != other.CustomProperties || Link != other.Link
                || NameFontSizeField != other.NameFontSizeField || NameFontBoldField != other.NameFontBoldField
                || NameFontItalicField != other.NameFontItalicField || ParameterFontSizeField != other.ParameterFontSizeField
                || ParameterFontBoldField != other.ParameterFontBoldField || ParameterFontItalicField != other.ParameterFontItalicField
                || ParameterOrientationField != other.ParameterOrientationField || PenwidthField != other.PenwidthField
                || FillColorField != other.FillColorField || FillColor2Field != other.FillColor2Field
                || BorderColorField != other.BorderColorField || BorderColor2Field != other.BorderColor2Field
                || NameColorField != other.NameColorField || ParameterColorField != other.ParameterColorField
                || FillAngleField != other.FillAngleField || BorderAngleField != other.BorderAngleField
                || FillLinearOrRadialField != other.FillLinearOrRadialField
                || InvisiblePictureField != other.InvisiblePictureField || InvisibleNameField != other.InvisibleNameField
                || InvisibleParametersField != other.InvisibleParametersField
                || UnusedTransparencyField != other.UnusedTransparencyField || RandomSizeAndLocation != other.RandomSizeAndLocation)
            {
                return 1;
            }
            return 0;
        }

        /// <summary>
        /// Puts values that an older or hand-edited file may hold into range: a variable's Term to
        /// the lower right of its centre, font sizes of at least MODULE1.Ttfloor.
        /// </summary>
        public void MakeCorrections()
        {
            if (IsVariable())
            {
                if (TermXField < OriginXField)
                {
                    TermXField = OriginXField + OriginXField - TermXField;
                }
                if (TermYField < OriginYField)
                {
                    TermYField = OriginYField + OriginYField - TermYField;
                }
            }
            NameFontSizeField = MODULE1.Ttfloor(NameFontSizeField);
            ParameterFontSizeField = MODULE1.Ttfloor(ParameterFontSizeField);
        }

        #endregion

        #region The object store

        /// <summary>Appends this new object to the diagram; it has no counterpart in the other groups yet.</summary>
        public void AddXObjectAndDiscard()
        {
            AddXObjectPostponeUpdateQQ();
            xTag = 0;
            Module1d.UpdateQQ();
        }

        /// <summary>Appends a new path or covariance, with its visuals, to the diagram.</summary>
        public void AddArrowCovAndDiscard()
        {
            AddUI();
            AddXObjectAndDiscard();
        }

        /// <summary>
        /// Appends an object read from a file. Its counterpart in every group is the object at the
        /// same position. The caller rebuilds qq once the group is read
        /// (MODULE2.DoUpdateQQThatWasPostponed).
        /// </summary>
        public void AddXObjectPostponeUpdateQQ()
        {
            MODULE1.ObjectsAdd(this);
            MyIndex = ADRAW.Objects.Count;
            ADRAW.NObjects = ADRAW.Objects.Count;
            xTag = MyIndex;
        }

        /// <summary>
        /// Removes this object and, for a variable, the arrows attached to it; the arrows that
        /// remain are renumbered to their ends' new positions.
        /// </summary>
        public void Delete_object()
        {
            int myIndex = IndexInObjects();
            if (myIndex == 0)
            {
                return;
            }
            if (IsVariable())
            {
                for (int i = ADRAW.Objects.Count; i >= 1; i--)
                {
                    PDElement arrow = ADRAW.Objects[i];
                    if (arrow.Isarrow() && (arrow.Obj1 == myIndex || arrow.Obj2 == myIndex))
                    {
                        arrow.RemoveFromStore(i);
                        if (i < myIndex)
                        {
                            myIndex--;
                        }
                    }
                }
            }
            RemoveFromStore(myIndex);
            Module1d.UpdateQQ();
            MODULE2.CheckAnyObjects();
        }

        /// <summary>Takes the object at position index out of Objects, its visuals off the canvas, and renumbers arrow ends.</summary>
        private void RemoveFromStore(int index)
        {
            RemoveVisualsFromCanvas();
            if (ADRAW.highlighted_object == index)
            {
                ADRAW.highlighted_object = 0;
            }
            else if (ADRAW.highlighted_object > index)
            {
                ADRAW.highlighted_object--;
            }
            ADRAW.Objects.Remove(index);
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.Isarrow())
                {
                    if (pde.Obj1 > index) pde.Obj1--;
                    if (pde.Obj2 > index) pde.Obj2--;
                }
            }
            ADRAW.NObjects = ADRAW.Objects.Count;
        }

        private int IndexInObjects()
        {
            for (int i = 1; i <= ADRAW.Objects.Count; i++)
            {
                if (ReferenceEquals(ADRAW.Objects[i], this))
                {
                    return i;
                }
            }
            return 0;
        }

        private bool IsInDiagram()
        {
            return MyIndex >= 1 && MyIndex <= ADRAW.Objects.Count && ReferenceEquals(ADRAW.Objects[MyIndex], this);
        }

        #endregion

        #region File

        /// <summary>
        /// Writes the object as Module1e.Read_object_from_file reads it: one line for each
        /// attribute, in the order of MODULE1.InitializeObjectAttributes, coordinates in inches.
        /// The older format (saveAsZenrara4) keeps colours as OLE colour numbers.
        /// </summary>
        public void Write_object_to_file(CZenraraStreamWriter writer, bool saveAsZenrara4)
        {
            double pixelsPerInch = MODULE2.PixelsFromInches(1);
            writer.DoPrintLine(MODULE1.TrInteger((int)o_type));                      // o_type
            writer.DoPrintLine(MODULE1.TrString(OriginXField / pixelsPerInch));        // originx
            writer.DoPrintLine(MODULE1.TrString(OriginYField / pixelsPerInch));        // originy
            writer.DoPrintLine(MODULE1.TrString(TermXField / pixelsPerInch));          // termx
            writer.DoPrintLine(MODULE1.TrString(TermYField / pixelsPerInch));          // termy
            writer.DoPrintLine(MODULE1.TrString(NameFontSizeField));                   // p_fontsize
            writer.DoPrintLine(MODULE1.TrInteger(NameFontBoldField));                  // p_fontbold
            writer.DoPrintLine(MODULE1.TrInteger(NameFontItalicField));                // p_fontitalic
            writer.DoPrintLine(MODULE1.TrString(ParameterFontSizeField));              // pp_fontsize
            writer.DoPrintLine(MODULE1.TrInteger(ParameterFontBoldField));             // pp_fontbold
            writer.DoPrintLine(MODULE1.TrInteger(ParameterFontItalicField));           // pp_fontitalic
            writer.DoPrintLine(MODULE1.TrInteger(ParameterOrientationField));          // pp_tilt
            writer.DoPrintLine(MODULE1.TrInteger(PenwidthField));                      // penwidth
            writer.DoPrintLine(MODULE1.TrInteger(Obj1));                               // obj1
            writer.DoPrintLine(MODULE1.TrInteger(Obj2));                               // obj2
            writer.DoPrintLine(MODULE1.TrString(phi));                                 // phi
            writer.DoPrintLine(MODULE1.TrString(curvatureField));                      // curvature
            writer.DoPrintLine(ValueToFile(Value1Field));                              // value1
            writer.DoPrintLine(ValueToFile(Value2Field));                              // value2
            writer.DoPrintLine(MODULE1.TrString(ParameterPositionField));              // value_position
            writer.DoPrintLine(MODULE1.TrInteger((int)TitlePositionField));            // title_position
            writer.DoPrintLine(Module1d.Label_to_file(NameOrCaptionField));            // label
            writer.DoPrintLine(AlternateParameterFormats);                             // styles
            writer.DoPrintLine(MODULE1.TrString(position1Field));                      // position1
            writer.DoPrintLine(MODULE1.TrString(position2Field));                      // position2
            writer.DoPrintLine(MODULE1.TrInteger(Link));                               // link
            writer.DoPrintLine(BoolToFile(Value_Allgroups));                           // allgroups
            writer.DoPrintLine(ColorToFile(FillColorField, saveAsZenrara4));           // fillcolor
            writer.DoPrintLine(ColorToFile(BorderColorField, saveAsZenrara4));         // bordercolor
            writer.DoPrintLine(ColorToFile(NameColorField, saveAsZenrara4));           // textcolor
            writer.DoPrintLine(ColorToFile(ParameterColorField, saveAsZenrara4));      // parametercolor
            writer.DoPrintLine(UnusedTransparencyField.ToString(CultureInfo.CurrentCulture)); // fillstyle
            writer.DoPrintLine(Module1d.Label_to_file(LongLabelField));                // longlabel
            writer.DoPrintLine(BoolToFile(InvisiblePictureField));                     // invisiblepicture
            writer.DoPrintLine(BoolToFile(InvisibleNameField));                        // invisiblename
            writer.DoPrintLine(BoolToFile(InvisibleParametersField));                  // invisibleparameters
            writer.DoPrintLine(ColorToFile(FillColor2Field, saveAsZenrara4));          // fillcolor2
            writer.DoPrintLine(ColorToFile(BorderColor2Field, saveAsZenrara4));        // bordercolor2
            writer.DoPrintLine(MODULE1.TrString(FillAngleField));                      // fillangle
            writer.DoPrintLine(MODULE1.TrString(BorderAngleField));                    // borderangle
            writer.DoPrintLine(MODULE1.TrInteger(FillLinearOrRadialField));            // FillLinearOrRadial
            writer.DoPrintLine(BoolToFile(RandomSizeAndLocation));                     // RandomSizeAndLocation
            writer.DoPrintLine(CustomProperties);                                      // custom
        }

        /// <summary>
        /// A number is written after Delimiter1, any other text after Delimiter2, as
        /// MODULE1.Set_value1 reads them back.
        /// </summary>
        private static string ValueToFile(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return "";
            }
            if (double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out double number))
            {
                return ADRAW.Delimiter1 + MODULE1.TrString(number);
            }
            return ADRAW.Delimiter2 + value;
        }

        private static string BoolToFile(bool b)
        {
            return b ? "True" : "False";
        }

        private static string ColorToFile(string color, bool saveAsZenrara4)
        {
            if (saveAsZenrara4)
            {
                return MODULE1.TrInteger(System.Drawing.ColorTranslator.ToOle(Module1_wpf.DrawingColorFromString(color)));
            }
            return color;
        }

        #endregion
    }
}
