' Edits a recode definition held in gDataView: the raw dataset's variables are listed in
' ListView1, the recoded variables and their groups are shown in UltraTree1, and gridTranslation
' shows each distinct value of the selected variable with its frequency and its new value.
' Selecting a variable in the list syncs the tree, fills the scale-family combo and rebuilds the
' translation table through ShowDistinctValues, which calls the MakeTranslationsFor* method chosen
' by the group's translation family. Changes are detected by comparing gDataView with
' baselineDataView, a clone taken after each load or save. BackupOrCancel saves a changed view
' before another file or group replaces it or the form closes. An optional ShowData window shows
' the raw data and the data produced by running the serialized view through a
' PImputerMC.CImputerMC instance.
Imports ClassLibrary1

Public Class Form1

    ''' <summary>
    ''' Is set to 2 by the constructor, to 1 once InitializeDataViewForm has run, and to 0 by the
    ''' Closing handler; no other values are assigned in this class.
    ''' </summary>
    Private m_DisposedCreatedOrVisible As Integer

    Public Property DisposedCreatedOrVisible() As Integer 'Indicates the form is visible, destroyed, or just created
        Get
            Return m_DisposedCreatedOrVisible
        End Get
        Set(ByVal value As Integer)
            m_DisposedCreatedOrVisible = value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run first, because DoFurtherInitialization sets properties on
    ''' ListView1, LabelDetails and ComboScaleFam, which only exist once the designer code has
    ''' created them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        DoFurtherInitialization()
    End Sub

#Region "Old declarations"
#Region " Old declarations"
    ''' <summary>
    ''' Clone of gDataView taken right after every load, reset or successful save; BackupOrCancel
    ''' and TestIt call IsEqual against it to decide whether there are unsaved changes.
    ''' </summary>
    Private baselineDataView As CDataView
    ''' <summary>
    ''' Stays Nothing until ViewData first runs; ViewData creates a new window only when this one is
    ''' Nothing or has been closed, and UpdateDisplayedDataIfVisible does nothing while it is
    ''' Nothing or closed.
    ''' </summary>
    Private showDataInstance As ShowData
    Private Const FileDialogFilter As String = "ZenraraRecode Files (*.ZenraraRecode)|*.ZenraraRecode"
    ''' <summary>
    ''' Column indices into gridTranslation; column 0 is hidden by InitializeGridColumns, so the
    ''' grid always has four columns with these three visible.
    ''' </summary>
    Private Const ColumnFrequencies As Integer = 1
    Private Const ColumnOriginalValue As Integer = 2
    Private Const ColumnNewValue As Integer = 3
    ''' <summary>
    ''' A new value containing this character is replaced by the missing-value string, both when the
    ''' grid is copied into the group and when the edited cell is redisplayed in
    ''' GridTranslation_AfterEdit.
    ''' </summary>
    Private Const CharBracket As Char = "["c
    ''' <summary>
    ''' Filled once in DoFurtherInitialization; the formula helpers return it when a value cannot be
    ''' recoded, and ShowDistinctValues gives any new value equal to it the red "accentuate" style.
    ''' </summary>
    Private StrUndefined As String

    ''' <summary>
    ''' Indices into ImageListRawData for ListView1.
    ''' </summary>
    Private Const ImageIndexNumeric As Integer = 0
    Private Const ImageIndexString As Integer = 1
    Private Const ImageIndexArrow As Integer = 2
    ''' <summary>
    ''' ShowRawVariables only assigns the numeric and string icons; SetFrequencyIcon swaps a numeric
    ''' item between the numeric and frequency icons, and SelectedVariableIsNumeric treats both as
    ''' numeric.
    ''' </summary>
    Private Const ImageIndexFrequency As Integer = 3
