' Groups helpers shared across the application. These are wrappers around the shared conPostgreSQL
' connection, input validators, text and month conversions, checks for CUIT and 22-digit bank
' numbers, and SMTP mail sending. The connection wrappers act on whatever instance conPostgreSQL
' holds at the time of the call, and getStringConection and getUsuariosConectados replace that
' instance. Most validators also store a message in strMensajeError, which getMensajeError returns
' afterwards. EnviarMail reads every server and sender setting from clsConfiguracionSistema and
' reports failure with a False result and a log line instead of throwing.
Imports System.Console
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Mail
Imports ClasesConexionGestionIntegral




Public Class clsUtilidades
    ''' <summary>
    ''' Holds the message of the last validator called. Validators set it before checking, so it is
    ''' filled even when the input passed.
    ''' </summary>
    Dim strMensajeError As String
    Dim query As String

    Function getStringConection() As String
        ' A new instance replaces whatever conPostgreSQL held, including one with an open
        ' transaction.
        conPostgreSQL = New clsConectarPostgreSQL
        Return conPostgreSQL.getStringConection
    End Function

    Function getUsuariosConectados() As DataSet
        Dim dtsUsuarios As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The doubled quotes produce double-quoted aliases that keep their capitalization. One row
        ' is returned per server session on the database named by GetNombreBaseConexionDatos.
        query = "SELECT client_addr AS ""Usuario"", "
        query += "backend_start AS ""Hora"" "
        query += "FROM pg_stat_activity "
        query += "WHERE datname = '" & Replace(GetNombreBaseConexionDatos(), "'", "''") & "' "

        dtsUsuarios = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dtsUsuarios
    End Function

    '******************************************************
    'ABRIR CONEXION
    '******************************************************
    Sub openConection(Optional strConnectionString As String = "")
        ' These wrappers use the current conPostgreSQL instance. Begin, Commint and Rollback must
        ' therefore reach the same object, with no method that creates a new instance called
        ' between them.
        conPostgreSQL.openConection(strConnectionString)
    End Sub

    '******************************************************
    'CERRAR CONEXION
    '******************************************************
    Sub closeConection()
        conPostgreSQL.closeConection()
    End Sub

    '******************************************************
    'Inicia Transacción
    '******************************************************
    Sub Begin()
        conPostgreSQL.Begin()
    End Sub

    '******************************************************
    'Finaliza Transacción
    '******************************************************
    Sub Commint()
        conPostgreSQL.Commint()
    End Sub

    '******************************************************
    'Cancela Transacción
    '******************************************************
    Sub Rollback()
        conPostgreSQL.Rollback()
    End Sub

    '******************************************************
    'Verifica la validez de un e-mail.
    'Establece si una dirección de e-mail es válida.
    '******************************************************
    Function checkMail(ByVal Mail As String) As Boolean
        Dim validador As Boolean = True
        If InStr(Mail, "@") = 0 Or _
        InStr(Mail, ".") = 0 Or Len(Mail) < 7 Then validador = False

        Return validador
    End Function

    Function obtenerValorNoNulo(valor)
        ' Nothing and "" both become a single space, so callers never get an empty string back.
        If valor Is Nothing Or valor = "" Then
            Return " "
        Else
            Return valor
        End If
    End Function

    Function obtenerNumeroNoNulo(valor)
        If valor Is Nothing Or valor = "" Then
            Return 0
        Else
            Return valor
        End If
    End Function

    Function obtenerFechaNoNulo(valor)
        If valor Is Nothing Or valor = "" Then
            ' Date.Now carries the current time of day as well as the date.
            Return Date.Now
        Else
            Return valor
        End If
    End Function

    Function esNumeroCero_o_Positivo(ByVal Numero As String) As Boolean
        Dim logValidar As Boolean = False
        Me.strMensajeError = "La número ingresado no es válido.!"
        If Numero <> "" Then
            If IsNumeric(Numero) Then
                ' The text must be non-empty and numeric with a value of at least zero: "0"
                ' passes, "-3" and "" fail.
                If CDbl(Numero) >= 0 Then
                    logValidar = True
                End If
            End If
        End If
        Return logValidar
    End Function

    Function esNumeroCero_o_Negativo(ByVal Numero As String) As Boolean
        Dim logValidar As Boolean = False
        Me.strMensajeError = "La número ingresado no es válido.!"
        If Numero <> "" Then
            If IsNumeric(Numero) Then
                ' This mirrors the check above with the bound reversed: "0" and "-3" pass, "5"
                ' fails.
                If CDbl(Numero) <= 0 Then
                    logValidar = True
                End If
            End If
        End If
        Return logValidar
    End Function

    ''' <summary>
    ''' True for the six rounding types whose closing text the price queries write after their
    ''' CEIL(CAST(. Any other text, "" included, turns their rounding off.
    ''' </summary>
    Function esTipoRedondeo(ByVal strTipoRedondeo As String) As Boolean
        Select Case strTipoRedondeo
            Case "Centecimal", "Decimal", "Enteros de 5 en 5", "Enteros de 10 en 10", "Enteros de 50 en 50", "Enteros de 100 en 100"
                Return True
        End Select
        Return False
    End Function

    Function esNumero(ByVal Numero As String) As Boolean
        Dim logValidar As Boolean = False
        Me.strMensajeError = "La número ingresado no es válido.!"
        If Numero <> "" Then
            If IsNumeric(Numero) Then
                logValidar = True
            End If
        End If
        Return logValidar
    End Function

    '**************************************************************************************************
    ' FUNCION esFECHA
    Function esFecha(ByVal fecha As String) As Boolean
        Dim estado As Boolean = False
        Me.strMensajeError = "La fecha ingresada no es válida.!"
        If fecha <> "" Then
            If IsDate(fecha) Then
                estado = True
            End If
        End If
        Return estado
    End Function

    '**************************************************************************************************
    ' FUNCION esDiaActual
    Function esDiaActual(ByVal fecha As String) As Boolean
        Dim estado As Boolean = False
        Me.strMensajeError = "La fecha ingresada no es válida.!"
        If fecha <> "" Then
            If IsDate(fecha) Then
                ' Only year, month and day are compared, so any time on today's date passes.
                If CDate(fecha).Year = Date.Now.Year And CDate(fecha).Month = Date.Now.Month And CDate(fecha).Day = Date.Now.Day Then
                    estado = True
                End If
            End If
        End If
        Return estado
    End Function

    '**************************************************************************************************
    ' FUNCION esCadenaVacia
    Function esCadenaVacia(ByVal texto As String) As Boolean
        ' In Visual Basic, Nothing compares equal to "", so both count as empty, while " " does
        ' not.
        If texto = "" Then
            Me.strMensajeError = "El texto ingresado no es válido.!"
            Return True
        End If
        Return False
    End Function

    '**************************************************************************************************
    ' FUNCION esNumeroPositivo
    Function esNumeroPositivo(ByVal Numero As String) As Boolean
        Dim estado As Boolean = False
        Me.strMensajeError = "El valor ingresado no es válido.!"
        If Numero <> "" Then
            If IsNumeric(Numero) Then
                ' The value must be strictly positive, so "0" fails.
                If CDbl(Numero) > 0 Then
                    estado = True
                End If
            End If
        End If
        Return estado
    End Function


    '**************************************************************************************************
    ' FUNCION esPorcentaje
    Function esPorcentaje(ByVal Numero As String) As Boolean
        Dim estado As Boolean = False
        ' There is no empty or numeric pre-check and no message, so the text must already be
        ' numeric, since CDbl throws otherwise. The bounds are inclusive: "100" passes, "100.5"
        ' fails.
        If CDbl(Numero) <= 100 And CDbl(Numero) >= 0 Then
            estado = True
        End If
        Return estado
    End Function


    '**************************************************************************************************
    ' FUNCION esPorcentajePositivo_o_Negativo
    Function esPorcentajePositivo_o_Negativo(ByVal Numero As String) As Boolean
        Dim estado As Boolean = False
        ' Any value from -100 to 1000 inclusive passes.
        If CDbl(Numero) <= 1000 And CDbl(Numero) >= -100 Then
            estado = True
        End If
        Return estado
    End Function

    Function getMensajeError() As String
        Return Me.strMensajeError
    End Function

    Function getNombreMes(ByVal NroMes As Integer) As String
        Select Case NroMes
            Case "0"
                Return "todos los meses"
            Case "1"
                Return "Enero"
            Case "2"
                Return "Febrero"
            Case "3"
                Return "Marzo"
            Case "4"
                Return "Abril"
            Case "5"
                Return "Mayo"
            Case "6"
                Return "Junio"
            Case "7"
                Return "Julio"
            Case "8"
                Return "Agosto"
            Case "9"
                Return "Septiembre"
            Case "10"
                Return "Octubre"
            Case "11"
                Return "Noviembre"
            Case "12"
                Return "Diciembre"
            Case Else
                Return ""
        End Select
    End Function


    Function getNumeroMes(ByVal NombreMes As String) As Integer
        Select Case NombreMes
            Case "Enero"
                Return 1
            Case "Febrero"
                Return 2
            Case "Marzo"
                Return 3
            Case "Abril"
                Return 4
            Case "Mayo"
                Return 5
            Case "Junio"
                Return 6
            Case "Julio"
                Return 7
            Case "Agosto"
                Return 8
            Case "Septiembre"
                Return 9
            Case "Octubre"
                Return 10
            Case "Noviembre"
                Return 11
            Case "Diciembre"
                Return 12
            Case Else
                Return Nothing
        End Select
    End Function

    Function getSiNo(ByVal TrueFalse As String) As String
        ' Expects the exact text that Boolean.ToString produces.
        Select Case TrueFalse
            Case "False"
                Return "No"
            Case "True"
                Return "Si"
            Case Else
                Return ""
        End Select
    End Function

    Function getTrueFalse(ByVal SiNo As String) As String
        ' ToUpper makes the match case-insensitive, so "si", "Si" and "SI" all give "True".
        Select Case SiNo.ToUpper
            Case "NO"
                Return "False"
            Case "SI"
                Return "True"
            Case Else
                Return ""
        End Select
    End Function

    Function getCUITFormateado(ByVal CUIT11Digitos As String) As String
        Dim str As String
        ' Eleven characters are split 2-8-1, e.g. 20123456789 becomes 20-12345678-9.
        If CUIT11Digitos.Length = 11 Then
            str = Mid$(CUIT11Digitos, 1, 2)
            str = str & "-"
            str = str & Mid$(CUIT11Digitos, 3, 8)
            str = str & "-"
            str = str & Mid$(CUIT11Digitos, 11, 1)
            Return str
        End If
        ' Input of any other length gets this placeholder.
        Return "00-00000000-0"
    End Function

    Function esCUITCorrecto(ByVal CUIT As String) As Boolean
        Dim esCorrecto As Boolean = True
        If (CUIT.Length <> 11) Then
            esCorrecto = False
        End If
        If Not (IsNumeric(CUIT)) Then
            esCorrecto = False
        End If
        ' An empty string overrides the earlier failures and counts as correct, so the field can
        ' be left blank. A 10-digit value returns False.
        If CUIT.Length = 0 Then
            esCorrecto = True
        End If
        Return esCorrecto
    End Function

    '******************************************************
    'Enviar Mail
    '******************************************************
    Function EnviarMail(ByVal strDestinatario As String, ByVal strConCopia As String, ByVal strCopiaOculta As String, ByVal strAsunto As String, ByVal strMsg As String, Optional strPathArchivo1 As String = "", Optional strPathArchivo2 As String = "", Optional strPathArchivo3 As String = "", Optional strPathArchivo4 As String = "", Optional strPathArchivo5 As String = "", Optional strPathArchivo6 As String = "", Optional strPathArchivo7 As String = "", Optional strPathArchivo8 As String = "", Optional strPathArchivo9 As String = "", Optional strPathArchivo10 As String = "") As Boolean
        Dim objMailMessage As MailMessage = Nothing
        Dim objMailClient As SmtpClient = Nothing
        Try
            Dim strServidorSMTP As String
            Dim strNombreFrom As String
            EnviarMail = False
            Dim objConfig As New clsConfiguracionSistema

            objMailMessage = New MailMessage()
            strServidorSMTP = objConfig.getservidor_smtp()
            objMailClient = New SmtpClient(strServidorSMTP)
            ' The send waits up to 120000 ms unless the configured timeout replaces it below.
            objMailClient.Timeout = 120000
            ' Credentials, the configured timeout, port, SSL and delivery method are applied only
            ' in this branch. Without authentication, the client keeps its default port and the
            ' 120000 ms timeout.
            If objConfig.getautentificacion_requerida_smtp() Then
                Dim objLogin As New NetworkCredential()
                objLogin.UserName = objConfig.getnombre_cuenta_smtp()
                objLogin.Password = objConfig.getcontrasena_smtp()
                objMailClient.UseDefaultCredentials = False
                objMailClient.Credentials = objLogin
                objMailClient.Timeout = CLng(objConfig.getTiempoEspera())
                objMailClient.Port = objConfig.getPuertoSMTP
                objMailClient.EnableSsl = objConfig.getSSLHabilitado()
                objMailClient.DeliveryMethod = SmtpDeliveryMethod.Network
            End If

            If objConfig.gettitulo_al_enviar_correos_electronicos_raz_soc Then
                strNombreFrom = objConfig.getrazon_social
            Else
                strNombreFrom = objConfig.getnombre_fantasia_empresa
            End If

            objMailMessage.From = New MailAddress(objConfig.getcuenta_correo(), strNombreFrom)
            ' MailAddressCollection.Add parses a comma-separated list, so one string can hold
            ' several recipients.
            objMailMessage.To.Add(strDestinatario)
            ' Asks the recipient's mail program to send a read notice to the sending account.
            objMailMessage.Headers.Add("Disposition-Notification-To", objConfig.getcuenta_correo())
            objMailMessage.Priority = MailPriority.High
            If strConCopia <> "" Then
                objMailMessage.CC.Add(strConCopia)
            End If
            If strCopiaOculta <> "" Then
                objMailMessage.Bcc.Add(strCopiaOculta)
            End If

            objMailMessage.Subject = strAsunto
            objMailMessage.Body = strMsg

            ' Each non-empty path is attached. A file that cannot be opened throws here, and the
            ' Catch logs it, so the mail is not sent.
            If strPathArchivo1 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo1))
            End If
            If strPathArchivo2 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo2))
            End If
            If strPathArchivo3 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo3))
            End If
            If strPathArchivo4 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo4))
            End If
            If strPathArchivo5 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo5))
            End If
            If strPathArchivo6 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo6))
            End If
            If strPathArchivo7 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo7))
            End If
            If strPathArchivo8 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo8))
            End If
            If strPathArchivo9 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo9))
            End If
            If strPathArchivo10 <> "" Then
                objMailMessage.Attachments.Add(New System.Net.Mail.Attachment(strPathArchivo10))
            End If

            objMailMessage.IsBodyHtml = False
            objMailClient.Send(objMailMessage)
            EnviarMail = True

        Catch exError As Exception
            ' EnviarMail still holds the False set at the start of the Try, so the caller sees
            ' failure.
            TXTAccess.escribirLineaError(exError.Message() & Space(1) & "mdlEnviarMail" & Space(1) & "EnviarMail")
        Finally
            ' Disposing the message also releases the attached files.
            If objMailMessage IsNot Nothing Then objMailMessage.Dispose()
            If objMailClient IsNot Nothing Then objMailClient.Dispose()
        End Try
        Return EnviarMail
    End Function

    Function ValidarCBU(ByVal Dato As String) As Boolean
        Dim Ponderadores() As Integer
        ' ReDim with upper bound 4 makes indices 0 to 4, but IdPond Mod 4 uses only 0 to 3.
        ReDim Ponderadores(4)
        Ponderadores(0) = 3
        Ponderadores(1) = 1
        Ponderadores(2) = 7
        Ponderadores(3) = 9

        If Len(Dato) <> 22 Then
            ValidarCBU = False
            Exit Function
        End If
        ' 1) Se comprueba que Dato sea todo numérico
        Dim MiPos As Integer
        For MiPos = 1 To Len(Dato)
            ' Comparing each character with "0" and "9" rejects signs, spaces and separators that
            ' IsNumeric might allow.
            If Mid$(Dato, MiPos, 1) < "0" Or Mid$(Dato, MiPos, 1) > "9" Then
                ValidarCBU = False
                Exit Function
            End If
        Next

        ' 2) Validación del Bloque 1 (banco + sucursal)

        '2.1) Se suman los productos de dígitos por su ponderador...
        Dim Suma As Integer
        Suma = 0
        Dim IdPond As Integer
        IdPond = 0
        Dim i As Integer
        ' Digits 7 down to 1 get weights 3,1,7,9,3,1,7. For 1234567: 7*3+6*1+5*7+4*9+3*3+2*1+1*7 =
        ' 116, so Coef = (10-6) Mod 10 = 4, and digit 8 must be 4.
        For i = 7 To 1 Step -1
            Suma = Suma + Mid$(Dato, i, 1) * Ponderadores(IdPond Mod 4)
            IdPond = IdPond + 1
        Next

        '2.2) Se obtiene el coeficiente
        Dim Coef As Integer
        ' The outer Mod 10 turns a sum ending in 0 into coefficient 0 instead of 10.
        Coef = (10 - (Suma Mod 10)) Mod 10

        '2.3) Finalmente, el primer bloque (8 dígitos) termina sumando el coeficiente
        If Val(Mid$(Dato, 8, 1)) <> Coef Then
            ValidarCBU = False
            Exit Function
        End If

        ' 3) Validación del Bloque 2 (cuenta)

        '3.1) Se suman los productos de dígitos por su ponderador...
        Suma = 0
        IdPond = 0
        ' The thirteen digits from 21 down to 9 are weighted with the cycle restarting at 3, and
        ' digit 22 is the check digit.
        For i = 21 To 9 Step -1
            Suma = Suma + Mid$(Dato, i, 1) * Ponderadores(IdPond Mod 4)
            IdPond = IdPond + 1
        Next

        '3.2) Se obtiene el coeficiente
        Coef = (10 - (Suma Mod 10)) Mod 10

        '3.3) Finalmente, el segundo bloque (14 dígitos) termina sumando el coeficiente
        If Val(Mid$(Dato, 22, 1)) <> Coef Then
            ValidarCBU = False
            Exit Function
        End If
        ValidarCBU = True
    End Function

    'Quita los caracteres especiales de un string
    Function QuitarCaracteresEspeciales(ByVal cadena As String, Optional ByVal chars As String = ".:<>{}[]^+,;_-/*?¿!$%&/¨Ññ()='áéíóúÁÉÍÓÚ¡|@Ã›""") As String
        Dim n As Integer
        Dim res As String
        ' Errors are skipped, so whatever has been removed so far is returned.
        On Error Resume Next
        res = cadena
        ' Every occurrence of each listed character is deleted, not replaced. The default list
        ' includes accented vowels and Ñ/ñ, so "Año" becomes "Ao".
        For n = 1 To Len(chars)
            res = Replace(res, Mid(chars, n, 1), "")
        Next n
        Return res
    End Function

    Function completarConCerosIzquierda(ByVal nro As String, ByVal cantDigitos As Integer) As String
        Dim str, strcero As String
        Dim i As Integer
        strcero = ""
        ' When nro is already as long as cantDigitos or longer, the loop does not run: "42" with 5
        ' gives "00042".
        For i = 1 To cantDigitos - nro.Length
            strcero = strcero & "0"
        Next
        str = strcero & nro
        ' Longer input is cut to its leftmost characters: "12345" with 3 gives "123".
        str = str.Substring(0, cantDigitos)
        Return str
    End Function

End Class
