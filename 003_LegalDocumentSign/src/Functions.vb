Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports ObdaBex.Functions
Imports ObdaBex.Database
Imports System.Xml

Module Functions

   ''' <summary>
   ''' Windows Forms dialogs and Application.Run need a single-threaded apartment on the entry
   ''' thread, so the attribute sits on Main.
   ''' </summary>
   <STAThread>
   Sub Main()
        ' Startup runs in a fixed order: load settings, force the settings dialog when none were
        ' loaded, ask for login only in working mode 0, save, then run the main form. Cancelling
        ' either dialog returns from Main without saving, which ends the program.
        Try
            Config = new ConfigViewModel()
            If Not Config.LoadingSet
                if new frmSettings().ShowDialog() <> DialogResult.OK then return
            End If
            ' Set only after settings were already loaded or the dialog returned OK, so SaveAll
            ' below writes the flag together with the rest.
            Config.LoadingSet = True

            ' Any working mode other than 0 skips the login dialog entirely.
            if Config.WorkingMode = 0 Then
                If new frmLogin().ShowDialog() <> DialogResult.OK then return            
            End If
            Config.SaveAll()

            Application.Run(MainForm)
        Catch NEX as Exception
            ' A startup failure is shown to the user; Main then returns and the application ends.
            Message(NEX)
        End Try
    End Sub

   Public Sub Message(ex As Exception, Optional SaveErrorToDatabase As Boolean = True)

        Try
            Dim sMsg as string
            ' The text is the message, the source and, when present, the first inner exception's
            ' message, one per line; deeper inner exceptions are not walked.
            sMsg = ex.Message & vbCrLf & ex.Source
            if not ex.InnerException is nothing then
               sMsg = sMsg & vbcrlf & ex.InnerException.Message
            end if
            MsgBox(sMsg)
        Catch ex2 as Exception
            ' Falls back to the message of the error raised while building or showing the full
            ' text.
            MsgBox(ex2.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses an encryption that produced Base64 text: the input is Base64-decoded, run through a
    ''' DES decryptor built from the module-level Base64 key and IV, and the plain bytes are read as
    ''' UTF-8.
    ''' </summary>
    Public Function DecryptString(ByVal Value As String) As String

        Dim DES As New System.Security.Cryptography.DESCryptoServiceProvider
        'We need to set same Key and same IV as that of Encrypt  

        DES.Key = Convert.FromBase64String(sCryptoKey)
        DES.IV = Convert.FromBase64String(sCryptoIV)
        Dim decryptor As System.Security.Cryptography.ICryptoTransform = DES.CreateDecryptor()

        'To Decrypt first convert string to Byte Array to Feed to Crypto stream class  
        Dim ms As System.IO.MemoryStream
        ' Input that is not valid Base64 throws FormatException here; ciphertext that does not fit
        ' the key, IV or padding throws CryptographicException at FlushFinalBlock.
        Dim buffer As Byte() = Convert.FromBase64String(Value)
        ms = New System.IO.MemoryStream
        Dim cs As New System.Security.Cryptography.CryptoStream(ms, decryptor, System.Security.Cryptography.CryptoStreamMode.Write)
        cs.Write(buffer, 0, buffer.Length)
        ' FlushFinalBlock decrypts the last block and strips its padding; without it the trailing
        ' plain bytes would be missing from ms.
        cs.FlushFinalBlock()
        cs.Close()

        ' MemoryStream.ToArray still works after the CryptoStream has closed the underlying
        ' stream.
        Return System.Text.Encoding.UTF8.GetString(ms.ToArray())

    End Function

    ''' <summary>
    ''' Returns DefaultValue when the XPath selects nothing, which is the empty string when no
    ''' default was given. A Nothing node always gives an empty string, even when a default is
    ''' passed.
    ''' </summary>
    Public Function ExtractNodeText(ByVal node As XmlNode, ByVal xpath As String, Optional ByVal DefaultValue As String = "") As String  'Xml.XmlDataDocument

        If node Is Nothing Then
            Return String.Empty
        End If

        If node.SelectSingleNode(xpath) Is Nothing AndAlso DefaultValue = "" Then
            Return String.Empty
        ElseIf node.SelectSingleNode(xpath) Is Nothing AndAlso DefaultValue <> "" Then
            Return DefaultValue
        Else
            ' The text is read through the element indexer node(xpath), which looks up a direct
            ' child element with that name, not through the XPath result.
            Return node(xpath).InnerText
        End If

    End Function

    ''' <summary>
    ''' tForm is typed Object, so TM and ShowDialog are bound late at run time. An ID loads that
    ''' record; an empty ID starts a new record with defaults from tObject. The result is the key
    ''' after OK, otherwise an empty string.
    ''' </summary>
    Friend Function EditRecord(tForm as System.Object, ByVal ID As String, ParentForm As Form, ParamArray tObject() As String) As String

        Dim sVals as SortedList
        Dim i as Integer

        tForm.TM.Common = Common
        ' The key column is fixed to guid, so ID must be a value of that column.
        tForm.TM.PrimaryKey = "guid"
        tForm.TM.PrimaryKeyValue = ID
        If ID <> "" Then
            tForm.TM.Command(TransactionManager.CommandType.Command_Select)
        Else
            sVals = New SortedList
            ' tObject is read as name/value pairs: ("status","1","type","A") gives status=1 and
            ' type=A. An odd count throws on the last name, and a repeated name throws in
            ' SortedList.Add.
            For i = 0 To tObject.Length - 1 Step 2
                sVals.Add(tObject(i).ToString, tObject(i + 1))
            Next
            tForm.TM.DefaultValues = sVals
            tForm.TM.Command(TransactionManager.CommandType.Command_New)
        End If

        ' The key is read back from tForm.TM rather than reusing the passed ID, so a new record
        ' returns whatever key is held there after the dialog.
        If tForm.ShowDialog(ParentForm) = System.Windows.Forms.DialogResult.OK Then
            If tForm.TM.PrimaryKeyValue <> "" Then
                ID = tForm.TM.PrimaryKeyValue
            Else
                ID = String.Empty
            End If
        Else
            ID = String.Empty
        End If

        Return ID

    End Function

    ''' <summary>
    ''' Runs SQL, optionally narrowed to one guid, and uses the first result row. In INSERT mode
    ''' that row is appended to the grid's table; in any other mode its values are copied into
    ''' CurrentRow. Returns Nothing when the query finds no row.
    ''' </summary>
    Public Function CreateGridRow(Grid As GridControl, CurrentRow As DataRow, SQL As String, Rec_ID As String, Optional ActionMode As eActionMode = eActionMode.INSERT, Optional id_alias As String = "") As DataRow

        Dim sSql As String = SQL
        Dim newRow As DataRow
        Dim _ID_ALIAS As String = id_alias

        ' With an alias such as "d" the filter becomes d.guid=..., which is needed when the query
        ' joins several tables that each have a guid column.
        If _ID_ALIAS <> "" Then _ID_ALIAS &= "."

        If Rec_ID <> "" Then
            ' SQL must end where a WHERE clause can follow, since one is appended. Single quotes
            ' in Rec_ID are doubled to keep the value a string literal: a'b becomes 'a''b'.
            sSql &= " WHERE " & _ID_ALIAS & "guid='" & Rec_ID.Replace("'", "''") & "'"
        End If

        Dim dtSource As DataTable = Common.GetDataTable(sSql)

        ' Without an ID the whole query result is loaded, but only its first row is used below.
        If dtSource.Rows.Count <= 0 Then Return Nothing

        ' The first call gives an empty grid a schema-only copy of this result, so later calls
        ' must return compatible columns.
        If Grid.DataSource Is Nothing Then Grid.DataSource = dtSource.Clone
        Dim dt As DataTable = Grid.DataSource

        If ActionMode = eActionMode.INSERT Then
            ' ImportRow copies values and row state into dt by column name; the new row is then
            ' the last row of dt.
            dt.ImportRow(dtSource.Rows(0))
            newRow = dt.Rows(dt.Rows.Count - 1)
        Else
            ' Only columns present in both tables are copied, and CurrentRow keeps its other
            ' values. The returned row is the query's row, not CurrentRow.
            For Each cc As DataColumn In CurrentRow.Table.Columns
                If Not dtSource.Columns(cc.ColumnName) Is Nothing Then
                    CurrentRow(cc.ColumnName) = dtSource.Rows(0).Item(cc.ColumnName)
                End If
            Next
            newRow = dtSource.Rows(0)
        End If

        Return newRow

    End Function

    Public Function GetGridViewRowIndex(ByVal View As DevExpress.XtraGrid.Views.Grid.GridView,
                                        ByVal Key As String, Optional ByVal FieldName As String = "guid") As Integer

        ' A FieldName that is not a column throws inside the loop; that error is shown and -1 is
        ' returned.
        Try

            Dim r As DataRow = Nothing
            ' The loop index is passed as a row handle, and IsDataRow skips group rows.
            For i As Integer = 0 To View.RowCount - 1
                If View.IsDataRow(i) Then
                    r = View.GetDataRow(i)
                    ' DBNull values are skipped, so a null never matches, not even an empty Key.
                    If Not (TypeOf (r(FieldName)) Is DBNull) Then
                        ' Both sides are upper-cased, so key "ab-1" matches the stored value
                        ' "AB-1".
                        If r(FieldName).ToString.ToUpper = Key.ToUpper Then
                            GetGridViewRowIndex = i
                            Exit Function
                        End If
                    End If
                End If
            Next
            GetGridViewRowIndex = -1

        Catch ex As Exception
            Message(ex)
            GetGridViewRowIndex = -1

        End Try

    End Function

    ''' <summary>
    ''' Collects FieldName as text from the selected rows or from every data row, in view order.
    ''' Returns Nothing, not an empty array, when there are no rows.
    ''' </summary>
    Public Function GetGridViewListArray(ByVal View As DevExpress.XtraGrid.Views.Grid.GridView,
                                         ByVal FieldName As String,
                                         Optional JustSelected As Boolean = False) As String()

        Dim ArrData() As String = Nothing
        Dim index As Integer = 0
        Dim ResizeIndex As Integer = 0
        Dim r As DataRow = Nothing

        If JustSelected Then

            For Each index In View.GetSelectedRows
                r = View.GetDataRow(index)
                ' The array grows by one element per row, so each ReDim Preserve copies all
                ' earlier items.
                ReDim Preserve ArrData(ResizeIndex)
                ArrData(ResizeIndex) = r(FieldName).ToString
                ResizeIndex += 1
            Next

        Else

            ' The index runs from 0 to DataRowCount-1 and is used as a row handle.
            For index = 0 To View.DataRowCount - 1
                r = View.GetDataRow(index)
                ReDim Preserve ArrData(ResizeIndex)
                ArrData(ResizeIndex) = r(FieldName).ToString
                ResizeIndex += 1
            Next

        End If

        Return ArrData

    End Function

    Public Function AddDabaseLayerParameter(ByRef ParameterArray() As DatabaseLayerParameter,
                                                  ByVal ParameterName As String,
                                                  ByVal ParameterType As Types.DatabaseLayerDBType,
                                                  Optional ByVal Value As Object = Nothing) As DatabaseLayerParameter
        Dim i As Integer = 0
        ParameterName = Trim(ParameterName)
        If Mid(ParameterName, 1, 1) <> "@" Then ParameterName = "@" & ParameterName

        ' i is the new last slot: 0 for a Nothing array, otherwise the old length.
        If Not ParameterArray Is Nothing Then i = ParameterArray.Length

        ReDim Preserve ParameterArray(i)

        Dim DP As New DatabaseLayerParameter(ParameterName, ParameterType)
        ' An omitted Value becomes DBNull.Value, so the parameter is passed as a database NULL.
        If Value Is Nothing Then
            DP.Value = DBNull.Value
        Else
            DP.Value = Value
        End If

        ParameterArray(i) = DP
        Return DP

    End Function

    ''' <summary>
    ''' Returns the value of the first parameter with that name, adding a leading @ but not
    ''' trimming. Returns DBNull.Value when the array is Nothing or empty or no name matches.
    ''' </summary>
    Public Function GetDabaseLayerParameterValue(ByRef ParameterArray() As DatabaseLayerParameter,
                                                 ByVal ParameterName As String) As Object

        If ParameterArray Is Nothing Then Return DBNull.Value
        If ParameterArray.Length <= 0 Then Return DBNull.Value

        If Mid(ParameterName, 1, 1) <> "@" Then ParameterName = "@" & ParameterName
        For Each p As DatabaseLayerParameter In ParameterArray
            If p.ParameterName = ParameterName Then
                Return p.Value
            End If
        Next
        Return DBNull.Value

    End Function

    Public Sub ShowSettings()
        Try
            Dim f as New frmSettings
            ' Cancelling changes nothing. On OK the settings are saved and the application
            ' restarts, so they take effect through Main's startup path.
            If f.ShowDialog <> DialogResult.OK then return
            Config.SaveAll()
            MsgBox("Da bi postavke bile primjenjene, aplikacija će se ugasiti i ponovno pokrenuti.", MsgBoxStyle.Information)
            Application.Restart()
        Catch Ex as Exception
            Message(Ex)
        End Try
    End Sub

 End Module
