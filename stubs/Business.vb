' Stand-in for the framework's business layer: rows in a DataTable, saved through the stored
' procedures of PostgreSQL (see Data.vb) with the row-version check.
Imports System.Runtime.Serialization
Imports Npgsql
Imports MicroFour.StrataFrame.Data
Imports MicroFour.StrataFrame.Security

Namespace Business

    Public Enum BusinessEditingState
        Idle
        Adding
        Editing
    End Enum

    Public Enum SaveUndoResult
        Success
        FailedValidation
        FailedConcurrency
    End Enum

    Public Class RequiredFieldsCollection
        Inherits System.Collections.ObjectModel.Collection(Of String)
    End Class

    Public Interface IBusinessParentRelationship
    End Interface

    Public Class BusinessLayerFieldEnumDictionary
        Inherits Dictionary(Of String, System.Enum)
        Public Sub New(ByVal Capacity As Integer)
            MyBase.New(Capacity)
        End Sub
    End Class

    Public Class PropertyDescriptorDictionary
        Inherits Dictionary(Of String, PropertyDescriptor)
        Public Sub New(ByVal Capacity As Integer)
            MyBase.New(Capacity)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Property)>
    Public Class BusinessFieldDisplayInEditorAttribute
        Inherits Attribute
    End Class

    Public Class CheckRulesEventArgs
        Inherits EventArgs
    End Class

    Public Class BrokenRule
        Public Sub New(ByVal FieldName As String, ByVal Message As String, ByVal MessageKey As String)
            Me.FieldName = FieldName
            Me.Message = Message
            Me.MessageKey = MessageKey
        End Sub
        Public ReadOnly Property FieldName As String
        Public ReadOnly Property Message As String
        Public ReadOnly Property MessageKey As String
    End Class

    Public MustInherit Class CheckFieldSecurityEventArgsBase
        Inherits EventArgs
        Protected Sub New(ByVal CustomField As String, ByVal PermissionKey As String, ByVal Permission As PermissionInfo)
            Me.CustomField = CustomField
            Me.PermissionKey = PermissionKey
            Me.Permission = Permission
        End Sub
        Public ReadOnly Property CustomField As String
        Public ReadOnly Property PermissionKey As String
        Public ReadOnly Property Permission As PermissionInfo
    End Class

    Public Class CheckFieldSecurityEventArgs(Of T)
        Inherits CheckFieldSecurityEventArgsBase
        Public Sub New(ByVal Field As System.Enum, ByVal CustomField As String, ByVal PermissionKey As String, ByVal Permission As PermissionInfo)
            MyBase.New(CustomField, PermissionKey, Permission)
            Me.Field = CType(CObj(Field), T)
        End Sub
        Public ReadOnly Property Field As T
    End Class

    ''' <summary>
    ''' A field's descriptor, through which bound controls read and write it.
    ''' </summary>
    Public MustInherit Class FieldPropertyDescriptor
        Inherits PropertyDescriptor
        Protected Sub New(ByVal FieldName As String)
            MyBase.New(FieldName, New Attribute() {})
        End Sub
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function
        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub
        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function
    End Class

    <Serializable()>
    Public MustInherit Class BusinessLayer
        Inherits Component
        Implements ISerializable

        Private _Table As DataTable
        Private _Index As Integer = -1
        Private _State As BusinessEditingState = BusinessEditingState.Idle
        Private ReadOnly _BrokenRules As New List(Of BrokenRule)

        Public Event CheckRulesOnCurrentRow(ByVal e As CheckRulesEventArgs)
        Public Event SetDefaultValues()
        ''' <summary>Raised when the rows, the position or the editing state change.</summary>
        Public Event StateChanged As EventHandler

        Public Sub New()
            _Table = NewTable()
            EvaluateDescriptors()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            _Table = CType(info.GetValue("Table", GetType(DataTable)), DataTable)
            _Index = info.GetInt32("Index")
            EvaluateDescriptors()
        End Sub

        Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue("Table", _Table)
            info.AddValue("Index", _Index)
        End Sub

        Private Function NewTable() As DataTable
            Dim table As New DataTable(TableName)
            table.Columns.AddRange(CreateTableSchema())
            Return table
        End Function

        ''' <summary>
        ''' The first evaluation puts the object's own descriptors in place of the reflected ones,
        ''' for every object of its type.
        ''' </summary>
        Private Sub EvaluateDescriptors()
            If Not AreCustomDescriptorsEvaluated Then TypeDescriptor.AddProvider(New FieldDescriptionProvider(Me.GetType(), PropertyDescriptors), Me.GetType())
        End Sub

        Private Class FieldDescriptionProvider
            Inherits TypeDescriptionProvider
            Private ReadOnly _Fields As PropertyDescriptorDictionary
            Public Sub New(ByVal ObjectType As Type, ByVal Fields As PropertyDescriptorDictionary)
                MyBase.New(TypeDescriptor.GetProvider(ObjectType))
                _Fields = Fields
            End Sub
            Public Overrides Function GetTypeDescriptor(ByVal objectType As Type, ByVal instance As Object) As ICustomTypeDescriptor
                Return New FieldTypeDescriptor(MyBase.GetTypeDescriptor(objectType, instance), _Fields)
            End Function
        End Class

        Private Class FieldTypeDescriptor
            Inherits CustomTypeDescriptor
            Private ReadOnly _Fields As PropertyDescriptorDictionary
            Public Sub New(ByVal Parent As ICustomTypeDescriptor, ByVal Fields As PropertyDescriptorDictionary)
                MyBase.New(Parent)
                _Fields = Fields
            End Sub
            Public Overrides Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection
                Return New PropertyDescriptorCollection(MyBase.GetProperties(attributes).Cast(Of PropertyDescriptor)().Select(Function(p) If(_Fields.ContainsKey(p.Name), _Fields(p.Name), p)).ToArray())
            End Function
            Public Overrides Function GetProperties() As PropertyDescriptorCollection
                Return GetProperties(Nothing)
            End Function
        End Class

