'''<summary>
''' Démarrage des travaux de l'extension, appelé par Syvoza
''' </summary>
Public Class Demarrage

    Public Shared Sub GenererFactures()
        LoadConfig()
        Facture.Generate()
    End Sub

    Public Shared Sub GenererFacturesMail()
        LoadConfig()
        Facture.Generate(True)
    End Sub

    Public Shared Sub GenererSEPA()
        LoadConfig()
        SEPA.Generate()
    End Sub
End Class
