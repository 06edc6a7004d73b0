''' <summary>
''' Checks, without any database, that linking a line to its bon or a client to its country updates
''' both sides and the foreign key. It also checks that unlinking from either side removes the link
''' from the other side.
''' </summary>
Public Class ModeleTests

    <Fact>
    Public Sub Les_liens_gardent_les_deux_bouts_en_accord()
        Dim bon As New LivraisonRetour With {.id = 4}
        Dim ligne As New LigneLivr
        bon.LigneLivrs.Add(ligne)
        Assert.Same(bon, ligne.LivraisonRetour)
        Assert.Equal(4, ligne.idLivr)
        ligne.LivraisonRetour = Nothing
        Assert.Empty(bon.LigneLivrs)

        Dim pays As New Pays With {.id = 33}
        Dim client As New Client
        client.Pays = pays
        Assert.Same(client, pays.Client.Single)
        Assert.Equal(33, client.idPays)
        pays.Client.Remove(client)
        Assert.Null(client.Pays)
    End Sub
End Class
