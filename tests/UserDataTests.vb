Imports Altevia.PayBreezeII.UserDataClasses
Imports Altevia.TaxEngine.pbInterfaces2
Imports Xunit

''' <summary>
''' The host's earnings types and deduction descriptions (part 012), kept in XML files and mapped
''' onto the engine's earnings lines.
''' </summary>
Public Class UserDataTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own random folder under the
    ''' temp path and never sees another test's files.
    ''' </summary>
    Private ReadOnly mDir As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)

    Public Sub New()
        IO.Directory.CreateDirectory(mDir)
    End Sub

    ''' <summary>
    ''' Deleting recursively removes the XML files the test wrote. A file left read-only would make
    ''' this fail, which is why ErrorPathsOfEarningsTypes clears the attribute again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(mDir, True)
    End Sub

    ''' <summary>
    ''' Writes EarnTypes.xml with one row per description, each built by GetRow and then added. It
    ''' saves the file and returns the path so that a test can reopen it as a fresh EarningsTypes.
    ''' </summary>
    Private Function TypesFile(ByVal ParamArray types() As String) As String
        Dim path As String = IO.Path.Combine(mDir, "EarnTypes.xml")
        Dim et As New EarningsTypes(path)
        For Each t As String In types
            et.Add(et.GetRow(t))
        Next
        et.Save(path)
        Return path
    End Function

    ''' <summary>
    ''' Without files beside the executable, UserData reads and saves the user's application-data
    ''' folder (files found there are kept and put back).
    ''' </summary>
    <Fact>
    Public Sub UserDataSavesAndReadsTheUsersFiles()
        Dim folder As String = IO.Path.GetDirectoryName(Windows.Forms.Application.UserAppDataPath)
        Dim files() As String = {IO.Path.Combine(folder, "EarnTypes.xml"), IO.Path.Combine(folder, "DedDesc.xml")}
        Dim kept As Byte()() = files.Select(Function(f) If(IO.File.Exists(f), IO.File.ReadAllBytes(f), Nothing)).ToArray
        Try
            Dim ud As New UserData()
            ud.EarningsTypes.Add(ud.EarningsTypes.GetRow("Test pay"))
            ud.Deductions.Add(ud.Deductions.GetRow("Test deduction"))
            ud.Save()
            Dim back As New UserData()
            ' A second UserData reads the saved files, so these checks prove the save and the load
            ' together.
            Assert.Contains("Test pay", back.EarningsTypes.AutoCompleteList.Cast(Of String))
            Assert.Contains("Test deduction", back.Deductions.AutoCompleteList.Cast(Of String))
        Finally
            For i As Integer = 0 To 1
                If kept(i) Is Nothing Then IO.File.Delete(files(i)) Else IO.File.WriteAllBytes(files(i), kept(i))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub EarningsTypesAreKeptInStepAndSavedBack()
        Dim path As String = TypesFile("Salary", "bonus")
        Dim et As New EarningsTypes(path)
        ' AutoCompleteList is sorted without regard to case, putting "bonus" before "Salary". An
        ' ordinal sort would put "Salary" first.
        Assert.Equal(New String() {"bonus", "Salary"}, et.AutoCompleteList.Cast(Of String).ToArray)
        ' GetRow matches an existing description without regard to case and returns the stored
        ' row, with the stored spelling.
        Assert.Equal("Salary", et.GetRow("SALARY").Description)
        Assert.Same(et.GetRow("Salary"), et.Update("Salary", et.GetRow("bonus")))
        ' Updating under a new description adds a row: the table goes from 2 rows to 3.
        Dim renamed = et.Update("Commission", et.GetRow("bonus"))
        Assert.Equal(3, et.EarnTable.Rows.Count)
        et.Remove("Salary")
        Assert.Equal(New String() {"bonus", "Commission"}, et.AutoCompleteList.Cast(Of String).ToArray)
        ' EarnTable keeps insertion order (Salary, bonus, Commission), while the list stays
        ' sorted. Removing Salary moves Commission from index 2 to 1.
        Assert.Equal("Commission", et.EarnTable.Rows(1)(0))
        et.Save(path)
        Assert.Equal(2, New EarningsTypes(path).EarnTable.Rows.Count)
        et.Clear()
        Assert.Equal(0, et.AutoCompleteList.Count)
    End Sub

    ''' <summary>
    ''' The duplicate check ignores case: a row renamed "SALARY" is refused. Removing an unknown
    ''' description throws. A missing file gives an empty, writable table, and a read-only file is
    ''' reported through IsReadOnly.
    ''' </summary>
    <Fact>
    Public Sub ErrorPathsOfEarningsTypes()
        Dim path As String = TypesFile("Salary")
        Dim et As New EarningsTypes(path)
        Dim again = et.GetRow("Tips")
        again.Description = "SALARY"
        Assert.Throws(Of ArgumentException)(Sub() et.Add(again))
        Assert.ThrowsAny(Of Exception)(Sub() et.Remove("Tips"))
        Dim missing As New EarningsTypes(IO.Path.Combine(mDir, "none.xml"))
        Assert.Equal(0, missing.EarnTable.Rows.Count)
        Assert.False(missing.IsReadOnly)
        IO.File.SetAttributes(path, IO.FileAttributes.ReadOnly)
        Dim locked As New EarningsTypes(path)
        Assert.True(locked.IsReadOnly)
        ' The attribute is cleared so that Dispose can delete the folder.
        IO.File.SetAttributes(path, IO.FileAttributes.Normal)
    End Sub

    <Fact>
    Public Sub DeductionsAreKeptInStep()
        Dim path As String = IO.Path.Combine(mDir, "DedDesc.xml")
        Dim d As New Deductions(path)
        d.Add(d.GetRow("Union dues"))
        d.Add(d.GetRow("Garnishment"))
        Dim again = d.GetRow("Loan")
        again.Description = "union DUES"
        Assert.Throws(Of ArgumentException)(Sub() d.Add(again))
        d.Save(path)
        Dim back As New Deductions(path)
        ' After the reload, Garnishment sorts ahead of Union dues, and lookups and removals by
        ' description ignore case.
        Assert.Equal("Garnishment", back.AutoCompleteList.Item(0))
        Assert.Equal("Union dues", back.GetRow("UNION DUES").Description)
        back.Remove("Garnishment")
        Assert.Equal(1, back.AutoCompleteList.Count)
        back.Remove("union DUES")
        Assert.Equal(0, back.AutoCompleteList.Count)
        ' Update with Nothing as the source row still returns a row carrying the description
        ' given.
        Assert.Equal("Loan", back.Update("Loan", Nothing).Description)
        back.Clear()
        Assert.Equal(0, back.AutoCompleteList.Count)
    End Sub

    <Fact>
    Public Sub AnEarningsTypeBecomesAnEarningsLineOfTheEngine()
        Dim et As New EarningsTypes(IO.Path.Combine(mDir, "none.xml"))
        Dim bonus = et.GetRow("Bonus")
        ' A row fresh from GetRow has no flags set. Setting the flat rate and the exclusions makes
        ' HasFlags true.
        Assert.False(et.HasFlags(bonus))
        bonus.FedUseFlatRate = True
        bonus.FedFlatRate = 0.22
        bonus.FedXSocSec = True
        bonus.StateXWH = True
        Assert.True(et.HasFlags(bonus))
        Dim w = WrapperTests.Engine("CA", 0)
        ' MapDataRowToEarnings copies the row's settings onto a 1000 earnings line of a weekly CA
        ' engine. The flat 0.22 gives 1000 × 0.22 = 220 federal, and the social security and state
        ' withholding exclusions give 0. Medicare, not excluded, stays at 1000 × 0.0145 = 14.5.
        et.MapDataRowToEarnings(bonus, w.Earnings.Add(1000))
        w.Calculate()
        Assert.Equal(220.0, w.FedWH)
        Assert.Equal(0.0, w.FedSSTax)
        Assert.Equal(0.0, w.StWH)
        Assert.Equal(14.5, w.FedMediCareTax)
    End Sub

    <Fact>
    Public Sub EarningsTypeIsCreatedOnlyWithADescription()
        ' An empty description yields Nothing instead of a type. A new type starts with
        ' ExcludeFromFedWH off.
        Assert.Null(EarningsType.Create(""))
        Dim t As EarningsType = EarningsType.Create("Tips")
        Assert.Equal("Tips", t.Description)
        Assert.False(t.ExcludeFromFedWH)
    End Sub
End Class