#Region " Settings "

        Public Property InsertUsingStoredProcedure As Boolean
        Public Property UpdateUsingStoredProcedure As Boolean
        Public Property DeleteUsingStoredProcedure As Boolean
        Public Property RowVersionOrTimestampColumn As String = ""
        Public Property UpdateConcurrencyType As ConcurrencyTypeOptions
        Public Property ParentContainer As ContainerControl
        Public Property SynchronizingObject As ISynchronizeInvoke
        Public Overridable Property RequiredFields As New RequiredFieldsCollection
        Public Overridable Property ParentRelationship As IBusinessParentRelationship

#End Region

#Region " What the object says of its table "

        Protected MustOverride ReadOnly Property AllFieldNames As String
        Public MustOverride ReadOnly Property Database As String
        Public MustOverride ReadOnly Property PrimaryKeyFields As String()
        Public MustOverride ReadOnly Property TableName As String
        Public MustOverride ReadOnly Property TableSchema As String
        Protected MustOverride Function CreateTableSchema() As DataColumn()
        Public MustOverride ReadOnly Property AllFieldsList As List(Of String)
        Public MustOverride ReadOnly Property FieldDbTypes As Dictionary(Of String, DbType)
        Public MustOverride ReadOnly Property FieldEnums As BusinessLayerFieldEnumDictionary
        Public MustOverride ReadOnly Property FieldLengths As Dictionary(Of String, Integer)
        Public MustOverride ReadOnly Property FieldNativeDbTypes As Dictionary(Of String, Integer)
        Public MustOverride ReadOnly Property FieldPermissionKeys As Dictionary(Of String, String)
        Public MustOverride Function GetFieldEnumType() As Type
        Protected MustOverride Function CreateNewFieldSecurityEventArgs(ByVal Field As System.Enum, ByVal CustomField As String, ByVal PermissionKey As String, ByVal Perm As PermissionInfo) As CheckFieldSecurityEventArgsBase
        Protected MustOverride Sub OnCheckFieldSecurity(ByVal e As CheckFieldSecurityEventArgsBase)
        Protected MustOverride ReadOnly Property AreCustomDescriptorsEvaluated As Boolean
        Protected MustOverride ReadOnly Property PropertyDescriptors As PropertyDescriptorDictionary

