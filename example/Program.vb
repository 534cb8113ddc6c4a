Imports Altevia.PayBreezeII.UserDataClasses
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.Wrapper2

''' <summary>
''' Plays the host program: opens the engine for the year of the pay date in demo mode, enters one
''' pay and prints the federal, state and local taxes and the net pay.
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        ' Six positional arguments are required. The return value is 2 for usage, 1 when the
        ' engine can't be built and 0 after a calculation.
        If args.Length < 6 Then
            Console.WriteLine("usage: Example STATE PERIOD AMOUNT DATE FEDSTATUS STATESTATUS [NETPAY] [--describe] [--type EARNINGSTYPE]")
            Console.WriteLine("  PERIOD: " & String.Join(", ", [Enum].GetNames(GetType(pbPeriodWorked))))
            Return 2
        End If
        ' A US payroll: amounts and descriptions in dollars.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        ' Parsed with the invariant culture, so the date reads the same on any machine; its year
        ' chooses the catalog.
        Dim payDate As Date = Date.Parse(args(3), Globalization.CultureInfo.InvariantCulture)
        ' The flags may sit anywhere after the positional arguments, and IndexOf returns -1 when
        ' one is absent.
        Dim describe As Boolean = Array.IndexOf(args, "--describe") >= 0
        Dim typeAt As Integer = Array.IndexOf(args, "--type")
        Dim engine As TaxWrapper
        Try
            ' Any exception from building the engine ends the run with code 1.
            engine = New TaxWrapper(payDate.Year, 0, True)
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.Message)
            Return 1
        End Try
        ' Errors after this point come through ErrorOccured, and the handler prints the
        ' description for the code.
        AddHandler engine.ErrorOccured, Sub(code) Console.WriteLine("Error: " & engine.GetErrorDesc(code).Trim)

        engine.EffectiveDate = payDate
        engine.SelectState(args(0))
        ' Parsed ignoring case, so "biweekly" matches BiWeekly.
        engine.PayPeriodMgr.Period = CType([Enum].Parse(GetType(pbPeriodWorked), args(1), True), pbPeriodWorked)
        engine.FedMaritalStatus = args(4)
        ' The state status is set only when the state withholds income tax.
        If engine.StHasWHTax Then engine.StMaritalStatus = args(5)
        Dim pay As IEarningsLine = engine.Earnings.Add(Double.Parse(args(2), Globalization.CultureInfo.InvariantCulture))
        ' The earnings type name is the argument right after --type.
        If typeAt > 0 Then
            ' The earnings type's flags (exclusions, flat rates, imputed) go onto the line.
            Dim types As EarningsTypes = New UserData().EarningsTypes
            types.MapDataRowToEarnings(types.GetRow(args(typeAt + 1)), pay)
        End If
        ' A seventh argument counts as the net pay only when it isn't a flag.
        If args.Length > 6 AndAlso Not args(6).StartsWith("--") Then
            engine.NetPay = Double.Parse(args(6), Globalization.CultureInfo.InvariantCulture)
        End If
        engine.DescribeCalc = describe
        engine.Calculate()

        Console.WriteLine("Catalog revision: " & engine.TaxCatalogRevision & If(engine.IsDemo, " (demo)", ""))
        ' One list of revisions per catalog year.
        For Each year As List(Of ICatalogRevision) In engine.AllCatalogRevisions
            Console.WriteLine("  revisions: " & String.Join(", ", year.Select(Function(r) r.RevisionCode)))
        Next
        Console.WriteLine("Gross earnings: {0:N2}", engine.Earnings.TotalEarnings)
        PrintTaxes(engine.FedTaxObj, describe)
        PrintTaxes(engine.StateTaxObj, describe)
        Console.WriteLine("Net pay: {0:N2}", engine.NetPay)
        If describe Then
            For Each line As String In engine.NetPayDesc
                Console.WriteLine("  " & line)
            Next
        End If
        Return 0
    End Function

    Private Sub PrintTaxes(ByVal taxObj As ITaxObject, ByVal describe As Boolean)
        For Each tax As ITax In taxObj.EmployeeTaxes
            Console.WriteLine("{0} {1}: {2:N2}", taxObj.TaxObjName, tax.TaxDescription.LongName, tax.Tax)
            ' CalcDesc can be Nothing; lines are printed only when descriptions were asked for.
            If describe AndAlso tax.CalcDesc IsNot Nothing Then
                For Each line As String In tax.CalcDesc
                    Console.WriteLine("  " & line)
                Next
            End If
        Next
    End Sub
End Module
