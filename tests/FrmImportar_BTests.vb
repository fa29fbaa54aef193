Public Class FrmImportar_BTests
    <Fact>
    Public Sub AbrirSemParametrosCriaATabelaEAvisaQueFaltaODiario()
        Base.Preparar()
        Using oEcra As New Ecra, f As New FrmImportar_B
            f.Show()
            Assert.Equal({"Falta parametrizar o Diário!"}, oEcra.Mensagens)
        End Using
        Assert.Equal(0L, Base.Valor("SELECT COUNT(*) FROM isi_IMP_Parametros"))
    End Sub
End Class
