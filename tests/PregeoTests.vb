Public Class PregeoTests
    <Fact>
    Public Sub CalcoloAreaGaussDaUnoPerIlQuadratoInEntrambiIVersi()
        Pregeo.ListaGaussx = New List(Of Double) From {0, 1, 1, 0}
        Pregeo.ListaGaussy = New List(Of Double) From {0, 0, 1, 1}
        CalcoloAreaGauss()
        Assert.Equal(1.0, Pregeo.AreaGauss)
        Pregeo.ListaGaussx = New List(Of Double) From {0, 0, 1, 1}
        Pregeo.ListaGaussy = New List(Of Double) From {0, 1, 1, 0}
        CalcoloAreaGauss()
        Assert.Equal(1.0, Pregeo.AreaGauss)
    End Sub
End Class
