''' <summary>
''' The user's data as EarningsTypes and Deductions read and write it: the earnings types
''' (EarnTypes.xml) and the deduction descriptions (DedDesc.xml), one table each. Description is
''' the first column of both; the flags of an earnings type default to False and its rates to 0.
''' </summary>
Public Class UserDataSet
    Inherits DataSet

    ''' <summary>
    ''' Both tables are created with the data set, and the two properties below return these same
    ''' instances.
    ''' </summary>
    Private mEarnTypes As New EarnTypesDataTableDataTable
    Private mDedDesc As New DedDescDataTableDataTable

    Public Sub New()
        ' DataSetName is the root element when the set is written or read as XML.
        DataSetName = "UserDataSet"
        ' Each table's name comes from its constructor, so Tables("EarnTypes") and
        ' Tables("DedDesc") find them.
        Tables.Add(mEarnTypes)
        Tables.Add(mDedDesc)
    End Sub

    Public ReadOnly Property EarnTypesDataTable() As EarnTypesDataTableDataTable
        Get
            Return mEarnTypes
        End Get
    End Property

    Public ReadOnly Property DedDescDataTable() As DedDescDataTableDataTable
        Get
            Return mDedDesc
        End Get
    End Property

    Public Class EarnTypesDataTableDataTable
        Inherits DataTable

        Public Sub New()
            ' The table name is also the element name of each row in the XML.
            MyBase.New("EarnTypes")
            ' Description has no default, so a new row holds DBNull there until it is set; set it
            ' before reading the Description property.
            Columns.Add("Description", GetType(String))
            ' The columns end up as Description, then 19 Boolean flags in this order, then the two
            ' Double rates: 22 in all.
            For Each name As String In New String() {"IsImputed", "X401K", "X401KCatchUp", "X125", "XHSA", "XCalcDed1", "XCalcDed2", "FedNonTaxable", "FedXSocSec", "FedXMediCare", "FedXWH", "FedUseFlatRate", "StateNonTaxable", "StateXOther1", "StateXOther2", "StateXOther3", "StateXOther4", "StateXWH", "StateUseFlatRate"}
                ' Columns.Add returns the new DataColumn, whose DefaultValue fills the flag in
                ' every row made by NewRow.
                Columns.Add(name, GetType(Boolean)).DefaultValue = False
            Next
            ' The rates default to 0.0, a Double that matches the column type.
            For Each name As String In New String() {"FedFlatRate", "StateFlatRate"}
                Columns.Add(name, GetType(Double)).DefaultValue = 0.0
            Next
        End Sub

        ''' <summary>
        ''' This and NewRowFromBuilder make the table build EarnTypesDataTableRow objects, so rows
        ''' from NewRow or from loaded data can be cast to the typed row.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(EarnTypesDataTableRow)
        End Function

        ''' <summary>
        ''' DataTable calls this whenever it makes a row, passing the builder the Friend row
        ''' constructor needs.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New EarnTypesDataTableRow(builder)
        End Function
    End Class

    ''' <summary>
    ''' Each property reads and writes the column of the same name through the row indexer,
    ''' converting with CStr, CBool or CDbl.
    ''' </summary>
    Public Class EarnTypesDataTableRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so outside code gets rows from the table's NewRow and never builds them
        ''' directly.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Description() As String
            Get
                Return CStr(Me("Description"))
            End Get
            Set(ByVal value As String)
                Me("Description") = value
            End Set
        End Property

        ''' <summary>
        ''' Rows from NewRow read False here until the flag is set, because of the column default.
        ''' </summary>
        Public Property IsImputed() As Boolean
            Get
                Return CBool(Me("IsImputed"))
            End Get
            Set(ByVal value As Boolean)
                Me("IsImputed") = value
            End Set
        End Property

        Public Property X401K() As Boolean
            Get
                Return CBool(Me("X401K"))
            End Get
            Set(ByVal value As Boolean)
                Me("X401K") = value
            End Set
        End Property

        Public Property X401KCatchUp() As Boolean
            Get
                Return CBool(Me("X401KCatchUp"))
            End Get
            Set(ByVal value As Boolean)
                Me("X401KCatchUp") = value
            End Set
        End Property

        Public Property X125() As Boolean
            Get
                Return CBool(Me("X125"))
            End Get
            Set(ByVal value As Boolean)
                Me("X125") = value
            End Set
        End Property

        Public Property XHSA() As Boolean
            Get
                Return CBool(Me("XHSA"))
            End Get
            Set(ByVal value As Boolean)
                Me("XHSA") = value
            End Set
        End Property

        Public Property XCalcDed1() As Boolean
            Get
                Return CBool(Me("XCalcDed1"))
            End Get
            Set(ByVal value As Boolean)
                Me("XCalcDed1") = value
            End Set
        End Property

        Public Property XCalcDed2() As Boolean
            Get
                Return CBool(Me("XCalcDed2"))
            End Get
            Set(ByVal value As Boolean)
                Me("XCalcDed2") = value
            End Set
        End Property

        Public Property FedNonTaxable() As Boolean
            Get
                Return CBool(Me("FedNonTaxable"))
            End Get
            Set(ByVal value As Boolean)
                Me("FedNonTaxable") = value
            End Set
        End Property

        Public Property FedXSocSec() As Boolean
            Get
                Return CBool(Me("FedXSocSec"))
            End Get
            Set(ByVal value As Boolean)
                Me("FedXSocSec") = value
            End Set
        End Property

        Public Property FedXMediCare() As Boolean
            Get
                Return CBool(Me("FedXMediCare"))
            End Get
            Set(ByVal value As Boolean)
                Me("FedXMediCare") = value
            End Set
        End Property

        Public Property FedXWH() As Boolean
            Get
                Return CBool(Me("FedXWH"))
            End Get
            Set(ByVal value As Boolean)
                Me("FedXWH") = value
            End Set
        End Property

        Public Property FedUseFlatRate() As Boolean
            Get
                Return CBool(Me("FedUseFlatRate"))
            End Get
            Set(ByVal value As Boolean)
                Me("FedUseFlatRate") = value
            End Set
        End Property

        Public Property StateNonTaxable() As Boolean
            Get
                Return CBool(Me("StateNonTaxable"))
            End Get
            Set(ByVal value As Boolean)
                Me("StateNonTaxable") = value
            End Set
        End Property

        Public Property StateXOther1() As Boolean
            Get
                Return CBool(Me("StateXOther1"))
            End Get
            Set(ByVal value As Boolean)
                Me("StateXOther1") = value
            End Set
        End Property

        Public Property StateXOther2() As Boolean
            Get
                Return CBool(Me("StateXOther2"))
            End Get
            Set(ByVal value As Boolean)
                Me("StateXOther2") = value
            End Set
        End Property

        Public Property StateXOther3() As Boolean
            Get
                Return CBool(Me("StateXOther3"))
            End Get
            Set(ByVal value As Boolean)
                Me("StateXOther3") = value
            End Set
        End Property

        Public Property StateXOther4() As Boolean
            Get
                Return CBool(Me("StateXOther4"))
            End Get
            Set(ByVal value As Boolean)
                Me("StateXOther4") = value
            End Set
        End Property

        Public Property StateXWH() As Boolean
            Get
                Return CBool(Me("StateXWH"))
            End Get
            Set(ByVal value As Boolean)
                Me("StateXWH") = value
            End Set
        End Property

        Public Property StateUseFlatRate() As Boolean
            Get
                Return CBool(Me("StateUseFlatRate"))
            End Get
            Set(ByVal value As Boolean)
                Me("StateUseFlatRate") = value
            End Set
        End Property

        ''' <summary>
        ''' The getter converts the stored Double back with CDbl, and a new row reads 0.
        ''' </summary>
        Public Property FedFlatRate() As Double
            Get
                Return CDbl(Me("FedFlatRate"))
            End Get
            Set(ByVal value As Double)
                Me("FedFlatRate") = value
            End Set
        End Property

        Public Property StateFlatRate() As Double
            Get
                Return CDbl(Me("StateFlatRate"))
            End Get
            Set(ByVal value As Double)
                Me("StateFlatRate") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The deduction table holds only the Description column and follows the same typed-row pattern
    ''' as EarnTypes.
    ''' </summary>
    Public Class DedDescDataTableDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("DedDesc")
            Columns.Add("Description", GetType(String))
        End Sub

        Protected Overrides Function GetRowType() As Type
            Return GetType(DedDescDataTableRow)
        End Function

        ''' <summary>
        ''' Returns the typed row so DedDesc rows can be cast to DedDescDataTableRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New DedDescDataTableRow(builder)
        End Function
    End Class

    Public Class DedDescDataTableRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' As with earnings types, a new row holds DBNull here until Description is set.
        ''' </summary>
        Public Property Description() As String
            Get
                Return CStr(Me("Description"))
            End Get
            Set(ByVal value As String)
                Me("Description") = value
            End Set
        End Property
    End Class
End Class
