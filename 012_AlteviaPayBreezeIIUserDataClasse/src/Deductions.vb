' Loads deduction descriptions from an XML file into a typed data table and keeps three views of
' them in step: the table, a sorted list keyed by the upper-cased description, and an
' auto-complete collection in the same sorted order. Add, Remove and Update take a position from
' IndexOfKey on the sorted list and use it in the other two views, so rows should be changed only
' through this class. Save writes the table back unless loading marked it read-only. Option
' Compare Text makes the string equality tests here ignore case.
Option Compare Text
Imports System.IO
Imports System.Windows.Forms

Public Class Deductions
   Private mUserdata As New UserDataSet
   Private mDedTable As UserDataSet.DedDescDataTableDataTable = mUserdata.DedDescDataTable
   Private mDedList As New SortedList(Of String, UserDataSet.DedDescDataTableRow)
   Friend mDedAutoComplete As New AutoCompleteStringCollection()

   ''' <summary>
   ''' Set when the file is read-only on disk, when reading it fails, or when it is EarnTypes.xml in
   ''' the application folder. Save then does nothing.
   ''' </summary>
   Friend mIsReadOnly As Boolean = False
   Friend mFileExisted As Boolean = True

   Friend Sub New(ThePath As String)
      If Not File.Exists(ThePath) Then
         mFileExisted = False
      Else
         Dim DedInfo As New FileInfo(ThePath)
         mIsReadOnly = DedInfo.IsReadOnly
         DedInfo = Nothing

         Dim DataStream As New FileStream(ThePath, FileMode.Open, FileAccess.Read)
         Try
            mDedTable.ReadXml(DataStream)
         Catch ex As Exception
            MessageBox.Show(ex.ToString)
            ' Marking the data read-only stops Save from overwriting a file that could not be
            ' loaded.
            mIsReadOnly = True
         Finally
            DataStream.Close()
         End Try

         '---- Set up the list of deductions and the auto-complete list
         For Each Dr As UserDataSet.DedDescDataTableRow In mDedTable.Rows
            ' Keys are upper-cased, so two descriptions that differ only in case make Add throw.
            mDedList.Add(Dr.Description.ToUpper, Dr)
         Next

         ' Filled from the sorted values so that auto-complete indices match the sorted list's
         ' indices.
         For Each Dr As UserDataSet.DedDescDataTableRow In mDedList.Values
            mDedAutoComplete.Add(Dr.Description)
         Next

         If ThePath = My.Application.Info.DirectoryPath & "\EarnTypes.xml" Then
            mIsReadOnly = True
         End If
      End If
   End Sub

   Public Sub Save(Path As String)
      If IsReadOnly Then Return
      Dim FS As New FileStream(Path, FileMode.Create)
      Try
         mDedTable.WriteXml(FS, False)
      Finally
         FS.Close()
      End Try
   End Sub


   Public ReadOnly Property IsReadOnly As Boolean
      Get
         Return mIsReadOnly
      End Get
   End Property

   Public ReadOnly Property AutoCompleteList As AutoCompleteStringCollection
      Get
         Return mDedAutoComplete
      End Get
   End Property

   Public Sub Add(Dr As UserDataSet.DedDescDataTableRow)
      ' Only detached rows, such as those from GetRow, are accepted. Example: with keys DENTAL and
      ' VISION, adding Medical gives the key MEDICAL at index 1, so the row goes to position 1 in
      ' the table and in the auto-complete list.
      If Dr.RowState <> DataRowState.Detached Then Return
      Dim Desc As String = Dr.Description.ToUpper

      If String.IsNullOrEmpty(Desc) Then Return

      mDedList.Add(Desc, Dr)
      Dim Indx As Integer = mDedList.IndexOfKey(Desc)
      mDedTable.Rows.InsertAt(Dr, Indx)
      mDedAutoComplete.Insert(Indx, Dr.Description)
   End Sub

   Public Sub Remove(Desc As String)
      '--- Locate this description
      Dim Indx As Integer = mDedList.IndexOfKey(Desc.ToUpper)
      ' Desc must be present, because IndexOfKey returns -1 for a missing key and Values(-1)
      ' throws.
      mDedTable.Rows.Remove(mDedList.Values(Indx))
      mDedList.Remove(Desc.ToUpper)
      mDedAutoComplete.RemoveAt(Indx)
   End Sub


   Public Sub Clear()
      mDedTable.Clear()
      mDedList.Clear()
      mDedAutoComplete.Clear()
   End Sub

   Public Function GetRow(Desc As String) As UserDataSet.DedDescDataTableRow

      If mDedList.ContainsKey(Desc.ToUpper) Then Return mDedList.Values(mDedList.IndexOfKey(Desc.ToUpper))

      ' An unknown description produces a new row that is not yet in the table; passing it to Add
      ' inserts it.
      Dim Dr As UserDataSet.DedDescDataTableRow = mDedTable.NewRow
      Dr(0) = Desc
      Return Dr
   End Function

   Public Function Update(Desc As String, ExistingDR As UserDataSet.DedDescDataTableRow) As UserDataSet.DedDescDataTableRow

      '----------------------------------------------------------------------------------------
      '--- Returns the row in the description table for the new description of ExistingDR
      '--- If ExistingDR is null then this is a new Description
      '----------------------------------------------------------------------------------------
      If ExistingDR Is Nothing Then Return GetRow(Desc)

      '--- Return the Existing DR if the description has not been changed
      If Desc = ExistingDR.Description Then Return ExistingDR

      '---------------------------------------------------------------------------
      If String.IsNullOrEmpty(Desc) Then
         ' If the description is cleared on a row that was never added, that row is returned.
         ' Otherwise a fresh blank row is returned and the existing row stays in the table.
         If ExistingDR.RowState = DataRowState.Detached Then Return ExistingDR
         Return mDedTable.NewRow
      End If

      If mDedList.ContainsKey(Desc.ToUpper) Then Return mDedList.Values(mDedList.IndexOfKey(Desc.ToUpper))
      Dim Dr As UserDataSet.DedDescDataTableRow
      ' Unlike GetRow, a new description is added to all three views right away, and ExistingDR is
      ' left in place.
      Dr = mDedTable.NewRow
      Dr.Description = Desc

      '--- Add in the new one
      mDedList.Add(Desc.ToUpper, Dr)
      Dim Indx As Integer = mDedList.IndexOfKey(Desc.ToUpper)

      mDedTable.Rows.InsertAt(Dr, Indx)
      mDedAutoComplete.Insert(Indx, Dr.Description)
      Return Dr
   End Function

End Class