#End Region

#Region " Rows and position "

        Public ReadOnly Property CurrentDataTable As DataTable
            Get
                Return _Table
            End Get
        End Property

        Public ReadOnly Property CurrentRowIndex As Integer
            Get
                Return _Index
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property CurrentRow As DataRow
            Get
                Return If(_Index >= 0 AndAlso _Index < _Table.Rows.Count, _Table.Rows(_Index), Nothing)
            End Get
        End Property

        Public ReadOnly Property EditingState As BusinessEditingState
            Get
                Return _State
            End Get
        End Property

        Public ReadOnly Property BrokenRules As List(Of BrokenRule)
            Get
                Return _BrokenRules
            End Get
        End Property

        Public Sub MoveFirst()
            MoveAbsolute(0)
        End Sub
        Public Sub MovePrevious()
            MoveAbsolute(Math.Max(_Index - 1, 0))
        End Sub
        Public Sub MoveNext()
            MoveAbsolute(Math.Min(_Index + 1, Count - 1))
        End Sub
        Public Sub MoveLast()
            MoveAbsolute(Count - 1)
        End Sub

        Private Sub MoveAbsolute(ByVal Index As Integer)
            _Index = If(Count = 0, -1, Math.Max(0, Math.Min(Index, Count - 1)))
            OnStateChanged()
        End Sub

        Protected Sub OnStateChanged()
            RaiseEvent StateChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Takes the rows of Table in their order, positioned on Index.
        ''' </summary>
        Public Sub CopyDataFrom(ByVal Table As DataTable, ByVal Index As Integer)
            _Table = NewTable()
            For Each row As DataRow In Table.Rows
                _Table.ImportRow(row)
            Next
            _Table.AcceptChanges()
            _State = BusinessEditingState.Idle
            MoveAbsolute(Index)
        End Sub

#End Region

#Region " New, edit, undo "

        Public Sub NewRow()
            Dim row As DataRow = _Table.NewRow()
            For Each col As DataColumn In _Table.Columns
                row(col) = EmptyValue(col.DataType)
            Next
            _Table.Rows.Add(row)
            _Index = _Table.Rows.Count - 1
            _State = BusinessEditingState.Adding
            RaiseEvent SetDefaultValues()
            OnStateChanged()
        End Sub

        Private Shared Function EmptyValue(ByVal ValueType As Type) As Object
            Return If(ValueType Is GetType(String), CObj(""), Activator.CreateInstance(ValueType))
        End Function

        Public Sub Edit()
            If CurrentRow Is Nothing Then Return
            _State = BusinessEditingState.Editing
            OnStateChanged()
        End Sub

        ''' <summary>
        ''' Discards the unsaved changes; unsaved new rows go away.
        ''' </summary>
        Public Sub Undo()
            _Table.RejectChanges()
            _State = BusinessEditingState.Idle
            MoveAbsolute(_Index)
        End Sub

#End Region

