Imports Xunit

Public Class ConectarTests
    ' The local MariaDB plays the clock (bash .ci/mariadb creates "controlhorario").
    Private Shared Function Reloj() As controlhorarioEntities
        Return Utilidades.Conectar("127.0.0.1", "controlhorario", "parlamento", "parlamento", 3306)
    End Function

    <Fact>
    Public Sub UnaTarjetaGuardadaEnElRelojSeLeeDeNuevo()
        Dim numero = Guid.NewGuid().ToString("N")
        Dim bdr = Reloj()
        bdr.tarjetas.AddObject(New tarjetas With {.NumeroTarjeta = numero, .EsMaestra = True})
        bdr.SaveChanges()

        ' A second context from Reloj reads the card, so the assertion checks the row stored in
        ' the clock database, not the entity tracked by bdr.
        Assert.True(Reloj().tarjetas.Single(Function(t) t.NumeroTarjeta = numero).EsMaestra)
    End Sub
End Class
