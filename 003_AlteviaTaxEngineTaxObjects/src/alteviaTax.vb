' Holds the state of one tax being calculated: the chosen description and definition, the filing
' status, the earnings and tax amounts, and the raw answers to the description's UI prompts.
' Callers first set TaxDescription and call SetValueSize, and then write each prompt through
' PromptValues. Each prompt write is checked against the prompt at the same position in
' TaxDescription.UIPrompts and then applied to the status, added tax, override rate or selected
' definition. Writing a definition, whether directly or through a prompt, resets OverRideRate, so
' the order of prompt writes decides which override survives. Option Compare Text makes string
' comparisons with = ignore case, including the empty-index test in ViewTaxTable.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTax
    Implements ICloneable
    Implements ITax

    Private mTaxDescription As alteviaTaxDescription
    Private mSelectedDefinition As alteviaTaxDefinition
    Private mSelectedStatus As String
    Private mWholeDollarRound As Boolean
    Private mCalcDesc As New List(Of String)
    ''' <summary>
    ''' Starts at -1, and SelectedDefinition puts it back to -1 each time a definition is assigned.
    ''' </summary>
    Private mOverRideRate As Double = -1.0#
    Private mTaxableEarnings As Double
    Private mYearToDateEarnings As Double
    Private mTax As Double
    Private mAddedTax As Double
    Private mAddedFlatTax As Double
    Private mFlatRateExcludedEarnings As Double
    Private mLocked As Boolean
    Private mDescribeCalc As Boolean
    Private mPromptValues() As Object

    Public Property TaxDescription() As alteviaTaxDescription
        Get
            Return mTaxDescription
        End Get
        Set(ByVal value As alteviaTaxDescription)
            mTaxDescription = value
        End Set
    End Property
    Public Property SelectedDefinition() As alteviaTaxDefinition
        Get
            Return mSelectedDefinition
        End Get
        Set(ByVal value As alteviaTaxDefinition)
            mSelectedDefinition = value
            ' Any override rate given earlier is dropped here. If a table-selection prompt is
            ' written after an override-rate prompt, the override is lost.
            OverRideRate = -1.0#
        End Set
    End Property
    Public Property SelectedStatus() As String Implements ITax.SelectedStatus
        Get
            Return mSelectedStatus
        End Get
        Set(ByVal value As String)
            mSelectedStatus = value
        End Set
    End Property
    Public Property WholeDollarRound() As Boolean Implements ITax.WholeDollarRound
        Get
            Return mWholeDollarRound
        End Get
        Set(ByVal value As Boolean)
            mWholeDollarRound = value
        End Set
    End Property
    Public ReadOnly Property CalcDesc() As System.Collections.Generic.List(Of String)
        Get
            Return mCalcDesc
        End Get
    End Property
    Private ReadOnly Property CalcDesc1() As String() Implements ITax.CalcDesc
        Get
            ' An empty description list comes back to interface callers as Nothing, not as a
            ' zero-length array.
            If mCalcDesc.Count > 0 Then
                Return mCalcDesc.ToArray
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Property OverRideRate() As Double Implements ITax.OverRideRate
        Get
            Return mOverRideRate
        End Get
        Set(ByVal value As Double)
            mOverRideRate = value
        End Set
    End Property
    Public Property TaxableEarnings() As Double Implements ITax.TaxableEarnings
        Get
            Return mTaxableEarnings
        End Get
        Set(ByVal value As Double)
            ' Rounds to cents with away-from-zero midpoints, so 10.125 is stored as 10.13 where
            ' banker's rounding would give 10.12. The other amount setters below apply the same
            ' rule.
            mTaxableEarnings = Math.Round(value, 2, MidpointRounding.AwayFromZero)
        End Set
    End Property
    Public Property YearToDateEarnings() As Double Implements ITax.YearToDateEarnings
        Get
            Return mYearToDateEarnings
        End Get
        Set(ByVal value As Double)
            mYearToDateEarnings = Math.Round(value, 2, MidpointRounding.AwayFromZero)
        End Set
    End Property
    Public Property Tax() As Double Implements ITax.Tax
        Get
            Return mTax
        End Get
        Set(ByVal value As Double)
            mTax = Math.Round(value, 2, MidpointRounding.AwayFromZero)
        End Set
    End Property
    Public Property AddedTax() As Double Implements ITax.AddedTax
        Get
            Return mAddedTax
        End Get
        Set(ByVal value As Double)
            mAddedTax = Math.Round(value, 2, MidpointRounding.AwayFromZero)
        End Set
    End Property
    Public Property AddedFlatTax() As Double Implements ITax.AddedFlatTax
        Get
            Return mAddedFlatTax
        End Get
        Set(ByVal value As Double)
            mAddedFlatTax = Math.Round(value, 2, MidpointRounding.AwayFromZero)
        End Set
    End Property
    Public Property FlatRateExcludedEarnings() As Double Implements ITax.FlatRateExcludedEarnings
        Get
            Return mFlatRateExcludedEarnings
        End Get
        Set(ByVal value As Double)
            mFlatRateExcludedEarnings = Math.Round(value, 2, MidpointRounding.AwayFromZero)
        End Set
    End Property
    Public Property Locked() As Boolean Implements ITax.Locked
        Get
            Return mLocked
        End Get
        Set(ByVal value As Boolean)
            mLocked = value
        End Set
    End Property
    Public Property DescribeCalc() As Boolean Implements ITax.DescribeCalc
        Get
            Return mDescribeCalc
        End Get
        Set(ByVal value As Boolean)
            mDescribeCalc = value
        End Set
    End Property
    Public Property PromptValues(ByVal Index As Integer) As Object Implements ITax.PromptValues
        Get
            ' mPromptValues stays Nothing until SetValueSize runs, so calling this before then
            ' fails on Length instead of reaching this check.
            If Index < 0 OrElse Index >= mPromptValues.Length Then Throw New ArgumentException("Index out of bounds")
            Return mPromptValues(Index)
        End Get
        Set(ByVal value As Object)
            If Index < 0 OrElse Index >= mPromptValues.Length Then Throw New ArgumentException("Index out of bounds")

            Dim blnValue As Boolean
            Dim dblValue As Double
            Dim intValue As Integer
            Dim strValue As String = ""

            ' Validation depends on the prompt at the same index in the description's UIPrompts,
            ' so prompt values must be indexed in that list's order.
            Dim mPrompt As alteviaPrompt = mTaxDescription.UIPrompts.Item(Index)
            ' Only the local that matches the prompt's ValueType receives the converted value. The
            ' others keep False, 0 or "", and those defaults are what the second Select sees for
            ' them.
            Select Case mPrompt.ValueType
                Case pbPromptValueType.pbBoolean
                    Try
                        blnValue = CBool(value)
                    Catch oX As Exception
                        Throw New ArgumentException("Type Boolean expected")
                    End Try
                Case pbPromptValueType.pbAmount, pbPromptValueType.pbPercent
                    Try
                        dblValue = CDbl(value)
                    Catch oX As Exception
                        Throw New ArgumentException("Type Double expected")
                    End Try
                    If mPrompt.ValueType = pbPromptValueType.pbPercent Then
                        ' Percent values are fractions that must lie strictly between -1 and 1.
                        ' For example, 0.05 is accepted, but 5 or exactly 1 throws.
                        If Math.Abs(dblValue) >= 1 Then
                            Throw New ArgumentException("Rate must be < 1 and > -1; " & dblValue.ToString)
                        End If
                    End If
                Case pbPromptValueType.pbInteger
                    Try
                        intValue = CInt(value)
                    Catch oX As Exception
                        Throw New ArgumentException("Type Integer expected")
                    End Try
                Case pbPromptValueType.pbString
                    Try
                        strValue = CStr(value)
                    Catch oX As Exception
                        Throw New ArgumentException("Type String expected")
                    End Try
            End Select

            ' This step runs only after conversion has succeeded, and it copies the value into the
            ' matching tax field according to the prompt's purpose.
            Select Case mPrompt.Type
                Case pbPromptType.pbMaritalStatusCode
                    Try
                        Dim mCodeDesc As alteviaCodeDescPair = Nothing
                        ' The pick-list lookup serves only as validation: an unknown code throws
                        ' before SelectedStatus changes.
                        mCodeDesc = mPrompt.PickList.Item(strValue)
                    Catch ex As Exception
                        Throw New Exception("Marital code not valid: " & strValue)
                    End Try
                    SelectedStatus = strValue
                Case pbPromptType.pbAddedAmtPromptCode
                    AddedTax = Math.Round(dblValue, 2, MidpointRounding.AwayFromZero)
                Case pbPromptType.pbOverRideRateCode
                    OverRideRate = dblValue
                Case pbPromptType.pbSelectDefPromptCode
                    OverRideRate = dblValue
                Case pbPromptType.pbSelectTaxTable
                    ' SelectDefinition goes through the SelectedDefinition setter, which resets
                    ' OverRideRate to -1.
                    SelectDefinition(strValue)
                Case pbPromptType.pbSelectStateTaxType
                    ' For tax types other than state, this prompt only records its value and does
                    ' not change the status.
                    If TaxDescription.TaxType = pbTaxType.pbStateTax Then SelectedStatus = strValue
            End Select
            ' The original unconverted value is stored, and only after every check has passed. A
            ' rejected write leaves the previous value in place.
            mPromptValues(Index) = value
        End Set
    End Property
    Public Sub SetValueSize(ByVal Size As Integer) Implements ITax.SetValueSize
        ' ReDim with Size gives indices 0 to Size, so Size + 1 slots, and it discards every value
        ' stored so far.
        ReDim mPromptValues(Size)
    End Sub
    Public Property LowIncomeExemptionAmt() As Double
        Get
            Return mLowIncomeExemptionAmt
        End Get
        Set(ByVal value As Double)
            mLowIncomeExemptionAmt = value
        End Set
    End Property
    Private mLowIncomeExemptionAmt As Double

    ''' <summary>
    ''' Looks up a definition by position or by name and makes it current. That also resets
    ''' OverRideRate.
    ''' </summary>
    Public Function SelectDefinition(ByVal Index As Integer) As alteviaTaxDefinition
        Dim mTaxDef As alteviaTaxDefinition = TaxDescription.TaxDefinitions(Index)
        SelectedDefinition = mTaxDef
        Return mTaxDef
    End Function
    Public Function SelectDefinition(ByVal Name As String) As alteviaTaxDefinition
        Dim mTaxDef As alteviaTaxDefinition = TaxDescription.TaxDefinitions(Name)
        SelectedDefinition = mTaxDef
        Return mTaxDef
    End Function

    Public ReadOnly Property ReqWholeDollarRound() As Boolean Implements ITax.ReqWholeDollarRound
        Get
            If SelectedDefinition IsNot Nothing Then
                Return SelectedDefinition.ReqWholeDollarRound
            End If
            ' If no definition is selected, the first definition of the description decides the
            ' rounding requirement.
            Return TaxDescription.TaxDefinitions(0).ReqWholeDollarRound
        End Get
    End Property
    Public ReadOnly Property ViewTaxTables() As String() Implements ITax.ViewTaxTables
        Get
            Return mSelectedDefinition.ViewTaxTables.ToArray
        End Get
    End Property
    Public ReadOnly Property ViewTaxTable(ByVal Index As String) As String() Implements ITax.ViewTaxTable
        Get
            ' An empty index falls back to the selected status. If there is no status, the call
            ' returns the list of all tables.
            If Index = "" Then
                If mSelectedStatus IsNot Nothing Then
                    Index = mSelectedStatus
                Else
                    Return ViewTaxTables
                End If
            End If
            Return mSelectedDefinition.ViewTaxTable(Index).ToArray
        End Get
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone copies references, so the clone shares TaxDescription, the selected
        ' definition and the mCalcDesc list with the original. Only the prompt array gets a copy
        ' of its own below.
        Dim mNewObj As alteviaTax = Me.MemberwiseClone
        If mPromptValues IsNot Nothing Then
            ReDim mNewObj.mPromptValues(mPromptValues.Length - 1)
            mPromptValues.CopyTo(mNewObj.mPromptValues, 0)
        End If
        Return mNewObj
    End Function

    ''' <summary>
    ''' The private members from here down expose the typed members under the interface's return
    ''' types and only forward each call.
    ''' </summary>
    Private Function SelectDefinition1(ByVal Index As Integer) As pbInterfaces2.ITaxDefinition Implements pbInterfaces2.ITax.SelectDefinition
        Return SelectDefinition(Index)
    End Function

    Private Function SelectDefinition2(ByVal Name As String) As pbInterfaces2.ITaxDefinition Implements pbInterfaces2.ITax.SelectDefinition
        Return SelectDefinition(Name)
    End Function

    Private ReadOnly Property SelectedDefinition1() As pbInterfaces2.ITaxDefinition Implements pbInterfaces2.ITax.SelectedDefinition
        Get
            Return SelectedDefinition
        End Get
    End Property

    Private ReadOnly Property TaxDescription1() As pbInterfaces2.ITaxDescription Implements pbInterfaces2.ITax.TaxDescription
        Get
            Return TaxDescription
        End Get
    End Property

    Private ReadOnly Property LowIncomeExemptionAmt1() As Double Implements pbInterfaces2.ITax.LowIncomeExemptionAmt
        Get
            Return LowIncomeExemptionAmt
        End Get
    End Property

End Class