#Region " Rules "

        Protected Sub AddBrokenRule(ByVal Field As System.Enum, ByVal ErrorMessage As String)
            AddBrokenRule(Field.ToString(), ErrorMessage)
        End Sub
        Protected Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
            _BrokenRules.Add(New BrokenRule(FieldName, ErrorMessage, Nothing))
        End Sub
        ''' <summary>
        ''' The rule carries the key: there is no message table to look it up in.
        ''' </summary>
        Protected Sub AddBrokenRuleByKey(ByVal Field As System.Enum, ByVal ErrorMessageKey As String)
            AddBrokenRuleByKey(Field.ToString(), ErrorMessageKey)
        End Sub
        Protected Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
            _BrokenRules.Add(New BrokenRule(FieldName, ErrorMessageKey, ErrorMessageKey))
        End Sub

        ''' <summary>
        ''' Checks the rules on every added or changed row; True when none is broken.
        ''' </summary>
        Private Function CheckRules() As Boolean
            _BrokenRules.Clear()
            Dim current As Integer = _Index
            Dim first As Integer = -1
            For i As Integer = 0 To _Table.Rows.Count - 1
                If _Table.Rows(i).RowState = DataRowState.Unchanged Then Continue For
                Dim before As Integer = _BrokenRules.Count
                _Index = i
                For Each field As String In RequiredFields
                    Dim value As Object = CurrentRow(field)
                    If IsDBNull(value) OrElse value.Equals(EmptyValue(value.GetType())) Then
                        AddBrokenRule(field, "This field is required.")
                    End If
                Next
                RaiseEvent CheckRulesOnCurrentRow(New CheckRulesEventArgs())
                If first < 0 AndAlso _BrokenRules.Count > before Then first = i
            Next
            _Index = If(first >= 0, first, current)
            Return first < 0
        End Function

#End Region

