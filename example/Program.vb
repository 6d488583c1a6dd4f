Imports System.Globalization

' Prints a client's balance, open instalments and notes: Example CODCLIENTE EMPRESA MONEDA COTIZACION HASTAFECHA
Module Program

    Sub Main(args As String())
        Dim saldo As New SentSaldoCliente.SaldoCliente
        Dim cliente As Long = CLng(args(0)), empresa As Long = CLng(args(1))
        Imprimir(saldo.SaldoCliente(cliente, empresa, CLng(args(2)), args(3), args(4)),
                 "Cliente {0} {1}: limite {2:N2}, saldo {3:N2}, zona {4}", "NUMCLIENTE", "CLIENTE", "LIMITECREDITO", "SALDOCLIENTE", "DESZONA")
        Imprimir(saldo.SaldoFactura(cliente, empresa),
                 "Factura {0} {1} cuota {2}: saldo {3:N2} {4}, vence {5:d}", "TIPO", "NRO_DEBITO", "CUOTA", "SALDO", "DESMONEDA", "VENCIMIENTO")
        Imprimir(saldo.SaldoPagare(cliente, empresa),
                 "Pagare {0} {1} cuota {2}: saldo {3:N2} {4}, vence {5:d}", "NUMPAGARE", "DESPAGARE", "CUOTA", "SALDO", "DESMONEDA", "VENCIMIENTO")
    End Sub

    ' Prints each row of the reader in es-PY style and closes it; a reader of Nothing prints nothing.
    Sub Imprimir(dr As Object, formato As String, ParamArray columnas As String())
        If dr Is Nothing Then Return
        While dr.Read
            Console.WriteLine(String.Format(New CultureInfo("es-PY"), formato, columnas.Select(Function(c) dr(c)).ToArray))
        End While
        dr.Close()
    End Sub

End Module
