' Holds the program's shared global state as public fields, plus stateless helpers for padding,
' digit extraction, CUIT check-digit validation, key-press filtering, voucher-number formatting
' and a digit-pair encoding. Fields are set at module start and changed anywhere; formats derived
' from them are computed once. Helpers report errors by message box and escribirLineaError.
Imports System.Data.OleDb

Module mdlSistema

    Public Global_strClave As String
    Public Global_strRazonSocial As String
    Public Global_strCUIT As String
    ''' <summary>
    ''' getAsterico reads this and tells apart the empty string, "True" and "False".
    ''' </summary>
    Public Global_esCtaCte As String = ""
    Public Global_CantidadDecimales As Integer = 2
    Public Global_PedidosRemotos As Boolean = False
    Public Global_IdentificarsePedidosRemotos As Boolean = True
    Public Global_MostrarImagenesProductosRemotos As Boolean = False
    Public Global_UtilizarMarcasRubros As Boolean = True
    Public Global_MostrarStockDetalle As Boolean = False
    Public Global_MostrarStockNumero As Boolean = False
    Public Global_MostrarColumnaProductoSinIVA As Boolean = False

    Dim cadenaFormato As String = "0000000000"
    ''' <summary>
    ''' This is computed once at module start: 2 gives "0." plus "00", which is "0.00". Later
    ''' changes to Global_CantidadDecimales don't update it, and a value above 10 makes Substring
    ''' throw.
    ''' </summary>
    Public Global_FormatoDecimales As String = "0." & cadenaFormato.Substring(0, Global_CantidadDecimales)
    Public Global_FormatoFechaCorta As String = "dd/MM/yyyy"
    Public Global_FormatoDecimalesConSeparadorDeMiles As String = "###,###,###,##0"
    Public Global_FormatoDecimalesConSeparadorDeMilesConDecimales As String = "###,###,###,##0.00"
    Public Global_dblRedondeo As Double = 0.05 'Redondeo para arriba
    Public global_PermitirModificarPreciosPresupuestosComprobantesVentas As Boolean = False
    Public Global_idCliente As Long = 0
    Public Global_IDCondicionVenta As Long = 0
    Public Global_DescuentoCliente As Double = 0
    Public Global_DescuentoClienteItems As Double = 0
    Public Global_PorcGanancia As Double = 0
    Public Global_PorcDescuentoPagoTermino As Double = 0
    Public Global_myTablaItems As New DataTable
    Public Global_MensajeErrorTransaccion As String = "Error accediendo a la base de datos. Inténtelo mas tarde."

    Public Function GetServerConexionDatos() As String
        ' A missing key returns "Unknown", which has 7 characters: Substring(7) then gives "" and
        ' Substring(0, -1) throws. An empty value throws at Substring(7) itself.
        Dim strConexionCompleta As String = INIAccess.INIRead(GetArchivoConfigINI(), "BaseDeDatos", "strConexion1", "Unknown")
        ' This drops the first seven characters and the last one, so a 20-character value yields
        ' its characters 8 to 19.
        strConexionCompleta = strConexionCompleta.Substring(7)
        strConexionCompleta = strConexionCompleta.Substring(0, strConexionCompleta.Length - 1)
        Return strConexionCompleta
    End Function

    ''' <summary>
    ''' Pads on the left with zeros up to cantDigitos, then keeps the first cantDigitos characters:
    ''' ("42", 5) gives "00042" and ("123456", 4) gives "1234".
    ''' </summary>
    Public Function completarConCerosIzquierda(ByVal nro As String, ByVal cantDigitos As Integer) As String
        Dim cadena As String = ""
        Dim i As Integer = 0
        For i = 1 To cantDigitos - nro.Length
            cadena = cadena + "0"
        Next
        completarConCerosIzquierda = cadena + nro
        completarConCerosIzquierda = completarConCerosIzquierda.Substring(0, cantDigitos)

    End Function

    ''' <summary>
    ''' Same scheme with trailing spaces: ("ab", 4) gives "ab  " and ("abcdef", 3) gives "abc".
    ''' </summary>
    Public Function completarConEspaciosDerecha(ByVal srtTexto As String, ByVal cantDigitos As Integer) As String
        Dim cadena As String = ""
        Dim i As Integer = 0
        For i = 1 To cantDigitos - srtTexto.Length
            cadena = cadena + Space(1)
        Next
        completarConEspaciosDerecha = srtTexto + cadena
        completarConEspaciosDerecha = completarConEspaciosDerecha.Substring(0, cantDigitos)

    End Function

    Public Sub verArchivoXLS(ByVal strRuta As String)
        Try
            System.Diagnostics.Process.Start("excel.exe", strRuta)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps each character IsNumeric accepts, in order; "20-12345678-6" gives "20123456789".
    ''' </summary>
    Public Function extraerNumeros(ByVal strTexto As String) As String
        Dim result As String = ""
        Dim i As Integer = 0
        For i = 1 To Len(strTexto)
            If IsNumeric(Mid(strTexto, i, 1)) Then
                result = result & Mid(strTexto, i, 1)
            End If
        Next
        Return result
    End Function

    Public Function esCUITValido(ByVal strNro As String) As Boolean
        Dim result As Boolean
        Try
            result = False

            ' Hyphens go before Trim, so only outer whitespace is dropped; inner spaces still
            ' count toward the 11 characters.
            If strNro.Replace("-", "").Trim().Length = 11 Then

                strNro = strNro.Replace("-", "").Trim()

                Dim digVerificador As Integer
                Dim suma As Integer = 0

                ' The weights 5,4,3,2,7,6,5,4,3,2 apply to the first ten characters, and Val turns
                ' a non-digit into 0. For 2012345678 the sum is 10+0+3+4+21+24+25+24+21+16 = 148.
                suma = Val(Mid(strNro, 1, 1)) * 5
                suma = suma + Val(Mid(strNro, 2, 1)) * 4
                suma = suma + Val(Mid(strNro, 3, 1)) * 3
                suma = suma + Val(Mid(strNro, 4, 1)) * 2
                suma = suma + Val(Mid(strNro, 5, 1)) * 7
                suma = suma + Val(Mid(strNro, 6, 1)) * 6
                suma = suma + Val(Mid(strNro, 7, 1)) * 5
                suma = suma + Val(Mid(strNro, 8, 1)) * 4
                suma = suma + Val(Mid(strNro, 9, 1)) * 3
                suma = suma + Val(Mid(strNro, 10, 1)) * 2

                ' 148 Mod 11 = 5 and 11 - 5 = 6, so "20-12345678-6" passes. A remainder of 0 gives
                ' 11, mapped to 0 below, and 1 gives 10, mapped to 9.
                digVerificador = suma Mod 11
                digVerificador = 11 - digVerificador

                Dim nrosiguiente As Integer
                If digVerificador = 11 Then
                    nrosiguiente = 0
                ElseIf digVerificador = 10 Then
                    nrosiguiente = 9
                Else
                    nrosiguiente = digVerificador
                End If

                ' This compares a one-character string with an Integer by late conversion; a
                ' non-numeric last character throws into the Catch, which returns False.
                If (strNro.Substring(strNro.Length - 1, 1)) = nrosiguiente Then
                    result = True
                End If

            End If

        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            escribirLineaError(ex.Message & Space(1) & "mdlSistema" & Space(1) & "esCUITValido")
        End Try
        Return result

    End Function

    Public Function GetArchivoConfigINI() As String
        ' config.ini sits in the executable's folder, whatever the working directory; every INI
        ' getter depends on this path.
        Return (Application.StartupPath) & "\config.ini"
    End Function


    ''' <summary>
    ''' Suppresses only the single quote, by marking the key handled; the caller's event object
    ''' itself is changed and then returned.
    ''' </summary>
    Public Function ValidarAlfaNumerico(ByVal ex As System.Windows.Forms.KeyPressEventArgs) As System.Windows.Forms.KeyPressEventArgs
        Dim keyascii As Char = ex.KeyChar
        Select Case keyascii
            Case "'"c
                ex.Handled = True
            Case Else
        End Select
        ValidarAlfaNumerico = ex
        Exit Function
    End Function

    Public Function ValidarNumerico(ByVal ex As System.Windows.Forms.KeyPressEventArgs) As System.Windows.Forms.KeyPressEventArgs
        ' Lets digits, Backspace and the period through and suppresses anything else, including
        ' comma and minus. Only the single key is checked, so several periods can still be typed.
        Select Case ex.KeyChar
            Case "0"c To "9"c
                ex.Handled = False
            Case ControlChars.Back
                ex.Handled = False
            Case "."c
                ex.Handled = False
            Case Else
                ex.Handled = True
        End Select
        ValidarNumerico = ex
        Exit Function
    End Function

    Public Function getNroSucComprobante(ByVal nro_suc As String) As String
        'Devuelve el numero de sucursal con 4 digitos
        If clsUtilidades.esNumero(nro_suc) Then
            If nro_suc.Length < 4 Then
                Do
                    nro_suc = "0" & nro_suc
                Loop While nro_suc.Length < 4
                Return nro_suc
            Else
                Return nro_suc
            End If
        Else
            Return "0001"
        End If
    End Function

    Public Function getNroComprobante(ByVal nro As String) As String
        'Devuelve el numero de comprobante con 8 digitos
        If clsUtilidades.esNumero(nro) Then
            If nro.Length < 8 Then
                Do
                    nro = "0" & nro
                Loop While nro.Length < 8
                Return nro
            Else
                Return nro
            End If
        Else
            Return "00000001"
        End If
    End Function
    Public Function I2of5(ByVal DataToEncode As String) As String
        Try

            Dim lngCount As Integer
            Dim strRetVal As String = ""
            DataToEncode = RTrim(LTrim(DataToEncode))
            Dim strCharAscii As String
            Dim strNew As String = ""

            Dim InputLen As Integer = Len(DataToEncode)
            ' Keeps only character codes 48 to 57, the ASCII digits; a leading zero then makes the
            ' count even.
            For lngCount = 1 To InputLen
                strCharAscii = AscW(Mid(DataToEncode, lngCount, 1))
                If (strCharAscii > 47 And strCharAscii < 58) Then
                    strNew = strNew & Mid(DataToEncode, lngCount, 1)
                End If
            Next
            DataToEncode = strNew
            If Len(DataToEncode) Mod 2 = 1 Then DataToEncode = "0" & DataToEncode
            Dim StartCode As String = "Ë" 'ChrW(203)
            Dim EndCode As String = "Ì"  'ChrW(204)

            InputLen = Len(DataToEncode)
            ' Each digit pair becomes one character: 00-93 map to codes 33-126 and 94-99 to
            ' 197-202. For "12345", padded to "012345", the pairs 01, 23 and 45 give codes 34, 56
            ' and 78, which are a double quote, 8 and N, placed between the start and end
            ' characters.
            For lngCount = 1 To InputLen Step 2

                strCharAscii = Val(Mid(DataToEncode, lngCount, 2))
                If strCharAscii < 94 Then strRetVal = strRetVal & ChrW(strCharAscii + 33)
                If strCharAscii > 93 Then strRetVal = strRetVal & ChrW(strCharAscii + 103)
            Next
            Dim strResultados As String
            strResultados = StartCode & strRetVal & EndCode
            Return strResultados

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On any exception the user sees a message box and the function returns an empty
            ' string.
            I2of5 = ""
        End Try
    End Function
    Public Function getAsterico() As String
        ' Values other than these three fall to Case Else and return no mark, as "True" does.
        Select Case Global_esCtaCte
            Case "True"
                ''trabaja con ctacte
                Return ""
            Case ""
                Return "*"
            Case "False"
                Return "**"
            Case Else
                Return ""
        End Select
    End Function
End Module