#End Region
#End Region
    ''' <summary>
    ''' Stays False until Form1_Load finishes its setup, so ListView1_SelectedIndexChanged ignores
    ''' selection changes raised while the form is being built.
    ''' </summary>
    Private meIsLoaded As Boolean  'hopefully prevents side effects in some subs during initialization
    ''' <summary>
    ''' Re-entrancy guard: set for the duration of ListView1SelectedIndexChangedSub so that a
    ''' selection change raised from inside that routine is ignored instead of recursing.
    ''' </summary>
    Private ListView1_SelectedIndexChanged_busy As Boolean

    ''' <summary>
    ''' Declared WithEvents so its Invalidate and QueryStateAllowedForNode events reach the two
    ''' handlers below; InitializeDataViewForm attaches it to UltraTree1 as the tree's draw filter.
    ''' </summary>
    Private WithEvents UltraTree_DropHightLight_DrawFilter As New UltraTree_DropHightLight_DrawFilter_Class
    Private suppressUltraTree As Boolean 'Set to true if UltraTree.AfterSelect event is to be suppressed.
    Private ReadOnly suppressListview1Events As Boolean
    ''' <summary>
    ''' ShowFamilyInComboBox sets this around its own change of ComboScaleFam.SelectedIndex, so
    ''' ComboScaleFam_SelectedIndexChanged updates the controls but does not treat the change as a
    ''' new family choice.
    ''' </summary>
    Private SuppressRadioCheckChanged As Boolean 'Used when no event is desired to be caused by check change.
    ''' <summary>
    ''' One-shot flag: when it is True, ComboScaleFam_SelectedIndexChanged clears it and ignores
    ''' that single event entirely.
    ''' </summary>
    Private suppressOneComboScaleFam As Boolean
    ''' <summary>
    ''' Passed to HelpHelper by the KeyUp and HelpRequested handlers to build the help topic for
    ''' this form.
    ''' </summary>
    Private Const HelpPrefix As String = "dataview-main-"

    ''' <summary>
    ''' The Static local keeps the converted missing value between calls on this form, so the
    ''' conversion runs on the first call and later calls return the stored string.
    ''' </summary>
    Private Function GetZenraraMissingValueString() As String
        'Make it so that a const can be used for numbers with decimal values
        Static strZenraraMissingValue As String
        If String.IsNullOrEmpty(strZenraraMissingValue) Then
            strZenraraMissingValue = Su.StringFromDouble(LD.CDbfile.GetZenraraMissingValue)
        End If
        Return strZenraraMissingValue
    End Function
    ''' <summary>
    ''' Matches without regard to case and clears the previous selection first; selecting an item
    ''' raises ListView1.SelectedIndexChanged, which is how a tree selection ends up refreshing the
    ''' translation grid.
    ''' </summary>
    Public Sub SelectDatasetVariable(ByVal variableName As String)
        ListView1.SelectedItems.Clear()
        For Each li As ListViewItem In Me.ListView1.Items
            If li.Text.ToLower = variableName.ToLower Then
                li.Selected = True
                li.EnsureVisible()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Prefers a single selected list item and falls back to a single selected tree node; returns
    ''' an empty string, never Nothing, when neither has exactly one selection, so callers can call
    ''' ToLower on the result.
    ''' </summary>
    Private Function GetSelectedVariableName() As String
        Dim returnValue As String = GetSelectedVariableNameFromListView()
        If Not String.IsNullOrEmpty(returnValue) Then Return returnValue
        Return GetSelectedVariableNameFromTree()
    End Function
    Private Function GetSelectedVariableNameFromListView() As String
        If ListView1.SelectedItems.Count = 1 Then
            Return ListView1.SelectedItems(0).Text
        End If
        Return ""
    End Function
    Private Function GetSelectedVariableNameFromTree() As String
        If UltraTree1.SelectedNodes.Count = 1 Then
            Return UltraTree1.SelectedNodes(0).Text
        End If
        Return ""
    End Function
    ''' <summary>
    ''' The variable type is read from the list icon that ShowRawVariables and SetFrequencyIcon
    ''' assigned, so the frequency variable still counts as numeric; anything but exactly one
    ''' selection gives False.
    ''' </summary>
    Private Function SelectedVariableIsNumeric() As Boolean
        If ListView1.SelectedItems.Count = 1 Then
            With ListView1.SelectedItems(0)
                Return (.ImageIndex = ImageIndexNumeric) OrElse (.ImageIndex = ImageIndexFrequency)
            End With
        End If
        Return False
    End Function
    ''' <summary>
    ''' Opens the raw file for groupExternal, searches it and closes it in the Finally block, so the
    ''' file is closed again even when the search throws.
    ''' </summary>
    Public Function VariableIsInRawDataset(ByVal variableName As String) As Boolean
        dbRawExternal.AdbOpenReopen(groupExternal)
        Dim returnValue As Boolean = False
        Try
            returnValue = VariableIsInRawDataset0(variableName)
        Finally
            dbRawExternal.AdbCloseDataFileIfOpen()
        End Try
        Return returnValue
    End Function
    Private Function VariableIsInRawDataset0(ByVal variableName As String) As Boolean
        ' Variable indices in dbRawExternal are 1-based, so the loop runs from 1 to the count;
        ' names are compared without regard to case.
        For iVariable As Integer = 1 To dbRawExternal.AdbGetNumberOfVariables
            If dbRawExternal.AdbGetVariableName(iVariable).ToLower = variableName.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Function GetDataView() As CDataView
        Return gDataView
    End Function
    Public Function GetDataViewConnectionString() As String
        Return gDataView.ConnectionString
    End Function
    Public Function GetDataViewFileName() As String
        Return gDataView.FileName
    End Function
    Public Function GetDataViewTableName() As String
        Return gDataView.TableName
    End Function
    ''' <summary>
    ''' Replaces the view with an empty one and clones it at once, so the fresh view counts as
    ''' unmodified and BackupOrCancel will not try to save it; the raw-variable list is emptied and
    ''' the tree rebuilt from the empty view.
    ''' </summary>
    Private Sub ClearDataView(ByVal aFileName As String)
        gDataView = New CDataView
        If Not String.IsNullOrEmpty(aFileName) Then
            gDataView.SetRawDataDirectory(aFileName)
        End If
        baselineDataView = gDataView.Clone
        DisplayModifiedState()
        ListView1.Items.Clear()
        CopyObjectToWindow()
    End Sub
    ''' <summary>
    ''' When deserializing yields Nothing, the form falls back to an empty view instead of keeping
    ''' the previous one; otherwise the loaded view becomes current and is re-baselined before the
    ''' raw variables, tree and data window are refreshed from it.
    ''' </summary>
    Private Sub GetOldDataView(ByVal dataViewFileName As String)
        Dim gDataViewNew As CDataView = CDataView.DoDeserialize(dataViewFileName)
        If gDataViewNew Is Nothing Then
            ClearDataView(dataViewFileName)
            Exit Sub
        End If
        gDataView = gDataViewNew
        ' The baseline is taken before anything else touches the view, so the freshly loaded state
        ' is the unmodified one.
        baselineDataView = gDataView.Clone
        DisplayModifiedState()
        ' Must come after gDataView is replaced, because GetRawDataInfo reads the connection, file
        ' and table names stored in the loaded view.
        GetRawDataInfo()
        CopyObjectToWindow()
        UltraTree1.ExpandAll()
        UpdateDisplayedDataIfVisible()
    End Sub
    ''' <summary>
    ''' Pending grid edits are committed and the current view saved or the call abandoned; the view
    ''' is then reset, the raw file opened, which copies its database identity into gDataView, and
    ''' only then is a saved recode file for that data looked for.
    ''' </summary>
    Public Sub PublicOpenSpecifiedRawDataFile(ByVal connectionString As String, ByVal fileName As String, ByVal tableName As String)
        gridTranslation.FinishEditing(False)
        If BackupOrCancel() Then Exit Sub
        ClearDataView(fileName)
        OpenSpecifiedRawDataFile(connectionString, fileName, tableName)

        ' MyFileName is read only after OpenSpecifiedRawDataFile has filled in the database fields
        ' of gDataView; when no file exists under that name the empty view with the raw variables
        ' stays in place.
        Dim dataViewFileName As String = gDataView.MyFileName
        If Su.File_exists(dataViewFileName) Then
            GetOldDataView(dataViewFileName)
        End If
    End Sub
    ''' <summary>
    ''' Sets up the tree, the list columns and the grid styles; the style names "rightalign",
    ''' "noneditable" and "accentuate" are looked up by name in ShowDistinctValues, so this must run
    ''' before any variable is shown.
    ''' </summary>
    Public Sub InitializeDataViewForm()
        Me.UltraTree1.DrawFilter = Me.UltraTree_DropHightLight_DrawFilter
        LoadTree()
        Me.UltraTree1.Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.UltraTree1.AllowDrop = True
        Me.UltraTree1.HideSelection = False

        Me.ListView1.View = View.Details
        Me.ListView1.SmallImageList = Me.ImageListRawData
        ' The initial width of 20 is temporary; ShowRawVariables resizes both columns after
        ' filling the list.
        Me.ListView1.Columns.Add(Rr.Xr("12084_Name"), 20, HorizontalAlignment.Left)
        Me.ListView1.Columns.Add(Rr.Xr("12085_Label"), 20, HorizontalAlignment.Left)
        Rr.Init("ImputerMC")
        InitializeGridColumns()
        gridTranslation.Styles.Add("rightalign").TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
        gridTranslation.Styles.Add("noneditable").BackColor = Color.LightGray
        ' Styles.Add with a base style makes "accentuate" inherit the LightGray background of
        ' "noneditable" and add red bold text; it marks new values equal to StrUndefined.
        With gridTranslation.Styles.Add("accentuate", "noneditable")
            .ForeColor = Color.Red
            .Font = New Font(.Font, FontStyle.Bold)
        End With
        ' Starts with an empty view and baseline, so closing the form before anything is loaded
        ' does not trigger a save.
        ClearDataView("")

        DisposedCreatedOrVisible = 1 'was created
    End Sub
    ''' <summary>
    ''' Stores the raw-data database object; it must be supplied before SetGroupNumber or any method
    ''' that opens raw data is called.
    ''' </summary>
    Public Sub InitializeDataView(ByVal xDbRawExternal As LD.CDbfile)
        dbRawExternal = xDbRawExternal
    End Sub
    ''' <summary>
    ''' Commits grid edits, saves or keeps the current view, switches groupExternal to the requested
    ''' group and loads its recode view; the raw file is opened for SetDataView and closed again in
    ''' the Finally block whatever happens.
    ''' </summary>
    Public Function SetGroupNumber(ByVal groupNumber As Integer) As Integer
        'Returns 0 if no errors occurred.
        Dim returnValue As Integer

        gridTranslation.FinishEditing(False)

        ' returnValue has not been assigned yet, so a cancelled save returns 0 and leaves the
        ' current group in place.
        If BackupOrCancel() Then Return returnValue

        groupExternal = dbRawExternal.ag(groupNumber)
        Try
            dbRawExternal.AdbOpenReopen(groupExternal)
            returnValue = SetDataView()
        Catch e As Exception
            ' A group whose file name is the literal "...." gets the no-data-file message; any
            ' other failure reports the file name together with the exception text, and both cases
            ' return 1.
            If groupExternal.Dbci.FileName = "...." Then
                Su.WinformsErrorMessageBox(LD.CDbfile.MessageNoDataFile)
            Else
                Su.WinformsErrorMessageBox(Rr.XrMacro("12025_The file, %1, could not be opened.", groupExternal.Dbci.FileName) & vbCrLf & vbCrLf & e.Message)
            End If
            returnValue = 1
        Finally
            dbRawExternal.AdbCloseDataFileIfOpen()
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Loads the recode file that Su.GetDataViewFileName derives from the group's file, table and
    ''' connection, or an empty view if none can be read, then stamps the group's database identity
    ''' onto the view, saves it and re-baselines; with an empty group file name nothing is saved and
    ''' 0 is returned.
    ''' </summary>
    Private Function SetDataView() As Integer
        Dim returnValue As Integer = 0
        Dim dataViewFileName As String = Su.GetDataViewFileName(groupExternal.Dbci.FileName, groupExternal.Dbci.TableName, groupExternal.Dbci.Connect)

        GetOldDataView(dataViewFileName)

        If Not String.IsNullOrEmpty(groupExternal.Dbci.FileName) Then
            gDataView.DbaseName = groupExternal.Dbci.DbaseName
            gDataView.DbaseType = groupExternal.Dbci.DbaseType
            gDataView.ConnectionString = groupExternal.Dbci.Connect
            gDataView.FileName = groupExternal.Dbci.FileName
            gDataView.TableName = groupExternal.Dbci.TableName
            ' DoSerialize("") saves under the view's own file name; its result becomes this
            ' method's return value, which SetGroupNumber passes on.
            returnValue = gDataView.DoSerialize("")
            baselineDataView = gDataView.Clone
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' The Tag gets a new, empty CVariableGroup that is not added to gDataView here; other code
    ''' reads the Tag as the node's group.
    ''' </summary>
    Private Sub InitializeNode(ByVal node As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal text As String, ByVal imageIndex As Integer)
        node.Text = text
        node.Override.NodeAppearance.Image = imageIndex
        node.Tag = New CDataView.CVariableGroup()
    End Sub

    ''' <summary>
    ''' Registers the appearance named DropHighLightAppearance with a cyan background and attaches
    ''' ImageList1, which supplies the node images whose indices IsGroupNode tests.
    ''' </summary>
    Private Sub LoadTree()
        UltraTree1.Appearances.Add("DropHighLightAppearance")
        UltraTree1.Appearances("DropHighLightAppearance").BackColor = Color.Cyan
        UltraTree1.ImageList = Me.ImageList1
    End Sub
    Private Sub DisplayModifiedState()
        gDataView.IsEqual(baselineDataView)
    End Sub
    ''' <summary>
    ''' Delegates to IsGroupNode, so a group node here is any node whose image index is neither 0
    ''' nor 4.
    ''' </summary>
    Private Function IsContinentNode(ByVal Node As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Return IsGroupNode(Node)
    End Function
    ''' <summary>
    ''' The draw filter asks for a repaint through this event; invalidating the whole tree redraws
    ''' the drop highlight.
    ''' </summary>
    Private Sub UltraTree_DropHightLight_DrawFilter_Invalidate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraTree_DropHightLight_DrawFilter.Invalidate
        UltraTree1.Invalidate()
    End Sub


    ''' <summary>
    ''' Non-group nodes and selected group nodes allow only drop lines above or below, with an edge
    ''' zone of half the node height; unselected group nodes keep their allowed states and get a
    ''' third. For an 18-pixel node the zone is CInt(9) = 9 pixels versus CInt(6) = 6.
    ''' </summary>
    Private Sub UltraTree_DropHightLight_DrawFilter_QueryStateAllowedForNode(ByVal sender As Object, ByVal e As UltraTree_DropHightLight_DrawFilter_Class.QueryStateAllowedForNodeEventArgs) Handles UltraTree_DropHightLight_DrawFilter.QueryStateAllowedForNode
        If Not IsContinentNode(e.Node) Then
            e.StatesAllowed = DropLinePositionEnum.AboveNode Or DropLinePositionEnum.BelowNode
            UltraTree_DropHightLight_DrawFilter.EdgeSensitivity = CInt(e.Node.Bounds.Height / 2)
        ElseIf e.Node.Selected Then
            e.StatesAllowed = DropLinePositionEnum.AboveNode Or DropLinePositionEnum.BelowNode
            UltraTree_DropHightLight_DrawFilter.EdgeSensitivity = CInt(e.Node.Bounds.Height / 2)
        Else
            UltraTree_DropHightLight_DrawFilter.EdgeSensitivity = CInt(e.Node.Bounds.Height / 3)
        End If
    End Sub


    ''' <summary>
    ''' Depth-first search in tree order with an exact, case-sensitive comparison; the first node
    ''' whose Text matches is returned, at any depth, and Nothing when there is none.
    ''' </summary>
    Private Function FindNode(ByVal targetText As String, ByVal tnc As Infragistics.Win.UltraWinTree.TreeNodesCollection) As Infragistics.Win.UltraWinTree.UltraTreeNode
        'This routine is designed to find the node with the specified text.
        For Each Node As Infragistics.Win.UltraWinTree.UltraTreeNode In tnc
            If Node.Text = targetText Then
                Return Node
            End If
            If Node.Nodes IsNot Nothing Then
                Dim ReturnValue = FindNode(targetText, Node.Nodes)
                If ReturnValue IsNot Nothing Then
                    Return ReturnValue
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Public entry point for rebuilding the visible structure from gDataView; every change to
    ''' groups or variables goes through it so the tree never shows stale nodes.
    ''' </summary>
    Public Sub CopyObjectToWindow()
        CopyObjectToTree()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch: each variable group becomes one root node, and each measured
    ''' variable it shows is crossed off a case-insensitive collection, so the measured variables
    ''' left over at the end are those that belong to no group and are added as plain leaves.
    ''' </summary>
    Private Sub CopyObjectToTree()
        Dim j As Integer = 0
        Dim Node As Infragistics.Win.UltraWinTree.UltraTreeNode

        ' Keys are the lower-case names, so two measured variables whose names differ only in case
        ' collide; the Add then throws, and the Catch reports it and carries on.
        Dim colMeasuredVariables As New VBCollection
        Dim measuredVariables() As String = gDataView.GetMeasuredVariableNames()
        For k As Integer = 0 To gDataView.GetNumberOfMeasuredVariables() - 1
            Try
                colMeasuredVariables.Add(measuredVariables(k), measuredVariables(k).ToLower)
            Catch
                MessageBox.Show("Error: colMeasuredVariables.add")
            End Try
        Next

        ' The list icons are updated before the tree is cleared; with no frequency variable the
        ' name passed is whatever GetFrequencyVariableName returns for that case.
        SetFrequencyIcon(gDataView.GetFrequencyVariableName)

        UltraTree1.Nodes.Clear()
        For i As Integer = 0 To gDataView.NumberOfVariableGroups - 1
            Dim variableGroup As CDataView.CVariableGroup = gDataView.VariableGroups(i)
            Dim NodeParent As Infragistics.Win.UltraWinTree.UltraTreeNode = UltraTree1.Nodes.Add 'add the child node
            ' A generic group with exactly one variable, not flagged to show its group node, is
            ' drawn as a single root leaf carrying the variable's name; every other group gets a
            ' group node with one child per variable.
            If variableGroup.variableGroupType = CDataView.EnumVariableGroupType.kGenericVariable AndAlso _
                    variableGroup.NumberOfVariables = 1 AndAlso _
                    Not variableGroup.mustDisplayGroupNode Then
                'This is a generic variable group consisting of a single variable
                'is not to be shown as a group node.
                Node = NodeParent
                Node.Text = variableGroup.variableNames(0)
                Node.Tag = variableGroup
                Node.Override.NodeAppearance.Image = ImageIndexNumeric
                Try
                    ' Remove throws when the name is not among the measured variables; the Catch
                    ' reports it, and the leaf stays in the tree.
                    colMeasuredVariables.Remove(variableGroup.variableNames(0).ToLower)
                Catch
                    MessageBox.Show("Error: colMeasuredVariables.Remove")
                End Try
            Else
                ' The image index is what IsGroupNode later reads: 1, 2 and 3 mark group nodes,
                ' while group types not listed here get no image from this code.
                Select Case variableGroup.variableGroupType
                    Case CDataView.EnumVariableGroupType.kGenericVariable
                        NodeParent.Override.NodeAppearance.Image = 1
                    Case CDataView.EnumVariableGroupType.kGenericGroup
                        NodeParent.Override.NodeAppearance.Image = 2
                    Case CDataView.EnumVariableGroupType.kOrderedCategorical
                        NodeParent.Override.NodeAppearance.Image = 3
                End Select

                NodeParent.Text = variableGroup.Name
                NodeParent.Tag = variableGroup

                ' Children carry the same CVariableGroup in their Tag as the parent, so a label
                ' edit on a child renames within that group.
                For j = 0 To variableGroup.NumberOfVariables - 1
                    Node = NodeParent.Nodes.Add()
                    Node.Text = variableGroup.variableNames(j)
                    Node.Override.NodeAppearance.Image = 0
                    Node.Tag = variableGroup

                    ' This Remove is not inside a Try, so a child whose name is not among the
                    ' measured variables ends the rebuild with an exception.
                    colMeasuredVariables.Remove(variableGroup.variableNames(j).ToLower)
                Next
            End If
        Next
        ' Each remaining measured variable is inserted at index 0, ahead of the previous one; with
        ' A then B left over, the tree starts with B, then A, then the group nodes.
        For Each variableName As String In colMeasuredVariables
            Node = UltraTree1.Nodes.Insert(0)
            InitializeNode(Node, variableName, ImageIndexNumeric)
        Next
        ' Runs after all nodes exist, because it walks the finished tree to mark the frequency
        ' variable.
        UpdateRightImagesForAllNodes()
    End Sub

    ''' <summary>
    ''' Comparisons ignore case; only items with the numeric icon can become the frequency item, and
    ''' a frequency item whose name no longer matches goes back to numeric. With items X and Y,
    ''' passing "y" marks Y, and a later call with "" returns Y to numeric.
    ''' </summary>
    Private Sub SetFrequencyIcon(ByVal frequencyVariableName As String)
        Dim test As String = frequencyVariableName.ToLower
        For Each li As ListViewItem In Me.ListView1.Items
            If li.ImageIndex = ImageIndexNumeric AndAlso li.Text.ToLower = test Then
                li.ImageIndex = ImageIndexFrequency
            ElseIf li.ImageIndex = ImageIndexFrequency AndAlso li.Text.ToLower <> test Then
                li.ImageIndex = ImageIndexNumeric
            End If
        Next
    End Sub
    ''' <summary>
    ''' Two passes over the rows below the header: the first counts rows with a non-empty new value
    ''' and sets NumberOfTranslations to that count, the second writes those rows into translations
    ''' 0 to count - 1 in grid order. Rows "3", "" and "*" give two translations, "3" and an empty
    ''' string.
    ''' </summary>
    Private Sub CopyTranslationGridToObject(ByVal variableGroup As CDataView.CVariableGroup)

        Dim numberOfTranslatableValues As Integer = 0

        For row As Integer = 1 To gridTranslation.Rows.Count - 1
            If Not String.IsNullOrEmpty(Convert.ToString(gridTranslation(row, ColumnNewValue))) Then
                numberOfTranslatableValues += 1
            End If
        Next

        gridTranslation.FinishEditing(False)
        variableGroup.NumberOfTranslations = numberOfTranslatableValues

        Dim itranslation As Integer = 0
        For row As Integer = 1 To gridTranslation.Rows.Count - 1
            Dim newS As String = Convert.ToString(gridTranslation(row, ColumnNewValue))
            If Not String.IsNullOrEmpty(newS) Then
                variableGroup.translations(itranslation).untranslated = Convert.ToString(gridTranslation(row, ColumnOriginalValue))
                Dim translatedValue As String = newS
                ' "*" in the grid stands for an empty translated value, so it is stored as an
                ' empty string.
                If translatedValue = "*" Then translatedValue = ""
                ' Any text containing the bracket character is stored as the missing-value string
                ' instead of as typed.
                If translatedValue.IndexOf(CharBracket) <> -1 Then
                    translatedValue = GetZenraraMissingValueString()
                End If

                variableGroup.translations(itranslation).translated = translatedValue
                itranslation += 1
            End If
        Next
        DisplayModifiedState()
    End Sub

    ''' <summary>
    ''' Uses the connection, file and table stored in the view to refresh groupExternal without
    ''' prompting, then lists its variables; a view with an empty DbaseName leaves the list as it
    ''' is.
    ''' </summary>
    Private Sub GetRawDataInfo()
        'This assumes that gDataView contains (at least) the database name

        If Not String.IsNullOrEmpty(gDataView.DbaseName) Then
            dbRawExternal.X99_GetTableConnectInfoNoPrompt(gDataView.ConnectionString, gDataView.FileName, gDataView.TableName, groupExternal)
            ShowRawVariables()
        End If
    End Sub

    ''' <summary>
    ''' Loads connection information into groupExternal without prompting and rejects files whose
    ''' first two variables are named rowtype_ and varname_ in any case; otherwise it lists the
    ''' variables, copies the file's identity into gDataView and refreshes the data window.
    ''' </summary>
    Private Sub OpenSpecifiedRawDataFile(ByVal connectionString As String, ByVal fileName As String, ByVal tableName As String)
        Try
            dbRawExternal.X99_GetTableConnectInfoNoPrompt(connectionString, fileName, tableName, groupExternal)
            ' ObservedVariablesB1 is indexed from 1, so items 1 and 2 are the first two variables;
            ' the Count check makes both reads valid.
            If groupExternal.ObservedVariablesB1.Count >= 2 AndAlso groupExternal.ObservedVariablesB1(1).Name.ToLower = "rowtype_" AndAlso groupExternal.ObservedVariablesB1(2).Name.ToLower = "varname_" Then
                System.Windows.Forms.MessageBox.Show(Me, Rr.Xr("12026_The selected data file does not contain raw data."))
                Exit Sub
            End If

            ' When no file name came back, gDataView keeps its previous identity and the list is
            ' not refilled.
            If Not String.IsNullOrEmpty(groupExternal.Dbci.FileName) Then
                ShowRawVariables()

                gDataView.DbaseName = groupExternal.Dbci.DbaseName
                gDataView.DbaseType = groupExternal.Dbci.DbaseType
                gDataView.ConnectionString = groupExternal.Dbci.Connect
                gDataView.FileName = groupExternal.Dbci.FileName
                gDataView.TableName = groupExternal.Dbci.TableName

                UpdateDisplayedDataIfVisible()
            End If
        Catch e As Exception
            ' Any failure while opening or reading the file is routed to GEHandler, so the caller
            ' continues as if the open had simply produced no variables.
            GEHandlerModule.GEHandler(e)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the raw file and leaves it open; the list is cleared and refilled with one item per
    ''' variable, with name, label and a numeric or string icon, then both columns are resized to
    ''' their contents.
    ''' </summary>
    Private Sub ShowRawVariables()
        dbRawExternal.AdbOpenReopen(groupExternal)

        Dim numberOfVariables As Integer = groupExternal.ObservedVariablesB1.Count
        ListView1.Items.Clear()
        For ivariable As Integer = 1 To numberOfVariables
            Dim li = ListView1.Items.Add(groupExternal.ObservedVariablesB1(ivariable).Name)

            If groupExternal.ObservedVariablesB1(ivariable).VType = LD.CVariableInfo.enumVType.kNumeric Then
                li.ImageIndex = ImageIndexNumeric
            Else
                li.ImageIndex = ImageIndexString
            End If
            li.SubItems.Add(groupExternal.ObservedVariablesB1(ivariable).Label)
        Next
        ListView1.Columns.Item(0).Width = -2
        ListView1.Columns.Item(1).Width = -2
    End Sub
    ''' <summary>
    ''' Tries V1, V2 and so on until a name is used neither by a group in gDataView nor by a raw
    ''' variable; with V1 a raw variable and V2 already in a group, the result is V3.
    ''' </summary>
    Private Function UniqueVariableName() As String
        Dim updateIndex As Integer = 0
        Dim returnValue As String
        Do
            updateIndex += 1
            returnValue = "V" & updateIndex.ToString
        Loop While VariableNameIsInUse(returnValue)
        Return returnValue
    End Function
    ''' <summary>
    ''' A name is in use when gDataView finds a group containing it or the raw-variable list shows
    ''' it, the list comparison ignoring case.
    ''' </summary>
    Private Function VariableNameIsInUse(ByVal variableName As String) As Boolean
        If gDataView.VariableGroupFromVariableName(variableName) IsNot Nothing Then Return True
        If VariableIsInRawDataListView(variableName) Then Return True
        Return False
    End Function
    Private Function VariableIsInRawDataListView(ByVal variableName As String) As Boolean
        For Each item As Object In ListView1.Items
            If CType(item, ListViewItem).Text.ToLower = variableName.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function
    Private Sub MenuNewVariable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuNewVariable.Click
        CreateVariable()
    End Sub
    ''' <summary>
    ''' Adds a generic variable under a fresh unique name, rebuilds the tree and opens a label edit
    ''' so the user can rename it; NodeFromText looks only at root nodes, so the new variable must
    ''' appear as a root leaf for the edit to start.
    ''' </summary>
    Private Sub CreateVariable()
        Dim variableName As String = UniqueVariableName()
        gDataView.AddGenericVariable(variableName)
        CopyObjectToWindow()
        NodeFromText(variableName).BeginEdit()
    End Sub
    ''' <summary>
    ''' Opens a saved recode file in place of the current one, saving the current one first as a
    ''' change of group does, and shows the raw data file that it recodes.
    ''' </summary>
    Private Sub MenuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileOpen.Click
        ' Label edits and the grid edit are committed first so that BackupOrCancel compares the
        ' view including them.
        EndAllEdits()
        gridTranslation.FinishEditing(False)
        If BackupOrCancel() Then Exit Sub
        OpenFileDialog1.Filter = FileDialogFilter
        ' A cancelled dialog leaves the current view loaded; any save BackupOrCancel made has
        ' already happened.
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.Cancel Then Exit Sub
        GetOldDataView(OpenFileDialog1.FileName)
    End Sub
    Private Sub MenuOrdinal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOrdinal.Click
        CreateVariableGroup(CDataView.EnumVariableGroupType.Ordinal, CDataView.STR_ORDINAL)
    End Sub
    Private Sub MenuOrderedCategorical_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOrderedCategorical.Click
        CreateVariableGroup(CDataView.EnumVariableGroupType.kOrderedCategorical, CDataView.STR_ORDEREDCATEGORICAL)
    End Sub
    Private Sub MenuGenericVariable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGenericVariable.Click
        CreateVariableGroup(CDataView.EnumVariableGroupType.kGenericVariable, CDataView.STR_GENERIC)
    End Sub
    ''' <summary>
    ''' Like CreateVariable, but the new variable gets a group of the given type and name, shown as a
    ''' group node with the variable under it.
    ''' </summary>
    Private Sub CreateVariableGroup(ByVal groupType As CDataView.EnumVariableGroupType, ByVal groupName As String)
        ' mustDisplayGroupNode makes CopyObjectToTree draw a group node even though the group
        ' holds only one variable; ExpandAll then makes that child visible.
        Dim variableGroup As CDataView.CVariableGroup = gDataView.AddGenericVariable(UniqueVariableName())
        variableGroup.variableGroupType = groupType
        variableGroup.Name = groupName
        variableGroup.mustDisplayGroupNode = True
        CopyObjectToWindow()
        UltraTree1.ExpandAll()
    End Sub
    ''' <summary>
    ''' Saves under the existing name when there is one, re-baselining afterwards; a view that has
    ''' never been saved goes through SaveAs instead, and the result code is not used here.
    ''' </summary>
    Private Sub MenuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileSave.Click
        EndAllEdits()
        If Not String.IsNullOrEmpty(gDataView.MyFileName) Then
            'If the database has been opened and saved before, just save it with the current name.
            gDataView.DoSerialize("")
            baselineDataView = gDataView.Clone
            DisplayModifiedState()
        Else
            'Otherwise, do a save as.
            SaveAs()
        End If
    End Sub
    ''' <summary>
    ''' Called after every family change and after UpdateTranslationTables, so those changes are
    ''' written at once when the view has a file name; returns 1 with a message when there is no
    ''' name, otherwise 0 without checking DoSerialize's result.
    ''' </summary>
    Public Function SaveDataView() As Integer
        If String.IsNullOrEmpty(gDataView.MyFileName) Then
            Su.WinformsErrorMessageBox(Rr.NoTranslate("The *.ZenraraRecode file could not be saved because a file name was not specified."))
            Return 1
        End If
        gDataView.DoSerialize("")
        baselineDataView = gDataView.Clone
        Return 0
    End Function
    ''' <summary>
    ''' Ends label edits on root nodes and their direct children, the only two levels
    ''' CopyObjectToTree creates.
    ''' </summary>
    Private Sub EndAllEdits()
        For Each nodeParent As Infragistics.Win.UltraWinTree.UltraTreeNode In UltraTree1.Nodes
            nodeParent.EndEdit(True)
            For Each nodeChild As Infragistics.Win.UltraWinTree.UltraTreeNode In nodeParent.Nodes
                nodeChild.EndEdit(True)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns 1 when the dialog is cancelled and otherwise whatever DoSerialize returns; the
    ''' baseline is only refreshed when that is 0, so a failed save keeps the view marked as
    ''' changed.
    ''' </summary>
    Private Function SaveAs() As Integer
        'Note:
        '    A return value of 0 indicates that the save was successful.
        Dim returnValue As Integer

        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.Filter = FileDialogFilter
        If SaveFileDialog1.ShowDialog(Me) = DialogResult.Cancel Then
            returnValue = 1
        Else
            Dim FileName As String = SaveFileDialog1.FileName
            returnValue = gDataView.DoSerialize(FileName)
            If returnValue = 0 Then 'if the save was successful
                baselineDataView = gDataView.Clone
                DisplayModifiedState()
            End If
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' The close is cancelled when BackupOrCancel reports a cancelled or failed save; the data
    ''' window is closed here because it belongs to this form, and any exception goes to GEHandler.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            gridTranslation.FinishEditing(False)
            e.Cancel = BackupOrCancel()
            If showDataInstance IsNot Nothing AndAlso Not showDataInstance.IsClosed Then
                showDataInstance.Close()
            End If
            DisposedCreatedOrVisible = 0 'was destroyed
        Catch ex As Exception
            GEHandlerModule.GEHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' True when the view has no changes since the last load or save.
    ''' </summary>
    Public Function TestIt() As Boolean
        Return gDataView.IsEqual(baselineDataView)
    End Function
    ''' <summary>
    ''' Does nothing when there is no view or nothing has changed; otherwise DlgResult starts as OK,
    ''' so the save branch runs without asking. True means the caller must stop: the SaveAs dialog
    ''' was cancelled (result 1) or DoSerialize reported a non-zero result.
    ''' </summary>
    Private Function BackupOrCancel() As Boolean
        'Returns True if the action is canceled, else False.
        If gDataView Is Nothing OrElse gDataView.IsEqual(baselineDataView) Then
            BackupOrCancel = False
            Exit Function
        End If

        Dim DlgResult As DialogResult = DialogResult.OK
        Select Case DlgResult
            Case DialogResult.OK, DialogResult.Yes
                Dim returnValue As Integer
                If String.IsNullOrEmpty(gDataView.MyFileName) Then
                    'No file has been opened before so use SaveAs().
                    returnValue = SaveAs()
                Else
                    'Otherwise save the file under that name.
                    returnValue = gDataView.DoSerialize(gDataView.MyFileName)
                    If returnValue = 0 Then 'if the save was successful (i.e., no error occurred)
                        baselineDataView = gDataView.Clone
                        DisplayModifiedState()
                    End If
                End If
                ' A non-zero save result becomes True, which makes callers such as SetGroupNumber
                ' or the Closing handler keep the current view.
                Return returnValue <> 0

            Case DialogResult.No
                Return False
            Case DialogResult.Cancel
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Group nodes are recognized by image alone: 0 marks a variable leaf and 4 the frequency
    ''' variable, while CInt of a node with no image object gives 0, so such a node also counts as a
    ''' leaf.
    ''' </summary>
    Public Function IsGroupNode(ByVal aNode As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim imageIndex As Integer = CInt(aNode.Override.NodeAppearance.Image)
        Return (imageIndex <> 0) AndAlso (imageIndex <> 4)
    End Function
    ''' <summary>
    ''' Compares without regard to case against root leaves and the children of group nodes; group
    ''' node names themselves are skipped, and the node being edited is excluded so keeping its own
    ''' name is not a clash.
    ''' </summary>
    Public Function VariableNameIsInUse(ByVal candidateNode As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal candidateName As String) As Boolean
        Dim test As String = candidateName.ToLower
        For Each nodeParent As Infragistics.Win.UltraWinTree.UltraTreeNode In UltraTree1.Nodes
            If IsGroupNode(nodeParent) Then
                For Each nodeChild As Infragistics.Win.UltraWinTree.UltraTreeNode In nodeParent.Nodes
                    If (test = nodeChild.Text.ToLower) AndAlso (candidateNode IsNot nodeChild) Then Return True
                Next
                Continue For
            End If
            If (test = nodeParent.Text.ToLower) AndAlso (candidateNode IsNot nodeParent) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Rejects a label that duplicates another variable's name, shows a message and cancels the
    ''' edit so the old name stays.
    ''' </summary>
    Private Sub UltraTree1_ValidateLabelEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.ValidateLabelEditEventArgs) Handles UltraTree1.ValidateLabelEdit
        If VariableNameIsInUse(e.Node, e.LabelEditText) Then
            System.Windows.Forms.MessageBox.Show(Rr.XrMacro("12027_The variable name, %1, is already in use. Please use a unique name.", e.LabelEditText))
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' On a right click, the node under the cursor becomes the only selection; MousePosition is in
    ''' screen coordinates, so it is converted to tree client coordinates before the hit test.
    ''' </summary>
    Private Sub UltraTree1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraTree1.MouseUp
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim clientPoint As Point = UltraTree1.PointToClient(MousePosition)
        Dim NodeSelected As Infragistics.Win.UltraWinTree.UltraTreeNode = UltraTree1.GetNodeFromPoint(clientPoint)
        If NodeSelected Is Nothing Then Exit Sub
        UltraTree1.SelectedNodes.Clear()
        NodeSelected.Selected = True

        If UltraTree1.SelectedNodes.Count = 0 Then Exit Sub
    End Sub
    ''' <summary>
    ''' Searches only root-level nodes, ignoring case, and returns the first match or Nothing.
    ''' </summary>
    Private Function NodeFromText(ByVal theText As String) As Infragistics.Win.UltraWinTree.UltraTreeNode
        For Each tryNode As Infragistics.Win.UltraWinTree.UltraTreeNode In UltraTree1.Nodes
            If tryNode.Text.ToLower = theText.ToLower Then Return tryNode
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Visits root nodes and their direct children, matching the two levels built by
    ''' CopyObjectToTree.
    ''' </summary>
    Private Sub UpdateRightImagesForAllNodes()
        For Each parentNode As Infragistics.Win.UltraWinTree.UltraTreeNode In UltraTree1.Nodes
            UpdateRightImagesForOneNode(parentNode)
            For Each childNode As Infragistics.Win.UltraWinTree.UltraTreeNode In parentNode.Nodes
                UpdateRightImagesForOneNode(childNode)
            Next
        Next
    End Sub
    ''' <summary>
    ''' The name comparison here is case-sensitive; the matching node gets image 4 in place of
    ''' whatever it had, so IsGroupNode treats it as a non-group node from then on.
    ''' </summary>
    Private Sub UpdateRightImagesForOneNode(ByVal aNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
        aNode.RightImages.Clear()
        If aNode.Text = gDataView.GetFrequencyVariableName() Then
            aNode.Override.NodeAppearance.Image = 4
        End If
    End Sub
    ''' <summary>
    ''' Recomputes the translations of every group, each fetching its own frequency distribution
    ''' because Nothing is passed, and then saves the view.
    ''' </summary>
    Public Sub UpdateTranslationTables()
        For i As Integer = 0 To gDataView.NumberOfVariableGroups - 1
            UpdateOneTranslationTable(gDataView.VariableGroups(i), Nothing)
        Next
        SaveDataView()
    End Sub
    ''' <summary>
    ''' Chooses the recode method by the group's translation family, always for the group's first
    ''' variable; custom groups and families not listed keep their translations, because those come
    ''' from grid edits through CopyTranslationGridToObject.
    ''' </summary>
    Private Sub UpdateOneTranslationTable(ByVal variableGroup As CDataView.CVariableGroup, _
                                            ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If variableGroup Is Nothing Then Exit Sub 'don't do anything if the variable group is unspecified.
        Select Case variableGroup.translationFamily
            Case CDataView.EnumTranslationFamily.kAsIs
                MakeTranslationsForAsIs(variableGroup, variableGroup.variableNames(0), frequencies)
            Case CDataView.EnumTranslationFamily.kNumericContinuous
                MakeTranslationsForNumericContinuous(variableGroup, variableGroup.variableNames(0), frequencies)
            Case CDataView.EnumTranslationFamily.kRounded
                MakeTranslationsForRounded(variableGroup, variableGroup.variableNames(0), frequencies)
            Case CDataView.EnumTranslationFamily.kTruncated
                MakeTranslationsForTruncated(variableGroup, variableGroup.variableNames(0), frequencies)
            Case CDataView.EnumTranslationFamily.kOrderedCategorical
                MakeTranslationsForOrderedCategorical(variableGroup, variableGroup.variableNames(0), frequencies)
            Case CDataView.EnumTranslationFamily.kCensored
                MakeTranslationsForCensored(variableGroup, variableGroup.variableNames(0), frequencies)
            Case CDataView.EnumTranslationFamily.kFrequency
                MakeTranslationsForFrequency(variableGroup, variableGroup.variableNames(0), frequencies)
            Case CDataView.EnumTranslationFamily.kExperimental
                MakeTranslationsForExperimental(variableGroup, variableGroup.variableNames(0), frequencies)
            Case CDataView.EnumTranslationFamily.kCustom
                Exit Select
        End Select
    End Sub
    ''' <summary>
    ''' Builds starting settings from the frequency keys in their current order: each non-missing,
    ''' non-blank response gets its own category numbered from 0, and the nTranslations - 1
    ''' boundaries start empty. Keys "1", "2", "3" and a missing value give three categories and
    ''' boundaries "0" and "1".
    ''' </summary>
    Private Sub MakeDefaultCategoriesAndBoundaries(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        ' frequencies is a ByVal parameter, so a distribution fetched here is used only inside
        ' this call.
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        ' The message is only a warning; the defaults are still built with however many responses
        ' exist.
        If frequencies.Count < 2 Then
            MessageBox.Show(Rr.Xr("12028_There are fewer than 2 categories."))
        End If

        'Count the number of responses
        Dim nTranslations As Integer = 0
        Dim nMissing As Integer = 0
        Dim nBlank As Integer = 0
        For i As Integer = 0 To frequencies.Count - 1
            Dim responseString As String = frequencies.TheKeys(i)
            If LD.CDbfile.IsMissingValue(responseString) Then
                nMissing += 1
            ElseIf String.IsNullOrEmpty(responseString) Then
                nBlank += 1
            Else
                nTranslations += 1
            End If
        Next

        'Initialize the responses, categories, and boundaries)
        variableGroup.numberOfOrderedCategoricalResponses = nTranslations
        variableGroup.numberOfOrderedCategories = nTranslations
        variableGroup.orderedCategoricalResponses = New String(nTranslations - 1) {}
        variableGroup.orderedCategoricalCategories = New Integer(nTranslations - 1) {}
        variableGroup.orderedCategoricalBoundaries = New String(nTranslations - 2) {}

        Dim iTranslation As Integer = 0
        For i As Integer = 0 To frequencies.Count - 1
            Dim responseString As String = frequencies.TheKeys(i)
            If LD.CDbfile.IsMissingValue(responseString) Then
                Continue For
            ElseIf String.IsNullOrEmpty(responseString) Then
                Continue For
            Else
                variableGroup.orderedCategoricalResponses(iTranslation) = responseString
                variableGroup.orderedCategoricalCategories(iTranslation) = iTranslation
                iTranslation += 1
            End If
        Next
        For i As Integer = 0 To nTranslations - 2
            variableGroup.orderedCategoricalBoundaries(i) = ""
        Next
        ' Only two or three categories get numeric starting boundaries; with more, all boundaries
        ' stay empty strings.
        Select Case nTranslations
            Case 2
                variableGroup.orderedCategoricalBoundaries(0) = "0"
            Case 3
                variableGroup.orderedCategoricalBoundaries(0) = "0"
                variableGroup.orderedCategoricalBoundaries(1) = "1"
        End Select
    End Sub
    ''' <summary>
    ''' Builds interval translations for an ordered-categorical group: when every boundary counts as
    ''' constant they are parsed directly, otherwise boundaries are estimated as normal deviates of
    ''' the cumulative category proportions and RescaleBoundaries fits them to the constant ones.
    ''' With counts 20, 30, 50 the estimates are about -0.8416 and 0; if only the first boundary
    ''' were a constant 0 they shift to 0 and 0.8416, giving "&lt;0", "0&lt;&lt;0.8416" and
    ''' "&gt;0.8416".
    ''' </summary>
    Public Sub MakeTranslationsForOrderedCategorical(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        ' Moves the ordered responses to the end of the key list, in their saved order, before any
        ' defaults are built from the key order.
        ResortFrequencyDistribution(variableName, frequencies)
        ' Defaults are built only when the group has no ordered responses yet, so saved categories
        ' and boundaries are left alone.
        If variableGroup.numberOfOrderedCategoricalResponses = 0 Then
            MakeDefaultCategoriesAndBoundaries(variableGroup, variableName, frequencies)
        End If

        '----------------------------------------------------------------------
        Dim nBoundariesEmpty As Integer = 0
        Dim nBoundariesWithText As Integer = 0
        Dim nBoundaries As Integer = variableGroup.numberOfOrderedCategories - 1
        ' BoundaryIsConstant decides the split: nBoundariesWithText counts those it rejects, and
        ' only when that count is 0 are all boundaries parsed as numbers.
        For boundary As Integer = 0 To variableGroup.numberOfOrderedCategories - 2
            'A boundary is empty if it is 1. [] or 2. [Missing Value] or 3. blank
            If Not BoundaryIsConstant(variableGroup.orderedCategoricalBoundaries(boundary).Trim()) Then
                nBoundariesWithText += 1
            Else
                nBoundariesEmpty += 1
            End If
        Next

        Dim boundariesText() As Double = New Double(nBoundaries - 1) {}

        If nBoundariesWithText = 0 Then
            '----------------------------------------------------------------------
            ' Take boundariesText() from the reported boundaries.
            For i As Integer = 0 To nBoundaries - 1
                boundariesText(i) = Double.Parse(variableGroup.orderedCategoricalBoundaries(i))
            Next
        Else

            '----------------------------------------------------------------------
            'Estimated boundaries are based on the cumulative proportions
            ' of the responses in each category.

            Dim Y(0 To variableGroup.numberOfOrderedCategories - 1) As Decimal
            For categoryNumber As Integer = 0 To variableGroup.numberOfOrderedCategories - 1
                Y(categoryNumber) = 0
            Next

            'Replace Y(Translation) with counts
            For itranslation As Integer = 0 To variableGroup.numberOfOrderedCategoricalResponses - 1
                Dim response As String = variableGroup.orderedCategoricalResponses(itranslation)
                Dim Category As Integer = variableGroup.orderedCategoricalCategories(itranslation)
                ' Frequencies are looked up by response text, so the reordering done by
                ' ResortFrequencyDistribution does not change the counts.
                Dim Frequency As Integer = frequencies(response)
                Y(Category) += CDec(Frequency)
            Next


            'Now convert the counts to cumulative probabilities ranging from 0 to 1.
            Dim DenominatorD As Decimal = 0
            For categoryNumber As Integer = 0 To variableGroup.numberOfOrderedCategories - 1
                DenominatorD += Y(categoryNumber)
            Next

            Dim cumulativeD As Decimal = 0
            ' Only the first n - 1 cumulative values become boundaries; the last would always
            ' reach the total.
            For Category As Integer = 0 To variableGroup.numberOfOrderedCategories - 2
                Dim key As String = frequencies.TheKeys(Category)
                cumulativeD += Y(Category)
                Dim p As Double = CDbl(cumulativeD / DenominatorD)

                ' A cumulative count of 0 or of the full total would give an infinite deviate, so
                ' Double.MinValue and Double.MaxValue stand in, and the translation step tests for
                ' them to choose the "<" or ">" form.
                If cumulativeD = 0D Then
                    boundariesText(Category) = Double.MinValue
                ElseIf cumulativeD = DenominatorD Then
                    boundariesText(Category) = Double.MaxValue
                Else
                    boundariesText(Category) = VBNormDev(p)
                End If
            Next

        End If

        '----------------------------------------------------------------------
        ' Adjust BoundariesText() based on fixed boundaries and estimated boundaries
        RescaleBoundaries(variableGroup.numberOfOrderedCategories - 1, _
                            boundariesText, _
                            variableGroup.orderedCategoricalBoundaries)
        '----------------------------------------------------------------------

        '----------------------------------------------------------------------
        ' Put result in VariableGroup.translations().
        variableGroup.NumberOfTranslations = frequencies.Count
        For translation As Integer = 0 To frequencies.Count - 1
            Dim key As String = frequencies.TheKeys(translation)
            variableGroup.translations(translation).untranslated = key
            Dim keyImplemented As Boolean = False
            Dim otherKey As Integer = 0
            For otherKey = 0 To variableGroup.numberOfOrderedCategoricalResponses - 1
                If key.ToLower = variableGroup.orderedCategoricalResponses(otherKey).ToLower Then
                    Dim category As Integer = variableGroup.orderedCategoricalCategories(otherKey)
                    ' The first category, or one whose lower boundary is Double.MinValue, is open
                    ' below and written as "<upper"; the last, or one whose upper boundary is
                    ' Double.MaxValue, is written as ">lower"; all others become "lower<<upper".
                    If category = 0 OrElse boundariesText(category - 1) = Double.MinValue Then
                        variableGroup.translations(translation).translated = "<" & boundariesText(category).ToString()
                    ElseIf category = variableGroup.numberOfOrderedCategories - 1 OrElse boundariesText(category) = Double.MaxValue Then
                        variableGroup.translations(translation).translated = ">" & boundariesText(category - 1).ToString()
                    Else
                        variableGroup.translations(translation).translated = boundariesText(category - 1).ToString() & "<<" & boundariesText(category).ToString()
                    End If
                    keyImplemented = True
                    Exit For
                End If
            Next
            If Not keyImplemented Then
                variableGroup.translations(translation).translated = GetZenraraMissingValueString()
            End If
        Next
        '----------------------------------------------------------------------


    End Sub

    ''' <summary>
    ''' Inverse of the standard normal cumulative distribution: returns z such that a standard
    ''' normal value falls below z with probability p. Near the centre, within 0.425 of 0.5, one
    ''' rational polynomial in r = 0.180625 - q squared is used; in the tails, r = sqrt(-ln(tail
    ''' area)), split at r = 5. For example p = 0.5 gives 0 and p = 0.975 gives about 1.96.
    ''' </summary>
    Private Function VBNormDev(ByVal p As Double) As Double
        Dim q As Double = p - 0.5
        Dim r As Double

        ' p = 0.075 gives q = -0.425, the edge of the central region; anything farther from 0.5
        ' takes the tail branch.
        If Math.Abs(q) <= 0.425 Then
            r = 0.180625 - q * q

            Return _
            q * (((((((2509.0809287301227 * r + 33430.57558358813) * r + 67265.7709270087) * _
                r + 45921.95393154987) * r + 13731.69376550946) * r + 1971.5909503065513) * _
                r + 133.14166789178438) * r + 3.3871328727963665) / _
            (((((((5226.495278852854 * r + 28729.085735721943) * r + 39307.89580009271) * _
                r + 21213.794301586597) * r + 5394.196021424751) * r + 687.1870074920579) * _
                r + 42.31333070160091) * r + 1.0)
        Else

            If q < 0.0 Then
                r = p
            Else
                r = 1.0 - p
            End If

            ' In the tail branch the smaller of p and 1 - p must be positive; p of 0 or 1, or p
            ' outside 0 to 1, makes it zero or negative and throws.
            If r <= 0.0 Then
                Dim exceptionText As String = _
                  "You attempted to obtain the normal deviate for a proportion that is" & _
                  " not between 0 and 1."
                Throw New Exception(exceptionText)
            End If

            r = Math.Sqrt(-Math.Log(r))
            If r <= 5.0 Then
                r -= 1.6
                VBNormDev = _
                (((((((0.0007745450142783414 * r + 0.022723844989269184) * r + 0.2417807251774506) * _
                    r + 1.2704582524523684) * r + 3.6478483247632045) * r + 5.769497221460691) * r + _
                    4.630337846156546) * r + 1.4234371107496835) / _
                (((((((1.0507500716444169E-09 * r + 0.0005475938084995345) * r + 0.015198666563616457) * _
                    r + 0.14810397642748008) * r + 0.6897673349851) * r + 1.6763848301838038) * _
                    r + 2.053191626637759) * r + 1.0)
            Else
                r -= 5.0
                VBNormDev = _
                (((((((2.0103343992922881E-07 * r + 2.7115555687434876E-05) * r + 0.0012426609473880784) * _
                    r + 0.026532189526576124) * r + 0.29656057182850487) * r + 1.7848265399172913) * _
                    r + 5.463784911164114) * r + 6.657904643501103) / _
                (((((((2.0442631033899397E-15 * r + 1.421511758316446E-07) * r + _
                    1.8463183175100548E-05) * r + 0.0007868691311456133) * r + 0.014875361290850615) * _
                    r + 0.1369298809227358) * r + 0.599832206555888) * r + 1.0)
            End If

            ' The tail formulas give the upper-tail deviate, so the sign is flipped when p is
            ' below one half, using the symmetry of the normal distribution.
            If q < 0.0 Then VBNormDev = -VBNormDev
        End If

    End Function
    ''' <summary>
    ''' Walks the ordered responses from last to first, swapping each matching key into the next
    ''' free slot from the end. Keys a, b, c, d with ordered responses c, a: "a" swaps into slot 3
    ''' giving d, b, c, a, then "c" is already in slot 2, so the list ends with c, a.
    ''' </summary>
    Private Sub ResortFrequencyDistribution(ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        'Moves the keys of the ordered responses to the end, in their original order.

        Dim variableGroup As CDataView.CVariableGroup = gDataView.VariableGroupFromVariableName(variableName)
        Dim originalOrder() As String = variableGroup.orderedCategoricalResponses
        Dim nTranslations As Integer = variableGroup.numberOfOrderedCategoricalResponses

        Dim nCategories As Integer = frequencies.Count
        For iCategory As Integer = 0 To nTranslations - 1
            Dim category As Integer = nCategories - 1 - iCategory
            Dim test As String = originalOrder(nTranslations - 1 - iCategory).ToLower
            ' The search stops short of slots already filled from the end, so keys placed by
            ' earlier steps are not moved again.
            For iSource As Integer = 0 To nCategories - 1 - iCategory
                If frequencies.TheKeys(iSource).ToLower = test Then
                    Dim tempString As String = frequencies.TheKeys(iSource)
                    frequencies.TheKeys(iSource) = frequencies.TheKeys(category)
                    frequencies.TheKeys(category) = tempString
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Fits the estimated boundaries to those that count as constant: with one, every estimate is
    ''' shifted so that one matches; with two, the estimates are scaled by fixed span over estimated
    ''' span and then shifted. Estimates -1, 0, 1 with constants 0 at index 0 and 10 at index 2
    ''' scale by 5 to -5, 0, 5 and shift by 5 to 0, 5, 10.
    ''' </summary>
    Private Sub RescaleBoundaries(ByVal nBoundaries As Integer, _
                                ByVal estimatedBoundaries() As Double, _
                                ByVal fixedBoundaries() As String)

        Dim nBoundariesFixed As Integer = 0
        Dim iFirstFixed As Integer = -1
        Dim iLastFixed As Integer = -1

        For i As Integer = 0 To nBoundaries - 1
            If BoundaryIsConstant(fixedBoundaries(i)) Then
                nBoundariesFixed += 1
                ' iLastFixed is only set from the second constant boundary on, so it stays -1 when
                ' just one is constant.
                If nBoundariesFixed = 1 Then
                    iFirstFixed = i
                Else
                    iLastFixed = i
                End If
            End If
        Next

        ' With no constant boundary there is nothing to fit to, and when all are constant the
        ' estimates were never used.
        If nBoundariesFixed = 0 OrElse nBoundariesFixed = nBoundaries Then
            'nothing to rescale
            Exit Sub
        End If

        Trace.Assert(nBoundariesFixed <= 2, "nboundariesfixed<=2")

        If nBoundariesFixed = 1 Then
            Dim Offset As Double = Double.Parse(fixedBoundaries(iFirstFixed)) - estimatedBoundaries(iFirstFixed)
            For i As Integer = 0 To nBoundaries - 1
                estimatedBoundaries(i) += Offset
            Next
        ElseIf nBoundariesFixed = 2 Then

            'Estimated slope is based on the estimated boundaries
            'corresponding to the first and last fixed boundaries.
            Dim slope As Double = (Double.Parse(fixedBoundaries(iLastFixed)) - Double.Parse(fixedBoundaries(iFirstFixed))) / (estimatedBoundaries(iLastFixed) - estimatedBoundaries(iFirstFixed))

            For i As Integer = 0 To nBoundaries - 1
                estimatedBoundaries(i) *= slope
            Next

            Dim Offset As Double = Double.Parse(fixedBoundaries(iFirstFixed)) - estimatedBoundaries(iFirstFixed)
            For i As Integer = 0 To nBoundaries - 1
                estimatedBoundaries(i) += Offset
            Next
        End If
    End Sub

    ''' <summary>
    ''' Every distinct value maps to itself, missing and blank values included.
    ''' </summary>
    Public Sub MakeTranslationsForAsIs(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        variableGroup.NumberOfTranslations = frequencies.Count
        For i As Integer = 0 To frequencies.Count - 1
            Dim translatedString As String = frequencies.TheKeys(i)
            variableGroup.translations(i).untranslated = translatedString
            variableGroup.translations(i).translated = translatedString
        Next
    End Sub

    ''' <summary>
    ''' Applies the group's formula to every distinct value; the details label is set only for the
    ''' log and square-root formulas and otherwise left as it was.
    ''' </summary>
    Public Sub MakeTranslationsForNumericContinuous(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        variableGroup.NumberOfTranslations = frequencies.Count
        For i As Integer = 0 To frequencies.Count - 1
            Dim translatedString As String = frequencies.TheKeys(i)
            variableGroup.translations(i).untranslated = translatedString
            variableGroup.translations(i).translated = ApplyFormula(translatedString, variableGroup.formulaFamily)
        Next
        Select Case variableGroup.formulaFamily
            Case CDataView.EnumFormulaFamily.kLog
                LabelDetails.Text = Rr.Xr("12029_Log transformation")
            Case CDataView.EnumFormulaFamily.kSquareRoot
                LabelDetails.Text = Rr.Xr("12030_Square root transformation")
        End Select
    End Sub
    ''' <summary>
    ''' Missing values pass through unchanged; text that will not parse, the log of 0 (negative
    ''' infinity) and the square root of a negative number (NaN) all give StrUndefined. "100" with
    ''' log gives "2", "16" with square root gives "4"; a formula family not listed leaves the
    ''' result at "0".
    ''' </summary>
    Private Function ApplyFormula(ByVal strValue As String, ByVal formulaFamily As CDataView.EnumFormulaFamily) As String
        Dim dValue As Double = 0
        If LD.CDbfile.IsMissingValue(strValue) Then Return strValue
        Dim textValue As Double
        Try
            textValue = Double.Parse(strValue)
        Catch
            Return StrUndefined
        End Try
        Try
            Select Case formulaFamily
                Case CDataView.EnumFormulaFamily.kLog
                    dValue = Math.Log10(textValue)
                Case CDataView.EnumFormulaFamily.kSquareRoot
                    dValue = textValue ^ 0.5
            End Select
            If Double.IsNaN(dValue) Then Return StrUndefined
            If Double.IsInfinity(dValue) Then Return StrUndefined
            Return dValue.ToString
        Catch
            Return StrUndefined
        End Try
    End Function

    ''' <summary>
    ''' Values are kept as they are; the frequency role is shown instead by hiding the frequency and
    ''' new-value columns in ShowDistinctValues.
    ''' </summary>
    Public Sub MakeTranslationsForFrequency(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        variableGroup.NumberOfTranslations = frequencies.Count

        For i As Integer = 0 To frequencies.Count - 1
            Dim translatedString As String = frequencies.TheKeys(i)
            variableGroup.translations(i).untranslated = translatedString
            variableGroup.translations(i).translated = translatedString
        Next
    End Sub

    ''' <summary>
    ''' Each distinct value becomes the rounding interval it stands for, and the details label
    ''' reports the multiple used.
    ''' </summary>
    Public Sub MakeTranslationsForRounded(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        variableGroup.NumberOfTranslations = frequencies.Count

        For i As Integer = 0 To frequencies.Count - 1
            Dim Untranslated As String = frequencies.TheKeys(i)
            variableGroup.translations(i).untranslated = Untranslated
            variableGroup.translations(i).translated = RoundToMultipleOf(Untranslated, variableGroup.roundingMultiple)
        Next

        LabelDetails.Text = Rr.XrMacro("12031_Rounded to the nearest multiple of %1", variableGroup.roundingMultiple.ToString)

    End Sub
    ''' <summary>
    ''' Like the rounded family, but each value becomes the truncation interval starting at it.
    ''' </summary>
    Public Sub MakeTranslationsForTruncated(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        variableGroup.NumberOfTranslations = frequencies.Count

        For i As Integer = 0 To frequencies.Count - 1
            Dim Untranslated As String = frequencies.TheKeys(i)
            variableGroup.translations(i).untranslated = Untranslated
            variableGroup.translations(i).translated = TruncateToMultipleOf(Untranslated, variableGroup.truncationMultiple)
        Next

        LabelDetails.Text = Rr.XrMacro("12032_Truncated to the nearest multiple of %1", variableGroup.truncationMultiple.ToString)
    End Sub
    ''' <summary>
    ''' Only values that already are multiples of y get a translation: CLng rounds x / y to the
    ''' nearest whole number, ties to even, and a product that does not match x gives StrUndefined.
    ''' With y = 5, "15" gives "12.5&lt;&lt;17.5" while "14" gives StrUndefined; y = 0 overflows
    ''' CLng and is caught, also giving StrUndefined.
    ''' </summary>
    Private Function RoundToMultipleOf(ByVal strX As String, ByVal y As Decimal) As String
        'Arithmetic should not be done with decimals due to limited precision

        If LD.CDbfile.IsMissingValue(strX) Then Return GetZenraraMissingValueString()
        Try
            Dim X As Double = Double.Parse(strX)
            Dim N As Decimal = CLng(X / CDbl(y))
            Dim NearestX As Double = CDbl(y * N)
            If AreRoughlyEqual(NearestX, X) = False Then Return StrUndefined
            Dim minimumX As Double = NearestX - CDbl(y) / 2
            Dim maximumX As Double = NearestX + CDbl(y) / 2
            Return minimumX.ToString & "<<" & maximumX.ToString
        Catch
            Return StrUndefined
        End Try
    End Function
    ''' <summary>
    ''' Math.Floor takes the multiple at or below x, and x must equal it. With y = 5, "15" gives
    ''' "15&lt;&lt;20", "17" gives StrUndefined, and "-5" gives "-5&lt;&lt;0".
    ''' </summary>
    Private Function TruncateToMultipleOf(ByVal strX As String, ByVal y As Decimal) As String
        'Arithmetic should not be done with decimals due to limited precision

        If LD.CDbfile.IsMissingValue(strX) Then Return GetZenraraMissingValueString()
        Try
            Dim X As Double = Double.Parse(strX)
            Dim N As Decimal = CDec(Math.Floor(X / CDbl(y)))
            Dim NearestX As Double = CDbl(y * N)
            If AreRoughlyEqual(NearestX, X) = False Then Return StrUndefined
            Dim minimumX As Double = NearestX
            Dim maximumX As Double = minimumX + CDbl(y)
            Return minimumX.ToString & "<<" & maximumX.ToString
        Catch
            Return StrUndefined
        End Try
    End Function
    ''' <summary>
    ''' Relative tolerance of 1e-10, measured against x if x is larger than 1e-5 in magnitude, else
    ''' against y; when both are tiny an absolute tolerance of 1e-10 is used. 15 and 15.0000000001
    ''' differ by about 6.7e-12 relative, so they count as equal.
    ''' </summary>
    Private Function AreRoughlyEqual(ByVal x As Double, ByVal y As Double) As Boolean
        If Math.Abs(x) > 0.00001 Then Return Math.Abs((y - x) / x) < 0.0000000001
        If Math.Abs(y) > 0.00001 Then Return Math.Abs((y - x) / y) < 0.0000000001
        Return Math.Abs(y - x) < 0.0000000001
    End Function
    Public Sub MakeTranslationsForCensored(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        ' Double.MinValue as the lower boundary and Double.MaxValue as the upper mean that side is
        ' not censored; the label describes whichever sides are set.
        If variableGroup.censoredLowerBoundary = Double.MinValue AndAlso _
                    variableGroup.censoredUpperBoundary <> Double.MaxValue Then
            LabelDetails.Text = Rr.XrMacro("12033_Censored above %1", variableGroup.censoredUpperBoundary.ToString)
        ElseIf variableGroup.censoredLowerBoundary <> Double.MinValue AndAlso _
                    variableGroup.censoredUpperBoundary = Double.MaxValue Then
            LabelDetails.Text = Rr.XrMacro("12034_Censored below %1", variableGroup.censoredLowerBoundary.ToString)
        ElseIf variableGroup.censoredLowerBoundary <> Double.MinValue AndAlso _
                    variableGroup.censoredUpperBoundary <> Double.MaxValue Then
            LabelDetails.Text = Rr.XrMacro2("12035_Censored below %1 and above %2", variableGroup.censoredLowerBoundary.ToString, variableGroup.censoredUpperBoundary.ToString)
        Else
            LabelDetails.Text = Rr.Xr("12036_Please click the Details button to specify which values are censored.")
        End If

        ' Only values outside the censoring range get an entry; a first pass counts them so the
        ' array can be sized exactly, and the second pass fills it in the same key order. With
        ' bounds 0 and 10, keys "-2", "5", "12" and "abc" give two entries, "-2" as "<0" and "12"
        ' as ">10".
        Dim translation As Integer = 0

        For i As Integer = 0 To frequencies.Count - 1
            Dim Untranslated As String = frequencies.TheKeys(i)
            Try
                ' Double.Parse throws for non-numeric keys, and the empty Catch skips them, so
                ' both passes skip the same keys and the counts agree.
                Double.Parse(Untranslated)
                ' Missing values get no entry, as in the second pass.
                If Not LD.CDbfile.IsMissingValue(Untranslated) Then
                    If Double.Parse(Untranslated) > variableGroup.censoredUpperBoundary Then
                        translation += 1
                    ElseIf Double.Parse(Untranslated) < variableGroup.censoredLowerBoundary Then
                        translation += 1
                    End If
                End If
            Catch
            End Try
        Next
        variableGroup.NumberOfTranslations = translation
        ' ReDim to count - 1 gives an empty array when no value is censored.
        ReDim variableGroup.translations(translation - 1)

        translation = 0
        For i As Integer = 0 To frequencies.Count - 1
            Dim untranslated As String = frequencies.TheKeys(i)
            Try
                Double.Parse(untranslated)
                If Not LD.CDbfile.IsMissingValue(untranslated) Then
                    If Double.Parse(untranslated) > variableGroup.censoredUpperBoundary Then
                        variableGroup.translations(translation).untranslated = untranslated
                        variableGroup.translations(translation).translated = ">" & variableGroup.censoredUpperBoundary.ToString
                        translation += 1
                    ElseIf Double.Parse(untranslated) < variableGroup.censoredLowerBoundary Then
                        variableGroup.translations(translation).untranslated = untranslated
                        variableGroup.translations(translation).translated = "<" & variableGroup.censoredLowerBoundary.ToString
                        translation += 1
                    End If
                End If
            Catch
            End Try
        Next

    End Sub
    ''' <summary>
    ''' Maps original boundaries onto new ones: values below the first original boundary become
    ''' "&lt;first new", above the last "&gt;last new", and values strictly between two adjacent
    ''' originals become the matching new interval. A value exactly on an original boundary gets no
    ''' assignment in this loop.
    ''' </summary>
    Public Sub MakeTranslationsForExperimental(ByVal variableGroup As CDataView.CVariableGroup, ByVal variableName As String, ByVal frequencies As IntegerDictionaryAndKeyCollection)
        If frequencies Is Nothing Then
            GetFrequencyDistribution(variableName, frequencies)
        End If
        If frequencies Is Nothing Then Exit Sub

        variableGroup.NumberOfTranslations = frequencies.Count
        Dim nBoundaries As Integer = variableGroup.experimentalNumberOfBoundaries

        For i As Integer = 0 To frequencies.Count - 1
            variableGroup.translations(i).untranslated = frequencies.TheKeys(i)
            Try
                Dim d As Double = Double.Parse(frequencies.TheKeys(i))
                ' Missing values are detected only after parsing, so a missing value that does not
                ' parse as a number takes the Catch path and becomes StrUndefined.
                If LD.CDbfile.IsMissingValue(variableGroup.translations(i).untranslated) Then
                    variableGroup.translations(i).translated = LD.DbfileModule2.MissingDisplayString
                ElseIf d < variableGroup.experimentalOriginalBoundaries(0) Then
                    variableGroup.translations(i).translated = "<" & variableGroup.experimentalNewBoundaries(0).ToString
                ElseIf d > variableGroup.experimentalOriginalBoundaries(nBoundaries - 1) Then
                    variableGroup.translations(i).translated = ">" & variableGroup.experimentalNewBoundaries(nBoundaries - 1).ToString
                Else
                    For iBoundary As Integer = 0 To nBoundaries - 2
                        If d > variableGroup.experimentalOriginalBoundaries(iBoundary) AndAlso d < variableGroup.experimentalOriginalBoundaries(iBoundary + 1) Then
                            variableGroup.translations(i).translated = variableGroup.experimentalNewBoundaries(iBoundary).ToString & "<<" & variableGroup.experimentalNewBoundaries(iBoundary + 1).ToString
                            Exit For
                        End If
                    Next
                End If
            Catch
                variableGroup.translations(i).translated = StrUndefined 'this case can arise, for instance when a string value exists

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Shows one row per distinct value of the selected variable: the combo is set to the group's
    ''' family, translations are recomputed, and the grid is filled with frequency, original value
    ''' and new value; only custom groups are editable. Returns early when there is no readable data
    ''' or no distinct values.
    ''' </summary>
    Private Sub ShowDistinctValues(ByVal variableNames() As String, ByVal variableGroup As CDataView.CVariableGroup)
        If groupExternal.Dbci.DbaseType = 0 Then Exit Sub 'No readable data; don't continue.

        'Set the scale drop-down list
        ShowFamilyInComboBox()

        Dim order() As Integer = Nothing
        Dim frequencies As IntegerDictionaryAndKeyCollection = Nothing
        Dim nBlankResponses As Integer = 0
        GetFrequencyDistribution(variableNames, order, frequencies, nBlankResponses)
        If frequencies Is Nothing OrElse frequencies.Count = 0 Then Exit Sub
        UpdateOneTranslationTable(variableGroup, frequencies)

        Dim allowEditing As Boolean = (variableGroup IsNot Nothing) AndAlso (variableGroup.translationFamily = CDataView.EnumTranslationFamily.kCustom)
        gridTranslation.AllowEditing = allowEditing
        If allowEditing Then
            gridTranslation.BackColor = ListView1.BackColor
        Else
            gridTranslation.BackColor = Color.LightGray
        End If
        gridTranslation.Cols(ColumnFrequencies).AllowEditing = False
        gridTranslation.Cols(ColumnOriginalValue).AllowEditing = False
        gridTranslation.Cols(ColumnFrequencies).Style = gridTranslation.Styles("noneditable")
        gridTranslation.Cols(ColumnOriginalValue).Style = gridTranslation.Styles("noneditable")

        ' Row 0 is the header, so rows 1 to Count hold the keys in their current order.
        gridTranslation.Rows.Count = frequencies.Count + 1

        Dim keys As System.Collections.Specialized.StringCollection = frequencies.TheKeys
        For i As Integer = 0 To frequencies.Count - 1
            ' The frequency cell is left empty when order(0) equals the number of blank responses.
            If order(0) <> nBlankResponses Then
                gridTranslation(i + 1, ColumnFrequencies) = frequencies(keys(i))
            Else
                gridTranslation(i + 1, ColumnFrequencies) = ""
            End If
            ShowDistinctValueThatMayBeMissing(i + 1, ColumnOriginalValue, keys(i))
            If variableGroup IsNot Nothing Then
                ' For an untouched raw variable with no group, the new-value column is left empty
                ' instead of showing a translation.
                ShowDistinctValueThatMayBeMissing(i + 1, ColumnNewValue, LD.DbfileModule2.TranslatedValue(variableGroup, keys(i)))
            Else
                ShowDistinctValueThatMayBeMissing(i + 1, ColumnNewValue, "")
            End If
            If Convert.ToString(gridTranslation(i + 1, ColumnNewValue)) = StrUndefined Then
                gridTranslation.SetCellStyle(i + 1, ColumnNewValue, gridTranslation.Styles("accentuate"))
            Else
                gridTranslation.SetCellStyle(i + 1, ColumnNewValue, gridTranslation.Styles("rightalign"))
            End If
        Next
        gridTranslation.AutoSizeCols()

        ' For the frequency variable only the original values stay visible; both the frequency and
        ' the new-value columns are hidden.
        If GetSelectedVariableName().ToLower = gDataView.GetFrequencyVariableName().ToLower Then
            gridTranslation.Cols(ColumnFrequencies).Visible = False
            gridTranslation.Cols(ColumnNewValue).Visible = False
        Else
            ' Index 0 is the first family added, "No recoding", which FillComboScaleFam always
            ' offers first, so new values are hidden when nothing is recoded.
            If ComboScaleFam.SelectedIndex = 0 Then
                gridTranslation.Cols(ColumnFrequencies).Visible = True
                gridTranslation.Cols(ColumnNewValue).Visible = False
            Else
                gridTranslation.Cols(ColumnFrequencies).Visible = True
                gridTranslation.Cols(ColumnNewValue).Visible = True
            End If
        End If
        UpdateDisplayedDataIfVisible()
    End Sub

    ''' <summary>
    ''' Missing values are shown with the display string rather than their stored form, in both the
    ''' original and the new columns.
    ''' </summary>
    Private Sub ShowDistinctValueThatMayBeMissing(ByVal row As Integer, ByVal column As Integer, ByVal strValue As String)
        Dim displayString = If(LD.CDbfile.IsMissingValue(strValue), LD.DbfileModule2.MissingDisplayString, strValue)
        gridTranslation(row, column) = displayString
    End Sub
    ''' <summary>
    ''' After an edit the whole grid is copied into the group of the selected list variable, when it
    ''' has one; an edited cell holding a missing value or the bracket character is then rewritten
    ''' through ShowDistinctValueThatMayBeMissing, and the data window is refreshed.
    ''' </summary>
    Private Sub GridTranslation_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTranslation.AfterEdit
        Try
            If ListView1.SelectedItems.Count = 1 Then
                Dim theVariableGroup As CDataView.CVariableGroup = gDataView.VariableGroupFromVariableName(ListView1.SelectedItems(0).Text)
                If theVariableGroup IsNot Nothing Then
                    CopyTranslationGridToObject(theVariableGroup)
                End If
            End If
            If LD.CDbfile.IsMissingValue(Convert.ToString(gridTranslation(e.Row, e.Col))) OrElse Convert.ToString(gridTranslation(e.Row, e.Col)).IndexOf(CharBracket) <> -1 Then
                ShowDistinctValueThatMayBeMissing(e.Row, e.Col, GetZenraraMissingValueString())
            End If
            UpdateDisplayedDataIfVisible()
        Catch ex As Exception
            GEHandlerModule.GEHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Ignored while SelectNodeWithoutEvents is selecting a node, which prevents a loop between the
    ''' tree and the list; otherwise the grid is cut back to its header row and a single root
    ''' selection is mirrored in the list: a group node selects its first child's variable, a leaf
    ''' selects itself.
    ''' </summary>
    Private Sub UltraTree1_AfterSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles UltraTree1.AfterSelect
        If suppressUltraTree Then Exit Sub
        gridTranslation.Rows.Count = 1
        If e.NewSelections.Count = 1 Then
            Dim newSelection As Infragistics.Win.UltraWinTree.UltraTreeNode = e.NewSelections(0)
            If newSelection.IsRootLevelNode Then
                If IsGroupNode(newSelection) Then
                    Dim nSelections As Integer = newSelection.Nodes.Count
                    Dim selectedNodes(0 To nSelections - 1) As String
                    For i As Integer = 0 To nSelections - 1
                        selectedNodes(i) = newSelection.Nodes(i).Text
                    Next
                    If nSelections > 0 Then
                        SelectDatasetVariable(selectedNodes(0))
                    End If
                Else
                    Dim selectedString(0) As String
                    selectedString(0) = newSelection.Text
                    SelectDatasetVariable(selectedString(0))
                End If
            End If
        End If
        EnableDisableControls()
    End Sub
    ''' <summary>
    ''' Delete and Rename apply only to variables shown in the tree that are not raw dataset
    ''' variables; Details needs one selected list item and a family that has settings, so it stays
    ''' off for no recoding, custom and frequency.
    ''' </summary>
    Private Sub EnableDisableControls()
        Dim somethingIsSelected As Boolean = ListView1.SelectedItems.Count = 1
        Dim variableName As String = GetSelectedVariableNameFromTree()
        If Not String.IsNullOrEmpty(variableName) AndAlso Not VariableIsInRawDataListView(variableName) Then
            'enable if 1. an empty group is selected or 2. a generic variable is selected
            ButtonDeleteVariable.Enabled = True
            ButtonRenameVariable.Enabled = True
        Else
            ButtonDeleteVariable.Enabled = False
            ButtonRenameVariable.Enabled = False
        End If
        Dim family As CRecodeFamily = CType(ComboScaleFam.SelectedItem, CRecodeFamily)
        If (somethingIsSelected = False) OrElse (family Is Nothing) OrElse _
            (family.TranslationFamily.Equals(CDataView.EnumTranslationFamily.kAsIs)) OrElse _
            (family.TranslationFamily.Equals(CDataView.EnumTranslationFamily.kCustom)) OrElse _
            (family.TranslationFamily.Equals(CDataView.EnumTranslationFamily.kFrequency)) Then
            ButtonDetails.Enabled = False
        Else
            ButtonDetails.Enabled = True
        End If
        ButtonViewData.Enabled = True
        ButtonCreateVariable.Enabled = True
    End Sub
    ''' <summary>
    ''' Fills the grid with every case of the raw file: row 0 holds names, column 0 holds row
    ''' numbers, and cases are read one after another from the reopened file. Numeric missing values
    ''' are shown as "*", right aligned.
    ''' </summary>
    Private Sub ShowRawData(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
        'This sub is expected to be called only if showDataInstance is visible.

        'Show the table if a table can be read
        If groupExternal.Dbci.DbaseType = 0 Then
            'no table can be read (no Dataset selected or file can't be read, so blank the grid
            grid.Clear()
            Exit Sub
        End If

        'The following line is required because in some cases AdbCopyDataFile
        ' will not be executed and AdbGetRowCount will return a value
        ' from wrong data set. 
        dbRawExternal.AdbOpenReopen(groupExternal)

        Dim value As Double = 0
        Dim strValue As String = ""
        Dim nrow As Integer = groupExternal.DataFileNCases
        Dim ncol As Integer = groupExternal.DataFileNVariables
        ' The extra column and row hold the row numbers and the header names.
        grid.Cols.Count = ncol + 1
        grid.Rows.Count = nrow + 1  'Add and populate column header
        For col As Integer = 1 To groupExternal.ObservedVariablesB1.Count
            grid(0, col) = groupExternal.ObservedVariablesB1(col).Name
        Next col

        Dim rightStyle As C1.Win.C1FlexGrid.CellStyle = grid.Styles("rightalign")

        'Add and populate the body of the grid
        For irow As Integer = 0 To nrow - 1
            grid(irow + 1, 0) = (irow + 1).ToString
            dbRawExternal.AdbReadCaseRecord()
            For icol As Integer = 1 To ncol
                ' Variables of type 0 go through the numeric reader and their value is converted
                ' to text; all others are read as text.
                If dbRawExternal.AdbGetVariableType(icol) = 0 Then
                    dbRawExternal.AdbGetValueNumericByIndexM(icol, value)
                    strValue = value.ToString

                    If LD.CDbfile.IsMissingValue(strValue) Then
                        strValue = "*"
                        'Make digits line up on right
                        grid.SetCellStyle(irow + 1, icol, rightStyle)
                    End If
                Else
                    dbRawExternal.AdbGetValuecharByIndex(icol, strValue)
                End If
                grid(irow + 1, icol) = strValue
            Next icol
        Next irow
        grid.AutoSizeCols()
    End Sub
    ''' <summary>
    ''' Closes the raw file while the transformation runs and reopens it afterwards; exceptions go
    ''' to GEHandler so the reopen runs even when the transformation fails.
    ''' </summary>
    Private Sub ShowTransformedData(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
        dbRawExternal.AdbCloseDataFileIfOpen()
        Try
            ShowTransformedData0(grid)
        Catch e As Exception
            GEHandlerModule.GEHandler(e)
        End Try
        dbRawExternal.AdbOpenReopen(groupExternal)
    End Sub
    ''' <summary>
    ''' Saves the view to a temporary recode file, builds a one-group local database from it, and
    ''' has the imputer produce the translated data file; that file's first line gives row and
    ''' column counts, the second the column names, and each later line one row, with each field
    ''' passed through MakeFriendlyInequality.
    ''' </summary>
    Private Sub ShowTransformedData0(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
        If gDataView.DbaseType = 0 Then
            grid.Clear()
            Exit Sub
        End If
        Dim ioname As String = ClassLibrary1.GetPaths.ZenraraTemp & "TFN" & ClassLibrary1.GetPaths.InstanceID & ".ZenraraRecode"
        gDataView.SetOriginalRawDataDirectory()
        gDataView.DoSerialize(ioname)
        ' Get original raw data in 'dbLocal' (as opposed to 'dbRawExternal')
        Dim dbLocal As New LD.CDbfile(Nothing, "dbLocal")
        ' The local database needs one group, and group 1 is then filled from the temporary file.
        dbLocal.ngroups += 1
        dbLocal.DbNeed(dbLocal.ngroups)
        Dim imputer As PImputerMC.CImputerMC = Nothing
        Dim fileType As MiscZenraraTypes.CDatabaseFormat = 0

        LD.CAmyFile.SubstituteForAmyFile(dbLocal.dbDefaultConnect, dbLocal.ag(1).Dbci, fileType, ioname, 1)
        If Not String.IsNullOrEmpty(dbLocal.ag(1).Dbci.AmyFileName) Then
            imputer = New PImputerMC.CImputerMC
            LD.DbfileModule2.WriteZenraraZ(dbLocal.ag(1))
        End If
        ' When creating the group fails, both objects are disposed and the message shown, and the
        ' grid keeps its previous contents.
        Try
            imputer.MakeNewGibbsGroup(dbLocal.ag(1).Dbci.AmyFileName)
        Catch ex As Exception
            If imputer IsNot Nothing Then imputer.Dispose()
            If dbLocal IsNot Nothing Then dbLocal.Dispose()
            Su.WinformsErrorMessageBox(ex.Message)
            Exit Sub
        End Try

        ' Encoding.Default with byte-order-mark detection switched on, so a file with a BOM is
        ' read in the encoding the BOM names.
        Dim s As New IO.StreamReader(CDataView.TranslatedDataFileName, System.Text.Encoding.Default, True)
        Dim field As String() = Nothing
        field = TabbedStringArray(s)
        Dim nRows As Integer = Integer.Parse(field(0))
        Dim nCols As Integer = Integer.Parse(field(1))
        ' A column count of 0 clears the grid instead of showing an empty header.
        If nCols > 0 Then
            grid.Cols.Count = nCols + 1
            grid.Rows.Count = nRows + 1  'Add and populate columns headers
            field = TabbedStringArray(s)

            For iCol As Integer = 0 To nCols - 1
                grid.Cols(iCol + 1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                grid(0, iCol + 1) = field(iCol)
            Next

            'Add and populate the body of the grid
            For iRow As Integer = 0 To nRows - 1
                grid(iRow + 1, 0) = (iRow + 1).ToString
                field = TabbedStringArray(s)
                For iCol As Integer = 0 To nCols - 1
                    grid(iRow + 1, iCol + 1) = MakeFriendlyInequality(field(iCol))
                Next iCol
            Next iRow
            grid.AutoSizeCols()
        Else
            grid.Clear()
        End If

        s.Close()

        If imputer IsNot Nothing Then imputer.Dispose()
        If dbLocal IsNot Nothing Then dbLocal.Dispose()
    End Sub
    ''' <summary>
    ''' A value ending in "&lt;" or "&gt;" with no other inequality sign gets the sign moved to the
    ''' front and reversed: "5&lt;" becomes "&gt;5" and "5&gt;" becomes "&lt;5"; "2&lt;&lt;5" stays
    ''' as it is because the remainder still holds a sign.
    ''' </summary>
    Private Function MakeFriendlyInequality(ByVal s As String) As String
        'Change x< to >x and x> to <x if user hasn't assigned x to be a boundary


        'First remove the inequality
        If s.EndsWith("<") Or s.EndsWith(">") Then
            Dim x As String = s.Substring(0, s.Length - 1)

            'Now put the inequality back where appropriate
            'There is the remote possibility that the user defined a value such as <b and that gridTranslation holds the string "<<b<"
            If ContainsNoInequalities(x) Then
                If s.EndsWith("<") Then
                    Return ">" & x
                Else
                    Return "<" & x
                End If
            End If
        End If

        Return s
    End Function
    Private Function ContainsNoInequalities(ByVal s As String) As Boolean
        Return (s.IndexOf("<") = -1) AndAlso (s.IndexOf(">") = -1)
    End Function
    ''' <summary>
    ''' Reads one line and splits it on tabs; at the end of the stream ReadLine returns Nothing, and
    ''' the Split call then throws.
    ''' </summary>
    Public Function TabbedStringArray(ByVal r As IO.StreamReader) As String()
        Dim field() As String = r.ReadLine.Split(vbTab)
        Return field
    End Function
    Private Sub MenuViewData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewData.Click
        ViewData()
    End Sub
    ''' <summary>
    ''' The window is created once, owned by this form, and reused until it is closed; the refresh
    ''' call is what actually shows it.
    ''' </summary>
    Private Sub ViewData()
        If showDataInstance Is Nothing OrElse showDataInstance.IsClosed Then
            showDataInstance = New ShowData
            showDataInstance.Owner = Me
        End If
        UpdateDisplayedDataIfVisible()
    End Sub
    ''' <summary>
    ''' Both grids are refilled each time the window is shown; with an empty tree the transformed
    ''' grid is emptied rather than computed.
    ''' </summary>
    Private Sub UpdateDisplayedDataIfVisible()
        If (showDataInstance IsNot Nothing) AndAlso (Not showDataInstance.IsClosed()) Then
            showDataInstance.Show()
            ShowRawData(showDataInstance.gridRaw)
            If UltraTree1.Nodes.Count = 0 Then
                showDataInstance.gridTransformed.Clear()
                showDataInstance.gridTransformed.Cols.Count = 0
            Else
                ShowTransformedData(showDataInstance.gridTransformed)
            End If
            showDataInstance.BringToFront()
        End If
    End Sub
    ''' <summary>
    ''' Three guards run before the real work: the form must have finished loading, events must not
    ''' be suppressed, and the handler must not already be running.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If Not meIsLoaded Then
            'i.e., no processing is done by this routine until the initial load is completed.
            'For instance, if this sub processed events when the initial value of the scale
            'family combo box was assigned, we are in an infinite loop
            Exit Sub
        End If
        If suppressListview1Events Then Exit Sub
        If ListView1_SelectedIndexChanged_busy Then Exit Sub
        ListView1_SelectedIndexChanged_busy = True
        Try
            ListView1SelectedIndexChangedSub()
        Finally
            ListView1_SelectedIndexChanged_busy = False
        End Try
    End Sub
    ''' <summary>
    ''' Four columns, the first hidden, with header text in row 0; ListView1SelectedIndexChangedSub
    ''' calls this again because it may have cut the grid to zero columns.
    ''' </summary>
    Private Sub InitializeGridColumns()
        gridTranslation.Cols.Count = 4
        gridTranslation.Cols(0).Visible = False
        gridTranslation(0, ColumnFrequencies) = Rr.Xr("11872_Frequency")
        gridTranslation(0, ColumnOriginalValue) = Rr.Xr("12037_Original Value")
        gridTranslation(0, ColumnNewValue) = Rr.Xr("12038_New Value")
        gridTranslation.Cols(ColumnFrequencies).Width = -1
        gridTranslation.Cols(ColumnOriginalValue).Width = -1
        gridTranslation.ExtendLastCol = False 'so that the last column will not stretch to fill the screen
    End Sub
    ''' <summary>
    ''' With anything other than one selected variable the grid loses its columns, the tree
    ''' selection is cleared and the combo emptied and disabled; otherwise the combo is refilled for
    ''' that variable, the tree selection is synced without events, and the distinct values are
    ''' shown.
    ''' </summary>
    Private Sub ListView1SelectedIndexChangedSub()

        'Set the state of, and perhaps enable/disable, various buttons enabled.
        EnableDisableControls()

        If ListView1.SelectedItems.Count <> 1 Then
            gridTranslation.Cols.Count = 0
            UltraTree1.SelectedNodes.Clear()
            ' Setting the index to -1 raises the combo's SelectedIndexChanged, which stops once it
            ' finds no selected item.
            ComboScaleFam.SelectedIndex = -1
            ComboScaleFam.Enabled = False
            Exit Sub
        End If

        FillComboScaleFam()


        ComboScaleFam.Enabled = True
        InitializeGridColumns()

        Try
            SelectNodeWithoutEvents(ListView1.SelectedItems(0).Text)
            RefreshDistinctValues()
        Catch x As Exception
            MessageBox.Show("Error occurred in ListView1_SelectedIndexChanged" & vbCrLf & ListView1.SelectedItems(0).Text & vbCrLf & x.ToString)
        End Try

        ' Called a second time because refreshing the values may have changed the combo selection
        ' that decides whether Details is enabled.
        EnableDisableControls()
    End Sub
    ''' <summary>
    ''' Families are added in RecodeFamilies order; numeric-only families are offered only when the
    ''' selected list item has a numeric or frequency icon, and the experimental family only when
    ''' Su.OnDevelopmentMachine is True.
    ''' </summary>
    Private Sub FillComboScaleFam()

        GetSelectedVariableNameFromListView()
        Dim selectedVariableIsNumeric As Boolean = Me.SelectedVariableIsNumeric()

        ComboScaleFam.Items.Clear()
        For Each f As CRecodeFamily In RecodeFamilies
            'Some sub-scales are allowed only for numeric variables
            If (f.NumericOnly = False) OrElse (selectedVariableIsNumeric) Then
                If f.TranslationFamily = CDataView.EnumTranslationFamily.kExperimental Then
                    'experimental sub-scale is only available to developers
                    If Su.OnDevelopmentMachine() Then
                        ComboScaleFam.Items.Add(f)
                    End If
                Else
                    ComboScaleFam.Items.Add(f)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' The flag is set only while the selection changes, so UltraTree1_AfterSelect returns at once
    ''' instead of selecting list items again.
    ''' </summary>
    Private Sub SelectNodeWithoutEvents(ByVal variableName As String)
        'This sets the Node with key=ListView1.SelectedItems(0).Text true, but in
        ' a manner that won't cause events based on a user clicking in the tree view
        ' to go into an infinite loop.
        Dim newNode As Infragistics.Win.UltraWinTree.UltraTreeNode = NodeFromText(variableName)
        suppressUltraTree = True
        UltraTree1.SelectedNodes.Clear()
        If newNode IsNot Nothing Then newNode.Selected = True
        suppressUltraTree = False
    End Sub
    ''' <summary>
    ''' Needs exactly one selected list item; the group may be Nothing for a raw variable that has
    ''' not been recoded, and ShowDistinctValues handles that by showing an empty new-value column.
    ''' </summary>
    Public Sub RefreshDistinctValues()
        If ListView1.SelectedItems.Count <> 1 Then Exit Sub

        Dim variableNames(0) As String
        variableNames(0) = GetSelectedVariableName()
        If String.IsNullOrEmpty(variableNames(0)) Then Exit Sub
        Dim variableGroup As CDataView.CVariableGroup = gDataView.VariableGroupFromVariableName(variableNames(0))
        ShowDistinctValues(variableNames, variableGroup)
    End Sub

#Region "Old code"
#Region " Old code"
    ''' <summary>
    ''' StrUndefined is filled here, before any translation can be made, and the recode families are
    ''' built before the combo can be filled.
    ''' </summary>
    Private Sub DoFurtherInitialization()
        Me.meIsLoaded = False 'see the comment near "meIsLoaded = true"

        ListView1.HideSelection = False
        ListView1.FullRowSelect = True
        DisposedCreatedOrVisible = 2
        StrUndefined = Rr.Xr("12039_[UNDEFINED!!!]")
        InitializeRecodeFamilies()
        LabelDetails.Text = ""
    End Sub


#End Region
#End Region

#Region "New code"
    ''' <summary>
    ''' The title uses the view's file name; meIsLoaded is set only after the other setup so earlier
    ''' list events stay ignored, then the selection routine runs once to put the controls into a
    ''' consistent starting state.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Set graphical properties of the window
            Dim titleText As String = Rr.Xr("12040_Data Recode")
            If gDataView IsNot Nothing Then
                Me.Text = System.IO.Path.GetFileName(gDataView.FileName) & " - " & titleText
            Else
                Me.Text = titleText
            End If
            gridTranslation.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
            gridTranslation.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
            gridTranslation.Styles.EmptyArea.BackColor = Me.BackColor
            UltraTree1.NodeConnectorStyle = Infragistics.Win.UltraWinTree.NodeConnectorStyle.None

            'Localize
            Rr.LocalizeControls(Me)

            'Add help handlers
            HelpHelper.AddHelpRequestedHandlers(Me, AddressOf HandleHelpRequested)

            Me.meIsLoaded = True 'It would appear that this sub executes upon showing the window.

            'Initialize the list of variables
            ListView1SelectedIndexChangedSub()
        Catch ex As Exception
            GEHandlerModule.GEHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The order matters: index 0 must be "No recoding", because ShowFamilyInComboBox selects index
    ''' 0 for a variable without a group and ShowDistinctValues treats index 0 as no recoding.
    ''' </summary>
    Private Sub InitializeRecodeFamilies()
        ComboScaleFam.DropDownStyle = ComboBoxStyle.DropDownList
        RecodeFamilies = New CRecodeFamilyCollection
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kAsIs, Rr.Xr("12041_No recoding"), False))
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kCustom, Rr.Xr("12042_Customized"), False))
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kOrderedCategorical, Rr.Xr("12043_Ordered-categorical"), False))
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kNumericContinuous, Rr.Xr("12044_Numeric, continuous"), True))
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kRounded, Rr.Xr("12045_Numeric, rounded"), True))
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kTruncated, Rr.Xr("12046_Numeric, truncated"), True))
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kCensored, Rr.Xr("12048_Censored"), True))
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kFrequency, Rr.Xr("11872_Frequency"), True))
        RecodeFamilies.Add(New CRecodeFamily(CDataView.EnumTranslationFamily.kExperimental, Rr.Xr("12047_Experimental"), False))
    End Sub

    Private Sub ButtonCreateVariable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreateVariable.Click
        CreateVariable()
    End Sub

    Private Sub ButtonViewData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonViewData.Click
        ViewData()
    End Sub
    ''' <summary>
    ''' Returns the variable's group, first creating a generic group and redrawing the tree when it
    ''' has none yet.
    ''' </summary>
    Private Function GetOrCreateVariableGroup(ByVal variableName As String) As CDataView.CVariableGroup
        Dim variableGroup As CDataView.CVariableGroup = gDataView.VariableGroupFromVariableName(variableName)
        If variableGroup Is Nothing Then
            variableGroup = gDataView.AddGenericVariable(variableName)
            CopyObjectToWindow()
        End If
        Return variableGroup
    End Function
    ''' <summary>
    ''' A variable without a group shows index 0; otherwise the family matching the group is
    ''' selected, and the index stays -1 when that family is not among the items offered for this
    ''' variable.
    ''' </summary>
    Private Sub ShowFamilyInComboBox()
        'sets the combo box based on the selected variable
        Dim variable As String = GetSelectedVariableName()
        ComboScaleFam.Enabled = True
        Dim variableGroup As CDataView.CVariableGroup = gDataView.VariableGroupFromVariableName(variable)
        'Set suppressRadioCheckChanged to true so the event will not be triggered.
        SuppressRadioCheckChanged = True
        If variableGroup Is Nothing Then
            ComboScaleFam.SelectedIndex = 0
        Else
            ComboScaleFam.SelectedIndex = -1
            For iFamily As Integer = 0 To ComboScaleFam.Items.Count - 1
                If CType(ComboScaleFam.Items(iFamily), CRecodeFamily).TranslationFamily = variableGroup.translationFamily Then
                    ComboScaleFam.SelectedIndex = iFamily
                End If
            Next

        End If
        'Allow reaction to checked changed once again.
        SuppressRadioCheckChanged = False
    End Sub
    ''' <summary>
    ''' Applies the chosen family to the selected variable: "No recoding" removes its group, while
    ''' any other family is stored on the group, or on a new one; a new frequency variable first
    ''' removes the previous one's group. The view is then saved and the values redrawn.
    ''' </summary>
    Private Sub ComboScaleFam_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboScaleFam.SelectedIndexChanged

        If suppressOneComboScaleFam Then
            suppressOneComboScaleFam = False
            Exit Sub
        End If

        LabelDetails.Text = ""
        EnableDisableControls()
        If SuppressRadioCheckChanged Then Exit Sub

        If ComboScaleFam.SelectedItem Is Nothing Then Exit Sub
        Dim translationFamily As CDataView.EnumTranslationFamily = CType(ComboScaleFam.SelectedItem, CRecodeFamily).TranslationFamily

        Dim variableName As String = GetSelectedVariableName()

        If String.IsNullOrEmpty(variableName) Then Exit Sub

        'get or create the group
        Dim variableGroup As CDataView.CVariableGroup = GetOrCreateVariableGroup(variableName)
        If variableGroup Is Nothing Then
            MessageBox.Show("theVariableGroup is nothing")
            Exit Sub
        End If
        ' Choosing "No recoding" removes the variable from the view, so the group fetched above is
        ' dropped again and the frequency icons are cleared.
        If translationFamily = CDataView.EnumTranslationFamily.kAsIs Then
            gDataView.RemoveVariableIfPresent(variableName)
            SetFrequencyIcon("")
            CopyObjectToWindow()
        Else
            If translationFamily = CDataView.EnumTranslationFamily.kFrequency Then
                Dim frequencyName As String = gDataView.GetFrequencyVariableName
                If Not String.IsNullOrEmpty(frequencyName) Then
                    gDataView.RemoveVariableIfPresent(frequencyName)
                End If
            End If
            variableGroup.translationFamily = translationFamily
            Me.CopyObjectToWindow()
        End If
        Me.SaveDataView()
        Try
            Me.RefreshDistinctValues()
        Catch
            MessageBox.Show("Error occurred in ComboScaleFam_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' The node's Tag holds the group the node was built from, and the group in gDataView is
    ''' renamed to the node's new text.
    ''' </summary>
    Private Sub UltraTree1_AfterLabelEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles UltraTree1.AfterLabelEdit
        Dim variableGroup As CDataView.CVariableGroup = CType(e.TreeNode.Tag, CDataView.CVariableGroup)
        gDataView.RenameVariable(variableGroup, e.TreeNode.Text)
        e.TreeNode.Selected = True
    End Sub

    ''' <summary>
    ''' Deletes the variable selected in the tree; the tree is rebuilt afterwards even when nothing
    ''' was selected.
    ''' </summary>
    Private Sub ButtonDeleteVariable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDeleteVariable.Click
        Dim variableName As String = GetSelectedVariableNameFromTree()
        If Not String.IsNullOrEmpty(variableName) Then
            gDataView.RemoveVariableIfPresent(variableName)
        End If
        Me.CopyObjectToWindow()
    End Sub

    ''' <summary>
    ''' Opens the settings dialog for the chosen family and copies its results into the group only
    ''' on OK; the rounded and truncated dialogs are read with Decimal.Parse, which throws on text
    ''' that is not a number. The values are redrawn afterwards.
    ''' </summary>
    Private Sub ButtonDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDetails.Click
        If ComboScaleFam.SelectedIndex = -1 Then Exit Sub

        Dim translationFamily As CDataView.EnumTranslationFamily = CType(ComboScaleFam.SelectedItem, CRecodeFamily).TranslationFamily
        Dim variableName As String = GetSelectedVariableName()
        Dim variableGroup As CDataView.CVariableGroup = gDataView.VariableGroupFromVariableName(variableName)
        Select Case translationFamily
            Case CDataView.EnumTranslationFamily.kOrderedCategorical
                Dim fDetailsOC As New FrmDetailsOrderedCategorical
                fDetailsOC.Initialize(variableGroup)
                If fDetailsOC.ShowDialog() = DialogResult.OK Then
                    fDetailsOC.GetResults(variableGroup)
                End If

            Case CDataView.EnumTranslationFamily.kCensored
                Dim frmDetailsCensored As New FrmDetailsCensored
                frmDetailsCensored.Initialize(variableGroup)
                If frmDetailsCensored.ShowDialog() = DialogResult.OK Then
                    frmDetailsCensored.GetResults(variableGroup)
                End If

            Case CDataView.EnumTranslationFamily.kNumericContinuous
                Dim ncf As New FrmDetailsNumericContinuous
                ncf.SetFormulaFamily(variableGroup.formulaFamily)
                If ncf.ShowDialog() = DialogResult.OK Then
                    variableGroup.formulaFamily = ncf.GetFormulaFamily
                End If

            Case CDataView.EnumTranslationFamily.kRounded
                Dim frmDetailsRoundedTruncated As New FrmDetailsRoundedTruncated
                frmDetailsRoundedTruncated.SetRounded(variableGroup.roundingMultiple)
                If frmDetailsRoundedTruncated.ShowDialog() = DialogResult.OK Then
                    variableGroup.roundingMultiple = Decimal.Parse(frmDetailsRoundedTruncated.TextBox1.Text)
                End If

            Case CDataView.EnumTranslationFamily.kTruncated
                Dim frmDetailsRoundedTruncated As New FrmDetailsRoundedTruncated
                frmDetailsRoundedTruncated.SetTruncated(variableGroup.truncationMultiple)
                If frmDetailsRoundedTruncated.ShowDialog() = DialogResult.OK Then
                    variableGroup.truncationMultiple = Decimal.Parse(frmDetailsRoundedTruncated.TextBox1.Text)
                End If

            Case CDataView.EnumTranslationFamily.kExperimental
                Dim fDetailsExperimental As New FrmDetailsExperimental
                fDetailsExperimental.Initialize(variableGroup)
                If fDetailsExperimental.ShowDialog = DialogResult.OK Then
                    fDetailsExperimental.GetResults(variableGroup)
                End If

            Case Else
                Su.WinformsErrorMessageBox("Should never occur in ButtonDetails_Click")
        End Select
        Try
            Me.RefreshDistinctValues()
        Catch
            MessageBox.Show("Error occurred in ButtonDetails_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Key presses are handed to HelpHelper with this form's help prefix.
    ''' </summary>
    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, e)
    End Sub
    Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs)
        'Centralize the checking and GEHandler calling used when help is requested.
        HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent)
    End Sub
    Private Sub ButtonRenameVariable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRenameVariable.Click
        If UltraTree1.SelectedNodes.Count <> 1 Then Exit Sub
        UltraTree1.SelectedNodes.Item(0).BeginEdit()
    End Sub

    Private Sub Panel1_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Panel1.Layout
        DoLayout()
    End Sub
    ''' <summary>
    ''' Splits the panel into two equal columns with a 10-pixel margin on the outside and 5 pixels
    ''' on each side of the centre; at width 600 both columns are 285 wide, starting at 10 and 305.
    ''' Both variable panels end 10 pixels above Label4.
    ''' </summary>
    Private Sub DoLayout()
        'Define widths
        Dim halfWidth As Integer = Panel1.DisplayRectangle.Width \ 2

        Label1.Left = 0
        Label1.Top = 0
        Label2.Left = 0
        Label2.Top = 0
        Label1.Width = 300
        Label2.Width = 300
        Label2.Height = Label1.Height

        PanelLabel1.Height = Label1.Height
        PanelLabel2.Height = PanelLabel1.Height

        PanelLabel1.Left = 10
        PanelLabel1.Top = 10
        PanelLabel1.Width = halfWidth - 10 - 5
        PanelLabel2.Height = PanelLabel1.Height
        PanelLabel2.Width = PanelLabel1.Width
        PanelLabel2.Left = halfWidth + 5
        PanelLabel2.Top = PanelLabel1.Top



        PanelOriginalVariables.Left = PanelLabel1.Left
        PanelOriginalVariables.Top = PanelLabel1.Top + PanelLabel1.Height
        PanelOriginalVariables.Width = PanelLabel1.Width
        PanelOriginalVariables.Height = Me.Label4.Top - PanelOriginalVariables.Top - 10
        PanelNewVariables.Left = PanelLabel2.Left
        PanelNewVariables.Top = PanelOriginalVariables.Top
        PanelNewVariables.Width = PanelOriginalVariables.Width
        PanelNewVariables.Height = PanelOriginalVariables.Height
    End Sub

    ''' <summary>
    ''' The layout is redone on every activation, and a selected raw variable is scrolled back into
    ''' view.
    ''' </summary>
    Private Sub Form1_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        DoLayout()
        If ListView1.SelectedItems.Count = 1 Then
            ListView1.SelectedItems.Item(0).EnsureVisible()
        End If
    End Sub
#End Region

End Class