#Region " Field security "

        ''' <summary>
        ''' False when a handler of CheckFieldSecurity denies the field's permission key.
        ''' </summary>
        Public Function CanAccessField(ByVal FieldName As String) As Boolean
            Dim key As String = Nothing
            If Not FieldPermissionKeys.TryGetValue(FieldName, key) Then Return True
            Dim perm As New PermissionInfo()
            Dim field As System.Enum = Nothing
            If FieldEnums.TryGetValue(FieldName, field) Then
                OnCheckFieldSecurity(CreateNewFieldSecurityEventArgs(field, "", key, perm))
            Else
                OnCheckFieldSecurity(CreateNewFieldSecurityEventArgs(FieldEnums("CUSTOM_FIELD"), FieldName, key, perm))
            End If
            Return perm.Action <> PermissionAction.Deny
        End Function

#End Region

#Region " Talking to the server "

        Private Function QualifiedName(Optional ByVal Suffix As String = "") As String
            Return DataLayer.QuoteName(TableSchema) & "." & DataLayer.QuoteName(TableName & Suffix)
        End Function

        Private Function NewCommand(ByVal Conn As NpgsqlConnection, ByVal Sql As String, ByVal Fields As List(Of String), ByVal Values As IEnumerable(Of Object)) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(Sql, Conn)
            Dim i As Integer = 0
            For Each value As Object In Values
                Dim p As New NpgsqlParameter("p" & i, If(value, DBNull.Value))
                If Fields IsNot Nothing Then p.DbType = FieldDbTypes(Fields(i))
                cmd.Parameters.Add(p)
                i += 1
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Fills the object with the rows that Condition picks; its values are passed as @p0, @p1, ...
        ''' An empty condition picks every row.
        ''' </summary>
        Public Sub FillDataTable(ByVal Condition As String, ByVal ParamArray Values() As Object)
            Dim sql As String = "SELECT " & String.Join(",", AllFieldNames.Split(","c).Select(AddressOf DataLayer.QuoteName)) & " FROM " & QualifiedName
            If Not String.IsNullOrEmpty(Condition) Then sql &= " WHERE " & Condition
            Dim table As DataTable = NewTable()
            Using conn As NpgsqlConnection = DataLayer.OpenConnection(Database)
                table.Load(NewCommand(conn, sql, Nothing, Values).ExecuteReader())
            End Using
            CopyDataFrom(table, 0)
        End Sub

        Private Function CallProcedure(ByVal Conn As NpgsqlConnection, ByVal Suffix As String, ByVal Fields As List(Of String), ByVal Row As DataRow) As DataTable
            Dim names As String = String.Join(", ", Enumerable.Range(0, Fields.Count).Select(Function(i) "@p" & i))
            Dim result As New DataTable()
            result.Load(NewCommand(Conn, "SELECT * FROM " & QualifiedName(Suffix) & "(" & names & ")", Fields, Fields.Select(Function(f) Row(f))).ExecuteReader())
            Return result
        End Function

        ''' <summary>
        ''' Checks the rules, then saves the new rows through the insert procedure and the changed
        ''' ones through the update procedure, with the version that was read. When a row was changed
        ''' meanwhile nothing is saved and the rows stay as they are.
        ''' </summary>
        Public Function Save() As SaveUndoResult
            If Not CheckRules() Then
                OnStateChanged()
                Return SaveUndoResult.FailedValidation
            End If
            ' Unlike StrataFrame, where InsertUsingStoredProcedure or UpdateUsingStoredProcedure
            ' set to False makes the business layer build the INSERT or UPDATE statement itself,
            ' this stub saves nothing unless both flags are True and throws instead; this happens
            ' only after the rules have passed.
            If Not (InsertUsingStoredProcedure AndAlso UpdateUsingStoredProcedure) Then Throw New NotSupportedException("This stand-in saves through stored procedures only.")
            Dim version As String = RowVersionOrTimestampColumn
            Dim data As List(Of String) = AllFieldsList.Where(Function(f) Not PrimaryKeyFields.Contains(f) AndAlso f <> version).ToList()
            Dim results As New List(Of KeyValuePair(Of DataRow, DataTable))
            Using conn As NpgsqlConnection = DataLayer.OpenConnection(Database)
                Using tran As NpgsqlTransaction = conn.BeginTransaction()
                    For Each row As DataRow In _Table.Rows
                        If row.RowState = DataRowState.Added Then
                            results.Add(New KeyValuePair(Of DataRow, DataTable)(row, CallProcedure(conn, "_Insert", data, row)))
                        ElseIf row.RowState = DataRowState.Modified Then
                            Dim fields As New List(Of String)(PrimaryKeyFields.Concat(data))
                            If UpdateConcurrencyType = ConcurrencyTypeOptions.OptimisticRowVersion Then fields.Add(version)
                            Dim result As DataTable = CallProcedure(conn, "_Update", fields, row)
                            If result.Rows.Count = 0 Then
                                tran.Rollback()
                                OnStateChanged()
                                Return SaveUndoResult.FailedConcurrency
                            End If
                            results.Add(New KeyValuePair(Of DataRow, DataTable)(row, result))
                        End If
                    Next
                    tran.Commit()
                End Using
            End Using
            ' The insert procedure returns the key and the version, the update procedure the version.
            For Each saved As KeyValuePair(Of DataRow, DataTable) In results
                Dim returned As DataRow = saved.Value.Rows(0)
                Dim targets As List(Of String) = If(saved.Key.RowState = DataRowState.Added, PrimaryKeyFields.ToList(), New List(Of String))
                If version <> "" Then targets.Add(version)
                For i As Integer = 0 To targets.Count - 1
                    saved.Key(targets(i)) = returned(i)
                Next
            Next
            _Table.AcceptChanges()
            _State = BusinessEditingState.Idle
            OnStateChanged()
            Return SaveUndoResult.Success
        End Function

        ''' <summary>
        ''' Deletes the current row through the delete procedure.
        ''' </summary>
        Public Sub DeleteCurrentRow()
            Dim row As DataRow = CurrentRow
            If row Is Nothing Then Return
            If row.RowState <> DataRowState.Added Then
                ' In the same way, DeleteUsingStoredProcedure set to False throws here, where
                ' StrataFrame would build the DELETE statement itself. Rows that were added but
                ' never saved skip this check and are only removed from the table.
                If Not DeleteUsingStoredProcedure Then Throw New NotSupportedException("This stand-in deletes through stored procedures only.")
                Using conn As NpgsqlConnection = DataLayer.OpenConnection(Database)
                    CallProcedure(conn, "_Delete", PrimaryKeyFields.ToList(), row)
                End Using
            End If
            _Table.Rows.Remove(row)
            _State = BusinessEditingState.Idle
            MoveAbsolute(_Index)
        End Sub

#End Region

    End Class

End Namespace
