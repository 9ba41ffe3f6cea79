''' <summary>
''' Shared helpers for number and date text, SQL literals, character filtering, database field
''' values and a reversible numeric text encoding. FormatoTextBox is the central routine. It reads a
''' text box's text and caret and rewrites the text by a numeric format code, using
''' PermitirCaracteres, NoPermitirCaracteres, TextoDecimal and ContarCaracter. It then moves the
''' caret so it stays beside the same character. The two filters test membership through
''' BuscaCaracter, and the module-level flag Sem stops FormatoTextBox from running inside itself.
''' </summary>
Module ModuloComun

    Public Empresa As String
    Private TablaActual As New DataSet

    ''' <summary>
    ''' Parses text that uses a period as thousands separator and a comma as decimal mark, so
    ''' "1.234,56" becomes "1234.56" and then 1234.56. Val stops at the first character it cannot
    ''' read, and text with no leading number gives 0. The argument is copied and never changed
    ''' despite ByRef.
    ''' </summary>
    Public Function Val2(ByRef Num As String) As Double
        Dim Texto As String
        Texto = Num
        ' Periods must go before commas become periods, otherwise the decimal mark would be
        ' deleted too.
        Texto = Replace(Texto, ".", "")
        Texto = Replace(Texto, ",", ".")
        Val2 = Val(Texto)
    End Function

    ''' <summary>
    ''' Doubles every single quote so the text can sit inside a single-quoted SQL literal, e.g.
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Public Function SQLstr(ByVal txt As String) As String
        SQLstr = Replace(txt, "'", "''")
    End Function

    ''' <summary>
    ''' Counts the start positions from Desde to Hasta (1-based, with -1 meaning the end) that hold
    ''' caracter. Matches may overlap, so "aaa" holds "aa" twice. Positions past the end never match
    ''' a non-empty caracter, and when Desde exceeds Hasta the result is 0.
    ''' </summary>
    Public Function ContarCaracter(ByVal Texto As String, _
                                   ByVal caracter As String, _
                                   Optional ByVal Desde As Integer = 1, _
                                   Optional ByVal Hasta As Integer = -1) As Integer

        Dim j, i As Integer

        If Hasta = -1 Then
            Hasta = Len(Texto)
        End If

        If Desde < 1 Then
            Desde = 1
        End If

        If Hasta < 1 Then
            Hasta = 1
        End If

        j = 0
        For i = Desde To Hasta
            If Mid(Texto, i, Len(caracter)) = caracter Then
                j = j + 1
            End If
        Next

        ContarCaracter = j

    End Function


    ''' <summary>
    ''' Removes every character listed in NoPermitir from positions Inicio to Fin only, and copies
    ''' the text before and after that range unchanged. Fin -1 means the end. Both bounds are
    ''' clamped to the text length and then raised to at least 1, so an empty text gives an empty
    ''' result.
    ''' </summary>
    Public Function NoPermitirCaracteres(ByVal Texto As String, _
                                         ByVal NoPermitir As String, _
                                         Optional ByVal Inicio As Integer = 1, _
                                         Optional ByVal Fin As Integer = -1) As String

        Dim i As Integer
        Dim Car As String

        If Fin = -1 Then
            Fin = Len(Texto)
        End If

        If Inicio > Len(Texto) Then
            Inicio = Len(Texto)
        End If

        If Fin > Len(Texto) Then
            Fin = Len(Texto)
        End If

        If Inicio < 1 Then
            Inicio = 1
        End If

        If Fin < 1 Then
            Fin = 1
        End If

        NoPermitirCaracteres = Left(Texto, Inicio - 1)
        For i = Inicio To Fin
            Car = Mid(Texto, i, 1)
            ' BuscaCaracter returns -1 only when Car is absent from NoPermitir, so only those
            ' characters are kept.
            If BuscaCaracter(NoPermitir, Car) = -1 Then
                NoPermitirCaracteres = NoPermitirCaracteres & Car
            End If
        Next
        NoPermitirCaracteres = NoPermitirCaracteres & Mid(Texto, Fin + 1)

        If Err.Number Then
            MsgBox("[NoPermitirCaracteres] Hubo un error durante la operación : " & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            Err.Clear()
        End If

        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Within Inicio..Fin this keeps only characters found in Permitir, with the same bound
    ''' handling and untouched prefix and suffix as NoPermitirCaracteres. For example, ("12a3",
    ''' digits, 1, 3) keeps "12", drops "a" and appends the "3" after the range, giving "123".
    ''' </summary>
    Public Function PermitirCaracteres(ByVal Texto As String, _
                                       ByVal Permitir As String, _
                                       Optional ByVal Inicio As Integer = 1, _
                                       Optional ByVal Fin As Integer = -1) As String

        Dim i As Integer
        Dim Car As String

        ' A runtime error does not stop the routine; it is shown in a message box at the end and
        ' the text built so far is returned.
        On Error Resume Next
        Err.Clear()

        If Fin = -1 Then
            Fin = Len(Texto)
        End If

        If Inicio > Len(Texto) Then
            Inicio = Len(Texto)
        End If

        If Fin > Len(Texto) Then
            Fin = Len(Texto)
        End If

        If Inicio < 1 Then
            Inicio = 1
        End If

        If Fin < 1 Then
            Fin = 1
        End If

        i = Inicio
        PermitirCaracteres = Left(Texto, Inicio - 1)
        Do While i <= Fin
            Car = Mid(Texto, i, 1)
            If Not (BuscaCaracter(Permitir, Car) = -1) Then
                PermitirCaracteres = PermitirCaracteres & Car
            End If
            i = i + 1
        Loop
        PermitirCaracteres = PermitirCaracteres & Mid(Texto, Fin + 1)

        If Err.Number Then
            MsgBox("[PermitirCaracteres] Hubo un error durante la operación : " & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            Err.Clear()
        End If

        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Reentrancy flag for FormatoTextBox: while a call is in progress, any call arriving meanwhile
    ''' returns at once without touching text or caret.
    ''' </summary>
    Private Sem As Boolean

    ''' <summary>
    ''' Reformats a text box's text in place by Formato and keeps the caret beside the same
    ''' character. SelectionStart counts the characters left of the caret, so read as a 1-based
    ''' position it points at the character just left of it. Most cases pass 0 and the caret as
    ''' range bounds, which the filters clamp to position 1 through the caret, leaving text right of
    ''' the caret alone. The control is late-bound and needs only Text, SelectionStart and
    ''' SelectionLength.
    ''' </summary>
    Public Sub FormatoTextBox(ByRef txtTextBox As Object, ByVal Formato As Integer)

        On Error Resume Next
        Err.Clear()

        ' Controls whose Text is not a string are left untouched.
        If Not VarType(txtTextBox.text) = VariantType.String Then
            Exit Sub
        End If

        If Sem Then
            Exit Sub
        End If
        Sem = True


        Dim ValorIni, ValorFin As Integer
        Dim LongOrig As Integer
        Dim Dia, Mes As Integer

        LongOrig = Len(txtTextBox.Text)

        ValorIni = txtTextBox.SelectionStart
        ValorFin = 0

        Select Case Formato

            Case 0 : txtTextBox.Text = Replace(UCase(txtTextBox.Text), "'", "´")

            ' Codes 1 to 3 keep digits left of the caret, plus a comma or period where listed.
            Case 1 : txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890", ValorFin, ValorIni)

            Case 2 : txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890,", ValorFin, ValorIni)

            Case 3 : txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890.", ValorFin, ValorIni)

            ' Both separators pass, then TextoDecimal keeps one. With the caret as cursor it keeps
            ' a separator just left of the caret, otherwise the first one. The result is written
            ' with a period.
            Case 4 : txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890,.", ValorFin, ValorIni)
                txtTextBox.Text = TextoDecimal(txtTextBox.Text, ValorIni)
                txtTextBox.Text = Replace(txtTextBox.Text, ",", ".")

            ' Cursor 0 is raised to 1 inside TextoDecimal, so the first separator is kept unless
            ' the first character is one. The comma stays as the decimal mark.
            Case 5 : txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890,.", ValorFin, ValorIni)
                txtTextBox.Text = TextoDecimal(txtTextBox.Text, ValorFin)

            ' Signed decimal: only the first character may also be a minus sign. The sign is
            ' stripped before TextoDecimal and put back afterwards, and a lone "-" is left as
            ' typed.
            Case 6
                If Len(txtTextBox.TEXT) > 1 Then
                    txtTextBox.Text = PermitirCaracteres(Mid(txtTextBox.Text, 1, 1), "1234567890,.-", ValorFin, ValorIni) & _
                                      PermitirCaracteres(Mid(txtTextBox.Text, 2), "1234567890,.", ValorFin, ValorIni)
                    If Mid(txtTextBox.TEXT, 1, 1) = "-" Then
                        txtTextBox.Text = "-" & TextoDecimal(Mid(txtTextBox.Text, 2), ValorFin)
                    Else
                        txtTextBox.Text = TextoDecimal(txtTextBox.Text, ValorFin)
                    End If
                Else
                    txtTextBox.Text = PermitirCaracteres(Mid(txtTextBox.Text, 1, 1), "1234567890,.-", ValorFin, ValorIni)
                    If Mid(txtTextBox.TEXT, 1, 1) <> "-" Then
                        txtTextBox.Text = TextoDecimal(txtTextBox.Text, ValorFin)
                    End If
                End If

            ' Like code 6, except the first character cannot be a separator.
            Case 7
                If Len(txtTextBox.TEXT) > 1 Then
                    txtTextBox.Text = PermitirCaracteres(Mid(txtTextBox.Text, 1, 1), "1234567890-", ValorFin, ValorIni) & _
                                      PermitirCaracteres(Mid(txtTextBox.Text, 2), "1234567890,.", ValorFin, ValorIni)
                    If Mid(txtTextBox.TEXT, 1, 1) = "-" Then
                        txtTextBox.Text = "-" & TextoDecimal(Mid(txtTextBox.Text, 2), ValorFin)
                    Else
                        txtTextBox.Text = TextoDecimal(txtTextBox.Text, ValorFin)
                    End If
                Else
                    txtTextBox.Text = PermitirCaracteres(Mid(txtTextBox.Text, 1, 1), "1234567890-", ValorFin, ValorIni)
                    If Mid(txtTextBox.TEXT, 1, 1) <> "-" Then
                        txtTextBox.Text = TextoDecimal(txtTextBox.Text, ValorFin)
                    End If
                End If

            ' Date entry as dd/mm/yyyy: dashes and periods become slashes, then the day and month
            ' are clamped and zero-padded.
            Case 20 'FECHA

                txtTextBox.Text = Replace(txtTextBox.Text, "-", "/")
                txtTextBox.Text = Replace(txtTextBox.Text, ".", "/")

                ' The day is kept within 1 to 31 and the month within 1 to 12, each as two digits.
                ' A slash at position 5 marks a one-digit month: "12/3/2020" reads 3 from "3/" and
                ' becomes "12/03/2020".
                If Len(txtTextBox.Text) > 4 Then

                    Dia = Val(Microsoft.VisualBasic.Strings.Left(txtTextBox.Text, 2))
                    If Dia < 1 Then Dia = 1
                    If Dia > 31 Then Dia = 31
                    txtTextBox.Text = Format(Dia, "00") & Mid(txtTextBox.Text, 3)

                    Dia = Val(Left(txtTextBox.Text, 2))
                    Mes = Val(Mid(txtTextBox.Text, 4, 2))
                    If Dia < 1 Then Dia = 1
                    If Dia > 31 Then Dia = 31
                    If Mes < 1 Then Mes = 1
                    If Mes > 12 Then Mes = 12
                    If (Mid(txtTextBox.Text, 5, 1) = "/") Then
                        txtTextBox.Text = Format(Dia, "00") & "/" & Format(Mes, "00") & "/" & Mid(txtTextBox.Text, 6)
                    Else
                        txtTextBox.Text = Format(Dia, "00") & "/" & Format(Mes, "00") & Mid(txtTextBox.Text, 6)
                    End If


                Else

                    ' With two to four characters only the day is padded; a slash at position 2
                    ' marks a one-digit day, so "5/" becomes "05/".
                    If Len(txtTextBox.Text) > 1 Then

                        Dia = Val(Microsoft.VisualBasic.Strings.Left(txtTextBox.Text, 2))
                        If Dia < 1 Then Dia = 1
                        If Dia > 31 Then Dia = 31
                        If (Mid(txtTextBox.Text, 2, 1) = "/") Then
                            txtTextBox.Text = Format(Dia, "00") & "/" & Mid(txtTextBox.Text, 3)
                        Else
                            txtTextBox.Text = Format(Dia, "00") & Mid(txtTextBox.Text, 3)
                        End If

                    End If

                End If

                ' Within the first seven positions the character just left of the caret is checked
                ' against the date layout: position 1 must be a digit and position 2 a digit or
                ' slash.
                If ValorIni < 8 Then

                    Select Case ValorIni
                        Case 0 'nada
                        Case 1 : txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890", ValorIni, ValorIni)
                        Case 2 : txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890/", ValorIni, ValorIni)
                        Case Else

                            ' A character typed right after a slash must be a digit.
                            If (Mid(txtTextBox.Text, ValorIni - 1, 1) = "/") Then
                                txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890", ValorIni, ValorIni)
                            Else
                                ' When neither the character two places back nor the new one is a
                                ' slash, a slash is inserted before the new character, so "120"
                                ' with the caret after "0" becomes "12/0".
                                txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890/", ValorIni, ValorIni)
                                If (Mid(txtTextBox.Text, ValorIni - 2, 1) <> "/") Then
                                    If Not (Mid(txtTextBox.Text, ValorIni, 1) = "/") Then
                                        'introduce el /
                                        txtTextBox.Text = Left(txtTextBox.Text, ValorIni - 1) & "/" & Mid(txtTextBox.Text, ValorIni)
                                    End If
                                End If
                            End If

                    End Select

                Else

                    ' From position 8 on only digits are accepted at the caret, and the text is
                    ' cut to 10 characters, the length of dd/mm/yyyy.
                    txtTextBox.Text = Left(PermitirCaracteres(txtTextBox.Text, "1234567890", ValorIni, ValorIni), 10)

                End If

            Case 52 : txtTextBox.Text = Replace(txtTextBox.Text, "[", "(")
                txtTextBox.Text = Replace(txtTextBox.Text, "]", ")")

            Case 53

                ' When the text holds more than one slash, counting one just typed, only a digit
                ' is accepted at the caret. Otherwise a digit, slash or space is accepted, and
                ' spaces then become slashes.
                If (ContarCaracter(txtTextBox.Text, "/", 1) > 1) Then
                    txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890", ValorIni, ValorIni)
                Else
                    txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890/ ", ValorIni, ValorIni)
                End If

                txtTextBox.Text = Replace(txtTextBox.Text, " ", "/")

            Case 54
                ' Uppercasing first means only uppercase letters, Ñ and Ç need listing among the
                ' allowed characters.
                txtTextBox.Text = UCase(txtTextBox.Text)
                txtTextBox.Text = PermitirCaracteres(txtTextBox.Text, "1234567890QWERTYUIOPASDFGHJKLÑZXCVBNMÇ,.(){}\/;%", ValorFin, ValorIni)

            Case 55
                ' Apostrophes become acute accents, then '=' and '_' are removed left of the
                ' caret; code 56 does the same after uppercasing.
                txtTextBox.Text = Replace(txtTextBox.Text, "'", "´")
                txtTextBox.Text = NoPermitirCaracteres(txtTextBox.Text, "'=_", ValorFin, ValorIni)


            Case 56 : txtTextBox.Text = Replace(UCase(txtTextBox.Text), "'", "´")
                txtTextBox.Text = NoPermitirCaracteres(txtTextBox.Text, "'=_", ValorFin, ValorIni)

        End Select

        ' The caret moves back by the characters removed or forward by those added. Under code 1,
        ' "12a3" with the caret at 3 becomes "123", and the caret becomes 3 - 4 + 3 = 2, just
        ' after "2". Negative results are raised to 0.
        ValorIni = ValorIni - LongOrig + Len(txtTextBox.Text)
        If ValorIni < 0 Then ValorIni = 0

        txtTextBox.SelectionStart = ValorIni
        txtTextBox.SelectionLength = 0
        Sem = False

        If Err.Number Then
            MsgBox("[FormatoTextBox] Hubo un error durante la operación : " & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            Err.Clear()
        End If

        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the first occurrence of caracter, or -1 when absent or when
    ''' Texto is empty. An empty caracter matches position 1 of any non-empty text.
    ''' </summary>
    Public Function BuscaCaracter(ByVal Texto As String, _
                                          ByVal caracter As String) As Integer

        On Error Resume Next
        Err.Clear()

        Dim i As Integer
        BuscaCaracter = -1
        For i = 1 To Len(Texto)
            If Mid(Texto, i, Len(caracter)) = caracter Then
                BuscaCaracter = i
                Exit Function
            End If
        Next

        If Err.Number Then
            MsgBox("[BuscaCaracter] Hubo un error durante la operación : " & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            Err.Clear()
        End If

        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Left-pads Cadena with Ch until it is at least Numero long, e.g. ("7", 3) gives "007". Longer
    ''' text is returned unchanged, and a multi-character Ch can overshoot the length.
    ''' </summary>
    Public Function RellenaCar(ByVal Cadena As String, _
                              ByVal Numero As Integer, _
                              Optional ByVal Ch As String = "0") _
            As String

        RellenaCar = Cadena

        Do While Len(RellenaCar) < Numero
            RellenaCar = Ch & RellenaCar
        Loop
    End Function

    ''' <summary>
    ''' Rewrites decimal text so it holds one comma as decimal mark, with periods counted as
    ''' separators too. The kept separator is the one at Cursor (1-based) if there is one, otherwise
    ''' the first, and every other separator is dropped. Text with no separator is returned as is,
    ''' or passed through CDbl to drop leading zeros when it starts with a digit.
    ''' </summary>
    Public Function TextoDecimal(ByVal Texto As String, Optional ByVal Cursor As Integer = 1) As String
        Dim Longitud As Integer

        Longitud = Len(Texto)

        ' Swapping periods for commas keeps the length, so Longitud still matches the text
        ' positions.
        Texto = Replace(Texto, ".", ",")

        If Cursor > Len(Texto) Then Cursor = Len(Texto)
        If Cursor < 1 Then Cursor = 1
        If (Texto = ",") Then
            Texto = "0,"
            Cursor = Len(Texto)
        End If
        If Not (Mid(Texto, Cursor, 1) = ",") Then
            'búsqueda de signo decimal en el texto.
            Cursor = BuscaCaracter(Texto, ",")
            If Cursor = -1 Then
                'no lo ha encontrado
                If (Len(Texto) = 0) Then
                    TextoDecimal = ""
                Else
                    If Asc(Mid(Texto, 1, 1)) >= 48 And Asc(Mid(Texto, 1, 1)) <= 57 Then
                        TextoDecimal = CStr(CDbl(Texto))
                    Else
                        TextoDecimal = Texto
                    End If
                End If
                Exit Function
            End If
        End If
        ' Cursor plus the commas after it, minus all removed commas (Longitud - Len(Texto)), is
        ' the count of other characters before the kept comma. For "1.23,4" with cursor 1 the kept
        ' comma is at 2, Cursor becomes 3, and 3 - 6 + 4 = 1 gives "1,234".
        Cursor = Cursor + ContarCaracter(Texto, ",", Cursor + 1)
        Texto = Replace(Texto, ",", "")
        ' Nothing before the separator gives a leading zero, so ",5" becomes "0,5"; otherwise CDbl
        ' drops leading zeros of the integer part.
        If (Cursor - Longitud + Len(Texto)) = 0 Then
            Texto = "0," & Mid(Texto, Cursor - Longitud + Len(Texto) + 1)
        Else
            Texto = CStr(CDbl(Left(Texto, Cursor - Longitud + Len(Texto)))) & "," & Mid(Texto, Cursor - Longitud + Len(Texto) + 1)
        End If
        TextoDecimal = Texto
    End Function

    ''' <summary>
    ''' Turns a database field value into display form: DBNull gives ValorPorNull, dates are
    ''' formatted with FormatoFecha, strings are trimmed and other values pass unchanged. Campo must
    ''' not be Nothing, since GetType is called on it. In the date patterns "/" stands for the
    ''' current culture's date separator.
    ''' </summary>
    Public Function ExtraeCampo(ByVal Campo As Object, _
                                Optional ByVal ValorPorNull As Object = "", _
                                Optional ByVal FormatoFecha As String = "dd/MM/yy") _
           As Object

        Dim typ As TypeCode

        typ = Type.GetTypeCode(Campo.GetType)

        Select Case typ
            Case TypeCode.DBNull,
                 TypeCode.Empty : Return ValorPorNull
            Case TypeCode.DateTime : Return Format(Campo, FormatoFecha)
            Case TypeCode.String : Return Trim(Campo)
            Case Else : Return Campo
        End Select

    End Function

    ''' <summary>
    ''' Same as ExtraeCampo, with a fixed date pattern that adds hours and minutes.
    ''' </summary>
    Public Function ExtraeCampo2(ByVal Campo As Object, _
                                Optional ByVal ValorPorNull As Object = "") _
           As Object

        Dim typ As TypeCode

        typ = Type.GetTypeCode(Campo.GetType)

        Select Case typ
            Case TypeCode.DBNull,
                 TypeCode.Empty : Return ValorPorNull
            Case TypeCode.DateTime : Return Format(Campo, "dd/MM/yy HH:mm")
            Case TypeCode.String : Return Trim(Campo)
            Case Else : Return Campo
        End Select

    End Function

    ''' <summary>
    ''' Same as ExtraeCampo2, with seconds added to the date pattern.
    ''' </summary>
    Public Function ExtraeCampo3(ByVal Campo As Object, _
                                Optional ByVal ValorPorNull As Object = "") _
           As Object

        Dim typ As TypeCode

        typ = Type.GetTypeCode(Campo.GetType)

        Select Case typ
            Case TypeCode.DBNull,
                 TypeCode.Empty : Return ValorPorNull
            Case TypeCode.DateTime : Return Format(Campo, "dd/MM/yy HH:mm:ss")
            Case TypeCode.String : Return Trim(Campo)
            Case Else : Return Campo
        End Select

    End Function

    ''' <summary>
    ''' True when CDate can convert the text under the current culture, false when the conversion
    ''' raises an error.
    ''' </summary>
    Public Function CompruebaFecha(ByVal Fecha As String) As Boolean

        Dim Fec As Date

        On Error Resume Next
        Err.Clear()

        Fec = CDate(Fecha)

        If Err.Number Then
            CompruebaFecha = False
        Else
            CompruebaFecha = True
        End If

        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Reverses Encripta by reading three-character groups: Val skips the padding spaces and Chr
    ''' turns each code back into a character, so " 72105" gives "Hi". Empty input gives "".
    ''' </summary>
    Public Function Desencripta(ByVal pas As String) As String
        Dim i As Long
        Desencripta = ""
        i = 1
        Do While Mid(pas, i, 1) <> ""
            Desencripta = Desencripta & Chr(Val(Mid(pas, i, 3)))
            i = i + 3
        Loop
    End Function

    ''' <summary>
    ''' Writes each character's code as three characters, left-padded with spaces, so "Hi" becomes "
    ''' 72105"; Desencripta depends on this fixed width.
    ''' </summary>
    Public Function Encripta(ByVal pas As String) As String
        Dim i As Long
        Encripta = ""
        i = 1
        Do While Mid(pas, i, 1) <> ""
            Encripta = Encripta & CStr(Asc(Mid(pas, i, 1))).PadLeft(3)
            i = i + 1
        Loop
    End Function

    ''' <summary>
    ''' Replaces accented vowels of both cases with plain ones, Ñ and Ç with N and C, º and ª with
    ''' character code 248, and acute accent and backtick with an apostrophe. Other characters are
    ''' copied unchanged.
    ''' </summary>
    Public Function QuitarAcentos(ByVal Texto As String) As String

        Dim i As Integer
        Dim Car As String

        QuitarAcentos = ""

        For i = 1 To Len(Texto)

            Car = Mid(Texto, i, 1)


            If Car = "á" Or _
               Car = "à" Or _
               Car = "ä" Or _
               Car = "â" Then Car = "a"

            If Car = "é" Or _
               Car = "è" Or _
               Car = "ë" Or _
               Car = "ê" Then Car = "e"

            If Car = "í" Or _
               Car = "ì" Or _
               Car = "ï" Or _
               Car = "î" Then Car = "i"

            If Car = "ó" Or _
               Car = "ò" Or _
               Car = "ö" Or _
               Car = "ô" Then Car = "o"

            If Car = "ú" Or _
               Car = "ù" Or _
               Car = "ü" Or _
               Car = "û" Then Car = "u"

            If Car = "Á" Or _
               Car = "À" Or _
               Car = "Ä" Or _
               Car = "Â" Then Car = "A"

            If Car = "É" Or _
               Car = "È" Or _
               Car = "Ë" Or _
               Car = "Ê" Then Car = "E"

            If Car = "Í" Or _
               Car = "Ì" Or _
               Car = "Ï" Or _
               Car = "Î" Then Car = "I"

            If Car = "Ó" Or _
               Car = "Ò" Or _
               Car = "Ö" Or _
               Car = "Ô" Then Car = "O"

            If Car = "Ú" Or _
               Car = "Ù" Or _
               Car = "Ü" Or _
               Car = "Û" Then Car = "U"

            If Car = "º" Or _
               Car = "ª" Then Car = Chr(248)

            If Car = "Ñ" Then Car = "N"
            If Car = "ñ" Then Car = "n"

            If Car = "Ç" Then Car = "C"
            If Car = "ç" Then Car = "c"

            If Car = "'" Then Car = "'"
            If Car = "´" Then Car = "'"
            If Car = "`" Then Car = "'"

            QuitarAcentos = QuitarAcentos & Car

        Next

    End Function

    ''' <summary>
    ''' Returns Texto as given when IsNumeric accepts it, otherwise ValorDefecto.
    ''' </summary>
    Public Function TextoNumerico(ByVal Texto As String, Optional ByVal ValorDefecto As String = "0") As String
        TextoNumerico = IIf(IsNumeric(Texto), Texto, ValorDefecto)
    End Function
End Module
