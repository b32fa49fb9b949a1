' Gives each control a set of column settings at design time, then turns those settings into SQL
' and data bindings at run time. The per-control values live in hashtables keyed by the control.
' Command reads them: Select, View, New and Copy call BuildSelectQuery and DataBind, which build
' an aliased SELECT, fill a DataSet, generate INSERT, UPDATE and DELETE commands and bind each
' control through a BindingSource. Command_Save then fills empty values, runs the adapter update
' inside the layer's transaction and reads back the inserted key. A binding command must run
' before a save, because the save uses the adapter, the DataSet and the WHERE flag that the last
' bind left.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports ObdaBex.Database.Types

''' <summary>
''' Each ProvideProperty entry makes the designer show a tm property on every control that CanExtend
''' accepts. The designer reads and writes that property through the matching GettmX and SettmX pair
''' below.
''' </summary>
<ToolboxBitmap(GetType(TMComponentDesigner), "DataGear.ico"), Designer(GetType(ObdaBex.Database.TMComponentDesigner), GetType(IDesigner))> _
<ProvideProperty("tmColumnName", GetType(Control))> _
<ProvideProperty("tmUseInSelect", GetType(Control))> _
<ProvideProperty("tmUseInInsert", GetType(Control))> _
<ProvideProperty("tmUseInUpdate", GetType(Control))> _
<ProvideProperty("tmSelectExpression", GetType(Control))> _
<ProvideProperty("tmGroupBy", GetType(Control))> _
<ProvideProperty("tmHaving", GetType(Control))> _
<ProvideProperty("tmBindableProperty", GetType(Control))> _
<ProvideProperty("tmNullValue", GetType(Control))> _
<ProvideProperty("tmDefaultValue", GetType(Control))> _
<ProvideProperty("tmDataFormatting", GetType(Control))> _
<ProvideProperty("tmDataFormatString", GetType(Control))> _
<System.CLSCompliant(True)> _
Public Class TransactionManager
    Inherits System.ComponentModel.Component
    Implements IExtenderProvider

    ''' <summary>
    ''' Passed to Command. New, Copy, Select and View rebind the controls. Save writes the pending
    ''' changes. The first four are also remembered in FirstCommand, which later decides between
    ''' insert and update.
    ''' </summary>
    Public Enum CommandType
        Command_New = 0
        Command_Copy = 1
        Command_Select = 2
        Command_View = 3
        Command_Save = 4
    End Enum
    ''' <summary>
    ''' Kept per control by SettmDataFormatting, which stores only values other than None. An absent
    ''' entry reads back as None.
    ''' </summary>
    Public Enum DataFormatting
        None = 0
        DateTime = 1
        Numeric = 2
        [Boolean] = 3
        [Guid] = 4
    End Enum
    ''' <summary>
    ''' Kept per control by SettmUseInWhereOperator. A control with no entry reads back as
    ''' Where_Equal.
    ''' </summary>
    Public Enum WhereOperator
        Where_Equal = 0
        Where_Different = 1
        Where_Less = 2
        Where_Less_OR_Equal = 3
        Where_Greater = 4
        Where_Greater_OR_Equal = 5
        Where_IN = 6
        Where_Like = 7
        Where_LikeX = 8
        Where_XLikeX = 9
        Where_Not_IN = 10
        Where_Not_Like = 11
        Where_Not_LikeX = 12
        Where_Not_XLikeX = 13
    End Enum
    ''' <summary>
    ''' Result of GetBasicType, which maps a bound column's .NET type to one of these five groups
    ''' and falls back to Text.
    ''' </summary>
    Private Enum eBasicType
        Number = 0
        [Date] = 1
        Text = 2
        [Boolean] = 3
        [Guid] = 4
    End Enum

    ''' <summary>
    ''' Extender values, each keyed by the Control they belong to. A control that is missing from a
    ''' table means that setting has its default: False for the Boolean flags and an empty string
    ''' for the text values.
    ''' </summary>
    Private hColumnName As New Hashtable
    Private hUseInSelect As New Hashtable
    Private hUseInInsert As New Hashtable
    Private hUseInUpdate As New Hashtable
    Private hSelectExpression As New Hashtable
    Private hGroupBy As New Hashtable
    Private hHaving As New Hashtable
    Private hDataFormatting As New Hashtable
    Private hDataFormatString As New Hashtable
    Private hUseInWhereOperator As New Hashtable
    Private hBindableProperty As New Hashtable
    Private hNullValue As New Hashtable
    Private hDefaultValue As New Hashtable
    Private hDataView As New Hashtable
    ''' <summary>
    ''' Both are rebuilt by DataBind. hColumns maps each selected control to its column alias
    ''' sn_exprN in the filled table. hControls maps every control named in the select, insert or
    ''' update tables to its column name, or to an empty string when it has none.
    ''' </summary>
    Private hControls As Hashtable = Nothing
    Private hColumns As Hashtable = Nothing
    ''' <summary>
    ''' Declared WithEvents, so assigning a new adapter to _tmSQLAD, as DataBind does, moves the
    ''' RowUpdating handler onto that adapter.
    ''' </summary>
    Private WithEvents _tmDS As New DataSet
    Private WithEvents _tmBS As New BindingSource
    Private WithEvents _tmSQLAD As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Set on every Command call. DataBind reads it to choose between a key-based WHERE clause and
    ''' the empty WHERE 1=2 form.
    ''' </summary>
    Private _LastCommand As CommandType
    Private SelectionService As System.ComponentModel.Design.ISelectionService
    Private MenuCS As IMenuCommandService
    Private SelComponent As System.ComponentModel.IComponent = Nothing
    ''' <summary>
    ''' Holds the last New, Copy, Select or View command. Save and HasChanges read it to tell a new
    ''' record from a loaded one, and it stays unchanged across saves.
    ''' </summary>
    Private FirstCommand As CommandType = CommandType.Command_New
    ''' <summary>
    ''' Set to True by DataBind only when the generated UPDATE got a key-based WHERE clause. Save
    ''' refuses an update while it is False.
    ''' </summary>
    Private bWhereExist As Boolean = True

    ''' <summary>
    ''' Only the bind and save events are raised here. The bind events carry empty DataSetEventArgs,
    ''' while the save events carry the bound DataSet and read back its Cancel flag.
    ''' </summary>
    Public Event TM_Pre_Bind As TM_Pre_BindEventHandler
    Public Event TM_Post_Bind As TM_Post_BindEventHandler
    Public Event TM_Pre_Select As TM_Pre_SelectEventHandler
    Public Event TM_Post_Select As TM_Post_SelectEventHandler
    Public Event TM_Pre_Insert As TM_Pre_InsertEventHandler
    Public Event TM_Post_Insert As TM_Post_InsertEventHandler
    Public Event TM_Pre_Delete As TM_Pre_DeleteEventHandler
    Public Event TM_Post_Delete As TM_Post_DeleteEventHandler
    Public Event TM_Pre_Save As TM_Pre_SaveEventHandler
    Public Event TM_Post_Save As TM_Post_SaveEventHandler

    ''' <summary>
    ''' Must be set before Command runs, because CheckConnection reads its State without a null
    ''' check.
    ''' </summary>
    Dim _Common As DatabaseLayer = Nothing
    Dim _Query As String
    Dim _TableViewName As String
    Dim _PrimaryKeyFunction As PKDelegate
    ''' <summary>
    ''' Column name to value. Each entry becomes an extra INSERT column with a fixed parameter
    ''' value, and FillDefaultValues also copies it into empty cells of added rows.
    ''' </summary>
    Dim _DefaultValues As SortedList = Nothing
    ''' <summary>
    ''' Name of the key column. It is used for the WHERE clauses, the OUTPUT INSERTED column and the
    ''' update and delete key parameter.
    ''' </summary>
    Dim _PrimaryKey As String = "id"
    ''' <summary>
    ''' Key of the current record as text. An empty string means a new record has not yet been
    ''' saved, while Nothing means no key at all, so DataBind then builds no key WHERE clause.
    ''' </summary>
    Dim _PrimaryKeyValue As String
    Dim _PrimaryKeyType As DatabaseLayerDBType = DatabaseLayerDBType.VARCHAR

    ''' <summary>
    ''' Left by the last BuildSelectQuery and DataBind for DataQuery. _SelectPart holds plain column
    ''' names, not the sn_expr aliases.
    ''' </summary>
    Dim _SelectPart As String
    Dim _WherePart As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Adding the component to the container ties its disposal to that container's.
    ''' </summary>
    Public Sub New(ByVal container As IContainer)
        MyBase.New()
        If Not (container Is Nothing) Then container.Add(Me)
    End Sub

#Region "Extender Provider functions"

    ''' <summary>
    ''' Only Controls get the tm properties. Other components on the form are ignored.
    ''' </summary>
    Public Function CanExtend(extendee As Object) As Boolean Implements IExtenderProvider.CanExtend
        Return (TypeOf extendee Is Control)
    End Function

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("The data table column name.")> _
    Public Function GettmColumnName(ByVal c As Control) As String
        ' An absent entry reads back as an empty string. The other text getters below follow the
        ' same rule.
        If hColumnName(c) Is Nothing Then
            Return String.Empty
        End If
        Return hColumnName(c).ToString
    End Function
    <DefaultValue("")>
    Public Sub SettmColumnName(ByVal c As Control, ByVal Value As String)
        ' In Visual Basic, Nothing compares equal to "", so both remove the entry. The designer
        ' then sees the default and serialises nothing.
        If Value = "" Then
            hColumnName.Remove(c)
        Else
            hColumnName(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Description("If True, the column will be used in select query.")> _
    Public Function GettmUseInSelect(ByVal c As Control) As Boolean
        ' An unset control yields Nothing, which Visual Basic converts to False for the Boolean
        ' return.
        Return hUseInSelect(c)
    End Function
    Public Sub SettmUseInSelect(ByVal c As Control, ByVal Value As Boolean)
        ' Unlike the text setters, a False value is stored rather than removed, so the control
        ' stays a key of hUseInSelect. DataBind and CreateControlsList then still enumerate it.
        hUseInSelect(c) = Value
    End Sub


    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("The data table select expression. Overrides column name definition.")> _
    Public Function GettmSelectExpression(ByVal c As Control) As String
        If hSelectExpression(c) Is Nothing Then
            Return String.Empty
        End If
        Return hSelectExpression(c).ToString
    End Function
    <DefaultValue("")>
    Public Sub SettmSelectExpression(ByVal c As Control, ByVal Value As String)
        If Value = "" Then
            hSelectExpression.Remove(c)
        Else
            hSelectExpression(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("The data table group by expression.")> _
    Public Function GettmGroupBy(ByVal c As Control) As String
        If hGroupBy(c) Is Nothing Then
            Return String.Empty
        End If
        Return hGroupBy(c).ToString
    End Function
    <DefaultValue("")>
    Public Sub SettmGroupBy(ByVal c As Control, ByVal Value As String)
        If Value = "" Then
            hGroupBy.Remove(c)
        Else
            hGroupBy(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("The data table having expression.")> _
    Public Function GettmHaving(ByVal c As Control) As String
        If hHaving(c) Is Nothing Then
            Return String.Empty
        End If
        Return hHaving(c).ToString
    End Function
    <DefaultValue("")>
    Public Sub SettmHaving(ByVal c As Control, ByVal Value As String)
        If Value = "" Then
            hHaving.Remove(c)
        Else
            hHaving(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Description("If True, the column appears in an INSERT statement.")> _
    Public Function GettmUseInInsert(ByVal c As Control) As Boolean
        Return hUseInInsert(c)
    End Function
    Public Sub SettmUseInInsert(ByVal c As Control, ByVal Value As Boolean)
        hUseInInsert(c) = Value
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Description("If True, the column appears in the set-clause of an UPDATE statement.")> _
    Public Function GettmUseInUpdate(ByVal c As Control) As Boolean
        Return hUseInUpdate(c)
    End Function
    Public Sub SettmUseInUpdate(ByVal c As Control, ByVal Value As Boolean)
        hUseInUpdate(c) = Value
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.DefaultValue(DataFormatting.None), _
    System.ComponentModel.Description("Determines special formatting specifications - date/time or numeric.")> _
    Public Function GettmDataFormatting(ByVal c As Control) As DataFormatting
        ' The Hashtable holds a boxed enum, which is converted back on return.
        If hDataFormatting(c) Is Nothing Then
            Return DataFormatting.None
        End If
        Return hDataFormatting(c)
    End Function
    Public Sub SettmDataFormatting(ByVal c As Control, ByVal Value As DataFormatting)
        ' Only non-None values are kept, so the table lists just the controls with special
        ' formatting.
        If Value = DataFormatting.None Then
            hDataFormatting.Remove(c)
        Else
            hDataFormatting(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("Format pattern for data formatting.")> _
    Public Function GettmDataFormatString(ByVal c As Control) As String
        If hDataFormatString(c) Is Nothing Then
            Return String.Empty
        End If
        Return hDataFormatString(c).ToString
    End Function
    <DefaultValue("")>
    Public Sub SettmDataFormatString(ByVal c As Control, ByVal Value As String)
        If Value = "" Then
            hDataFormatString.Remove(c)
        Else
            hDataFormatString(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("Operator used to compare this column with its value.")> _
    Public Function GettmUseInWhereOperator(ByVal c As Control) As WhereOperator
        If hUseInWhereOperator(c) Is Nothing Then
            Return WhereOperator.Where_Equal
        End If
        Return hUseInWhereOperator(c)
    End Function
    Public Sub SettmUseInWhereOperator(ByVal c As Control, ByVal Value As WhereOperator)
        ' Value is an enum, so IsNothing is False for it and every value, Where_Equal included, is
        ' stored.
        If IsNothing(Value) Then
            hUseInWhereOperator.Remove(c)
        Else
            hUseInWhereOperator(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("Define the bindable property.")> _
    Public Function GettmBindableProperty(ByVal c As Control) As String
        If hBindableProperty(c) Is Nothing Then
            Return String.Empty
        End If
        Return CType(hBindableProperty(c), String)
    End Function
    <DefaultValue("")>
    Public Sub SettmBindableProperty(ByVal c As Control, ByVal Value As String)
        ' This setter and the two after it test IsNothing rather than "", so an empty string is
        ' stored. It still reads back as empty.
        If IsNothing(Value) Then
            hBindableProperty.Remove(c)
        Else
            hBindableProperty(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("Define the value for replacing null value.")> _
    Public Function GettmNullValue(ByVal c As Control) As String
        If hNullValue(c) Is Nothing Then
            Return String.Empty
        End If
        Return CType(hNullValue(c), String)
    End Function
    <DefaultValue("")>
    Public Sub SettmNullValue(ByVal c As Control, ByVal Value As String)
        If IsNothing(Value) Then
            hNullValue.Remove(c)
        Else
            hNullValue(c) = Value
        End If
    End Sub

    <System.ComponentModel.Category("Database"), _
    System.ComponentModel.Description("Define the initial value when add new occurs.")> _
    Public Function GettmDefaultValue(ByVal c As Control) As String
        If hDefaultValue(c) Is Nothing Then
            Return String.Empty
        End If
        Return CType(hDefaultValue(c), String)
    End Function
    <DefaultValue("")>
    Public Sub SettmDefaultValue(ByVal c As Control, ByVal Value As String)
        If IsNothing(Value) Then
            hDefaultValue.Remove(c)
        Else
            hDefaultValue(c) = Value
        End If
    End Sub

    ''' <summary>
    ''' Date is a value type, so IsNothing is False and the date is always stored. GettmDefaultValue
    ''' later turns it into a string with CType, and DataBind uses that string as the column
    ''' default.
    ''' </summary>
    Public Sub SettmDefaultValue(ByVal c As Control, ByVal Value As Date)
        If IsNothing(Value) Then
            hDefaultValue.Remove(c)
        Else
            hDefaultValue(c) = Value
        End If
    End Sub

    Public Overrides Property Site() As ISite
        Get
            Return MyBase.Site
        End Get
        Set(ByVal value As ISite)
            ' The old selection service is unhooked before the site changes, so re-siting the
            ' component does not attach the handlers twice.
            If SelectionService IsNot Nothing Then
                RemoveHandler SelectionService.SelectionChanged, AddressOf OnSelectionChanged
                RemoveHandler SelectionService.SelectionChanging, AddressOf OnSelectionChanging
            End If
            MyBase.Site = value
            If (MyBase.Site IsNot Nothing) Then
                ' Outside a designer the site, or this service, is Nothing, so no handlers are
                ' attached at run time.
                SelectionService = DirectCast(Site.GetService(GetType(ISelectionService)), ISelectionService)
                If (SelectionService IsNot Nothing) Then
                    AddHandler SelectionService.SelectionChanging, AddressOf OnSelectionChanging
                    AddHandler SelectionService.SelectionChanged, AddressOf OnSelectionChanged
                End If
            End If
        End Set
    End Property

    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' Remembers the primary selection so the designer verb knows which control to edit.
        SelComponent = GetSelectedComponent()
        MenuCS = CType(Site.GetService(GetType(IMenuCommandService)), IMenuCommandService)
        If MenuCS IsNot Nothing Then
            ' Each selection change adds a new verb to the menu service's Verbs collection. The
            ' verb opens the properties dialog for SelComponent.
            MenuCS.Verbs.Add(New DesignerVerb("Transaction Manager properties...", AddressOf OpenTransactionManagerProperty))
        End If
    End Sub

    Private Sub OnSelectionChanging(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    Private Function GetSelectedComponent() As IComponent
        ' Copies the selected components into a local array. The result comes only from
        ' PrimarySelection, and Nothing is returned when there is no service or no primary
        ' selection.
        Dim items(SelectionService.GetSelectedComponents.Count - 1) As Object

        SelectionService.GetSelectedComponents.CopyTo(items, 0)
        If SelectionService Is Nothing OrElse SelectionService.PrimarySelection Is Nothing Then
            Return Nothing
        Else
            Return CType(SelectionService.PrimarySelection, IComponent)
        End If
    End Function

    Private Sub OpenTransactionManagerProperty(ByVal source As Object, ByVal e As EventArgs)
        ' The selected component is cast to Control. The dialog receives this component together
        ' with that control.
        Dim _tmPropertyForm As New frmTransactionManagerProperty(Me, CType(SelComponent, Control))
        Dim ComponentChangeService As IComponentChangeService = DirectCast(GetService(GetType(IComponentChangeService)), IComponentChangeService)
        ' Announcing the change before the dialog and confirming it only on OK lets the designer
        ' record the edit and serialise the new extender values. A cancelled dialog reports no
        ' change.
        ComponentChangeService.OnComponentChanging(SelComponent, Nothing)
        If (_tmPropertyForm.ShowDialog() = DialogResult.OK) Then
            ComponentChangeService.OnComponentChanged(SelComponent, Nothing, Nothing, Nothing)
        End If
        _tmPropertyForm.Dispose()
    End Sub
#End Region

#Region "Properties"
    Public Property Common As DatabaseLayer
        Get
            Return _Common
        End Get
        Set(ByVal value As DatabaseLayer)
            _Common = value
            ' Creates an adapter from the layer. DataBind replaces it with its own SqlDataAdapter
            ' on the next bind.
            If Not _Common Is Nothing Then _tmSQLAD = CType(Common.CreateDataAdapter, SqlClient.SqlDataAdapter)
        End Set
    End Property
    <System.ComponentModel.Description("Define the query for fetching the data.")> _
    Public Property Query As String
        Get
            Return _Query
        End Get
        Set(ByVal value As String)
            _Query = value
        End Set
    End Property
    ''' <summary>
    ''' Built from the parts left by the last BuildSelectQuery and DataBind. _WherePart is set only
    ''' by View and Select binds with a key, and every bind clears it first.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DataQuery() As String
        Get
            ' For example, a select part of "a,b", table T and where part "id = 5" give " SELECT
            ' a,b  FROM T  WHERE id = 5 ".
            Dim str As New System.Text.StringBuilder
            str.Append(" SELECT ")
            str.Append(" " & _SelectPart & " ")
            str.Append(" FROM " & TableViewName & " ")
            If Not _WherePart = "" Then
                str.Append(" WHERE " & _WherePart & " ")
            End If
            Return str.ToString
        End Get
    End Property
    <System.ComponentModel.Description("Name of the table or view.")> _
    Public Property TableViewName As String
        Get
            Return _TableViewName
        End Get
        Set(ByVal value As String)
            _TableViewName = value
        End Set
    End Property
    Public Property PrimaryKeyFunction As PKDelegate
        Get
            Return _PrimaryKeyFunction
        End Get
        Set(ByVal value As PKDelegate)
            _PrimaryKeyFunction = value
        End Set
    End Property
    <System.ComponentModel.Bindable(False)> _
    Public Property DefaultValues As SortedList
        Get
            Return _DefaultValues
        End Get
        Set(ByVal value As SortedList)
            _DefaultValues = value
        End Set
    End Property
    Public Property PrimaryKey As String
        Get
            Return _PrimaryKey
        End Get
        Set(ByVal value As String)
            _PrimaryKey = value
        End Set
    End Property
    Public Property PrimaryKeyValue As String
        Get
            Return _PrimaryKeyValue
        End Get
        Set(ByVal value As String)
            _PrimaryKeyValue = value
        End Set
    End Property
    Public Property PrimaryKeyType As DatabaseLayerDBType
        Get
            Return _PrimaryKeyType
        End Get
        Set(ByVal value As DatabaseLayerDBType)
            _PrimaryKeyType = value
        End Set
    End Property
#End Region

#Region "Public functions"

    ''' <summary>
    ''' Returns -1 when the connection cannot be opened, when a save event is cancelled, or when an
    ''' update has no WHERE clause. Otherwise the function ends without a Return, so the caller gets
    ''' 0.
    ''' </summary>
    Public Function Command(ByVal tCommand As CommandType) As Integer
        Dim bHasPK As Boolean

        ' Opens the connection if it is not already open, and stops before any state changes when
        ' it still is not open.
        If Not CheckConnection() Then
            MsgBox("Connection is closed or non-existent!")
            Return -1
        End If

        ' Recorded before the Select Case, because DataBind reads _LastCommand to choose its WHERE
        ' clause.
        _LastCommand = tCommand
        Select Case tCommand
            Case CommandType.Command_New, CommandType.Command_Copy, CommandType.Command_Select, CommandType.Command_View

                ' Only the binding commands reset FirstCommand. A later save therefore still knows
                ' whether the record began as new or copied, or as loaded.
                FirstCommand = tCommand
                ' Fills _SelectPart for DataQuery. DataBind builds its own aliased column list
                ' separately.
                BuildSelectQuery()

                RaiseEvent TM_Pre_Bind(Me, New DataSetEventArgs())

                Call DataBind()
                If tCommand = CommandType.Command_New Then
                    ' Adds the one blank row for New after binding, so the controls show the
                    ' column defaults that DataBind set.
                    _tmBS.AddNew()
                End If

                RaiseEvent TM_Post_Bind(Me, New DataSetEventArgs())


            Case CommandType.Command_Save
                Dim sqlRows As Integer
                Dim DSEventArgs As New DataSetEventArgs(_tmDS)
                ' A handler can set Cancel to stop the save before any pending edits are
                ' committed.
                RaiseEvent TM_Pre_Save(Me, DSEventArgs)
                If DSEventArgs.Cancel Then
                    Return -1
                End If
                ' Commits the bound control's pending edit into the DataSet, so HasChanges and the
                ' row states reflect it.
                _tmBS.EndEdit()
                'The following call is valid only if there was a change in the dataset
                If _tmDS.HasChanges() = True Then
                    ' Fills empty cells of added rows from tmNullValue and DefaultValues before
                    ' they are written.
                    FillDefaultValues(FirstCommand)
                End If

                ' A SqlCommandBuilder attached to the adapter generates any insert, update or
                ' delete command the adapter lacks when Update runs.
                Dim oCmdBuilder As New SqlClient.SqlCommandBuilder(_tmSQLAD)

                If _tmSQLAD.UpdateCommand IsNot Nothing Then
                    ' The generated commands run on the layer's connection. Giving them its
                    ' transaction lets them run while that transaction is pending, and lets the
                    ' layer commit or roll back the save.
                    _tmSQLAD.UpdateCommand.Transaction = CType(Common.GetTransaction, SqlClient.SqlTransaction)
                End If
                If _tmSQLAD.InsertCommand IsNot Nothing Then
                    _tmSQLAD.InsertCommand.Transaction = CType(Common.GetTransaction, SqlClient.SqlTransaction)
                End If

                Dim bTrace As Boolean = Common.TraceEnabled
                ' When a key value is present, or the bind loaded rows, the save is an update.
                ' Without a WHERE clause the UPDATE would change every row of the table, so the
                ' save is refused here.
                If Not _PrimaryKeyValue = "" OrElse FirstCommand = CommandType.Command_Select OrElse FirstCommand = CommandType.Command_View Then
                    'update
                    If Not bWhereExist Then
                        MsgBox("WHERE Expression does not exist in query. Update is not allowed.")
                        Return -1
                    End If
                    ' The key is read now, so a row saved again after its insert is updated by the
                    ' key the insert returned.
                    _tmSQLAD.UpdateCommand.Parameters(Common.GetParameterPrefix & PrimaryKey).Value = _PrimaryKeyValue
                End If

                ' Writes each added, modified and deleted row with the matching adapter command.
                ' For example, a row added by New goes through the INSERT with its OUTPUT clause.
                sqlRows = _tmSQLAD.Update(_tmDS)

                If FirstCommand = CommandType.Command_New OrElse FirstCommand = CommandType.Command_Copy Then

                    Dim oTmp As Object
                    ' The INSERT script sets this output parameter from the @ids table. After a
                    ' single-row insert, it holds the new key.
                    oTmp = _tmSQLAD.InsertCommand.Parameters(Common.GetParameterPrefix & "param_out").Value
                    ' If no key came back, the key becomes an empty string. The record is then
                    ' still treated as unsaved by HasChanges.
                    If oTmp Is Nothing OrElse TypeOf oTmp Is DBNull Then
                        _PrimaryKeyValue = ""
                    Else
                        _PrimaryKeyValue = oTmp.ToString()
                    End If
                    ' Lets the database layer report the insert with the raw key, or the update
                    ' with the current key, for the table.
                    Common.RaiseOnExecuteSQLEvent(TableViewName, oTmp, SQLExecutionReason.INSERT)
                Else
                    Common.RaiseOnExecuteSQLEvent(TableViewName, _PrimaryKeyValue, SQLExecutionReason.UPDATE)
                End If
                Dim eventArgs As New DataSetEventArgs(_tmDS)
                RaiseEvent TM_Post_Save(Me, eventArgs)
                ' The rows are already written at this point, so Cancel here changes only the
                ' return value.
                If eventArgs.Cancel Then
                    Return -1
                End If
        End Select
    End Function

    ''' <summary>
    ''' Works only on rows in the Added state, and only on cells that are DBNull, for controls that
    ''' have an alias and the insert flag. tmNullValue is applied first, so a DefaultValues entry
    ''' fills a cell only when tmNullValue left it empty.
    ''' </summary>
    Private Sub FillDefaultValues(ByVal command As CommandType)
        If hNullValue.Count > 0 Then
            For Each row As DataRow In _tmDS.Tables(0).Rows
                If row.RowState = DataRowState.Added Then
                    For Each oCtl As Control In hColumns.Keys
                        ' hColumns gives the alias column in the filled table, and hUseInInsert
                        ' must hold True. A missing insert flag skips the control.
                        If hColumns(oCtl) IsNot Nothing AndAlso hUseInInsert(oCtl) IsNot Nothing AndAlso hUseInInsert(oCtl) Then
                            If TypeOf (row(hColumns(oCtl).ToString, DataRowVersion.Current)) Is DBNull Then
                                If hNullValue(oCtl) IsNot Nothing Then
                                    ' A control whose tmNullValue is blank leaves the cell null.
                                    ' For example, a tmNullValue of "0" turns an emptied numeric
                                    ' field into 0.
                                    If hNullValue(oCtl) <> "" Then
                                        row.BeginEdit()
                                        row(hColumns(oCtl).ToString) = hNullValue(oCtl).ToString
                                        row.EndEdit()
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End If

        If _DefaultValues IsNot Nothing AndAlso _DefaultValues.Count > 0 Then
            For Each row As DataRow In _tmDS.Tables(0).Rows
                If row.RowState = DataRowState.Added Then
                    For Each oCtl As Control In hColumns.Keys
                        If hColumns(oCtl) IsNot Nothing AndAlso hUseInInsert(oCtl) IsNot Nothing AndAlso hUseInInsert(oCtl) Then
                            If TypeOf (row(hColumns(oCtl).ToString, DataRowVersion.Current)) Is DBNull Then
                                ' DefaultValues is looked up by the control's column name, not by
                                ' its sn_expr alias. The value is written into the alias column.
                                If hColumnName(oCtl) IsNot Nothing AndAlso _DefaultValues(hColumnName(oCtl)) IsNot Nothing Then
                                    row.BeginEdit()
                                    row(hColumns(oCtl).ToString) = _DefaultValues(hColumnName(oCtl))
                                    row.EndEdit()
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Tries Open once when the state is not Open, then reports whether the connection ended up
    ''' open.
    ''' </summary>
    Private Function CheckConnection() As Boolean
        If _Common.State = ConnectionState.Open Then
            Return True
        End If
        _Common.Open()
        If _Common.State = ConnectionState.Open Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Joins, for every control flagged for select, its select expression or else its column name.
    ''' Each is prefixed with a comma, so ",a,b" loses its first character and becomes "a,b".
    ''' </summary>
    Private Sub BuildSelectQuery()
        _SelectPart = ""
        With hUseInSelect
            For Each oCtl As Control In .Keys
                If CType(.Item(oCtl), Boolean) = True Then
                    If Not hSelectExpression(oCtl) Is Nothing AndAlso Not hSelectExpression(oCtl).ToString = "" Then
                        _SelectPart &= "," & hSelectExpression(oCtl).ToString
                    Else
                        If Not hColumnName(oCtl) Is Nothing AndAlso Not hColumnName(oCtl).ToString = "" Then
                            _SelectPart &= "," & hColumnName(oCtl).ToString
                        End If
                    End If
                End If
            Next
        End With
        If Not _SelectPart = "" Then
            _SelectPart = Mid(_SelectPart, 2)
        End If
    End Sub

    ''' <summary>
    ''' Reads or writes only the first row of the bound table, by the control's alias. A DataBind
    ''' must have run first, since hColumns and the table come from it. With no rows, Get returns
    ''' Nothing and Set does nothing.
    ''' </summary>
    Public Function GetCurrentValue(ByVal c As Control) As Object
        Dim _dt As DataTable

        _dt = _tmDS.Tables(0)
        If Not _dt Is Nothing Then
            If _dt.Rows.Count > 0 Then
                Return _dt.Rows(0)(hColumns(c).ToString)
            End If
        End If
        Return Nothing
    End Function

    Public Sub SetCurrentValue(ByVal c As Control, ByVal value As Object)
        Dim _dt As DataTable

        _dt = _tmDS.Tables(0)
        If Not _dt Is Nothing Then
            If _dt.Rows.Count > 0 Then
                _dt.Rows(0)(hColumns(c).ToString) = value
            End If
        End If
    End Sub


    ''' <summary>
    ''' Compares keys case-insensitively by walking the list, so "NAME" finds an entry stored as
    ''' "Name".
    ''' </summary>
    Public Function GetDefaultValue(ByVal FieldName As String) As Object
        Dim i As Integer
        If _DefaultValues Is Nothing Then
            Return Nothing
        End If
        For i = 0 To _DefaultValues.Count - 1
            If UCase(_DefaultValues.GetKey(i).ToString) = UCase(FieldName) Then
                Return _DefaultValues.GetByIndex(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks the key up directly in the SortedList, so the match follows the list's comparer. A
    ''' lookup that throws, for instance with a Nothing key, returns Nothing rather than an empty
    ''' string.
    ''' </summary>
    Public Function GetDefaultValueStr(ByVal ColumnName As String) As String
        Try
            If _DefaultValues Is Nothing Then
                Return String.Empty
            End If
            If _DefaultValues(ColumnName) Is Nothing Then
                Return String.Empty
            End If
            Return _DefaultValues(ColumnName).ToString
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "Private functions"
    ''' <summary>
    ''' Rebuilds the whole data side of the form: it removes old bindings, selects with aliases,
    ''' fills the DataSet, sets column defaults, builds the INSERT, UPDATE and DELETE commands, and
    ''' binds the controls again. Nothing is done when no control has ever been given a select flag.
    ''' </summary>
    Private Sub DataBind()

        Call DataUnbind()

        If hUseInSelect.Count > 0 Then

            Dim sbCols As New System.Text.StringBuilder(), iCount As Integer = 0, sSelect As String = "", sInsert As String = "", sUpdate As String = "", sDelete As String = "", sQueryFields As String = ""
            Dim sInsertColumns As String = "", sInsertValues As String = "", sColParam As String = "", sWhereUpdate As String = "", sWhereDelete As String = ""
            Dim aPrimaryKey() As DataColumn = Nothing, aParameters() As DatabaseLayerParameter = Nothing, iIndex As Integer = -1

            ' Every bind starts with no WHERE clause, and bWhereExist is set again only if the
            ' UPDATE gets a key condition.
            bWhereExist = False
            _WherePart = ""
            _tmDS = New DataSet()
            _tmBS = New BindingSource()
            hColumns = New Hashtable
            ' CreateControlsList fills hControls from the current extender tables.
            CreateControlsList()

            'building the select part
            For Each sp As Control In hColumnName.Keys
                ' A control qualifies only when its select flag is True and its column name is not
                ' blank. A select expression alone is not enough here, unlike in BuildSelectQuery.
                If (Not hUseInSelect(sp) Is Nothing AndAlso CType(hUseInSelect(sp), Boolean) = True) AndAlso Not Trim(CType(hColumnName(sp), String)) = "" Then
                    If Not hSelectExpression(sp) Is Nothing AndAlso Not Trim(CType(hSelectExpression(sp), String)) = "" Then
                        sbCols.Append(hSelectExpression(sp))
                    Else
                        sbCols.Append(hColumnName(sp))
                    End If
                    iCount += 1
                    sColParam = "sn_expr" & iCount.ToString
                    ' Every qualifying column gets the alias sn_exprN, numbered in Hashtable
                    ' enumeration order. For example, column "name" and expression "UPPER(code)"
                    ' give "name AS sn_expr1,UPPER(code) AS sn_expr2," in some order, and hColumns
                    ' records each control's alias.
                    sbCols.Append(" AS " & sColParam & ",")
                    hColumns.Add(sp, sColParam)
                End If
            Next
            sSelect = sbCols.ToString
            ' Drops the trailing comma. At least one control must qualify, because with an empty
            ' list Mid receives a length of -1.
            sSelect = Mid(sSelect, 1, Len(sSelect) - 1)

            Select Case _LastCommand
                Case CommandType.Command_View, CommandType.Command_Select
                    If Not PrimaryKey = "" AndAlso Not PrimaryKeyValue = "" Then
                        ' A numeric key goes in unquoted, so "42" gives "id = 42". Any other key
                        ' is quoted with each apostrophe doubled, so O'Neil gives "id =
                        ' 'O''Neil'".
                        If IsNumeric(PrimaryKeyValue) Then
                            _WherePart = PrimaryKey & " = " & PrimaryKeyValue
                        Else
                            _WherePart = PrimaryKey & " = '" & Replace(PrimaryKeyValue, "'", "''") & "'"
                        End If
                    End If

                    sSelect = " SELECT " & sSelect & " FROM " & TableViewName
                    If Not _WherePart = "" Then
                        sSelect &= " WHERE " & _WherePart
                    End If

                Case CommandType.Command_New, CommandType.Command_Copy
                    ' WHERE 1=2 matches no row, so Fill returns only the schema and the table
                    ' starts empty. New then adds its single row with AddNew, while Copy leaves
                    ' the table empty. A missing key becomes empty, so the UPDATE gets its WHERE
                    ' clause for the key the insert returns.
                    sSelect = " SELECT " & sSelect & " FROM " & TableViewName & " WHERE 1=2"
                    _PrimaryKeyValue = If(_PrimaryKeyValue, "")
            End Select

            ' A new adapter on the layer's connection. Because of WithEvents, RowUpdating follows
            ' it.
            _tmSQLAD = New SqlClient.SqlDataAdapter(sSelect, CType(Common.GetConnection, SqlClient.SqlConnection))
            _tmSQLAD.TableMappings.Add(TableViewName, "Table")

            _tmDS = New DataSet()
            _tmDS.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema
            ' Fills the first table with the aliased columns, so the DataSet's column names are
            ' the sn_exprN aliases rather than the database names.
            _tmSQLAD.Fill(_tmDS)

            If Not _PrimaryKey = "" Then
                ReDim Preserve aPrimaryKey(0)
                aPrimaryKey(0) = _tmDS.Tables(0).Columns(_PrimaryKey)
            End If

            For Each col As DataColumn In _tmDS.Tables(0).Columns
                ' Every column accepts nulls, so AddNew and FillDefaultValues can leave cells
                ' empty without raising constraint errors.
                col.AllowDBNull = True
                For Each ctl As Control In hColumns.Keys
                    If Not hColumns(ctl) Is Nothing Then
                        ' Aliases are compared case-insensitively. A non-empty tmDefaultValue
                        ' becomes the column default, which AddNew copies into the new row.
                        If UCase(hColumns(ctl)) = UCase(col.ColumnName) AndAlso Not GettmDefaultValue(ctl) = "" Then
                            col.DefaultValue = GettmDefaultValue(ctl)
                        End If
                    End If

                Next
            Next

            _tmSQLAD.MissingSchemaAction = MissingSchemaAction.AddWithKey

            'Create insert command
            'Create inserts column and parameters list
            For Each c As Control In hUseInInsert.Keys
                ' Insert columns use the real column names, while the values are parameters named
                ' after the aliases. For example, with a prefix of @, column name with alias
                ' sn_expr1 gives "name" and "@sn_expr1".
                If CType(hUseInInsert(c), Boolean) = True AndAlso Not hColumnName(c) Is Nothing AndAlso Not Trim(CType(hColumnName(c), String)) = "" Then
                    sInsertColumns &= "," & hColumnName(c).ToString
                    sInsertValues &= "," & Common.GetParameterPrefix & hColumns(c).ToString
                End If
            Next
            ' Every DefaultValues entry is inserted as well, whether or not a control maps it. Its
            ' parameter is named after the column key itself.
            If Not DefaultValues Is Nothing Then
                For i As Integer = 0 To DefaultValues.Count - 1
                    sInsertColumns &= "," & DefaultValues.GetKey(i).ToString
                    sInsertValues &= "," & Common.GetParameterPrefix & DefaultValues.GetKey(i).ToString
                Next
            End If

            If Not sInsertColumns = "" Then
                ' The script stores OUTPUT INSERTED.<key> in a table variable and then copies one
                ' row of it into @param_out. It names @param_out and @ids literally, so the output
                ' parameter, which is named with GetParameterPrefix, matches only when that prefix
                ' is @.
                sQueryFields &= "DECLARE @ids table(id " & Functions.ConvertTypeToSQLType(PrimaryKeyType).ToString & ") " & vbLf
                sQueryFields &= "INSERT INTO " & TableViewName & " (" & Mid(sInsertColumns, 2) & ") OUTPUT INSERTED." & PrimaryKey & " INTO @ids VALUES (" & Mid(sInsertValues, 2) & ") " & vbLf
                sQueryFields &= "SELECT TOP 1 @param_out=id FROM @ids;"

                _tmSQLAD.InsertCommand = New SqlClient.SqlCommand(sQueryFields)
                _tmSQLAD.InsertCommand.CommandType = System.Data.CommandType.Text

                'inserts parameters
                For Each c As Control In hUseInInsert.Keys
                    If CType(hUseInInsert(c), Boolean) = True AndAlso Not hColumnName(c) Is Nothing AndAlso Not Trim(CType(hColumnName(c), String)) = "" Then
                        iIndex += 1
                        ReDim Preserve aParameters(iIndex)
                        ' Each control parameter gets a size of 32767 and its alias as source
                        ' column, so the adapter takes the value from that column of each added
                        ' row. The type comes from the filled column through GetColumnType.
                        aParameters(iIndex) = New DatabaseLayerParameter(Common.GetParameterPrefix & hColumns(c).ToString, GetColumnType(c), 32767, hColumns(c).ToString)
                    End If
                Next
                If Not DefaultValues Is Nothing Then
                    For i As Integer = 0 To DefaultValues.Count - 1
                        iIndex += 1
                        ReDim Preserve aParameters(iIndex)
                        ' DefaultValues parameters carry fixed values instead of source columns. A
                        ' value for which IsNumeric is True is typed NUMBER, and any other stays
                        ' VARCHAR.
                        aParameters(iIndex) = New DatabaseLayerParameter(Common.GetParameterPrefix & DefaultValues.GetKey(i).ToString, DatabaseLayerDBType.VARCHAR)
                        If IsNumeric(DefaultValues.GetByIndex(i)) Then
                            aParameters(iIndex).LayerDBType = DatabaseLayerDBType.NUMBER
                        End If
                        aParameters(iIndex).Value = DefaultValues.GetByIndex(i)
                    Next
                End If
                iIndex += 1
                ReDim Preserve aParameters(iIndex)
                ' The output parameter, typed by the layer's key type, receives the key selected
                ' at the end of the script. Save reads it after Update.
                aParameters(iIndex) = New DatabaseLayerParameter(Common.GetParameterPrefix & "param_out", Common.PrimaryKeyDBType)
                aParameters(iIndex).Direction = ParameterDirection.Output
                _tmSQLAD.InsertCommand.Parameters.AddRange(Functions.ParametersToSQL(aParameters))
            End If


            'create update command
            For Each c As Control In hUseInUpdate.Keys
                ' Each SET item has the form "column = @alias ,", and the final comma is cut off
                ' below.
                If CType(hUseInUpdate(c), Boolean) = True AndAlso Not hColumnName(c) Is Nothing AndAlso Not Trim(CType(hColumnName(c), String)) = "" Then
                    sUpdate &= hColumnName(c).ToString & " = " & Common.GetParameterPrefix & hColumns(c).ToString & " ,"
                End If
            Next
            If Not sUpdate = "" Then
                sUpdate = "UPDATE " & TableViewName & " SET " & Mid(sUpdate, 1, Len(sUpdate) - 1)
                ' A key name plus a key value that is not Nothing gives "WHERE id = @id". An
                ' empty-string key, as set for New and Copy, still counts, while a Select or View
                ' that never received a key gets no WHERE clause, and Save then refuses the
                ' update.
                If Not _PrimaryKey = "" AndAlso Not _PrimaryKeyValue Is Nothing Then
                    sWhereUpdate &= " " & _PrimaryKey & " = " & Common.GetParameterPrefix & PrimaryKey
                End If
                If Not sWhereUpdate = "" Then
                    sUpdate &= " WHERE " & sWhereUpdate
                    bWhereExist = True
                End If

                _tmSQLAD.UpdateCommand = New SqlClient.SqlCommand(sUpdate)

                ' The update parameters are collected in a fresh array, apart from the insert
                ' parameters.
                iIndex = -1
                aParameters = Nothing
                'update parameters
                For Each c As Control In hUseInUpdate.Keys
                    If CType(hUseInUpdate(c), Boolean) = True AndAlso Not hColumnName(c) Is Nothing AndAlso Not Trim(CType(hColumnName(c), String)) = "" Then
                        iIndex += 1
                        ReDim Preserve aParameters(iIndex)
                        aParameters(iIndex) = New DatabaseLayerParameter(Common.GetParameterPrefix & hColumns(c).ToString, GetColumnType(c), 32767, hColumns(c).ToString)
                    End If
                Next
                If Not _PrimaryKey = "" AndAlso Not _PrimaryKeyValue Is Nothing Then
                    iIndex += 1
                    ReDim Preserve aParameters(iIndex)
                    ' The key parameter has no source column: Save gives it the current key
                    ' value, so every updated row is matched on that one key.
                    aParameters(iIndex) = New DatabaseLayerParameter(Common.GetParameterPrefix & _PrimaryKey, CObj(_PrimaryKeyValue))
                End If
                _tmSQLAD.UpdateCommand.Parameters.AddRange(Functions.ParametersToSQL(aParameters))
            End If

            'create delete command
            sDelete = "DELETE FROM " & TableViewName
            If Not _PrimaryKey = "" AndAlso Not _PrimaryKeyValue Is Nothing Then
                sWhereDelete &= " " & _PrimaryKey & " = " & Common.GetParameterPrefix & _PrimaryKey & " AND"
            End If
            If Not sWhereDelete = "" Then
                ' Removes the trailing "AND", so " id = @id AND" becomes " id = @id ".
                sWhereDelete = Mid(sWhereDelete, 1, Len(sWhereDelete) - 3)
                sDelete &= " WHERE " & sWhereDelete
            End If
            _tmSQLAD.DeleteCommand = New SqlClient.SqlCommand(sDelete)
            If Not _PrimaryKey = "" AndAlso Not _PrimaryKeyValue Is Nothing Then
                ' The table's columns are the sn_expr aliases, so, as in the update, the key is
                ' given by its value, not by a source column.
                _tmSQLAD.DeleteCommand.Parameters.AddRange(Functions.ParametersToSQL({New DatabaseLayerParameter(Common.GetParameterPrefix & _PrimaryKey, CObj(_PrimaryKeyValue))}))
            End If

            ' Points the BindingSource at the filled table. Save's EndEdit and New's AddNew act on
            ' this source.
            _tmBS.DataSource = _tmDS
            _tmBS.DataMember = _tmDS.Tables(0).TableName

            For Each c As Control In hColumns.Keys
                ' Binds the control's chosen property to its alias column with formatting on. Both
                ' directions update on every property change, so the DataSet tracks each
                ' keystroke.
                Dim oBinding As New Windows.Forms.Binding(Me.GetBindableProperty(c), _tmBS, hColumns(c).ToString, True, DataSourceUpdateMode.OnPropertyChanged)
                oBinding.ControlUpdateMode = ControlUpdateMode.OnPropertyChanged
                c.DataBindings.Add(oBinding)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Removes only the binding at index 0 of each control bound by the last DataBind. The binding
    ''' DataBind adds is therefore expected to be each control's first.
    ''' </summary>
    Private Sub DataUnbind()
        If Not hColumns Is Nothing Then
            For Each ctl As Control In hColumns.Keys
                If Not ctl.DataBindings Is Nothing Then
                    ctl.DataBindings.RemoveAt(0)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Maps the .NET type of the control's filled column, by upper-cased type name, to the layer's
    ''' parameter type. For example, System.Int32 gives NUMBER, System.Byte[] gives BINARY, and an
    ''' unknown type or a control without an alias gives VARCHAR.
    ''' </summary>
    Private Function GetColumnType(ByVal c As Control) As DatabaseLayerDBType
        If (Not hColumns(c) Is Nothing AndAlso Not hColumns(c).ToString = "") Then
            Select Case UCase(_tmDS.Tables(0).Columns(hColumns(c).ToString).DataType.ToString)
                Case "SYSTEM.DECIMAL", "SYSTEM.DOUBLE", "SYSTEM.SINGLE", "SYSTEM.SBYTE", _
                    "SYSTEM.INT16", "SYSTEM.INT32", "SYSTEM.INT64", "SYSTEM.UINT16", _
                    "SYSTEM.UINT32", "SYSTEM.UINT64"
                    Return DatabaseLayerDBType.NUMBER
                Case "SYSTEM.DATETIME"
                    Return DatabaseLayerDBType.DATETIME
                Case "SYSTEM.STRING"
                    Return DatabaseLayerDBType.VARCHAR
                Case "SYSTEM.ARRAY", "SYSTEM.BYTE", "SYSTEM.BYTE[]"
                    Return DatabaseLayerDBType.BINARY
                Case "SYSTEM.BOOLEAN"
                    Return DatabaseLayerDBType.BOOLEAN
                Case "SYSTEM.GUID"
                    Return DatabaseLayerDBType.GUID
            End Select
        End If
        Return DatabaseLayerDBType.VARCHAR
    End Function
    
    ''' <summary>
    ''' Uses the same type-name test as GetColumnType but returns a broad group. Byte and array
    ''' types count as Text here.
    ''' </summary>
    Private Function GetBasicType(ByVal c As Control) As eBasicType
        If (Not hColumns(c) Is Nothing AndAlso Not hColumns(c).ToString = "") Then
            Select Case UCase(_tmDS.Tables(0).Columns(hColumns(c).ToString).DataType.ToString)
                Case "SYSTEM.DECIMAL", "SYSTEM.DOUBLE", "SYSTEM.SINGLE", "SYSTEM.SBYTE", _
                    "SYSTEM.INT16", "SYSTEM.INT32", "SYSTEM.INT64", "SYSTEM.UINT16", _
                    "SYSTEM.UINT32", "SYSTEM.UINT64"
                    Return eBasicType.Number
                Case "SYSTEM.DATETIME"
                    Return eBasicType.Date
                Case "SYSTEM.BOOLEAN"
                    Return eBasicType.Boolean
                Case "SYSTEM.STRING"
                    Return eBasicType.Text
                Case "SYSTEM.ARRAY", "SYSTEM.BYTE"
                    Return eBasicType.Text
                Case "SYSTEM.GUID"
                    Return eBasicType.Guid
            End Select
        End If
        Return eBasicType.Text
    End Function

    ''' <summary>
    ''' Returns the filled column's MaxLength. A control without an alias reaches the end of the
    ''' function and gets 0.
    ''' </summary>
    Private Function GetColumnLength(ByVal c As Control) As Integer
        If Not hColumns(c) Is Nothing AndAlso Not hColumns(c).ToString = "" Then
            Return _tmDS.Tables(0).Columns(hColumns(c).ToString).MaxLength
        End If
    End Function


    ''' <summary>
    ''' A non-empty tmBindableProperty wins. Otherwise list and combo boxes bind SelectedValue,
    ''' check boxes and radio buttons bind Checked, and every other control binds Text.
    ''' </summary>
    Private Function GetBindableProperty(ByVal c As Control) As String
        If Not hBindableProperty(c) Is Nothing AndAlso hBindableProperty(c) <> "" Then
            Return hBindableProperty(c).ToString
        End If
        If TypeOf c Is ComboBox Or TypeOf c Is ListBox Then
            Return "SelectedValue"
        ElseIf TypeOf c Is CheckBox Or TypeOf c Is RadioButton Then
            Return "Checked"
        Else
            Return "Text"
        End If
    End Function

    ''' <summary>
    ''' A new record counts as changed until a save returns its key. For other records, only the
    ''' first row is checked, column by column, against its Original version.
    ''' </summary>
    Public Function HasChanges() As Boolean
        If FirstCommand = CommandType.Command_New Then
            If _PrimaryKeyValue = "" Then
                Return True
            End If
            Return False
        End If

        ' An empty table, as left by Copy before any row is added, reports no changes.
        If _tmDS.Tables(0).Rows.Count <= 0 Then
            Return False
        End If
        ' An added row has no Original version to compare with.
        If _tmDS.Tables(0).Rows(0).RowState = DataRowState.Added Then
            Return True
        End If
        ' Equals compares boxed values, so two DBNull cells match, while a null changed to a value
        ' does not.
        For i As Integer = 0 To _tmDS.Tables(0).Columns.Count - 1
            If Not _tmDS.Tables(0).Rows(0).Item(i, DataRowVersion.Original).Equals(_tmDS.Tables(0).Rows(0).Item(i)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds the union of the controls named in the select, insert and update tables. It then
    ''' overwrites each entry with the control's column name where that name is not blank.
    ''' </summary>
    Private Sub CreateControlsList()
        hControls = New Hashtable
        For Each ctl As Control In hUseInSelect.Keys
            hControls.Add(ctl, "")
        Next
        For Each ctl As Control In hUseInInsert.Keys
            If hControls(ctl) Is Nothing Then
                hControls.Add(ctl, "")
            End If
        Next
        For Each ctl As Control In hUseInUpdate.Keys
            If hControls(ctl) Is Nothing Then
                hControls.Add(ctl, "")
            End If
        Next
        For Each ctl As Control In hColumnName.Keys
            If Not Trim(CType(hColumnName(ctl), String)) = "" Then
                hControls(ctl) = hColumnName(ctl)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs before each row's command. It turns an empty string in every VarChar parameter into
    ''' DBNull, so an emptied text box stores NULL rather than an empty string.
    ''' </summary>
    Private Sub _tmSQLAD_RowUpdating(ByVal sender As Object, ByVal e As SqlClient.SqlRowUpdatingEventArgs) Handles _tmSQLAD.RowUpdating
        For Each p As SqlClient.SqlParameter In e.Command.Parameters
            Select Case p.SqlDbType
                Case SqlDbType.VarChar
                    If Not TypeOf (p.Value) Is DBNull AndAlso p.Value = "" Then
                        p.Value = DBNull.Value
                    End If
            End Select
        Next
    End Sub

#End Region


    ''' <summary>
    ''' Carries the bound DataSet to handlers together with a Cancel flag. Command reads that flag
    ''' after the save events. Built without a DataSet, every row view below returns Nothing.
    ''' </summary>
    Public Class DataSetEventArgs : Inherits EventArgs

        Private _DataSet As DataSet = Nothing
        Private _Cancel As Boolean = False

        Public Sub New()
        End Sub

        Public Sub New(ByVal DataSet As DataSet)
            _DataSet = DataSet
        End Sub


        ''' <summary>
        ''' Each view returns DataSet.GetChanges for one row state, which is Nothing when no row is
        ''' in that state.
        ''' </summary>
        Public ReadOnly Property AddedRows() As DataSet
            Get
                If _DataSet Is Nothing Then
                    Return Nothing
                End If
                Return _DataSet.GetChanges(DataRowState.Added)
            End Get
        End Property

        Public ReadOnly Property DeletedRows() As DataSet
            Get
                If _DataSet Is Nothing Then
                    Return Nothing
                End If
                Return _DataSet.GetChanges(DataRowState.Deleted)
            End Get
        End Property

        Public ReadOnly Property DetachedRows() As DataSet
            Get
                If _DataSet Is Nothing Then
                    Return Nothing
                End If
                Return _DataSet.GetChanges(DataRowState.Detached)
            End Get
        End Property

        Public ReadOnly Property ModifiedRows() As DataSet
            Get
                If _DataSet Is Nothing Then
                    Return Nothing
                End If
                Return _DataSet.GetChanges(DataRowState.Modified)
            End Get
        End Property

        Public ReadOnly Property UnchangedRows() As DataSet
            Get
                If _DataSet Is Nothing Then
                    Return Nothing
                End If
                Return _DataSet.GetChanges(DataRowState.Unchanged)
            End Get
        End Property

        Public ReadOnly Property CompleteDataset() As DataSet
            Get
                If _DataSet Is Nothing Then
                    Return Nothing
                End If
                Return _DataSet
            End Get
        End Property

        ''' <summary>
        ''' Set by a handler to stop the save. Command checks it after TM_Pre_Save and after
        ''' TM_Post_Save.
        ''' </summary>
        Public Property Cancel() As Boolean
            Get
                Return _Cancel
            End Get
            Set(ByVal value As Boolean)
                _Cancel = value
            End Set
        End Property

    End Class

#Region "Delegates"

    ''' <summary>
    ''' The bind and save handler types take DataSetEventArgs. The select, insert and delete types
    ''' take a DataSetEventHandler as their second argument.
    ''' </summary>
    Public Delegate Sub DataSetEventHandler(ByVal sender As Object, ByVal e As DataSetEventArgs)
    Public Delegate Sub TM_Pre_BindEventHandler(ByVal source As Object, ByVal e As DataSetEventArgs)
    Public Delegate Sub TM_Post_BindEventHandler(ByVal source As Object, ByVal e As DataSetEventArgs)
    Public Delegate Sub TM_Pre_SelectEventHandler(ByVal source As Object, ByVal e As DataSetEventHandler)
    Public Delegate Sub TM_Post_SelectEventHandler(ByVal source As Object, ByVal e As DataSetEventHandler)
    Public Delegate Sub TM_Pre_InsertEventHandler(ByVal source As Object, ByVal e As DataSetEventHandler)
    Public Delegate Sub TM_Post_InsertEventHandler(ByVal source As Object, ByVal e As DataSetEventHandler)
    Public Delegate Sub TM_Pre_DeleteEventHandler(ByVal source As Object, ByVal e As DataSetEventHandler)
    Public Delegate Sub TM_Post_DeleteEventHandler(ByVal source As Object, ByVal e As DataSetEventHandler)
    Public Delegate Sub TM_Pre_SaveEventHandler(ByVal source As Object, ByVal e As DataSetEventArgs)
    Public Delegate Sub TM_Post_SaveEventHandler(ByVal source As Object, ByVal e As DataSetEventArgs)

    ''' <summary>
    ''' Type of the PrimaryKeyFunction property. It takes no arguments and returns an object.
    ''' </summary>
    Public Delegate Function PKDelegate() As Object

#End Region

End Class
