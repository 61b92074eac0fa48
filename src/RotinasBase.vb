Module RotinasBase

#Region "Funções Públicas"

    ''' <summary>
    ''' Tenta converter um objecto (parâmetro de entrada) para inteiro, numa espécie de "casting". Se não conseguir faz "return" de zero 
    ''' </summary>
    Public Function TransformaEmInteiro(ByRef anything As Object) As Integer

        Dim resultado As Integer = 0

        Try
            ' Doubles round half to even (2.5 gives 2, 3.7 gives 4), while DBNull, overflow or
            ' non-numeric text throw and leave 0.
            resultado = Convert.ToInt32(anything)
        Catch ex As Exception
            ' Nada a fazer, porque esta função pode chegar aqui para retornar zero
        End Try

        Return resultado

    End Function

    ''' <summary>
    ''' Tenta converter um objecto (parâmetro de entrada) para Double, numa espécie de "casting". Se não conseguir faz "return" de zero 
    ''' </summary>
    Public Function TransformaEmDouble(ByRef anything As Object) As Double

        Dim resultado As Double = 0

        Try
            ' Text is parsed with the current culture, and any failure returns 0.
            resultado = Convert.ToDouble(anything)
        Catch ex As Exception
            resultado = 0
        End Try

        Return resultado

    End Function

#End Region

End Module
