''' <summary>
''' Drives the host's invoice generation on a freshly seeded database and checks the invoices,
''' instalments, copies of the bons, PDFs and mails it leaves. Two suppliers are created for each
''' test through the base helpers: Dupont pays by direct debit and has a billing mail, while Martin
''' pays by cheque and has neither a mail nor a VAT type. Each test submits its bons, sets the
''' console answer and calls one Demarrage entry point. It then reads the outcome through a fresh
''' context or through the base one.
''' </summary>
Public Class FactureTests
    Inherits Base

    Private ReadOnly dupont As FournMag = Tiers("Dupont SA", prelevement, 0, "dupont@example.com", 0)
    Private ReadOnly martin As FournMag = Tiers("Martin SARL", cheque, 0, Nothing, Nothing)

    <Fact>
    Public Sub Une_facture_par_bon_modele_non_facture_avec_echeances_en_prelevement()
        Bon(dupont, 1, 10, 2, 50)
        Bon(martin, 0.5D, 10, 3, 10)
        ' The three bons below each change only the store, the type or the date, and the expected
        ' totals include none of them.
        Bon(dupont, 1, 0, 1, 7, idMag:=2)
        Bon(dupont, 1, 0, 1, 7, type:=1)
        Bon(dupont, 1, 0, 1, 7, dateLivr:=#12/31/2017#)
        dc.SubmitChanges()
        ' Martin's already billed bon must stay out of the new invoice, which is why its expected
        ' HT is 15 only.
        Dim deja As FactureAvoir = Facture(martin, 7)
        Repondre("o")

        Demarrage.GenererFactures()

        Using db As New dcLivrDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
            Dim factures = db.FactureAvoirs.Where(Function(f) f.id <> deja.id).OrderBy(Function(f) f.id).ToList
            ' Dupont: HT 2 x 50 x 1, TVA 100 x 0.2 x 0.9 x 0.98 x 1.01, TTC 100 x 1.2 x 0.9 x 0.98 x 1.01; Martin (typeTVA null): HT 3 x 10 x 0.5, no VAT, TTC 15 x 0.9 x 0.98 x 1.01.
            Assert.Equal({"5 100.00 17.82 106.90 True Prélèvement 1", "5 15.00 0.00 13.36 False Chèque 0"},
                         factures.Select(Function(f) String.Join(" ", f.type, f.montantHT, f.montantTVA1, f.montant, f.ech, f.modeRegl, f.etat)))
            For Each f In factures
                Dim copie As LivraisonRetour = db.LivraisonRetours.Single(Function(l) l.idFact = f.id)
                Assert.Equal(1, copie.LigneLivrs.Count)
            Next
            ' Five bons here, one from Facture and one copy for each of the two new invoices give
            ' 8.
            Assert.Equal(8, db.LivraisonRetours.Count)
            Dim echeances = db.EchFacts.Where(Function(e) e.idFact = factures(0).id).OrderBy(Function(e) e.dateEch).ToList
            ' 106.90 split three ways is 35.6333, so two instalments take 35.63 and the first
            ' takes the remaining cent.
            Assert.Equal({35.64D, 35.63D, 35.63D}, echeances.Select(Function(e) e.montant))
            Assert.Equal({echeance, echeance.AddMonths(1), echeance.AddMonths(2)}, echeances.Select(Function(e) e.dateEch))
            Assert.Empty(db.EchFacts.Where(Function(e) e.idFact = factures(1).id))
        End Using
    End Sub

    <Theory>
    <InlineData("", "o")>
    <InlineData("factures@example.com", "n")>
    Public Sub Rien_sans_parametres_de_mail_ou_sans_confirmation(expediteur As String, reponse As String)
        Bon(dupont, 1, 0, 1, 10)
        dc.SubmitChanges()
        Syvoza.slBase.cMailSend.From = expediteur
        Repondre(reponse)

        Demarrage.GenererFactures()

        ' A blank sender or an "n" answer must leave nothing written: no invoice and no copy of
        ' the bon.
        Assert.Equal(0, dc.FactureAvoirs.Count)
        Assert.Equal(1, dc.LivraisonRetours.Count)
    End Sub

    <Fact>
    Public Sub Factures_envoyees_par_mail_et_classees_dans_le_trimestre()
        Bon(dupont, 1, 10, 2, 50)
        Bon(martin, 0.5D, 0, 3, 10)
        dc.SubmitChanges()
        def.LoadConfig()
        ' May gives (5 - 1) \ 3 + 1 = 2, which matches "2em" in the subject below; months 1 to 3
        ' give 1 and "1er".
        Dim numTrimestre As Integer = (Now.Month - 1) \ 3 + 1
        Dim trimestre As String = Now.Year & "_" & numTrimestre
        Dim dossier As String = Path.Combine(def.myConfig.GenerationDir, trimestre)
        If Directory.Exists(dossier) Then Directory.Delete(dossier, True)
        Repondre("o")

        Demarrage.GenererFacturesMail()

        Dim numeros = dc.FactureAvoirs.ToDictionary(Function(f) f.modeRegl, Function(f) "Syvoza_" & trimestre & "_" & f.numero & ".pdf")
        Assert.True(File.Exists(Path.Combine(dossier, numeros("Prélèvement"))))
        ' The cheque invoice, whose client has no mail, is expected in the tmp subfolder instead
        ' of the quarter folder.
        Assert.True(File.Exists(Path.Combine(dossier, "tmp", numeros("Chèque"))))
        Assert.Contains("Le client Martin SARL n'a pas de mail de facturation configuré", sortie.ToString)
        ' Only Dupont has a billing address, so exactly one mail file is expected in the pickup
        ' folder.
        Dim mail As String = File.ReadAllText(Directory.GetFiles(mails).Single)
        Assert.Contains("To: dupont@example.com", mail)
        Assert.Contains("Cc: " & def.myConfig.CopyTo, mail)
        Assert.Contains("Subject: Facture Syvoza " & If(numTrimestre = 1, "1er", numTrimestre & "em") & " Trimestre " & Now.Year, mail)
        Assert.Contains(def.myConfig.MessageContent, mail)
        Assert.Contains("filename=" & numeros("Prélèvement"), mail)
    End Sub
End Class
