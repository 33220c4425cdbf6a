' Describes one four-column database table to the base business layer and exposes the current
' row's columns as typed properties. The base reads the shared metadata members here (field list,
' key, database types, lengths, schema) and the nested property descriptors used for binding.
' InitializeComponent tells the base to insert, update and delete through stored procedures, with
' row-version concurrency on mt_Version. Every constructor runs InitializeComponent and then
' AddHandlers, so these settings are in place before the rule-check and default-value handlers are
' attached.
Imports System
Imports System.ComponentModel
Imports MicroFour.StrataFrame.Business
Imports MicroFour.StrataFrame.UI.Windows.Forms

''' <summary>
''' Marked Serializable; the protected serialization constructor reruns InitializeComponent and
''' AddHandlers after the base has restored its state.
''' </summary>
<Serializable()> Public Class MySprocTableBO
    Inherits BusinessLayer


#Region "Custom Component Methods and Properties"


#End Region

#Region " Windows Form Designer generated code "

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Contained components are disposed only when disposing is True; when it is False, only
        ' the base cleanup below runs.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in every case, after the container, so base cleanup happens even when components is
        ' Nothing.
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub InitializeComponent()
        '
        'MySprocTableBO
        '
        Me.DeleteUsingStoredProcedure = True
        Me.InsertUsingStoredProcedure = True
        Me.RowVersionOrTimestampColumn = "mt_Version"
        Me.UpdateConcurrencyType = MicroFour.StrataFrame.Data.ConcurrencyTypeOptions.OptimisticRowVersion
        Me.UpdateUsingStoredProcedure = True

    End Sub

#End Region

#Region " Public Constructors "

    ''Used for Serialization
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        ' The base restores the serialized state first, and then the designer settings and
        ' handlers are applied in the same order as in the other constructors.
        MyBase.New(info, context)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        AddHandlers()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' AddHandlers is called once per constructor; a second call would attach each handler
        ' again, and each rule check would then run twice per event.
        AddHandlers()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Container must not be Nothing, because Add is called on it directly; adding this object
        ' ties its disposal to the container's.
        MyBase.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        AddHandlers()
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Hidden from the property grid and from designer serialization, so required fields are not
    ''' written into designer code; both accessors pass straight through to the base.
    ''' </summary>
    <Browsable(False)> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property RequiredFields() As RequiredFieldsCollection
        Get
            Return MyBase.RequiredFields
        End Get
        Set(ByVal Value As RequiredFieldsCollection)
            MyBase.RequiredFields = Value
        End Set
    End Property

    ''' <summary>
    ''' Hidden in the same way as RequiredFields; the parent relationship is stored and read only by
    ''' the base.
    ''' </summary>
    <Browsable(False)> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property ParentRelationship() As IBusinessParentRelationship
        Get
            Return MyBase.ParentRelationship
        End Get
        Set(ByVal Value As IBusinessParentRelationship)
            MyBase.ParentRelationship = Value
        End Set
    End Property

#End Region

#Region " MyBase Overridden Public Properties "

    ''' <summary>
    ''' Bracketed, comma-separated names of the same four columns, in the same order as
    ''' CreateTableSchema, AllFieldsList and the field enum; a column change has to be made in all
    ''' of these lists to keep them in step.
    ''' </summary>
    Protected Overrides ReadOnly Property AllFieldNames() As String
        Get
            Return "[mt_pk],[mt_FirstName],[mt_LastName],[mt_Version]"
        End Get
    End Property

    Public Overrides ReadOnly Property Database() As String
        Get
            ' Fixed name returned for every instance; together with TableSchema and TableName it
            ' identifies dbo.MySprocTable.
            Return "CylenorTest"
        End Get
    End Property

    Public Overrides ReadOnly Property PrimaryKeyFields() As String()
        Get
            Return _PrimaryKeyFields
        End Get
    End Property
    ''' <summary>
    ''' One shared array is handed to every caller, so writing into it would change the key for all
    ''' instances; the key is the single column mt_pk.
    ''' </summary>
    Private Shared _PrimaryKeyFields() As String = {"mt_pk"}

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return "MySprocTable"
        End Get
    End Property

    Public Overrides ReadOnly Property TableSchema() As String
        Get
            Return "dbo"
        End Get
    End Property

#End Region

#Region " MyBase Protected Overridden Methods "

    Protected Overrides Function CreateTableSchema() As System.Data.DataColumn()

        ' Cols(3) declares an upper bound, not a length, so the array holds four columns at
        ' indexes 0 to 3, one for each table column.
        Dim Cols(3) As System.Data.DataColumn
        ' The two integer columns are typed Int32 and the two name columns are typed String,
        ' matching the Int32 and AnsiString entries in FieldDbTypes.
        Cols(0) = New System.Data.DataColumn("mt_pk", GetType(Int32))
        Cols(1) = New System.Data.DataColumn("mt_FirstName", GetType(String))
        Cols(2) = New System.Data.DataColumn("mt_LastName", GetType(String))
        Cols(3) = New System.Data.DataColumn("mt_Version", GetType(Int32))

        Return Cols

    End Function

#End Region

#Region " AddBrokenRule "

    ''' <summary>
    ''' This overload lets rule code name a field by its enum member, so a misspelt field fails at
    ''' compile time rather than at run time.
    ''' </summary>
    Protected Sub AddBrokenRule(ByVal Field As MySprocTableBOFieldNames, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(Field, ErrorMessage)
    End Sub
    ''' <summary>
    ''' The string overload covers names that have no enum member.
    ''' </summary>
    Protected Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(FieldName, ErrorMessage)
    End Sub

#End Region

#Region " AddBrokenRuleByKey "

    ''' <summary>
    ''' These overloads pass a message key in place of message text and leave the lookup to the
    ''' base.
    ''' </summary>
    Protected Sub AddBrokenRuleByKey(ByVal Field As MySprocTableBOFieldNames, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
    End Sub
    Protected Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
    End Sub

#End Region


#Region " Overridden Public Properties "

    Public Overrides ReadOnly Property AllFieldsList() As System.Collections.Generic.List(Of String)
        Get
            Return _AllFieldsList
        End Get
    End Property
    ''' <summary>
    ''' Shared list of the four column names, created with capacity 4.
    ''' </summary>
    Private Shared _AllFieldsList As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)(4) From {"mt_pk", "mt_FirstName", "mt_LastName", "mt_Version"}

    Public Overrides ReadOnly Property FieldDbTypes() As System.Collections.Generic.Dictionary(Of String, System.Data.DbType)
        Get
            Return _FieldDbTypes
        End Get
    End Property
    ''' <summary>
    ''' Both name columns are AnsiString, which is non-Unicode text; this matches the VarChar
    ''' entries in FieldNativeDbTypes.
    ''' </summary>
    Private Shared _FieldDbTypes As System.Collections.Generic.Dictionary(Of String, System.Data.DbType) = New System.Collections.Generic.Dictionary(Of String, System.Data.DbType)(4) From {{"mt_pk", System.Data.DbType.Int32}, {"mt_FirstName", System.Data.DbType.AnsiString}, {"mt_LastName", System.Data.DbType.AnsiString}, {"mt_Version", System.Data.DbType.Int32}}

    Public Overrides ReadOnly Property FieldEnums() As BusinessLayerFieldEnumDictionary
        Get
            Return _FieldEnums
        End Get
    End Property
    ''' <summary>
    ''' Holds five entries, one more than there are columns, because CUSTOM_FIELD is included; that
    ''' is why its capacity is 5 while the column-only dictionaries use 4.
    ''' </summary>
    Private Shared _FieldEnums As BusinessLayerFieldEnumDictionary = New BusinessLayerFieldEnumDictionary(5) From {{"mt_pk", MySprocTableBOFieldNames.mt_pk}, {"mt_FirstName", MySprocTableBOFieldNames.mt_FirstName}, {"mt_LastName", MySprocTableBOFieldNames.mt_LastName}, {"mt_Version", MySprocTableBOFieldNames.mt_Version}, {"CUSTOM_FIELD", MySprocTableBOFieldNames.CUSTOM_FIELD}}

    Public Overrides ReadOnly Property FieldLengths() As System.Collections.Generic.Dictionary(Of String, Integer)
        Get
            Return _FieldLengths
        End Get
    End Property
    ''' <summary>
    ''' Each Int32 column gets 4, its size in bytes; 25 and 35 are the text lengths of the
    ''' first-name and last-name columns.
    ''' </summary>
    Private Shared _FieldLengths As System.Collections.Generic.Dictionary(Of String, Integer) = New System.Collections.Generic.Dictionary(Of String, Integer)(4) From {{"mt_pk", 4}, {"mt_FirstName", 25}, {"mt_LastName", 35}, {"mt_Version", 4}}

    Public Overrides ReadOnly Property FieldNativeDbTypes() As System.Collections.Generic.Dictionary(Of String, Integer)
        Get
            Return _FieldNativeDbTypes
        End Get
    End Property
    ''' <summary>
    ''' SqlDbType members widen implicitly to Integer, so each value stored is the numeric SqlDbType
    ''' code, for example SqlDbType.Int for mt_pk.
    ''' </summary>
    Private Shared _FieldNativeDbTypes As System.Collections.Generic.Dictionary(Of String, Integer) = New System.Collections.Generic.Dictionary(Of String, Integer)(4) From {{"mt_pk", System.Data.SqlDbType.Int}, {"mt_FirstName", System.Data.SqlDbType.VarChar}, {"mt_LastName", System.Data.SqlDbType.VarChar}, {"mt_Version", System.Data.SqlDbType.Int}}

    Public Overrides ReadOnly Property FieldPermissionKeys() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            Return _FieldPermissionKeys
        End Get
    End Property
    ''' <summary>
    ''' Created empty, so no field has a permission key and every lookup in it misses.
    ''' </summary>
    Private Shared _FieldPermissionKeys As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)(4)

#End Region

#Region " Custom Table Fields "

#Region " Start Field mt_pk "

    <BusinessFieldDisplayInEditor(), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Primary Key")> _
    Public Property mt_pk() As Int32
        Get
            ' Reads from whichever row is current, so the result follows the object as it moves
            ' between rows; CType needs an integer value in the column.
            Return CType(Me.CurrentRow("mt_pk"), Int32)
        End Get
        Set(ByVal Value As Int32)
            ' Writes only into the current row held in memory.
            Me.CurrentRow("mt_pk") = Value
        End Set
    End Property

#End Region
#Region " Start Field mt_FirstName "

    <BusinessFieldDisplayInEditor(), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("First Name")> _
     Public Property mt_FirstName() As String
        Get
            ' Reads the current row the same way as mt_pk, converting the boxed value to String.
            Return CType(Me.CurrentRow("mt_FirstName"), String)
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("mt_FirstName") = Value
        End Set
    End Property

#End Region
#Region " Start Field mt_LastName "

    <BusinessFieldDisplayInEditor(), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Last Name")> _
    Public Property mt_LastName() As String
        Get
            ' Same per-row read as mt_FirstName; the stored length is listed as 35 in
            ' FieldLengths.
            Return CType(Me.CurrentRow("mt_LastName"), String)
        End Get
        Set(ByVal Value As String)
            Me.CurrentRow("mt_LastName") = Value
        End Set
    End Property

#End Region
#Region " Start Field mt_Version "

    <BusinessFieldDisplayInEditor(), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Row Version")> _
    Public Property mt_Version() As Int32
        Get
            ' mt_Version is the RowVersionOrTimestampColumn named in InitializeComponent, so its
            ' value is the row version used by the optimistic update concurrency.
            Return CType(Me.CurrentRow("mt_Version"), Int32)
        End Get
        Set(ByVal Value As Int32)
            Me.CurrentRow("mt_Version") = Value
        End Set
    End Property

#End Region

#End Region

#Region " IBusinessLayerEnum Implementation "

    ''' <summary>
    ''' Declaration order gives mt_pk the value 0 up to CUSTOM_FIELD with 4; FieldEnums maps each
    ''' name string to one of these members.
    ''' </summary>
    Public Enum MySprocTableBOFieldNames
        mt_pk
        mt_FirstName
        mt_LastName
        mt_Version
        CUSTOM_FIELD
    End Enum

    Public Overrides Function GetFieldEnumType() As Type
        ' Returns the enum that the field members and the field-security event arguments of this
        ' class are typed with.
        Return GetType(MySprocTableBOFieldNames)
    End Function

#End Region

#Region " CheckFieldSecurity Methods and Events "

    Protected Overrides Function CreateNewFieldSecurityEventArgs(ByVal Field As System.Enum, ByVal CustomField As String, ByVal PermissionKey As String, ByVal Perm As MicroFour.StrataFrame.Security.PermissionInfo) As MicroFour.StrataFrame.Business.CheckFieldSecurityEventArgsBase

        ' Builds the arguments generic over this class's field enum, which is the exact type that
        ' OnCheckFieldSecurity casts back to.
        Return New MicroFour.StrataFrame.Business.CheckFieldSecurityEventArgs(Of MySprocTableBOFieldNames)(Field, CustomField, PermissionKey, Perm)

    End Function

    Public Delegate Sub CheckFieldSecurityEventHandler(ByVal sender As Object, ByVal e As MicroFour.StrataFrame.Business.CheckFieldSecurityEventArgs(Of MySprocTableBOFieldNames))
    Public Event CheckFieldSecurity As CheckFieldSecurityEventHandler
    Protected Overrides Sub OnCheckFieldSecurity(ByVal e As MicroFour.StrataFrame.Business.CheckFieldSecurityEventArgsBase)

        ' The cast assumes e was made by CreateNewFieldSecurityEventArgs, and arguments of any
        ' other type would throw InvalidCastException; when there is no subscriber, RaiseEvent
        ' does nothing.
        RaiseEvent CheckFieldSecurity(Me, CType(e, MicroFour.StrataFrame.Business.CheckFieldSecurityEventArgs(Of MySprocTableBOFieldNames)))

    End Sub

#End Region

#Region " Property Descriptors "


#Region " PropertyDescriptor Object for String Property 'mt_pk' "
    ''' <summary>
    ''' Each descriptor routes reads and writes for one field through its typed property, so the
    ''' property's CurrentRow access and conversion also apply to binding.
    ''' </summary>
    Private Class Field_mt_pk_Descriptor
        Inherits FieldPropertyDescriptor

        Public Sub New()
            MyBase.New("mt_pk")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object

            ' component must be a MySprocTableBO, because any other object makes this CType throw.
            Return CType(component, MySprocTableBO).mt_pk

        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)

            ' Value goes through CType, so it must be convertible to Int32 before it reaches the
            ' property setter.
            CType(component, MySprocTableBO).mt_pk = CType(Value, Int32)

        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
            Get

                Return _PropertyType

            End Get
        End Property
        Private _PropertyType As System.Type = GetType(Int32)

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get

                ' Reads the outer class's private shared _ComponentType, which a nested class is
                ' allowed to reach.
                Return _ComponentType

            End Get
        End Property


    End Class

