' Wraps a year-specific tax catalog selector that it loads by reflection from a sibling assembly
' named with the year's last two digits, and forwards the interface members to it. The shared
' constructor scans this assembly's folder once to find which years have an assembly, and every
' loading path checks against that list. The two Select methods load a different year's selector
' when the date's year differs from the current one, so the instance's year changes as a side
' effect. Clone copies fields shallowly, so a clone shares the wrapped selector until either one
' reloads.
Option Compare Text
Imports System

Public Class Catalog
  Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter
  Implements ICloneable

  ''' <summary>
  ''' Selector that every interface member delegates to; replaced whenever GetCatalog runs.
  ''' </summary>
  Private mCatalog As Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter
  ''' <summary>
  ''' Year of the loaded selector; the Select methods compare dates against it to decide whether to
  ''' reload.
  ''' </summary>
  Private mCatalogYear As Integer
  ''' <summary>
  ''' Years whose assembly was found, newest first because each hit is inserted at index 0; filled
  ''' once and shared by all instances.
  ''' </summary>
  Private Shared mCatalogYears As New List(Of Integer)
  Private PBStarted As Boolean
  ''' <summary>
  ''' Stored by the Friend constructor and handed to the selector's constructor.
  ''' </summary>
  Private mDemo As Boolean
  Private mRegion As Integer
  ' Shared version
  Shared Sub New()
    Dim BaseName As String = "TaxCatalog"
    Dim EndYear As Integer = Now.Year + 1
    ' In 2025 this checks 2008 through 2026; for 2013 it looks for TaxCatalog13.dll.
    For Yr As Integer = 2008 To EndYear
      Dim AssemblyName As String = BaseName & String.Format("{0:00}", Yr Mod 100) & ".dll"
      Dim CheckPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
      ' Keeps the folder part by cutting at this assembly's own file name, so the year assemblies
      ' must sit beside TaxCatalog.dll.
      CheckPath = CheckPath.Substring(0, CheckPath.LastIndexOf("TaxCatalog.dll"))
      CheckPath &= AssemblyName
      If System.IO.File.Exists(CheckPath) Then
        mCatalogYears.Insert(0, Yr)
      End If
    Next
  End Sub
  Public Sub New()
    mCatalog = GetCatalog(Now)
  End Sub
  Public Sub New(ByVal d As Date)
    mCatalog = GetCatalog(d)
  End Sub
  ''' <summary>
  ''' Builds the selector with demo and region arguments and throws before loading anything if the
  ''' year has no assembly.
  ''' </summary>
  Friend Sub New(ByVal TheYear As Integer, ByVal TheRegion As Integer, ByVal Demo As Boolean)
    PBStarted = True
    If Not mCatalogYears.Contains(TheYear) Then
      Dim msg As String = String.Format("Catalog for the year {0} was not found.", TheYear)
      Throw New Exception(msg)
    End If
    mCatalogYear = TheYear
    mRegion = TheRegion
    mDemo = Demo
    Dim BaseName As String = "TaxCatalog" & String.Format("{0:00}", TheYear Mod 100)
    Dim SelectorName As String = "Selector" & String.Format("{0:00}", TheYear Mod 100)
    ' this will load the catalog and the selector
    Dim AssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly.Location
    AssemblyName = AssemblyName.Substring(0, AssemblyName.LastIndexOf("TaxCatalog.dll"))
    AssemblyName &= BaseName & ".dll"
    ' Its all in one now
    Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(AssemblyName)
    Dim FullName As String = SelectorName
    ' The order must match the selector constructor's (Boolean, Integer) parameters, because
    ' Activator picks the constructor from these values.
    Dim az() As Object = {Demo, TheRegion}
    Dim typ2 As System.Type = Nothing
    ' For 2019 this gives "Altevia.TaxEngine.TaxCatalog19.Selector19".
    FullName = "Altevia.TaxEngine." & BaseName & "." & SelectorName
    typ2 = asm.GetType(FullName)
    If typ2 Is Nothing Then
      Throw New Exception("GetType(" & FullName & ") in Selector returned nothing")
    End If
    Try
      Dim ITaxObject As Object = Activator.CreateInstance(typ2, az)
      mCatalog = CType(ITaxObject, Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter)
    Catch ex As Exception
      ' Only the message is carried over; the original exception is not attached as an inner
      ' exception.
      Throw New Exception("Activator.CreateInstance threw exception: " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Uses the parameterless selector constructor and sets mCatalog and mCatalogYear itself as well
  ''' as returning the selector.
  ''' </summary>
  Private Function GetCatalog(ByVal d As Date) As Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter
    Dim TheYear As Integer = d.Year
    If Not mCatalogYears.Contains(TheYear) Then
      Dim msg As String = String.Format("Catalog for the year {0} was not found.", TheYear)
      Throw New Exception(msg)
    End If
    Dim BaseName As String = "TaxCatalog" & String.Format("{0:00}", TheYear Mod 100)
    Dim SelectorName As String = "Selector" & String.Format("{0:00}", TheYear Mod 100)
    Dim AssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly.Location
    AssemblyName = AssemblyName.Substring(0, AssemblyName.LastIndexOf("TaxCatalog.dll"))
    AssemblyName &= BaseName & ".dll"
    Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(AssemblyName)
    Dim FullName As String = SelectorName
    Dim typ2 As System.Type
    FullName = "Altevia.TaxEngine." & BaseName & "." & SelectorName
    typ2 = asm.GetType(FullName)
    Dim ITaxObject As Object = Activator.CreateInstance(typ2)
    mCatalog = CType(ITaxObject, Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter)
    mCatalogYear = TheYear
    Return mCatalog
  End Function

  Public ReadOnly Property CatalogRevisions() As Altevia.TaxEngine.pbInterfaces2.ICatalogRevision() Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.CatalogRevisions
    Get
      Return mCatalog.CatalogRevisions
    End Get
  End Property
  Public ReadOnly Property HelpFileName() As String Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.HelpFileName
    Get
      Return mCatalog.HelpFileName
    End Get
  End Property
  Public ReadOnly Property LicensedObjects() As Altevia.TaxEngine.pbInterfaces2.ILicensedTaxObjects Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.LicensedObjects
    Get
      Return mCatalog.LicensedObjects
    End Get
  End Property
  Public Function SelectByEffectivityDate(ByVal Obj As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId, ByVal EffDate As Date) As Altevia.TaxEngine.pbInterfaces2.ITaxObject Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.SelectByEffectivityDate
    ' With mCatalogYear 2019 and EffDate 1 Mar 2020 this loads TaxCatalog20, or throws if 2020 is
    ' not in the list. The new selector is built without the stored demo and region values.
    If Not EffDate.Year = mCatalogYear Then
      mCatalog = GetCatalog(EffDate)
    End If
    Return mCatalog.SelectByEffectivityDate(Obj, EffDate)
  End Function

  Public Function SelectByImplementationDate(ByVal Obj As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId, ByVal ImpDate As Date) As Altevia.TaxEngine.pbInterfaces2.ITaxObject Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.SelectByImplementationDate
    ' Same year check as SelectByEffectivityDate, keyed on the implementation date.
    If Not ImpDate.Year = mCatalogYear Then
      mCatalog = GetCatalog(ImpDate)
    End If
    Return mCatalog.SelectByImplementationDate(Obj, ImpDate)
  End Function
  Public ReadOnly Property TaxCatalogRevisionCode() As String Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.TaxCatalogRevisionCode
    Get
      Return mCatalog.TaxCatalogRevisionCode
    End Get
  End Property
  Public ReadOnly Property IsDemo() As Boolean Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.IsDemo
    Get
      Return mCatalog.IsDemo
    End Get
  End Property
  Public ReadOnly Property Region() As Integer Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.Region
    Get
      Return mCatalog.Region
    End Get
  End Property
  ''' <summary>
  ''' Returns a copy of the list, newest year first.
  ''' </summary>
  Public Shared ReadOnly Property AvailableYears() As Integer()
    Get
      Return mCatalogYears.ToArray
    End Get
  End Property
  Public Shared ReadOnly Property AllCatalogRevisions() As List(Of List(Of Altevia.TaxEngine.pbInterfaces2.ICatalogRevision))
    Get
      ' Static local cache that persists across calls. An empty result is never cached, so when no
      ' years exist every call rescans.
      Static AllElements As New List(Of List(Of Altevia.TaxEngine.pbInterfaces2.ICatalogRevision))
      If AllElements.Count > 0 Then Return AllElements
      ' Results are collected separately and added to the cache only after every year loads, so an
      ' exception leaves the cache empty and the next call retries.
      Dim Loaded As New List(Of List(Of Altevia.TaxEngine.pbInterfaces2.ICatalogRevision))
      For Each i As Integer In mCatalogYears
        Dim BaseName As String = "TaxCatalog" & String.Format("{0:00}", i Mod 100)
        Dim SelectorName As String = "Selector" & String.Format("{0:00}", i Mod 100)
        ' Like the other loaders, this one looks in this assembly's folder.
        Dim AssemblyName As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        AssemblyName &= "\" & BaseName & ".dll"
        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(AssemblyName)
        Dim FullName As String = "Altevia.TaxEngine." & BaseName & "." & SelectorName
        Dim typ2 As System.Type
        typ2 = asm.GetType(FullName)
        ' Every year's selector is created with demo False and region 1.
        Dim az() As Object = {False, 1}
        Dim ITaxObject As Object = Activator.CreateInstance(typ2, az)
        Dim actlg As Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter = CType(ITaxObject, Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter)
        Dim elmnts As New List(Of Altevia.TaxEngine.pbInterfaces2.ICatalogRevision)
        elmnts.AddRange(actlg.CatalogRevisions)
        Loaded.Add(elmnts)
      Next
      AllElements.AddRange(Loaded)
      Return AllElements
    End Get
  End Property
  Public ReadOnly Property TaxYear() As Integer Implements Altevia.TaxEngine.pbInterfaces2.ITaxObjSelecter.TaxYear
    Get
      ' Reflects the year of the most recent load, which the Select methods can change.
      Return mCatalogYear
    End Get
  End Property
  Public Function Clone() As Object Implements ICloneable.Clone
    ' Shallow copy: the clone references the same selector object.
    Return Me.MemberwiseClone
  End Function
End Class
