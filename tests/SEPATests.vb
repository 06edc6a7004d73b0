''' <summary>
''' Checks the ISO 20022 pain.008 direct-debit XML that the host writes to the configured generation
''' folder. The constructor loads the configuration and deletes earlier SEPA_*.xml files, so each
''' test sees only the files its own run produced.
''' </summary>
Public Class SEPATests
    Inherits Base

    Private ReadOnly ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"

    Private Function Fichiers() As String()
        Return Directory.GetFiles(def.myConfig.GenerationDir, "SEPA_*.xml")
    End Function

    Public Sub New()
        def.LoadConfig()
        For Each f In Fichiers()
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub Un_lot_par_type_de_sequence_avec_les_totaux()
        ' Durand's mandate type 1 is expected as a first collection (FRST) and Dupont's type 0 as
        ' a recurrent one (RCUR), each in its own batch.
        Dim durand As FournMag = Tiers("Durand", prelevement, 1, Nothing, 0)
        Dim dupont As FournMag = Tiers("Dupont SA", prelevement, 0, Nothing, 0)
        dc.SubmitChanges()
        Facture(durand, 40D)
        Facture(dupont, 35.64D, 35.63D)
        ' An empty line answers the prompt, and the test then expects every collection date to be
        ' echeance.
        Repondre(vbLf)

        Demarrage.GenererSEPA()

        Dim doc As XDocument = XDocument.Load(Fichiers().Single)
        Dim lire = Function(x As XElement, nom As String) x.Descendants(ns + nom).First.Value
        Dim entete As XElement = doc.Descendants(ns + "GrpHdr").Single
        ' Only instalments due on echeance are counted: 40 plus Dupont's first 35.64 gives 75.64
        ' over two transactions.
        Assert.Equal("2 75.64", lire(entete, "NbOfTxs") & " " & lire(entete, "CtrlSum"))
        Dim attendu = {"FRST 1 40.00 40.00 FR766 BIC6 ++SOLDur", "RCUR 1 35.64 35.64 FR769 BIC9 ++SOLDup"}
        Assert.Equal(attendu, doc.Descendants(ns + "PmtInf").Select(Function(lot) String.Join(" ", {"SeqTp", "NbOfTxs", "CtrlSum", "InstdAmt", "DbtrAcct", "DbtrAgt", "MndtId"}.Select(Function(nom) lire(lot, nom)))))
        Assert.All(doc.Descendants(ns + "ReqdColltnDt"), Sub(d) Assert.Equal(echeance.ToString("yyyy-MM-dd"), d.Value))
    End Sub

    <Fact>
    Public Sub Pas_de_fichier_si_la_date_est_abandonnee_ou_les_donnees_incompletes()
        Dim martin As FournMag = Tiers("Martin SARL", prelevement, 0, Nothing, 0)
        martin.IBAN = Nothing
        martin.Client.dateMandat = Nothing
        dc.SubmitChanges()
        Facture(martin, 10D)

        ' The answer "a" is expected to end the run before any data is checked, so no message
        ' appears.
        Repondre("a")
        Demarrage.GenererSEPA()
        Assert.DoesNotContain("obligatoire", sortie.ToString)

        Repondre(vbLf)
        Demarrage.GenererSEPA()
        ' The missing mandate date and IBAN are listed under the client's name, and the BIC that
        ' Tiers set raises no message.
        Assert.Contains("Martin SARL:" & vbCrLf & "   La date de mandat est obligatoire" & vbCrLf & "   Le IBAN est obligatoire" & vbCrLf, sortie.ToString)
        Assert.DoesNotContain("Le BIC", sortie.ToString)
        Assert.Empty(Fichiers())
    End Sub
End Class
