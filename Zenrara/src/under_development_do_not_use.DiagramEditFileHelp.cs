using System;

namespace Zenrara
{
    public partial class under_development_do_not_use
    {

        public partial class Diagram
        {

            /// <summary>
            /// returns true if theElement1 is to east of  or north of theElement2
            /// </summary>
            /// <param name="theElement1"></param>
            /// <param name="theElement2"></param>
            /// <returns></returns>
            private static bool Direction(pd.PDElement theElement1, pd.PDElement theElement2)
            {
                // The midpoint of the model extents with the tool on is the reference point that
                // both elements' bearings are measured from.
                double x = dply.ToDouble(pd.ModelExtentsWithToolOn.xmin + pd.ModelExtentsWithToolOn.xmax) / 2d;
                double y = dply.ToDouble(pd.ModelExtentsWithToolOn.ymin + pd.ModelExtentsWithToolOn.ymax) / 2d;

                // Both angles come from the same centre, so only their difference matters and not
                // where angle zero lies.
                double angle1 = Zenrara_4_5_dotNetLibraryDevelopment.Geometry.AngleBetweenTwoPointsInRadians(x, y, theElement1.originX, theElement1.originY);
                double angle2 = Zenrara_4_5_dotNetLibraryDevelopment.Geometry.AngleBetweenTwoPointsInRadians(x, y, theElement2.originX, theElement2.originY);
                // Example: angle1 = 0.5 and angle2 = 6.0 give diff = -5.5, which wraps to 0.78,
                // under half a turn, so the result is true.
                double diff = angle1 - angle2;
                // A negative difference is wrapped by one full turn (2π to five decimals), which
                // keeps diff within roughly [0, 2π) when both angles lie in one turn's range.
                if (diff < 0d)
                    diff += 6.28318;
                // The result is true when the counter-clockwise sweep from element 2 to element 1
                // is under half a turn (π to five decimals). An exact half turn returns false.
                return diff < 3.14159;
            }

            /// <summary>
            /// This draws two-way covariences between one-way arrows and/or an inidcator variable and a latent variable. These covariances can only be added to a complete diagram.
            /// </summary>
            public static pd.PDElement DrawCovariance()
            {
                // clear any current command
                pd.ResetTool(4);

                // now, draw the covariance
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Covar);

                // No element is looked up here, so callers always receive null from this method.
                pd.PDElement tempElement = null;
                return tempElement;
            }

            /// <summary>
            /// This toggles the caption on or off an element. Alternatively, you can use the Properties Editor to specify the caption-title for an element.
            /// </summary>
            /// <param name="elementNumber"> the item to modify.
            /// 
            /// If you omit this parameter, the program brings up the title tool and waits for you to click on the item you want to show or caption.</param>
            public static void FigureCaption(int elementNumber)
            {
                // The index is resolved to an element first, so every overload of FigureCaption
                // ends up in the element form.
                var theElement = pd.ElementFrom(elementNumber);
                FigureCaption(theElement);
            }

            /// <summary>
            /// This toggles the caption on or off an element. Alternatively, you can use the Properties Editor to specify the caption-title for an element.
            /// </summary>
            /// <param name="theElement">the item to modify.
            /// 
            /// If you omit this parameter, the program brings up the title tool and waits for you to click on the item you want to show or caption.</param>
            public static void FigureCaption(pd.PDElement theElement)
            {
                // The title tool has to be active before the click, or the click goes to whichever
                // tool was active before.
                FigureCaption();
                pd.ClickMouse(theElement);
            }

            /// <summary>
            /// This toggles the caption on or off an element. Alternatively, you can use the Properties Editor to specify the caption-title for an element.
            /// </summary>
            public static void FigureCaption()
            {
                // The previous tool is reset first so the title command starts from a cleared
                // state.
                pd.ResetTool();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Title);
            }

            /// <summary>
            /// This draws an error variable for a given observed variable. Error terms can be drawn for any observed variable, either unstandardized or standardized. Such error variables can only be added to a complete diagram.
            /// </summary>
            /// <param name="elementNumber"></param>
            public static void DrawIndicatorVariable(int elementNumber)
            {
                // The index and name overloads only resolve the element. The tool and click
                // sequence lives in the element overload.
                DrawIndicatorVariable(pd.ElementFrom(elementNumber));
            }

            public static void DrawIndicatorVariable(string variableName)
            {
                DrawIndicatorVariable(pd.ElementFrom(variableName));
            }

            /// <summary>
            /// This draws an error variable for a given observed variable. Error terms can be drawn for any observed variable, either unstandardized or standardized. Such error variables can only be added to a complete diagram.
            /// </summary>
            /// <param name="theElement"></param>
            public static void DrawIndicatorVariable(pd.PDElement theElement)
            {
                // The tool comes first, then the click on the element. Reversing them would apply
                // the click to the old tool.
                DrawIndicatorVariable();
                pd.ClickMouse(theElement);
            }

