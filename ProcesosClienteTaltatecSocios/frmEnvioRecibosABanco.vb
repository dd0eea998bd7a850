''' <summary>
''' The receipts in state MOVREC.GR paid by direct debit go to the bank in an AEB Cuaderno 19 file
''' of 162-character records, and pass to MOVREC.EC.
''' </summary>
Public Class frmEnvioRecibosABanco
    Inherits frmBase

    ''' <summary>
    ''' Selects receipts whose last movement is MOVREC.GR and whose idFormaPago is FORPAG.DB. Once
    ''' sent they are MOVREC.EC and leave this query.
    ''' </summary>
    Const SqlRecibos As String = "select r.codigorecibo, r.idSocio, s.Nombre, s.CCC, r.Concepto, r.Importe from recibos r join socios s on s.idSocio=r.idSocio where r.idUltimoMovimientoEconomico=(select idenumeracion from enumeraciones where Codigo='MOVREC.GR') and r.idFormaPago=(select idenumeracion from enumeraciones where Codigo='FORPAG.DB')"
    Friend dtpCargo As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110}
    Friend txtFichero As New TextBox With {.Width = 300}
    Friend WithEvents btnGenerar As New Button With {.Text = "Generar"}

    Public Sub New()
        MyBase.New("Envío de recibos al banco")
        pnlControles.Controls.AddRange({New Label With {.Text = "Fecha de cargo", .AutoSize = True}, dtpCargo, New Label With {.Text = "Fichero", .AutoSize = True}, txtFichero, btnGenerar})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Carga(SqlRecibos)
    End Sub

    Private Sub btnGenerar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerar.Click
        ' The file is built from this fresh query, not from the grid as it was shown.
        Dim recibos = Carga(SqlRecibos)
        Dim cuantos = recibos.Rows.Count
        If cuantos = 0 Then
            MsgBox("No hay recibos que enviar al banco.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Using cn = Conexion()
            ' AEB.NIF, AEB.NOMBRE and AEB.CCC must all exist in enumeraciones, since the lookups
            ' below throw on a missing key.
            Dim aeb = ProcesosClienteTaltatecSocios.Consulta(cn, "select Codigo, Descripcion from enumeraciones where Codigo like 'AEB.%'").Rows.Cast(Of DataRow).ToDictionary(Function(r) r("Codigo").ToString, Function(r) r("Descripcion").ToString)
            ' The creditor: its NIF with the suffix 000, its name and its CCC.
            Dim nif = A(aeb("AEB.NIF"), 9) & "000"
            Dim nombre = A(aeb("AEB.NOMBRE"), 40)
            ' hoy, the creation date, goes in both header records. The charge date from the picker
            ' goes only in the 5380 record.
            Dim hoy = Now.ToString("ddMMyy")
            Dim total As Long = 0
            Dim f As New System.Text.StringBuilder
            ' Every record is 162 characters as long as its values fit. This header takes only the
            ' first 8 characters of the CCC, its bank and branch.
            f.Append("5180" & nif & hoy & A("", 6) & nombre & A("", 20) & A(aeb("AEB.CCC"), 8) & A("", 66) & vbCrLf)
            f.Append("5380" & nif & hoy & dtpCargo.Value.ToString("ddMMyy") & nombre & A(aeb("AEB.CCC"), 20) & A("", 8) & "01" & A("", 64) & vbCrLf)
            For Each r As DataRow In recibos.Rows
                ' CLng rounds halves to even: 25.5 gives 2550 cents and 12.345 gives 1234.
                Dim centimos = CLng(r("Importe") * 100)
                total += centimos
                f.Append("5680" & nif & N(r("idSocio"), 12) & A(r("Nombre"), 40) & A(r("CCC"), 20) & N(centimos, 10) & A("", 6) & N(r("codigorecibo"), 10) & A(r("Concepto"), 40) & A("", 8) & vbCrLf)
            Next
            ' This record counts the receipts, then all of this creditor's records including its
            ' 5380 and 5880, which is cuantos + 2. With 3 receipts it holds 3 and 5.
            f.Append("5880" & nif & A("", 72) & N(total, 10) & A("", 6) & N(cuantos, 10) & N(cuantos + 2, 10) & A("", 38) & vbCrLf)
            ' This record counts one creditor (0001), then every record in the file including the
            ' 5180 and 5980, which is cuantos + 4. With 3 receipts that is 7.
            f.Append("5980" & nif & A("", 52) & "0001" & A("", 16) & N(total, 10) & A("", 6) & N(cuantos, 10) & N(cuantos + 4, 10) & A("", 38) & vbCrLf)
            ' ISO-8859-1 writes each accented letter as one byte, keeping the fixed widths. The
            ' file is written before any state changes, so a failed write leaves every receipt in
            ' MOVREC.GR.
            File.WriteAllText(txtFichero.Text, f.ToString, System.Text.Encoding.GetEncoding("ISO-8859-1"))
            For Each r As DataRow In recibos.Rows
                ProcesosClienteTaltatecSocios.CambiaEstado(cn, r("codigorecibo"), "MOVREC.EC")
            Next
        End Using
        MsgBox(cuantos & " recibos enviados al banco en " & txtFichero.Text & ".", MsgBoxStyle.Information)
        Carga(SqlRecibos)
    End Sub

    ''' <summary>Text, left-aligned and filled with spaces to its length.</summary>
    Private Shared Function A(ByVal texto As Object, ByVal longitud As Integer) As String
        ' Text longer than longitud is cut, so a 50-character name keeps its first 40. A DBNull
        ' value gives all spaces.
        Return texto.ToString.PadRight(longitud).Substring(0, longitud)
    End Function

    ''' <summary>A number, right-aligned and filled with zeros to its length.</summary>
    Private Shared Function N(ByVal numero As Object, ByVal longitud As Integer) As String
        Return CLng(numero).ToString.PadLeft(longitud, "0"c)
    End Function

End Class
