''' <summary>
''' Command-line front end: the first argument picks key generation, registration or activation
''' check on an Office instance, and the result is printed.
''' </summary>
Module Ejemplo

    Sub Main(ByVal Argumentos() As String)
        Dim Licencias As New Office
        ' No arguments selects the usage text.
        Select Case If(Argumentos.Length > 0, Argumentos(0), "")
            Case "clave" : Console.WriteLine(Licencias.GCl(Argumentos(1), Argumentos(2), Argumentos(3)))
            Case "registrar" : Console.WriteLine(Licencias.ReLi(Argumentos(1), Argumentos(2), Argumentos(3), Argumentos(4)))
            Case "comprobar" : Console.WriteLine(Licencias.BusAcPro(Argumentos(1)))
            Case Else : Console.WriteLine("Uso: Ejemplo clave V N A | registrar V N A C | comprobar V")
        End Select
    End Sub

End Module