            /// <summary>
            /// This draws an error variable for a given observed variable. Error terms can be drawn for any observed variable, either unstandardized or standardized. Such error variables can only be added to a complete diagram.
            /// </summary>
            public static void DrawIndicatorVariable()
            {
                // ResetTool is called here without an argument, while DrawCovariance passes 4.
                pd.ResetTool();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Indicator);
            }

            /// <summary>
            /// This draws an error variable for a variable, as in standard factor analysis. Such variables can only be added to a complete diagram.
            /// </summary>
            /// <param name="elementNumber"></param>
            public static void DrawUniqueVariable(int elementNumber)
            {
                // This resolves the element and then runs the same tool-then-click sequence as the
                // other element helpers.
                DrawUniqueVariable(pd.ElementFrom(elementNumber));
            }

            public static void DrawUniqueVariable(string variableName)
            {
                var theElement = pd.ElementFrom(variableName);
                DrawUniqueVariable(theElement);
            }

            /// <summary>
            /// This draws an error variable for a variable, as in standard factor analysis. Such variables can only be added to a complete diagram.
            /// </summary>
            /// <param name="theElement"></param>
            public static void DrawUniqueVariable(pd.PDElement theElement)
            {
                // The unique-variable tool is armed before the element is clicked, so the click
                // creates the error variable on that element.
                DrawUniqueVariable();
                pd.ClickMouse(theElement);
            }

            /// <summary>
            /// This draws an error variable for a variable, as in standard factor analysis. Such variables can only be added to a complete diagram.
            /// </summary>
            public static void DrawUniqueVariable()
            {
                // Resetting first clears any half-finished command before the unique-variable
                // command starts.
                pd.ResetTool();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Unique);
            }

            /// <summary>
            /// This enlarges a region of the diagram.
            /// </summary>
            /// <param name="x1">the starting x-coordinate in inches.</param>
            /// <param name="y1">the starting y-coordinate in inches.</param>
            /// <param name="x2">the ending x-coordinate in inches.</param>
            /// <param name="y2">the ending x-coordinate in inches.</param>
            public static void Zoom(double x1, double y1, double x2, double y2)
            {
                // The zoom tool must be active before the drag so that the rectangle from (x1, y1)
                // to (x2, y2) becomes the zoom region.
                Zoom();
                pd.DragMouse(x1, y1, x2, y2);
            }

            /// <summary>
            /// This enlarges a region of the diagram.
            /// </summary>
            public static void Zoom()
            {
                // The bare ClickMouse call comes before the command in this and the similar
                // helpers below. Those helpers use it instead of ResetTool.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Zoom);
            }

            /// <summary>
            /// This enlarges the diagram. 
            /// </summary>
            public static void ZoomIn()
            {
                // Each zoom helper only issues its command. The amount of enlargement is set by
                // the command and not by this code.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.ZoomIn);
            }

            /// <summary>
            /// This shrinks the diagram. ZoomOut() has no effect on the prepared output of diagrams. That is, Zenrara sets the output magnification of diagrams to 100%.
            /// </summary>
            public static void ZoomOut()
            {
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.ZoomOut);
            }

            /// <summary>
            /// This redisplays the diagram so that all the items in the diagram appear within the window.
            /// </summary>
            public static void ZoomPage()
            {
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.ZoomPage);
            }

            /// <summary>
            /// This pans the path diagram to a specified visible area.
            /// </summary>
            /// <param name="x"></param>
            /// <param name="Y"></param>
            public static void Scroll(double x, double Y)
            {
                // The pan starts from (0, 0), so x and Y act as the offset of the drag and not as
                // an absolute target.
                Scroll();
                pd.PanMouse(0d, 0d, x, Y);
            }

            /// <summary>
            /// This pans the path diagram to a specified visible area.
            /// </summary>
            public static void Scroll()
            {
                // This arms the scroll command. Without the overload's PanMouse call, the user
                // does the panning.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Scroll);
            }

            /// <summary>
            /// This magnifies a portion of the path diagram. Click and drag over the area you want magnified.
            /// 
            /// Because the Magnifier tool does not change the actual size of the path diagram, you should use it while a model is being drawn or after it is complete.
            /// </summary>
            public static void Loupe()
            {
                // This only starts the magnifier tool. No region is passed in, so the magnifying
                // drag is left to the user.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Magnifier);
            }

            /// <summary>
            /// This refreshes the window containing the path diagram.
            /// </summary>
            public static void RedrawDiagram()
            {
                // This issues the refresh command and does not change the diagram itself.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Refresh);
            }
        }

        /// <summary>
        /// Edit gathers static macro helpers for the edit commands. An instance holds no state.
        /// </summary>
        public class Edit
        {

            public Edit()
            {
            }

            public static void Undo()
            {
                // The click comes before the command, as in the other helpers in this class.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Undo);
            }

            public static void Redo()
            {
                // Redo follows the same click-then-command order as Undo.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Redo);
            }

            /// <summary>
            /// Copy an item to the Clipboard.
            /// 
            /// This is what it says: copy. So, you may ask then, why is it a part of Edit toolbar? 
            /// 
            /// According to the Zenrara user's guide: To move a model to another operating system, select all the items in the diagram and click Edit > Copy. Click File > Save As to save the diagram as an image file (.ai) that can then be loaded on the other system. Use standard software on the new operating system to paste the diagram into a document. 
            /// </summary>
            public static void Copy()
            {
                // This copy goes to the Clipboard. Duplicate copies an element on the diagram.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Clipboard);
            }

            /// <summary>
            /// Paste an image in the Clipboard to an image (.ai) file.
            /// 
            /// So, after you paste the Clipboard item into a .ai file, it is this file. It is not in the Clipboard anymore.
            /// </summary>
            public static void Paste()
            {
                // Paste issues the Paste command after the same preceding click.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Paste);
            }

            /// <summary>
            /// Select...
            /// 
            /// Elements are selected when they are clicked while the cursor is in the selection-arrow shape. Selected elements are shown in red. 
            /// </summary>
            public static void Select_(int elementNumber)
            {
                // The index is resolved to an element, which then goes through the element
                // overload.
                Select_(pd.ElementFrom(elementNumber));
            }

            /// <summary>
            /// Select...
            /// 
            /// Elements are selected when they are clicked while the cursor is in the selection-arrow shape. Selected elements are shown in red. 
            /// </summary>
            public static void Select_(string variableName)
            {
                // The name is resolved to an element, which then goes through the element
                // overload.
                var theElement = pd.ElementFrom(variableName);
                Select_(theElement);
            }

            /// <summary>
            /// Select...
            /// 
            /// Elements are selected when they are clicked while the cursor is in the selection-arrow shape. Selected elements are shown in red. 
            /// </summary>
            public static void Select_(pd.PDElement theElement)
            {
                // The selection tool is armed first, so the click on the element selects it.
                Select_();
                pd.ClickMouse(theElement);
            }

            /// <summary>
            /// Select...
            /// 
            /// Elements are selected when they are clicked while the cursor is in the selection-arrow shape. Selected elements are shown in red. 
            /// </summary>
            public static void Select_()
            {
                // Select_c is the command id used to arm the selection tool.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Select_c);
            }

            /// <summary>
            /// This selects all the figures and lines in a path diagram.
            /// </summary>
            public static void SelectAll()
            {
                // Every figure and line is selected, so later commands such as spacing act on the
                // whole diagram.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.SelectAll);
            }

            /// <summary>
            /// This deselects all objects in a path diagram. 
            /// </summary>
            public static void DeselectAll()
            {
                // This clears the selection that SpaceHorizontally and SpaceVertically work on.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.DeselectAll);
            }

            /// <summary>
            /// Link...
            /// 
            /// When you link observed variables, the program creates one latent variable to represent the combination of observed variables (the parcels) being linked. This parent variable is shown by default as an ellipse for scale variables, or a rectangle for ordinal variables. The child, or observed, variables are automatically positioned to the North, South, East, and West of the parent, and by default the direction of the arrows is from the latent to the observed variables.
            /// </summary>
            public static void Link()
            {
                // This only starts linking. The variables to combine are chosen afterwards in the
                // editor.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Link);
            }

            /// <summary>
            /// Move 
            /// </summary>
            public static void Move(int elementNumber, double x2, double y2)
            {
                // Move resolves the index and hands the new position on unchanged.
                var theElement = pd.ElementFrom(elementNumber);
                Move(theElement, x2, y2);
            }

            /// <summary>
            /// Move 
            /// </summary>
            public static void Move(string variableName, double x2, double y2)
            {
                // Move resolves the name and hands the new position on unchanged.
                var theElement = pd.ElementFrom(variableName);
                Move(theElement, x2, y2);
            }

            /// <summary>
            /// Move 
            /// </summary>
            public static void Move(pd.PDElement theElement, double x2, double y2)
            {
                // The move tool must be armed before the drag. The drag runs from the element to
                // (x2, y2).
                Move();
                pd.DragMouse(theElement, x2, y2);
            }

            /// <summary>
            /// Move 
            /// </summary>
            public static void Move()
            {
                // ResetTool is used here instead of a click, so a pending command is cleared
                // before moving.
                pd.ResetTool();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Move);
            }

            /// <summary>
            /// Duplicate...
            /// 
            /// A copy is created by clicking inside an object and dragging the cursor. The copy is not created until the mouse button is released.
            /// </summary>
            public static void Duplicate(int elementNumber, double x2, double y2)
            {
                // Duplicate resolves the index and passes the drop point along.
                var theElement = pd.ElementFrom(elementNumber);
                Duplicate(theElement, x2, y2);
            }

            /// <summary>
            /// Duplicate...
            /// 
            /// A copy is created by clicking inside an object and dragging the cursor. The copy is not created until the mouse button is released.
            /// </summary>
            public static void Duplicate(string variableName, double x2, double y2)
            {
                // Duplicate resolves the name and passes the drop point along.
                var theElement = pd.ElementFrom(variableName);
                Duplicate(theElement, x2, y2);
            }

            /// <summary>
            /// Duplicate...
            /// 
            /// A copy is created by clicking inside an object and dragging the cursor. The copy is not created until the mouse button is released.
            /// </summary>
            public static void Duplicate(pd.PDElement theElement, double x2, double y2)
            {
                // The copy appears at (x2, y2) only after the drag ends, so the tool has to be
                // armed before the drag.
                Duplicate();
                pd.DragMouse(theElement, x2, y2);
            }

            /// <summary>
            /// This arms the duplicate tool through the Copy command id, which is not the Clipboard
            /// id used by Copy().
            /// </summary>
            public static void Duplicate()
            {
                pd.ResetTool();
                // Cmd.Copy is the on-diagram duplicate command. The Clipboard copy uses
                // Cmd.Clipboard.
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Copy);
            }

            /// <summary>
            /// This erases an element. To delete multiple elements, hold down the SHIFT key while selecting with the erase tool.
            /// </summary>
            public static void Erase_(int elementNumber)
            {
                // Erase_ resolves the index and erases that element.
                var theElement = pd.ElementFrom(elementNumber);
                Erase_(theElement);
            }

            /// <summary>
            /// This erases an element. To delete multiple elements, hold down the SHIFT key while selecting with the erase tool.
            /// </summary>
            public static void Erase_(string variableName)
            {
                // Erase_ resolves the name and erases that element.
                Erase_(pd.ElementFrom(variableName));
            }

            /// <summary>
            /// This erases an element. To delete multiple elements, hold down the SHIFT key while selecting with the erase tool.
            /// </summary>
            public static void Erase_(pd.PDElement theElement)
            {
                // The element is deleted directly, without arming the erase tool or clicking.
                theElement.DeleteElement();
            }

            /// <summary>
            /// This erases an element. To delete multiple elements, hold down the SHIFT key while selecting with the erase tool.
            /// </summary>
            public static void Erase_()
            {
                // Only this overload starts the interactive erase tool, where the user picks the
                // elements.
                pd.ResetTool();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Erase_c);
            }

            /// <summary>
            /// This changes the positions of parameters so that they are in pristine positions.
            /// </summary>
            public static void MoveParameter()
            {
                // This repositions the parameters through the MoveP command.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.MoveP);
            }

            /// <summary>
            /// This horizontally or vertically reflects an element within its frame.
            /// </summary>
            public static void Reflect(int elementNumber)
            {
                // Reflect resolves the index, then arms the tool and clicks the element.
                var theElement = pd.ElementFrom(elementNumber);
                Reflect(theElement);
            }

            /// <summary>
            /// This horizontally or vertically reflects an element within its frame.
            /// </summary>
            public static void Reflect(string variableName)
            {
                // Reflect resolves the name, then arms the tool and clicks the element.
                var theElement = pd.ElementFrom(variableName);
                Reflect(theElement);
            }

            /// <summary>
            /// This horizontally or vertically reflects an element within its frame.
            /// </summary>
            public static void Reflect(pd.PDElement theElement)
            {
                // The reflect tool is armed first so the click reflects this element.
                Reflect();
                pd.ClickMouse(theElement);
            }

            /// <summary>
            /// This horizontally or vertically reflects an element within its frame.
            /// </summary>
            public static void Reflect()
            {
                // This starts the reflect command with the usual preceding click.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Reflect);
            }

            /// <summary>
            /// This rotates an element by 90-degree increments.
            /// </summary>
            public static void Rotate(int elementNumber)
            {
                // Rotate resolves the index, then arms the tool and clicks the element.
                var theElement = pd.ElementFrom(elementNumber);
                Rotate(theElement);
            }

            /// <summary>
            /// This rotates an element by 90-degree increments.
            /// </summary>
            public static void Rotate(string variableName)
            {
                // Rotate resolves the name, then arms the tool and clicks the element.
                var theElement = pd.ElementFrom(variableName);
                Rotate(theElement);
            }

            /// <summary>
            /// This rotates an element by 90-degree increments.
            /// </summary>
            public static void Rotate(pd.PDElement theElement)
            {
                // Each click with the rotate tool turns the element by one 90-degree step, so one
                // call gives one step.
                Rotate();
                pd.ClickMouse(theElement);
            }

            /// <summary>
            /// This rotates an element by 90-degree increments.
            /// </summary>
            public static void Rotate()
            {
                // This starts the rotate command with the usual preceding click.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Rotate);
            }

            /// <summary>
            /// This reshapes an ellipse to a triangle (an observed variable), or a triangle to an ellipse (a latent variable).
            /// </summary>
            public static void ShapeOfObject()
            {
                // This starts the shape command. The element to reshape is chosen afterwards.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Shape);
            }

            /// <summary>
            /// This redistributes the selected elements so that they are equally spaced horizontally.
            /// </summary>
            public static void SpaceHorizontally()
            {
                // This acts on the current selection, so elements must be selected before the
                // call.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.SpaceH);
            }

            /// <summary>
            /// This redistributes the selected elements so that they are equally spaced vertically.
            /// </summary>
            public static void SpaceVertically()
            {
                // This needs a prior selection, in the same way as SpaceHorizontally.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.SpaceV);
            }

            /// <summary>
            /// This only ever sets Checked or Unchecked, never Indeterminate, so a box left
            /// indeterminate from earlier is overwritten.
            /// </summary>
            private static void PopulateCheckbox(bool state, System.Windows.Forms.CheckBox cb)
            {
                if (state)
                {
                    cb.CheckState = System.Windows.Forms.CheckState.Checked;
                }
                else
                {
                    cb.CheckState = System.Windows.Forms.CheckState.Unchecked;
                }
            }

            /// <summary>
            /// This copies the properties of one element to another. The default Dialog Macro does not display dialogs and uses the defaults indicated in the arguments.
            /// </summary>
            /// <param name="theElement1"></param>
            /// <param name="theElement2"></param>
            /// <param name="height"></param>
            /// <param name="width"></param>
            /// <param name="x"></param>
            /// <param name="y"></param>
            /// <param name="nameOrCaption"></param>
            /// <param name="parameterConstraints"></param>
            /// <param name="parameterPosition"></param>
            /// <param name="font"></param>
            /// <param name="parameterFont"></param>
            /// <param name="penwidth"></param>
            /// <param name="curvature"></param>
            /// <param name="colors"></param>
            /// <param name="visibility"></param>
            public static void DragProperties(pd.PDElement theElement1, pd.PDElement theElement2, bool height = false, bool width = false, bool x = false, bool y = false, bool nameOrCaption = false, bool parameterConstraints = false, bool parameterPosition = false, bool font = false, bool parameterFont = false, bool penwidth = false, bool curvature = false, bool colors = false, bool visibility = false)
            {
                // The property-drag command starts first, and the checkboxes are set afterwards.
                // Each flag overwrites its box, so omitted flags clear their boxes.
                DragProperties();
                // One box is set for each property. The form then reads these boxes to decide what
                // to copy.
                PopulateCheckbox(height, dragPropertiesForm.cbHeight);
                PopulateCheckbox(width, dragPropertiesForm.cbWidth);
                PopulateCheckbox(x, dragPropertiesForm.cbX);
                PopulateCheckbox(y, dragPropertiesForm.cbY);
                PopulateCheckbox(nameOrCaption, dragPropertiesForm.cbTitle);
                PopulateCheckbox(parameterConstraints, dragPropertiesForm.cbParameterConstraints);
                PopulateCheckbox(parameterPosition, dragPropertiesForm.cbParameterPosition);
                PopulateCheckbox(font, dragPropertiesForm.cbFont);
                PopulateCheckbox(parameterFont, dragPropertiesForm.cbParameterFont);
                PopulateCheckbox(penwidth, dragPropertiesForm.cbPenWidth);
                PopulateCheckbox(curvature, dragPropertiesForm.cbCurvature);
                PopulateCheckbox(colors, dragPropertiesForm.cbColor);
                PopulateCheckbox(visibility, dragPropertiesForm.cbVisible);
                // If either element is null, nothing is copied. The command and checkbox states
                // set above still remain.
                if (theElement1 != null)
                {
                    if (theElement2 != null)
                    {
                        // The dialog controller is called before the form acts, so the copy runs
                        // with the boxes as they were just set.
                        pd.DialogController();
                        // The second element is resolved first and passed as the form's first
                        // argument, so the argument order to the form is reversed from this
                        // method's parameters.
                        var tempElement = pd.ElementFrom(theElement2);
                        var tempElement2 = pd.ElementFrom(theElement1);
                        dragPropertiesForm.DragProperties(tempElement, tempElement2);
                    }
                }
            }

            /// <summary>
            /// This copies the properties of one element to another. The default Dialog Macro does not display dialogs and uses the defaults indicated in the arguments.
            /// </summary>
            /// <param name="elementNumber1"></param>
            /// <param name="elementNumber2"></param>
            /// <param name="height"></param>
            /// <param name="width"></param>
            /// <param name="x"></param>
            /// <param name="y"></param>
            /// <param name="nameOrCaption"></param>
            /// <param name="parameterConstraints"></param>
            /// <param name="parameterPosition"></param>
            /// <param name="font"></param>
            /// <param name="parameterFont"></param>
            /// <param name="penwidth"></param>
            /// <param name="curvature"></param>
            /// <param name="colors"></param>
            /// <param name="visibility"></param>
            public static void DragProperties(int elementNumber1, int elementNumber2, bool height = false, bool width = false, bool x = false, bool y = false, bool nameOrCaption = false, bool parameterConstraints = false, bool parameterPosition = false, bool font = false, bool parameterFont = false, bool penwidth = false, bool curvature = false, bool colors = false, bool visibility = false)
            {
                // Both indices are resolved before delegating. An index that resolves to null
                // stops the copy in the element overload.
                var theElement = pd.ElementFrom(elementNumber1);
                var theElement2 = pd.ElementFrom(elementNumber2);
                DragProperties(theElement, theElement2, height, width, x, y, nameOrCaption, parameterConstraints, parameterPosition, font, parameterFont, penwidth, curvature, colors, visibility);
            }

            /// <summary>
            /// This copies the properties of one element to another. The default Dialog Macro does not display dialogs and uses the defaults indicated in the arguments.
            /// </summary>
            /// <param name="variableName1"></param>
            /// <param name="variableName2"></param>
            /// <param name="height"></param>
            /// <param name="width"></param>
            /// <param name="x"></param>
            /// <param name="y"></param>
            /// <param name="nameOrCaption"></param>
            /// <param name="parameterConstraints"></param>
            /// <param name="parameterPosition"></param>
            /// <param name="font"></param>
            /// <param name="parameterFont"></param>
            /// <param name="penwidth"></param>
            /// <param name="curvature"></param>
            /// <param name="colors"></param>
            /// <param name="visibility"></param>
            public static void DragProperties(string variableName1, string variableName2, bool height = false, bool width = false, bool x = false, bool y = false, bool nameOrCaption = false, bool parameterConstraints = false, bool parameterPosition = false, bool font = false, bool parameterFont = false, bool penwidth = false, bool curvature = false, bool colors = false, bool visibility = false)
            {
                // Both names are resolved before delegating, with the same null handling as the
                // index overload.
                var theElement = pd.ElementFrom(variableName1);
                var theElement2 = pd.ElementFrom(variableName2);
                DragProperties(theElement, theElement2, height, width, x, y, nameOrCaption, parameterConstraints, parameterPosition, font, parameterFont, penwidth, curvature, colors, visibility);
            }

            /// <summary>
            /// This only starts the property-drag command. The checkbox setup happens in the
            /// overloads with arguments.
            /// </summary>
            public static void DragProperties()
            {
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.PropDrag);
            }

            /// <summary>
            /// This scales path diagrams so that they fit entirely on a single page.
            /// </summary>
            public static void FitToPage()
            {
                // This scales the diagram to one page through the PageFit command.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.PageFit);
            }

            /// <summary>
            /// This provides for bending and flexing moved elements in a path diagram.
            /// </summary>
            public static void TouchUp(int elementNumber)
            {
                // TouchUp resolves the index and passes the element on.
                TouchUp(pd.ElementFrom(elementNumber));
            }

            /// <summary>
            /// This provides for bending and flexing moved elements in a path diagram.
            /// </summary>
            public static void TouchUp(string variableName)
            {
                // TouchUp resolves the name and passes the element on.
                var theElement = pd.ElementFrom(variableName);
                TouchUp(theElement);
            }

            /// <summary>
            /// This provides for bending and flexing moved elements in a path diagram.
            /// </summary>
            public static void TouchUp(pd.PDElement theElement)
            {
                // The touch-up tool is armed first so the click applies to this element.
                TouchUp();
                pd.ClickMouse(theElement);
            }

            /// <summary>
            /// This provides for bending and flexing moved elements in a path diagram.
            /// </summary>
            public static void TouchUp()
            {
                pd.ClickMouse();
                // Cmd.Pretty is the command id for touch-up.
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Pretty);
            }
        }

        /// <summary>
        /// File gathers static helpers for file, data-file and print commands. The nested classes
        /// follow the same pattern.
        /// </summary>
        public class File
        {

            public File()
            {
            }

            /// <summary>
            /// This creates a new and blank path diagram using the default template by default, ignoring any diagram currently loaded. You can access this from the Zenrara Path Diagram Editor (new icon)
            /// </summary>
            /// <returns></returns>
            public static bool New_(pd.PDSaveChangesEnum saveOptions)
            {
                // The click comes before the new diagram is created, as in the other helpers.
                pd.ClickMouse();
                string tPaths_Templates = ClassLibrary1.GetPaths.Templates();
                string sbasename = support.GetString(76156);
                // The template path is the templates folder and a resource-string file name joined
                // by plain concatenation, with no separator inserted.
                string templateFileName = tPaths_Templates + sbasename;
                // The launcher result is converted to an integer, and any non-zero value counts as
                // success.
                return Convert.ToInt32(zenraraUiMain.TheApp.theTaskLauncherNow.NewDiagram(templateFileName, saveOptions)) != 0;
            }

            /// <summary>
            /// This creates a new and blank path diagram using the default template by default, ignoring any diagram currently loaded.
            /// </summary>
            /// <returns></returns>
            public static bool New_()
            {
                // The default prompts the user to save unsaved changes before the current diagram
                // is replaced.
                var argsaveOptions = pd.PDSaveChangesEnum.pdPromptToSaveChanges;
                bool tempNew_ = New_(argsaveOptions);
                return tempNew_;
            }

            public static bool NewWithTemplate(string templateFileName)
            {
                var argsaveOptions = pd.PDSaveChangesEnum.pdPromptToSaveChanges;
                // This uses the same prompt-to-save default as New_().
                bool tempNewWithTemplate = NewWithTemplate(templateFileName, argsaveOptions);
                return tempNewWithTemplate;
            }

            /// <summary>
            /// This creates a new and blank path diagram using the named template, ignoring any diagram currently loaded.
            /// </summary>
            /// <returns></returns>
            public static bool NewWithTemplate(string templateFileName, pd.PDSaveChangesEnum saveOptions)
            {
                pd.ClickMouse();
                // The template name is passed through unchanged, and the result is read the same
                // way as in New_.
                return Convert.ToInt32(zenraraUiMain.TheApp.theTaskLauncherNow.NewDiagram(templateFileName, saveOptions)) != 0;
            }

            /// <summary>
            /// This creates a new and blank path diagram using the default template by default, ignoring any diagram currently loaded.
            /// </summary>
            /// <returns></returns>
            public static bool NewWithTemplate()
            {
                // An empty template name is passed, and the launcher decides how to handle it.
                bool tempNewWithTemplate = NewWithTemplate("");
                return tempNewWithTemplate;
            }

            /// <summary>
            /// This loads the specified path diagram, Zenrara graphics (.ai) file, or ZenraraEngine graphics (.ZenraraEngine) file containing a path diagram.    
            /// </summary>
            /// <param name="fileName"></param>
            /// <returns></returns>
            public static bool Open(string fileName)
            {
                // The default prompts to save before the loaded diagram is replaced.
                bool temp = Open(fileName, pd.PDSaveChangesEnum.pdPromptToSaveChanges);
                return temp;
            }

            /// <summary>
            /// This loads the specified path diagram, Zenrara graphics (.ai) file, or Zenrara graphics (.ZenraraEngine) file containing a path diagram.    
            /// </summary>
            /// <param name="fileName"></param>
            /// <returns></returns>
            public static bool Open(string fileName, pd.PDSaveChangesEnum saveOptions)
            {
                pd.ClickMouse();
                // The second argument is a resource string. Any non-zero launcher result means the
                // load succeeded.
                var temp27 = zenraraUiMain.TheApp.theTaskLauncherNow.LoadPathDiagram(fileName, support.GetString(51469), true, saveOptions);
                return Convert.ToInt32(temp27) != 0;
            }

            /// <summary>
            /// This loads the specified path diagram, Zenrara graphics (.ai) file, or Zenrara graphics (.ZenraraEngine) file containing a path diagram.    
            /// </summary>
            /// <returns></returns>
            public static bool Open()
            {
                // An empty file name goes to the loader, which decides what happens with it.
                bool tempOpen = Open("");
                return tempOpen;
            }

            /// <summary>
            /// This retrieves from the Zenrara Temp folder the backup file created by the autosave mechanism. You access backup files from the File | Recover Autosaved Backup command or the toolbar Backup button.
            /// </summary>
            public static void RetrieveBackup()
            {
                pd.ClickMouse();
                // This retrieves the autosaved backup through the Backup command.
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Backup);
            }

            /// <summary>
            /// This saves the current path diagram in the current file.
            /// </summary>
            /// <returns></returns>
            public static bool Save()
            {
                pd.ClickMouse();
                pd.DiagramSaveResults results;
                pd.DiagramSaveResults temp35 = pd.SaveDiagram();
                results = temp35;
                switch (results)
                {
                    // A diagram that was already saved counts as success, so saving an unchanged
                    // diagram returns true.
                    case var @case when @case == pd.DiagramSaveResults.pdSaved:
                    case var case1 when case1 == pd.DiagramSaveResults.pdAlreadySaved:
                        {
                            // Return True when SaveDiagram succeeds
                            return true;
                        }

                    // Every other save result, including any added to the enum later, returns
                    // false.
                    default:
                        {
                            // Return False when fails
                            return false;
                        }
                }
            }

            /// <summary>
            /// This saves the current path diagram to the specified path/file.
            /// </summary>
            /// <param name="fileName"></param>
            /// <returns></returns>
            public static bool SaveAs(string fileName)
            {
                pd.ClickMouse();
                pd.DiagramSaveResults results;
                // The result is mapped the same way as in Save: saved or already saved gives true.
                pd.DiagramSaveResults temp36 = pd.SaveDiagramAs(fileName);
                results = temp36;
                switch (results)
                {
                    // Already saved also counts as success here.
                    case var @case when @case == pd.DiagramSaveResults.pdSaved:
                    case var case1 when case1 == pd.DiagramSaveResults.pdAlreadySaved:
                        {
                            // Return True when SaveDiagram succeeds
                            return true;
                        }

                    default:
                        {
                            // Return False when fails
                            return false;
                        }
                }
            }

            /// <summary>
            /// This saves the current path diagram to the specified path/file.
            /// </summary>
            /// <returns></returns>
            public static bool SaveAs()
            {
                // An empty file name is passed to SaveAs, and the save routine decides how to
                // handle it.
                bool tempSaveAs = SaveAs("");
                return tempSaveAs;
            }

            /// <summary>
            /// This saves the current path diagram to the specified template file.
            /// </summary>
            /// <param name="templateFileName"></param>
            /// <returns></returns>
            public static bool SaveAsTemplate(string templateFileName)
            {
                pd.ClickMouse();
                pd.DiagramSaveResults results;
                // The template save goes through dply but returns the same result enum as diagram
                // saves.
                pd.DiagramSaveResults temp37 = dply.SaveAsTemplate(templateFileName);
                results = temp37;
                switch (results)
                {
                    // The result is mapped the same way as in Save.
                    case var @case when @case == pd.DiagramSaveResults.pdSaved:
                    case var case1 when case1 == pd.DiagramSaveResults.pdAlreadySaved:
                        {
                            // Return True when SaveDiagram succeeds
                            return true;
                        }

                    default:
                        {
                            // Return False when fails
                            return false;
                        }
                }
            }

            /// <summary>
            /// This saves the current path diagram to the specified template file.
            /// </summary>
            /// <returns></returns>
            public static bool SaveAsTemplate()
            {
                // An empty template name is passed, and SaveAsTemplate handles it.
                bool tempSaveAsTemplate = SaveAsTemplate("");
                return tempSaveAsTemplate;
            }

            /// <summary>
            /// This brings focuse to the Path Diagram Browser window of File | Browse Diagrams.
            /// </summary>
            public static void BrowsePathDiagrams()
            {
                pd.ClickMouse();
                // This brings the diagram browser forward through its command.
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.BrowsePathDiagrams);
            }

            /// <summary>
            /// This brings focus to the Windows application for moving and copying files and folders. Be sure to close Zenrara to release anylocks on model files.
            /// </summary>
            public static void FileManager()
            {
                pd.ClickMouse();
                // This opens the file manager through its command.
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.FileManager);
            }

            /// <summary>
            /// This closes ZenraraEngine output, terminates the current model, and closes the Zenrara Path Diagram Editor.
            /// 
            /// After the applcation form is terminated then no further VBA macro code is possible. The macro régime is terminated for good.
            /// </summary>
            public static void Exit_()
            {
                // Closing the main form ends the application, so no macro code can run after this
                // call.
                pd.ClickMouse();
                ZenraraEngine.TheApp.MainForm.Close();
            }

            /// <summary>
            /// DataFiles wraps the data-file dialog and two global data options that depend on each
            /// other.
            /// </summary>
            public class DataFiles
            {

                public DataFiles()
                {
                }

                public static void Show()
                {
                    pd.ClickMouse();
                    ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.DataFile);
                }

                public static bool AllowNonnumericData
                {
                    get
                    {
                        // This reads the global flag directly. The getter has no side effects.
                        bool tempAllowNonnumericData = LD.DbfileModuleCommon.global_UseDataScalingOptions;
                        return tempAllowNonnumericData;
                    }

                    set
                    {
                        // The side effects below run only when the value actually changes, so
                        // setting the same value again does nothing.
                        if (LD.DbfileModuleCommon.global_UseDataScalingOptions != value)
                        {
                            // App.ps(3) runs before the flag changes.
                            App.ps(3);
                            LD.DbfileModuleCommon.global_UseDataScalingOptions = value;
                            // Turning this option off also turns off clustering. Clustering is
                            // never left on without this option.
                            if (!LD.DbfileModuleCommon.global_UseDataScalingOptions)
                            {
                                LD.DbfileModuleCommon.global_AllowClustering = false;
                            }

                            // Hint is called after both flags have settled.
                            dply.Hint();
                        }
                    }
                }

                public static bool AssignCasesToGroups
                {
                    get
                    {
                        // This reads the clustering flag directly.
                        bool tempAssignCasesToGroups = LD.DbfileModuleCommon.global_AllowClustering;
                        return tempAssignCasesToGroups;
                    }

                    set
                    {
                        // As with AllowNonnumericData, nothing happens when the value is
                        // unchanged.
                        if (LD.DbfileModuleCommon.global_AllowClustering != value)
                        {
                            App.ps(3);
                            LD.DbfileModuleCommon.global_AllowClustering = value;
                            // Turning clustering on forces the scaling option on. This keeps the
                            // rule that clustering implies scaling, from this side as well.
                            if (LD.DbfileModuleCommon.global_AllowClustering)
                            {
                                LD.DbfileModuleCommon.global_UseDataScalingOptions = true;
                            }

                            // Hint is called only after the related flag has been forced.
                            dply.Hint();
                        }
                    }
                }
            }

            /// <summary>
            /// Print wraps the print command.
            /// </summary>
            public class Print
            {

                public Print()
                {
                }

                public static void Show()
                {
                    pd.ClickMouse();
                    // This opens printing through the Print command.
                    ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Print);
                }
            }
        }

        /// <summary>
        /// Help gathers static helpers for the help commands.
        /// </summary>
        public class Help
        {

            public Help()
            {
            }

            /// <summary>
            /// This brings up the user's guide you are reading right now!
            /// 
            /// There is no way to specify a particular part of Zenrara for which you want to see help.
            /// </summary>
            public static void Contents()
            {
                // Help opens the contents only. No topic can be passed in.
                pd.ClickMouse();
                ZenraraEngine.TheApp.Cmd.pd(ZenraraEngine.Command.Cmd.Help);
            }

            /// <summary>
            /// This shows information that you would like to know about Zenrara 18, in case you cannot find the disk that came with your software. 
            /// </summary>
            public static void AboutZenrara()
            {
                pd.ClickMouse();
                // The About window opens through dply.ShowWindow, not through the command
                // dispatcher used elsewhere.
                dply.ShowWindow(ZenraraEngine.Command.Cmd.About);
            }

            /// <summary>
            /// This brings up the vendor's web page in your browser. If Zenrara cannot find your browser, see your Windows documentation to learn how to specify a browser.
            /// </summary>
            public static void ZenraraOnTheWeb()
            {
                pd.ClickMouse();
                // The web page is opened by the help menu object instead of through a command id.
                ZenraraEngine.TheApp.HelpMenu.OnTheWeb();
            }
        }
    }
}
