Imports Statistiche_per_fatturazione
Imports Xunit

Public Class ProcedureTests

    <Fact>
    Public Sub ConvertMeseDaContoANome()
        Dim nomi() As String = {"GEN", "FEB", "MAR", "APR", "MAG", "GIU", "LUG", "AGO", "SET", "OTT", "NOV", "DIC"}
        For i As Integer = 1 To 12
            Assert.Equal(nomi(i - 1), ConvertMese(i.ToString("00")))
        Next
        For Each altro As String In {"1", "00", "13", ""}
            Assert.Equal("", ConvertMese(altro))
        Next
    End Sub

End Class
