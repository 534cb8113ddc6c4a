Option Compare Text

Imports System.IO
Imports System.Windows.Forms
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.PayBreezeII.UserDataClasses.UserDataSet

''' <summary>
''' Database of Earnings Types.  Not to be confused with "Earnings" which are
''' the amounts of earnings for a given payroll.
''' </summary>
''' <remarks>EACH user may have their own set of earnings types</remarks>
Public Class EarningsTypes

    Public Enum FlatRateMethod
        UseSupRate
        UseBonusRate
        UseHiBracketRate
        UseOtherRate
    End Enum

    Private mUserdata As New UserDataSet()
    ''' <summary>
    ''' The table belongs to mUserdata, so NewRow gives rows with its schema.
    ''' </summary>
    Private mEarnTable As UserDataSet.EarnTypesDataTableDataTable = mUserdata.EarnTypesDataTable
    Private mEarningsList As New SortedList(Of String, UserDataSet.EarnTypesDataTableRow)
    Private mEarnAutoComplete As New AutoCompleteStringCollection
    Friend mIsReadOnly As Boolean = False
    Friend mFileExisted As Boolean = True
    Friend mAllowTemporary As Boolean = True

    ''' <summary>
    ''' Hidden so that every instance is created with a path.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Creates an instance of the EarningsTypes Class
    ''' </summary>
    ''' <param name="ThePath">Path to earnings table to load or to use when saving</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal ThePath As String)
        ' With no file the table stays empty, mFileExisted is False, and changes are allowed
        ' and saved to ThePath.
        If Not File.Exists(ThePath) Then
            mFileExisted = False
            Exit Sub
        Else
            Dim fi As IO.FileInfo = New IO.FileInfo(ThePath)
            mIsReadOnly = fi.IsReadOnly
            fi = Nothing
        End If

        Dim write As FileStream = Nothing
        Try
            ' If the open fails, write stays Nothing, nothing is loaded below, and the table
            ' starts empty.
            write = New FileStream(ThePath, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            mIsReadOnly = True
            MessageBox.Show(ex.ToString)
            'cannot open the file  do msg 
        End Try

        Try
            mEarnTable.ReadXml(write)
        Catch ex As Exception
            mIsReadOnly = True
            MessageBox.Show(ex.ToString)
        Finally
            If write IsNot Nothing Then write.Close()
        End Try

        ' Keys are upper-cased descriptions, so rows that differ only in case collapse to the
        ' first one read. Later ones stay in the table but get no list or autocomplete entry.
        For Each row As EarnTypesDataTableRow In mEarnTable.Rows
            Dim ky As String = row.Description.ToUpper
            If mEarningsList.ContainsKey(ky) Then
            Else
                mEarningsList.Add(ky, row)
            End If
        Next
        'populate the Auto Complete Source list
        For Each r As EarnTypesDataTableRow In mEarningsList.Values
            ' Filled from the sorted list so that autocomplete positions match the list
            ' indexes that Add and Update insert at.
            mEarnAutoComplete.Add(r.Description)
        Next
        ' A file in the installation folder is never saved. If it is read-only, GetRow offers
        ' no new rows either. Otherwise it is treated as read-only, but GetRow may still hand
        ' out detached rows. Option Compare Text makes this path comparison case-insensitive.
        If ThePath = My.Application.Info.DirectoryPath & "\EarnTypes.xml" Then
            'don't allow changes to the EarnTypes in the member passedin is to the installation directory.
            'Instead always create a user writable file from EarnTypes.xml in the users Application AppData directory
            If mIsReadOnly Then
                Me.mAllowTemporary = False
            Else
                mIsReadOnly = True
                mAllowTemporary = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Provides access to the EarnTypesDataTable
    ''' </summary>
    ''' <remarks>You can inspect contents but you should not ADD DataRows directly.
    ''' Instead use Add(dr), Update(desc,dr), Remove(desc)</remarks>
    Public ReadOnly Property EarnTable() As EarnTypesDataTableDataTable
        Get
            ' Returned live. Rows added directly skip the sorted list and autocomplete, so
            ' GetRow and Remove would not find them.
            Return mEarnTable
        End Get
    End Property

    ''' <summary>
    ''' Does nothing while IsReadOnly. Otherwise FileMode.Create replaces any existing file, and
    ''' writeHierarchy False writes only this table.
    ''' </summary>
    Public Sub Save(ByVal Path As String)
        'Check the flag before saving
        If IsReadOnly Then
        Else
            Dim fs As New FileStream(Path, FileMode.Create)
            mEarnTable.WriteXml(fs, False)
            fs.Close()
        End If
    End Sub

    ''' <summary>
    ''' Use to cause code to make a temporary EarningsTypes table
    ''' if True.  Use this when you either cannot, or do not wish to
    ''' change the content of the already saved earningstypes table
    ''' </summary>
    ''' <remarks>Use only if IsReadOnly is True</remarks>
    Public ReadOnly Property AllowTemporaryChanges() As Boolean
        Get
            Return mAllowTemporary
        End Get
    End Property
    ''' <summary>
    ''' Earnings Table is Read only
    ''' </summary>
    ''' <remarks>If the source of earnings is located in the Program files
    ''' IsReadOnly will be True.  Use GetRow to create a row</remarks>
    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return mIsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Provides a list of the descriptions of the earnings in the user enumeration so that
    ''' the caller can bind it to a GUI control if they wish
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AutoCompleteList() As System.Windows.Forms.AutoCompleteStringCollection
        Get
            Return mEarnAutoComplete
        End Get
    End Property
    ''' <summary>
    ''' Add a DataRow to this earntypes table
    ''' </summary>
    ''' <param name="Dr"></param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal Dr As EarnTypesDataTableRow)
        ' Only detached rows, such as those from GetRow, are added. A row already in a table,
        ' or one with an empty description, is ignored.
        If Dr.RowState <> DataRowState.Detached Then
        Else
            Dim key As String = Dr.Description.ToUpper
            If String.IsNullOrEmpty(key) Then
                Return
            End If

            ' Throws ArgumentException if the description already exists in any case, before
            ' the table or autocomplete list is touched.
            mEarningsList.Add(key, Dr)
            'get array location from the SortedList because the internal datatables rows collection is unsorted
            Dim Idx As Integer = mEarningsList.IndexOfKey(key)
            Try
                mEarnTable.Rows.InsertAt(Dr, Idx)
            Catch ex As Exception
                MsgBox(ex.ToString)
                My.Computer.Clipboard.SetText(ex.ToString & vbCrLf & "Stack Trace:" & vbCrLf & ex.StackTrace)
                Debugger.Break()
            End Try
            mEarnAutoComplete.Insert(Idx, Dr.Description)
        End If

    End Sub
    ''' <summary>
    ''' Remove a DataRow from this earntypes table.  
    ''' first obtained by calling GetRow with description
    ''' </summary>
    ''' <param name="Desc">Earning Type Description (dr.Item(0))</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal Desc As String)
        ' Assumes the list and autocomplete share one order. A description not in the
        ' list gives -1, and the lookup throws.
        Dim Idx As Integer = mEarningsList.IndexOfKey(Desc.ToUpper)
        mEarnTable.Rows.Remove(mEarningsList.Values(Idx))
        ' Removes by position, so the case of Desc does not matter for the autocomplete entry.
        mEarnAutoComplete.RemoveAt(Idx)
        mEarningsList.RemoveAt(Idx)
    End Sub
    ''' <summary>
    ''' Clear all records in Earnings Types table
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        mEarnTable.Clear()
        mEarnAutoComplete.Clear()
        mEarningsList.Clear()
    End Sub
    ''' <summary>
    ''' Get a record (row) from the Earnings table.  This is either
    ''' from a Read/Write earntypes table, or if in the "Program files" as a copy
    ''' of the record so that this copy may be used to create a new row
    ''' </summary>
    ''' <param name="Desc">Earning Type Description (dr.Item(0))</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRow(ByVal Desc As String) As EarnTypesDataTableRow
        ' Lookup is case-insensitive because keys are upper-cased.
        If mEarningsList.ContainsKey(Desc.ToUpper) Then
            Return mEarningsList.Values(mEarningsList.IndexOfKey(Desc.ToUpper))
        ElseIf Me.mAllowTemporary = False Then
            ' Nothing tells the caller that no new type may be made.
            Return Nothing
        Else
            ' The new row is detached and only joins the table when passed to Add.
            Dim rw As EarnTypesDataTableRow = mEarnTable.NewRow
            rw(0) = Desc
            Return rw
        End If
    End Function
    ''' <summary>
    ''' Updates a row from the data table.  Replacing the description or 
    ''' creating a new row 
    ''' </summary>
    ''' <param name="Desc">Earning Type Description (dr.Item(0))</param>
    ''' <param name="ExistingDR">A data row previously obtained by <see cref="GetRow" /></param>
    ''' <returns>Existing or new row</returns>
    ''' <remarks></remarks>
    Public Function Update(ByVal Desc As String, ByVal ExistingDR As EarnTypesDataTableRow) As EarnTypesDataTableRow
        If ExistingDR Is Nothing Then
            'user probably typed question mark.  Caller wants a new or existing row
            'but under no circumstances do we add a null (ie ExistingDR) to the datatable
            Return Me.GetRow(Desc)
        ElseIf Desc = ExistingDR.Description Then
            'they just want the existing datarow
            Return ExistingDR
        ElseIf String.IsNullOrEmpty(Desc) Then
            'we will return an existing empty row and the the record will be cleaned up by the user calling remove
            If ExistingDR.RowState = DataRowState.Detached Then
                'just hand them back their existing datarow so they can remove it and clean it up properly
                Return ExistingDR
            Else
                'so if a row is bound to the form but we return nothing then bad things happen.  
                'Tell the user to clean up properly.
                Return mEarnTable.NewRow
            End If
        ElseIf mEarningsList.ContainsKey(Desc.ToUpper) Then
            'get from list of existing type
            Return mEarningsList.Values(mEarningsList.IndexOfKey(Desc.ToUpper))
        Else
            ' Unlike GetRow, this row is attached at once at its sorted position before it is
            ' returned.
            Dim Dr As EarnTypesDataTableRow = mEarnTable.NewRow
            Dr.Description = Desc
            mEarningsList.Add(Desc.ToUpper, Dr)
            'get array location from the SortedList because the internal datatables rows collection is unsorted
            Dim Idx As Integer = mEarningsList.IndexOfKey(Desc.ToUpper)
            Try
                mEarnTable.Rows.InsertAt(Dr, Idx)
            Catch ex As Exception
                MsgBox(ex.ToString)
                My.Computer.Clipboard.SetText(ex.ToString & vbCrLf & "Stack Trace:" & vbCrLf & ex.StackTrace)
                Debugger.Break()
            End Try
            mEarnAutoComplete.Insert(Idx, Dr.Description)
            Return Dr
        End If

    End Function
    ''' <summary>
    ''' Determine if at least on on-tax status (flag) is set in given <paramref name="DR" /> Datarow.  
    ''' If it is then that record is imputed
    ''' </summary>
    ''' <param name="Dr">Data Row from this earntypes table</param>
    ''' <returns>True if at least one flag is found to be true</returns>
    ''' <remarks></remarks>
    Public Function HasFlags(ByVal Dr As EarnTypesDataTableRow) As Boolean
        If Dr Is Nothing Then
            Return False
        End If
        ' Any Boolean column counts, whatever its meaning. A DBNull in one makes CBool throw.
        For Counter As Integer = 0 To mEarnTable.Columns.Count - 1
            If mEarnTable.Columns(Counter).DataType Is GetType(Boolean) Then
                If CBool(Dr.Item(Counter)) Then
                    Return True
                End If
            End If
        Next
        'the tests above were false
        Return False

    End Function

    ''' <summary>
    ''' Copy the flag settings from a datarow in this earntypes table to an instance of
    ''' EarningsLine (mostly just a place holder for flags, description amount and selected)
    ''' </summary>
    ''' <param name="Dr">Datarow read from earntypes from some other location</param>
    ''' <param name="El">Target Earningsline class to recieve the flags</param>
    ''' <remarks></remarks>
    Public Sub MapDataRowToEarnings(ByVal Dr As EarnTypesDataTableRow, ByVal El As IEarningsLine)
        ' Clears flags left by an earlier row, since only flags that are set are copied below.
        El.ResetFlags()
        Dim Elist As New List(Of pbExclude)
        El.IsImputed = Dr.IsImputed

        If Dr.X401K Then Elist.Add(pbExclude.Is401K)
        If Dr.X401KCatchUp Then Elist.Add(pbExclude.Is401KCatchUp)
        If Dr.X125 Then Elist.Add(pbExclude.Is125)
        If Dr.XHSA Then Elist.Add(pbExclude.IsHSA)
        If Dr.XCalcDed1 Then Elist.Add(pbExclude.IsCalcDed1)
        If Dr.XCalcDed2 Then Elist.Add(pbExclude.IsCalcDed2)

        ' Non-taxable sets a single flag and skips every federal exclusion and the flat rate.
        If Dr.FedNonTaxable Then
            El.FedNonTaxable = True
            'no need to check wh and ss because they should be handled in the nontaxable flag already
        Else
            If Dr.FedXSocSec Then Elist.Add(pbExclude.IsFedXSs)
            If Dr.FedXMediCare Then Elist.Add(pbExclude.IsFedXMc)
            ' Excluding withholding wins over a flat rate. FedFlatRate is copied only when
            ' federal withholding is not excluded.
            If Dr.FedXWH Then
                Elist.Add(pbExclude.IsFedXWh)
            ElseIf Dr.FedUseFlatRate Then
                El.FedFlatRate = Dr.FedFlatRate
            End If
        End If

        If Dr.StateNonTaxable Then
            El.StateNonTaxable = True
            'no need to check other flags
        Else
            If Dr.StateXOther1 Then Elist.Add(pbExclude.IsStateXOther1)
            If Dr.StateXOther2 Then Elist.Add(pbExclude.IsStateXOther2)
            If Dr.StateXOther3 Then Elist.Add(pbExclude.IsStateXOther3)
            If Dr.StateXOther4 Then Elist.Add(pbExclude.IsStateXOther4)
            ' Same rule for state: excluding withholding wins over StateFlatRate.
            If Dr.StateXWH Then
                Elist.Add(pbExclude.IsStateXWh)
            ElseIf Dr.StateUseFlatRate Then
                El.StateFlatRate = Dr.StateFlatRate
            End If
        End If

        ' Exclude is called once with all exclusions, and not at all when none apply.
        If Elist.Count > 0 Then El.Exclude(Elist.ToArray)

    End Sub
End Class
