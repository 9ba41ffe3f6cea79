''' <summary>
''' Generates and checks activation codes built from a four-character product code, a licence string
''' and a four-character random value, and stores validated sets in the registry. ReLi checks a set
''' through ComAct, which recomputes the code with GCl. It then writes the four values, passed
''' through Encripta, under a subkey named after the product code. BusAcPro later reopens that same
''' subkey, decrypts the values and runs the ComAct check again. Both methods try HKEY_LOCAL_MACHINE
''' first and fall back to HKEY_CURRENT_USER when that access throws. GCl joins four CalculoBloque
''' blocks, whose characters TransformaNumaCaracter maps onto 0-9 and A-Z.
''' </summary>
Public Class Office
    Private Const RutaRegistro As String = "SOFTWARE\CalteTor\"

    ''' <summary>
    ''' Returns True only when the set stored for V has a product code equal to V and an activation
    ''' code that still matches the recomputed one. Any V that is not exactly four characters long
    ''' returns False without touching the registry.
    ''' </summary>
    Public Function BusAcPro(ByVal V As String) As Boolean
        Dim CProd As String
        Dim CLicencia As String
        Dim CActivacion As String
        Dim NAleatorio As String
        If Len(V) = 4 Then
            Dim RegistroLeido As Microsoft.Win32.RegistryKey
            Try
                ' Opening for write, and creating the key when it is missing, means a first lookup
                ' leaves an empty subkey behind. Opening HKLM can throw without enough rights,
                ' which sends the lookup to the current user's hive instead.
                RegistroLeido = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RutaRegistro & "Codes\" & Encripta(V), True)
                If RegistroLeido Is Nothing Then
                    RegistroLeido = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RutaRegistro & "Codes\" & Encripta(V))
                End If

            Catch ex As Exception
                RegistroLeido = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RutaRegistro & "Codes\" & Encripta(V), True)
                If RegistroLeido Is Nothing Then
                    RegistroLeido = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RutaRegistro & "Codes\" & Encripta(V))
                End If
            End Try
            CProd = ""
            NAleatorio = ""
            CLicencia = ""
            CActivacion = ""

            If Not RegistroLeido Is Nothing Then
                CProd = Desencripta(CStr(RegistroLeido.GetValue("CPEvent", "")))
                CLicencia = Desencripta(CStr(RegistroLeido.GetValue("NLEvent", "")))
                CActivacion = Desencripta(CStr(RegistroLeido.GetValue("CAEvent", "")))
                NAleatorio = Desencripta(CStr(RegistroLeido.GetValue("NAEvent", "")))
            End If

            ' Comparing CProd with V rejects a key whose stored product code differs from the code
            ' it is filed under.
            If CProd = V And ComAct(CProd, CLicencia, NAleatorio, CActivacion) = True Then
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Saves nothing unless the set validates. The key path matches the one BusAcPro reads, so a
    ''' set saved here is what later checks find.
    ''' </summary>
    Public Function ReLi(ByVal V As String, ByVal N As String, ByVal A As String, ByVal C As String) As Boolean
        Try
            If ComAct(V, N, A, C) Then
                Dim RegistroLeido As Microsoft.Win32.RegistryKey
                Try
                    RegistroLeido = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RutaRegistro & "Codes\" & Encripta(V), True)
                    If RegistroLeido Is Nothing Then
                        RegistroLeido = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RutaRegistro & "Codes\" & Encripta(V))
                    End If

                Catch ex As Exception
                    RegistroLeido = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RutaRegistro & "Codes\" & Encripta(V), True)
                    If RegistroLeido Is Nothing Then
                        RegistroLeido = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RutaRegistro & "Codes\" & Encripta(V))
                    End If
                End Try


                If Not RegistroLeido Is Nothing Then
                    RegistroLeido.SetValue("CPEvent", Encripta(V))
                    RegistroLeido.SetValue("NLEvent", Encripta(N))
                    RegistroLeido.SetValue("CAEvent", Encripta(C))
                    RegistroLeido.SetValue("NAEvent", Encripta(A))

                    RegistroLeido.Close()
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox("Error guardando datos de registro. Compruebe que tenga permisos para realizar está operación", MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The result is four four-character blocks joined by hyphens, 19 characters in all, which is
    ''' the length ComAct expects of an activation code.
    ''' </summary>
    Public Function GCl(ByVal V As String, ByVal N As String, ByVal A As String) As String
        If Len(V) = 4 And Len(N) And Len(A) = 4 Then
            Dim DCa As String
            DCa = ""

            DCa = DCa & CalculoBloque(V, N, A, 1)
            DCa = DCa & "-" & CalculoBloque(V, N, A, 2)
            DCa = DCa & "-" & CalculoBloque(V, N, A, 3)
            DCa = DCa & "-" & CalculoBloque(V, N, A, 4)

            Return DCa
        End If
        Return ""
    End Function

    Private Function ComAct(ByVal VersionProducto As String, ByVal Licencia As String, ByVal NAleatorio As String, ByVal CodActivacion As String) As Boolean
        ' These length checks keep CalculoBloque's Mid and Asc calls on existing character
        ' positions, since it reads positions 1 to 4 of the product and random strings.
        If Len(VersionProducto) = 4 And Len(Licencia) And Len(CodActivacion) = 19 And Len(NAleatorio) = 4 Then
            If GCl(VersionProducto, Licencia, NAleatorio) = CodActivacion Then
                Return True
            Else
                Return False
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Each output character combines one character code from each input, added or subtracted in a
    ''' pattern set by the block number, plus a fixed offset. For example, block 1's first character
    ''' with product "A…", licence fourth character "4" and random "W…" gives 65 + 52 + 87 + 256 =
    ''' 460. A block number outside 1-4 returns an empty string.
    ''' </summary>
    Private Function CalculoBloque(ByVal VersionProducto As String, ByVal Licencia As String, ByVal NAleatorio As String, ByVal NBloque As Integer) As String
        Dim CB As String
        CB = ""
        Select Case NBloque
            Case 1
                CB = TransformaNumaCaracter(Asc(Mid(VersionProducto, 1, 1)) + Asc(Mid(Licencia, 4, 1)) + Asc(Mid(NAleatorio, 1, 1)) + 256)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 2, 1)) + Asc(Mid(Licencia, 3, 1)) + Asc(Mid(NAleatorio, 2, 1)) + 282)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 3, 1)) + Asc(Mid(Licencia, 2, 1)) + Asc(Mid(NAleatorio, 3, 1)) + 293)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 4, 1)) + Asc(Mid(Licencia, 1, 1)) + Asc(Mid(NAleatorio, 4, 1)) + 301)
            Case 2
                CB = TransformaNumaCaracter(Asc(Mid(VersionProducto, 4, 1)) + Asc(Mid(Licencia, 1, 1)) - Asc(Mid(NAleatorio, 1, 1)) + 287)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 3, 1)) + Asc(Mid(Licencia, 2, 1)) - Asc(Mid(NAleatorio, 2, 1)) + 257)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 2, 1)) + Asc(Mid(Licencia, 3, 1)) - Asc(Mid(NAleatorio, 3, 1)) + 264)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 1, 1)) + Asc(Mid(Licencia, 4, 1)) - Asc(Mid(NAleatorio, 4, 1)) + 305)
            Case 3
                CB = TransformaNumaCaracter(Asc(Mid(VersionProducto, 3, 1)) - Asc(Mid(Licencia, 1, 1)) + Asc(Mid(NAleatorio, 1, 1)) + 263)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 1, 1)) - Asc(Mid(Licencia, 2, 1)) + Asc(Mid(NAleatorio, 2, 1)) + 304)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 4, 1)) - Asc(Mid(Licencia, 3, 1)) + Asc(Mid(NAleatorio, 3, 1)) + 275)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 2, 1)) - Asc(Mid(Licencia, 4, 1)) + Asc(Mid(NAleatorio, 4, 1)) + 279)
            Case 4
                CB = TransformaNumaCaracter(Asc(Mid(VersionProducto, 3, 1)) - Asc(Mid(Licencia, 1, 1)) + Asc(Mid(NAleatorio, 4, 1)) + 295)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 1, 1)) - Asc(Mid(Licencia, 2, 1)) + Asc(Mid(NAleatorio, 3, 1)) + 289)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 4, 1)) - Asc(Mid(Licencia, 3, 1)) + Asc(Mid(NAleatorio, 2, 1)) + 291)
                CB = CB & TransformaNumaCaracter(Asc(Mid(VersionProducto, 2, 1)) - Asc(Mid(Licencia, 4, 1)) + Asc(Mid(NAleatorio, 1, 1)) + 269)
        End Select
        Return CB

    End Function

    ''' <summary>
    ''' Maps a number onto one of 36 characters: remainders 0-9 become digits and 10-35 become A-Z.
    ''' For 460: 460 Mod 36 = 28, and Chr(28 + 55) = "S". For 301: the remainder 13 gives "D".
    ''' </summary>
    Private Function TransformaNumaCaracter(ByVal Num As Integer) As String
        Dim Ncar As Integer
        Ncar = Num Mod 36
        If Ncar < 10 Then
            Return Chr(Ncar + 48)
        ElseIf Ncar >= 10 Then
            Return Chr(Ncar + 65 - 10)
        Else
            Return "0"
        End If

    End Function

End Class
