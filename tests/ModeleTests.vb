Public Class ModeleTests

    <Fact>
    Public Sub Les_liens_gardent_les_deux_bouts_en_accord()
        Dim bon As New LivraisonRetour With {.id = 4}
        Dim ligne As New LigneLivr
        ligne.LivraisonRetour = bon
        Assert.Same(ligne, bon.LigneLivrs.Single)
        Assert.Equal(4, ligne.idLivr)
        bon.LigneLivrs.Remove(ligne)
        Assert.Null(ligne.LivraisonRetour)

        Dim pays As New Pays With {.id = 33}
        Dim client As New Client
        pays.Client.Add(client)
        Assert.Same(pays, client.Pays)
        Assert.Equal(33, client.idPays)
        client.Pays = Nothing
        Assert.Empty(pays.Client)
    End Sub
End Class
