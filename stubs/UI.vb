' Stand-in for the framework's Windows Forms controls: the maintenance form, its tool strip, the
' bound controls and the browse dialog, with the members that the program sets and uses.
Imports MicroFour.StrataFrame.Business
Imports MicroFour.StrataFrame.Data
Imports MicroFour.StrataFrame.UI

Namespace UI

    Public Enum ListViewColumnPopulationType
        FormattedString
    End Enum

    Public Enum BrowseDialogLayoutType
        Information
        SearchFields
        Details
    End Enum

    Public Enum BrowseDialogAllSearchTypes
        ''' <summary>The field begins with the text, in any case.</summary>
        BeginsWith
    End Enum

End Namespace

Namespace UI.Windows.Forms

    Public Enum ApplicationThemeName
        Standard
    End Enum

    ''' <summary>
    ''' A maintenance form: its tool strips act on PrimaryBusinessObject, and its bound controls are
    ''' read-only unless that object is adding or editing.
    ''' </summary>
    Public Class StandardForm
        Inherits Form

        Private WithEvents _Primary As BusinessLayer

        Public Property PrimaryBusinessObject As BusinessLayer
            Get
                Return _Primary
            End Get
            Set(ByVal value As BusinessLayer)
                _Primary = value
            End Set
        End Property

        Public Property FocusControlOnAdd As Control
        Public Property FocusControlOnEdit As Control

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ManageState(Me, EventArgs.Empty)
        End Sub

        Public Sub Add()
            _Primary.NewRow()
            FocusControlOnAdd?.Focus()
        End Sub

        Public Sub Edit()
            _Primary.Edit()
            FocusControlOnEdit?.Focus()
        End Sub

        Public Sub Delete()
            If MsgBox("Delete the current record?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Delete") = MsgBoxResult.Yes Then _Primary.DeleteCurrentRow()
        End Sub

        Public Sub Save()
            Select Case _Primary.Save()
                Case SaveUndoResult.FailedValidation
                    MsgBox("The record was not saved:" & vbCrLf & String.Join(vbCrLf, _Primary.BrokenRules.Select(Function(r) r.FieldName & ": " & r.Message)), MsgBoxStyle.Exclamation, "Broken Rules")
                Case SaveUndoResult.FailedConcurrency
                    MsgBox("The record was changed by someone else after it was read, so it was not saved.", MsgBoxStyle.Exclamation, "Concurrency Conflict")
            End Select
        End Sub

        Public Sub Undo()
            _Primary.Undo()
        End Sub

        Private Sub ManageState(ByVal sender As Object, ByVal e As EventArgs) Handles _Primary.StateChanged
            If _Primary IsNot Nothing Then ManageState(Controls, _Primary.EditingState <> BusinessEditingState.Idle)
        End Sub

        Private Sub ManageState(ByVal Children As Control.ControlCollection, ByVal Editing As Boolean)
            For Each c As Control In Children
                If TypeOf c Is Textbox Then
                    CType(c, Textbox).ManageReadOnlyState(Editing)
                ElseIf TypeOf c Is Label AndAlso Not CType(c, Label).IgnoreManageReadOnlyState Then
                    c.Enabled = Editing
                ElseIf TypeOf c Is MaintenanceFormToolStrip Then
                    CType(c, MaintenanceFormToolStrip).EnableButtons(_Primary)
                End If
                ManageState(c.Controls, Editing)
            Next
        End Sub

    End Class

    Public Class MaintenanceFormToolStrip
        Inherits ToolStrip

        Public Sub New()
            MyBase.New()
            For Each name As String In {"First", "Previous", "Next", "Last", "New", "Edit", "Delete", "Save", "Undo", "Browse"}
                Items.Add(New ToolStripButton(name, Nothing, AddressOf ButtonClick, name))
            Next
        End Sub

        Public Property BrowseDialog As BrowseDialog
        Public Property ParentContainer As ContainerControl
        Public Property UseAlternateThemeColors As Boolean

        Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim form As StandardForm = CType(ParentContainer, StandardForm)
            Dim bo As BusinessLayer = form.PrimaryBusinessObject
            Select Case CType(sender, ToolStripItem).Name
                Case "First" : bo.MoveFirst()
                Case "Previous" : bo.MovePrevious()
                Case "Next" : bo.MoveNext()
                Case "Last" : bo.MoveLast()
                Case "New" : form.Add()
                Case "Edit" : form.Edit()
                Case "Delete" : form.Delete()
                Case "Save" : form.Save()
                Case "Undo" : form.Undo()
                Case "Browse" : BrowseDialog.ShowDialog()
            End Select
        End Sub

        ''' <summary>
        ''' No moves, edits or deletes without a row or while editing; Save and Undo only while editing.
        ''' </summary>
        Friend Sub EnableButtons(ByVal bo As BusinessLayer)
            Dim editing As Boolean = bo.EditingState <> BusinessEditingState.Idle
            Dim hasRow As Boolean = bo.CurrentRow IsNot Nothing
            For Each item As ToolStripItem In Items
                Select Case item.Name
                    Case "Save", "Undo" : item.Enabled = editing
                    Case "New" : item.Enabled = Not editing
                    Case "Browse" : item.Enabled = Not editing AndAlso BrowseDialog IsNot Nothing
                    Case Else : item.Enabled = Not editing AndAlso hasRow
                End Select
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Shows its BindingField of its BusinessObject for the current row and writes the user's edits
    ''' back through the object's property descriptors.
    ''' </summary>
    Public Class Textbox
        Inherits System.Windows.Forms.TextBox

        Private WithEvents _BusinessObject As BusinessLayer
        Private _BindingField As String = ""
        Private _Refreshing As Boolean

        Public Property BindingEditable As Boolean
        Public Property BusinessObjectEvaluated As Boolean

        Public Property BindingField As String
            Get
                Return _BindingField
            End Get
            Set(ByVal value As String)
                _BindingField = value
                Bind()
            End Set
        End Property

        Public Property BusinessObject As BusinessLayer
            Get
                Return _BusinessObject
            End Get
            Set(ByVal value As BusinessLayer)
                _BusinessObject = value
                Bind()
            End Set
        End Property

        Private ReadOnly Property IsBound As Boolean
            Get
                Return _BusinessObject IsNot Nothing AndAlso _BindingField <> "" AndAlso _BusinessObject.CurrentRow IsNot Nothing AndAlso _BusinessObject.CanAccessField(_BindingField)
            End Get
        End Property

        Private Sub Bind()
            Dim length As Integer
            If _BusinessObject IsNot Nothing AndAlso _BusinessObject.FieldLengths.TryGetValue(_BindingField, length) Then MaxLength = length
            RefreshValue(Me, EventArgs.Empty)
        End Sub

        Private Sub RefreshValue(ByVal sender As Object, ByVal e As EventArgs) Handles _BusinessObject.StateChanged
            _Refreshing = True
            Text = If(IsBound, CStr(TypeDescriptor.GetProperties(_BusinessObject)(_BindingField).GetValue(_BusinessObject)), "")
            _Refreshing = False
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Not _Refreshing AndAlso BindingEditable AndAlso IsBound AndAlso _BusinessObject.EditingState <> BusinessEditingState.Idle Then
                TypeDescriptor.GetProperties(_BusinessObject)(_BindingField).SetValue(_BusinessObject, Text)
            End If
        End Sub

        Friend Sub ManageReadOnlyState(ByVal Editing As Boolean)
            [ReadOnly] = Not (Editing AndAlso BindingEditable AndAlso IsBound)
        End Sub

    End Class

    Public Class Label
        Inherits System.Windows.Forms.Label
        Public Property IgnoreManageReadOnlyState As Boolean
        Public Property ParentContainer As ContainerControl
    End Class

    Public Class ThemedGroupBox
        Inherits GroupBox
        Public Property ParentContainer As ContainerControl
        Public Property Title As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A band across the top of the form, drawn as a gradient with its Title.
    ''' </summary>
    Public Class GradientFormHeader
        Inherits Control

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property ParentContainer As ContainerControl
        Public Property PropertyToLocalize As String
        Public Property Title As String = ""

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Using brush As New Drawing2D.LinearGradientBrush(ClientRectangle, Color.SteelBlue, Color.White, Drawing2D.LinearGradientMode.Horizontal)
                e.Graphics.FillRectangle(brush, ClientRectangle)
            End Using
            Using titleFont As New Font(Font.FontFamily, 14, FontStyle.Bold)
                e.Graphics.DrawString(Title, titleFont, Brushes.White, 12, 16)
            End Using
        End Sub

    End Class

    Public Class DefaultApplicationTheme
        Inherits Component
        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub
        Public Property SynchronizingObject As ISynchronizeInvoke
        Public Property Theme As ApplicationThemeName
    End Class

    Public Class BrowseColumnItem
        Public Property ColumnHeaderText As String = ""
        Public Property ColumnHeaderWidth As Integer = 100
        Public Property ColumnTextAlignment As HorizontalAlignment
        Public Property DefaultSort As SortOrder
        Public Property FormatString As String = ""
        Public Property PopulationType As ListViewColumnPopulationType
        Public Property RegExPattern As String = ""
        Public Property RegExReplacementValue As String = ""
    End Class

    Public Class BrowseResultsPopulationSettings
        Public ReadOnly Property BrowseColumns As New List(Of BrowseColumnItem)
        Public ReadOnly Property DisplayFieldNames As New List(Of String)
    End Class

    Public Class BrowseDialogLayoutSettings
        Public Property AllowFormResize As Boolean
        Public Property BottomPanelContents As BrowseDialogLayoutType
        Public Property FormSize As New Size(650, 500)
        Public Property LeftSplitterDistance As Integer
        Public Property ShowBottomPanel As Boolean
        Public Property ShowSidePanel As Boolean
        Public Property SidePanelContents As BrowseDialogLayoutType
        Public Property SideSplitterDistance As Integer
        Public Property TopPanelContents As BrowseDialogLayoutType
    End Class

    Public Class SearchFieldItem
        Public Property AllowAdvanced As Boolean
        Public Property DefaultSearchStyle As BrowseDialogAllSearchTypes
        Public Property EnumType As String = ""
        Public Property FieldLabelText As String = ""
        Public Property FieldMask As String = ""
        Public Property FieldName As String = ""
        Public Property InitialValue As String = ""
        Public Property PopulationDataSourceSettings As Object
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>
    ''' A search window over the rows of BusinessObjectType; the chosen results go into
    ''' BusinessObjectToPopulate.
    ''' </summary>
    Public Class BrowseDialog
        Inherits Component

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Public Property BrowseResultsLayout As New BrowseResultsPopulationSettings
        Public Property BusinessObjectToPopulate As BusinessLayer
        Public Property BusinessObjectType As String = ""
        Public Property FormLayout As New BrowseDialogLayoutSettings
        Public ReadOnly Property SearchFields As New List(Of SearchFieldItem)

        Public Function ShowDialog() As DialogResult
            Using f As New Form With {.Name = "BrowseWindow", .Text = "Browse", .Size = FormLayout.FormSize, .StartPosition = FormStartPosition.CenterParent,
                                      .FormBorderStyle = If(FormLayout.AllowFormResize, FormBorderStyle.Sizable, FormBorderStyle.FixedDialog)}
                Dim fields As New TableLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .ColumnCount = 2}
                Dim boxes As New List(Of System.Windows.Forms.TextBox)
                For Each item As SearchFieldItem In SearchFields.Where(Function(s) s.Visible)
                    fields.Controls.Add(New System.Windows.Forms.Label With {.Text = item.FieldLabelText, .AutoSize = True, .Anchor = AnchorStyles.Left})
                    boxes.Add(New System.Windows.Forms.TextBox With {.Name = item.FieldName, .Text = item.InitialValue, .Width = 250})
                    fields.Controls.Add(boxes.Last())
                Next
                Dim list As New ListView With {.Name = "Results", .View = View.Details, .FullRowSelect = True, .HideSelection = False, .MultiSelect = False, .Dock = DockStyle.Fill}
                For Each col As BrowseColumnItem In BrowseResultsLayout.BrowseColumns
                    list.Columns.Add(col.ColumnHeaderText, col.ColumnHeaderWidth, col.ColumnTextAlignment)
                Next
                Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
                Dim searchButton As New Button With {.Name = "Search", .Text = "Search"}
                Dim cancel As New Button With {.Name = "Cancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel}
                buttons.Controls.AddRange(New Control() {cancel, New Button With {.Name = "OK", .Text = "OK", .DialogResult = DialogResult.OK}, searchButton})
                f.Controls.AddRange(New Control() {list, fields, buttons})
                f.AcceptButton = searchButton
                f.CancelButton = cancel
                AddHandler searchButton.Click, Sub() Search(list, boxes)
                AddHandler list.DoubleClick, Sub() If list.SelectedItems.Count > 0 Then f.DialogResult = DialogResult.OK
                Dim result As DialogResult = f.ShowDialog()
                If result = DialogResult.OK AndAlso list.SelectedItems.Count > 0 Then
                    Dim table As DataTable = CType(list.Tag, DataTable).Clone()
                    For Each listed As ListViewItem In list.Items
                        table.ImportRow(CType(listed.Tag, DataRow))
                    Next
                    BusinessObjectToPopulate.CopyDataFrom(table, list.SelectedIndices(0))
                End If
                Return result
            End Using
        End Function

        ''' <summary>
        ''' Queries a new object of BusinessObjectType with the boxes that hold text and lists the
        ''' rows as BrowseResultsLayout says, sorted by the first column that has a DefaultSort.
        ''' </summary>
        Private Sub Search(ByVal List As ListView, ByVal Boxes As List(Of System.Windows.Forms.TextBox))
            Dim objectType As Type = AppDomain.CurrentDomain.GetAssemblies().Select(Function(a) a.GetType(BusinessObjectType)).First(Function(t) t IsNot Nothing)
            Dim conditions As New List(Of String)
            Dim values As New List(Of Object)
            For Each box As System.Windows.Forms.TextBox In Boxes.Where(Function(b) b.Text <> "")
                conditions.Add("starts_with(lower(" & DataLayer.QuoteName(box.Name) & "), lower(@p" & values.Count & "))")
                values.Add(box.Text)
            Next
            Dim columns As List(Of BrowseColumnItem) = BrowseResultsLayout.BrowseColumns
            Dim items As List(Of ListViewItem)
            Using bo As BusinessLayer = CType(Activator.CreateInstance(objectType), BusinessLayer)
                bo.FillDataTable(String.Join(" AND ", conditions), values.ToArray())
                List.Tag = bo.CurrentDataTable
                items = bo.CurrentDataTable.Rows.Cast(Of DataRow)().Select(Function(row) New ListViewItem(columns.Select(Function(c) String.Format(c.FormatString, BrowseResultsLayout.DisplayFieldNames.Select(Function(n) row.Item(n)).ToArray())).ToArray()) With {.Tag = row}).ToList()
            End Using
            Dim sortBy As Integer = columns.FindIndex(Function(c) c.DefaultSort <> SortOrder.None)
            If sortBy >= 0 Then
                items.Sort(Function(a, b) String.Compare(a.SubItems(sortBy).Text, b.SubItems(sortBy).Text, StringComparison.CurrentCultureIgnoreCase))
                If columns(sortBy).DefaultSort = SortOrder.Descending Then items.Reverse()
            End If
            List.Items.Clear()
            List.Items.AddRange(items.ToArray())
            If items.Count > 0 Then items(0).Selected = True
        End Sub

    End Class

End Namespace
