' Gets a customer's open balances from SQL Server, each as an open SqlDataReader over a connection
' from BD.ABD.Abrir: outstanding invoice installments, outstanding promissory notes, and one
' summary row with the customer's total balance. Each method opens a new connection, builds its
' query by concatenating the numeric ids, and returns the reader unread. Callers must read and
' close the reader themselves.
Imports System.Data.SqlClient

Public Class SaldoCliente

    ''' <summary>
    ''' The sql, cmd, dr and cnn fields are overwritten by every call, so after a second call they
    ''' refer only to the newest query.
    ''' </summary>
    Private sql As String
    Private cmd As SqlCommand
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As SqlConnection
    Dim ser As New BD.ABD
    Dim max As New Funcion.Funcion
    Dim sentFuncion As New Funcion.Funcion
    Dim sentFuncion2 As New Funcion.Cadenas
    Private codA As Long
    Private costo_promedio As Decimal
    Dim ds As DataSet
    Private myTrans As SqlTransaction
    Dim strFecha As String
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Private fecha As Date
    Private b As DateTime

    ''' <summary>
    ''' Returns one row per installment with SALDOCUOTA above zero for the customer and company,
    ''' earliest due date first.
    ''' </summary>
    Public Function SaldoFactura(ByVal codcliente As Long, ByVal EmpCodigo As Long) As SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""

        ' APAGAR, FACPAG, CODPAGARE, COBMONEDA and COBFORCOBRO are constants. They give these rows
        ' fixed values in the columns that payment rows use. FACPAG is 1 here.
        sql = "SELECT TC.NUMTIPOCOMPRO AS TIPO, V.CODVENTA, V.NUMVENTA AS NRO_DEBITO, " & _
        "FC.SALDOCUOTA AS SALDO, " & _
        " FC.CODNUMEROCUOTA AS CUOTA, " & _
        "0.00 AS APAGAR, " & _
        "V.FECHAVENTA AS EMISION, " & _
        "FC.FECHAVCTO AS VENCIMIENTO, " & _
        "V.CODCLIENTE AS CLIENTE, " & _
        "V.CODMONEDA, V.COTIZACION1, " & _
        "RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
        "1 AS FACPAG, 0 AS CODPAGARE, 0 as COBMONEDA, 0 as COBFORCOBRO " & _
        "FROM TIPOCOMPROBANTE TC, VENTAS V, FACTURACOBRAR FC, MONEDA M WHERE FC.CODEMPRESA = " & EmpCodigo & _
        " AND FC.CODVENTA = V.CODVENTA AND FC.SALDOCUOTA > 0 AND V.CODCLIENTE = " & codcliente & _
        " AND TC.CODCOMPROBANTE = V.CODCOMPROBANTE AND V.CODMONEDA = M.CODMONEDA ORDER BY FC.FECHAVCTO"

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            ' There is no Catch, so a connection or SQL error goes straight to the caller.
            Return dr

        Finally

        End Try

    End Function

    Public Function SaldoPagare(ByVal codcliente As Long, ByVal EmpCodigo As Long) As SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""

        ' Joining through PAGAREFACTURA returns one row per linked invoice installment. A note
        ' covering three installments appears three times, each time with the full SALDO, and the
        ' currency comes from the linked sale.
        sql = "SELECT P.CODPAGARE, RTRIM(P.NUMPAGARE) AS NUMPAGARE, " & _
        "RTRIM(P.DESPAGARE) AS DESPAGARE, P.SALDOPAGARE AS SALDO, " & _
        "P.FECHAEMISION AS EMISION, P.FECHAVCTO AS VENCIMIENTO, " & _
        "P.CODCLIENTE AS CLIENTE, P.IMPORTE , " & _
        "V.CODMONEDA, V.COTIZACION1, " & _
        "RTRIM(M.DESMONEDA) AS DESMONEDA, PF.CODNUMEROCUOTA AS CUOTA " & _
        "FROM PAGARE P, PAGAREFACTURA PF, VENTAS V, MONEDA M " & _
        "WHERE P.CODEMPRESA = " & EmpCodigo & _
        " AND P.CODPAGARE = PF.CODPAGARE AND PF.CODVENTA = V.CODVENTA" & _
        " AND V.CODMONEDA = M.CODMONEDA AND P.SALDOPAGARE > 0 AND P.CODCLIENTE = " & codcliente & _
        " ORDER BY P.FECHAVCTO"

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Return dr

        Finally

        End Try

    End Function


    ''' <summary>
    ''' Returns at most one row: the customer's data and zone, plus SALDOCLIENTE, a sum of five
    ''' parts. Each part is wrapped in ISNULL, so an empty part adds 0.
    ''' </summary>
    Public Function SaldoCliente(ByVal codcliente As Long, ByVal EmpCodigo As Long, ByVal codMoneda As Long, ByVal cotizacion As String, ByVal hastafecha As String) As SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir
        ' This turns a locally formatted rate into invariant form. For example, "6.850,50" loses
        ' its dots to give "6850,50", and the comma then becomes a point to give "6850.50".
        cotizacion = cotizacion.Replace(".", "")
        cotizacion = cotizacion.Replace(",", ".")
        sql = ""

        ' Note and invoice balances already in codMoneda are added unchanged. Other balances are
        ' converted as saldo*COTIZACION1/@cotizacion: for example, 100 at 6850 with @cotizacion 1
        ' gives 685000. The three cheque parts add IMPORTE*COTIZACION1 minus change returned, for
        ' collections of type 2. Only state '0' is limited to due dates after @hastafecha. Each
        ' ESTADOCHEQUE lookup must match a single row. The INNER JOIN yields no row for a customer
        ' without a zone.
        sql = _
        "SELECT CL.CODCLIENTE AS CODCLIENTE , " & _
        "RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, RTRIM(CL.APELLIDO) + ' , ' + RTRIM(CL.NOMBRE) AS CLIENTE, " & _
        "RTRIM(CL.DIRECCION) AS DIRECCION, CL.LIMCREDITO AS LIMITECREDITO, " & _
        "(ISNULL((SELECT SUM(CASE P.CODMONEDA WHEN " & codMoneda & " THEN P.SALDOPAGARE ELSE " & _
        "P.SALDOPAGARE * P.COTIZACION1 / @cotizacion END) AS SALDOPAGARE FROM PAGARE P WHERE P.CODCLIENTE = CL.CODCLIENTE), 0) " & _
        "+ ISNULL((SELECT SUM((CR.IMPORTE*CR.COTIZACION1)-(CB.VUELTOMR*CB.COTIZACION1MR)) FROM CHEQUERECIBIDO CR, COBRANZAS CB WHERE " & _
        " CR.FECHAVCTO > @hastafecha AND CR.CODESTADO = (SELECT CODESTADO FROM ESTADOCHEQUE EC WHERE EC.CODEMPRESA = " & EmpCodigo & " AND EC.NUMESTADO = '0') AND CR.CODCOBRANZA = CB.CODCOBRANZA AND CB.CODCLIENTE = " & _
        "CL.CODCLIENTE AND CB.CODFORCOBRO = 2),0) + ISNULL((SELECT SUM((CR.IMPORTE*CR.COTIZACION1)-(CB.VUELTOMR*CB.COTIZACION1MR)) FROM " & _
        "CHEQUERECIBIDO CR, COBRANZAS CB WHERE CR.CODESTADO = (SELECT CODESTADO FROM ESTADOCHEQUE EC WHERE EC.CODEMPRESA = " & EmpCodigo & _
        " AND EC.NUMESTADO = '1') AND CR.CODCOBRANZA = CB.CODCOBRANZA AND CB.CODCLIENTE = CL.CODCLIENTE AND CB.CODFORCOBRO = 2),0) + " & _
        "ISNULL((SELECT SUM((CR.IMPORTE*CR.COTIZACION1)-(CB.VUELTOMR*CB.COTIZACION1MR)) FROM " & _
        "CHEQUERECIBIDO CR, COBRANZAS CB WHERE CR.CODESTADO = (SELECT CODESTADO FROM ESTADOCHEQUE EC WHERE EC.CODEMPRESA = " & EmpCodigo & _
        " AND EC.NUMESTADO = '2') AND CR.CODCOBRANZA = CB.CODCOBRANZA AND CB.CODCLIENTE = CL.CODCLIENTE AND CB.CODFORCOBRO = 2),0) " & _
        "+ ISNULL((SELECT SUM(CASE V.CODMONEDA WHEN " & codMoneda & " THEN FC.SALDOCUOTA ELSE FC.SALDOCUOTA * " & _
        "V.COTIZACION1 / @cotizacion END) AS SALDOFACTURA FROM FACTURACOBRAR FC, VENTAS V WHERE FC.CODVENTA = V.CODVENTA " & _
        "AND V.CODCLIENTE = CL.CODCLIENTE), 0)) " & _
        "AS SALDOCLIENTE, " & _
        "RTRIM(Z.NUMZONA) AS NUMZONA, RTRIM(Z.DESZONA) AS DESZONA FROM CLIENTES CL " & _
        "INNER JOIN ZONA Z ON CL.CODZONA = Z.CODZONA WHERE CL.CODEMPRESA = " & EmpCodigo & _
        " AND CL.CODCLIENTE = " & codcliente & ""

        Try
            cmd = New SqlCommand(sql, cnn)
            ' An empty or non-numeric cotizacion throws here; the Catch shows the message and the
            ' method returns Nothing.
            cmd.Parameters.AddWithValue("@cotizacion", Decimal.Parse(cotizacion, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture))
            ' A Nothing date is replaced by an empty string, so the parameter is always given a
            ' string value.
            cmd.Parameters.AddWithValue("@hastafecha", If(hastafecha, ""))
            dr = cmd.ExecuteReader
        Catch ex As Exception
            dr = Nothing
            MsgBox(ex.ToString)
        Finally

        End Try
        ' The result is Nothing after any failure, so callers must check it before reading.
        Return dr

    End Function


End Class
