Imports System.Globalization
Imports Xunit

' Runs against the rows of tests/data.sql, loaded by stubs/postgres.sh.
Public Class SaldoClienteTests

    Private ReadOnly saldo As New SentSaldoCliente.SaldoCliente

    ' Each row of the reader as its columns joined by spaces, numbers without trailing zeros; closes the reader.
    Private Shared Function Filas(dr As Object, ParamArray columnas As String()) As String()
        Dim lista As New List(Of String)
        While dr.Read
            lista.Add(String.Join(" ", columnas.Select(Function(c) String.Format(CultureInfo.InvariantCulture, "{0:0.##}", dr(c)))))
        End While
        dr.Close()
        Return lista.ToArray
    End Function

    <Fact>
    Public Sub SaldoFacturaListsPositiveInstalmentsOfTheCompanyEarliestDueFirst()
        Assert.Equal({"001-1 1 500 REALES", "001-2 1 40 DOLARES"},
                     Filas(saldo.SaldoFactura(1, 1), "NRO_DEBITO", "CUOTA", "SALDO", "DESMONEDA"))
    End Sub

    <Fact>
    Public Sub SaldoPagareListsPositiveNotesOncePerLinkedInstalmentInTheSaleCurrency()
        Assert.Equal({"P-1 1 1000 REALES", "P-1 2 1000 REALES", "P-3 1 7 DOLARES"},
                     Filas(saldo.SaldoPagare(1, 1), "NUMPAGARE", "CUOTA", "SALDO", "DESMONEDA").OrderBy(Function(f) f))
    End Sub

    ' In dollars at 7.250,50: notes 1000 reales at 1450,10 = 200 and 7 dollars, cheque 1000, invoices 500 and 5 reales = 101 plus 40 dollars.
    <Fact>
    Public Sub SaldoClienteAddsNotesChequesAndInvoicesInTheAskedCurrency()
        Assert.Equal({"C-001 PEREZ , JUAN 1348"},
                     Filas(saldo.SaldoCliente(1, 1, 2, "7.250,50", "2026-06-30"), "NUMCLIENTE", "CLIENTE", "SALDOCLIENTE"))
    End Sub

    ' Counted, net of change: state '0' due after the date (1), state '1' (60 * 2 - 20), state '2' (1000).
    ' Left out: state '0' due on the date, state '3', and cheques of each state in another form of collection.
    <Fact>
    Public Sub SaldoClienteCountsChequesByStateDueDateAndFormOfCollection()
        Assert.Equal({"1101"}, Filas(saldo.SaldoCliente(2, 1, 2, "7.250,50", "2026-06-30"), "SALDOCLIENTE"))
    End Sub

End Class