#End Region

#Region " PropertyDescriptor Object for String Property 'mt_FirstName' "
    Private Class Field_mt_FirstName_Descriptor
        Inherits FieldPropertyDescriptor

        Public Sub New()
            MyBase.New("mt_FirstName")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object

            Return CType(component, MySprocTableBO).mt_FirstName

        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)

            ' A Nothing Value converts to a Nothing String, which is then written to the current
            ' row.
            CType(component, MySprocTableBO).mt_FirstName = CType(Value, String)

        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
            Get

                Return _PropertyType

            End Get
        End Property
        Private _PropertyType As System.Type = GetType(String)

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get

                Return _ComponentType

            End Get
        End Property


    End Class

#End Region

#Region " PropertyDescriptor Object for String Property 'mt_LastName' "
    Private Class Field_mt_LastName_Descriptor
        Inherits FieldPropertyDescriptor

        Public Sub New()
            MyBase.New("mt_LastName")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object

            Return CType(component, MySprocTableBO).mt_LastName

        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)

            CType(component, MySprocTableBO).mt_LastName = CType(Value, String)

        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
            Get

                Return _PropertyType

            End Get
        End Property
        Private _PropertyType As System.Type = GetType(String)

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get

                Return _ComponentType

            End Get
        End Property


    End Class

#End Region

#Region " PropertyDescriptor Object for String Property 'mt_Version' "
    Private Class Field_mt_Version_Descriptor
        Inherits FieldPropertyDescriptor

        Public Sub New()
            MyBase.New("mt_Version")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object

            Return CType(component, MySprocTableBO).mt_Version

        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)

            ' Writing the version by hand changes the value that the concurrency check compares
            ' against.
            CType(component, MySprocTableBO).mt_Version = CType(Value, Int32)

        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
            Get

                Return _PropertyType

            End Get
        End Property
        Private _PropertyType As System.Type = GetType(Int32)

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get

                Return _ComponentType

            End Get
        End Property


    End Class

#End Region

    Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
        Get

            ' The flag is a single value shared by all instances, so only the very first read
            ' anywhere sees False.
            Dim RetVal As Boolean = _AreCustomDescriptorsEvaluated
            ' For example, the first read returns False and sets the flag; the second and every
            ' later read, on any instance, return True.
            _AreCustomDescriptorsEvaluated = True
            Return RetVal

        End Get
    End Property
    ''' <summary>
    ''' Starts as False, and nothing in this class resets it after the first read.
    ''' </summary>
    Private Shared _AreCustomDescriptorsEvaluated As Boolean = False

    Protected Overrides ReadOnly Property PropertyDescriptors() As PropertyDescriptorDictionary
        Get
            Return _PropertyDescriptors
        End Get
    End Property
    Private Shared _ComponentType As Type = GetType(MySprocTableBO)
    ''' <summary>
    ''' A single shared dictionary holds the four descriptors, created with capacity 9; each
    ''' descriptor is constructed once and is used by every instance.
    ''' </summary>
    Private Shared _PropertyDescriptors As New PropertyDescriptorDictionary(9) From {{"mt_pk", New Field_mt_pk_Descriptor}, {"mt_FirstName", New Field_mt_FirstName_Descriptor}, {"mt_LastName", New Field_mt_LastName_Descriptor}, {"mt_Version", New Field_mt_Version_Descriptor}}


#End Region

#Region " Events "

    Private Sub AddHandlers()
        ' Attached per instance; the handler below is empty, so no rule is checked until code is
        ' added to it.
        AddHandler CheckRulesOnCurrentRow, AddressOf MySprocTableBO_CheckRulesOnCurrentRow
        ' The SetDefaultValues handler is also empty, so new rows get no defaults from this class.
        AddHandler SetDefaultValues, AddressOf MySprocTableBO_SetDefaultValues
    End Sub

    ''' <summary>
    ''' Set Default Values
    ''' </summary>
    ''' <remarks>Set the default values for fields within this event.</remarks>
    Private Sub MySprocTableBO_SetDefaultValues()

    End Sub

    ''' <summary>
    ''' Check Rules
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>Enforce business rules within this event.  Use the associated "AddBrokenRule" methods to raise broken rules for fields.</remarks>
    Private Sub MySprocTableBO_CheckRulesOnCurrentRow(ByVal e As MicroFour.StrataFrame.Business.CheckRulesEventArgs)

    End Sub

#End Region

End Class
