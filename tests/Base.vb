Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts on a database made anew from the schema (connection string in SYVOZA_DB), with the
''' host's settings as its Main sets them, and answers the host's console through Console.SetIn.
''' </summary>
Public MustInherit Class Base
    Implements IDisposable

    ''' <summary>
    ''' Shared by every helper and test; in VB the field initializers of a derived class run after
    ''' this constructor, so they can already insert through it.
    ''' </summary>
    Protected ReadOnly dc As dcLivrDataContext
    ''' <summary>
    ''' Receives everything the host writes to the console from the constructor on, so tests can
    ''' search its text.
    ''' </summary>
    Protected ReadOnly sortie As New StringWriter
    ''' <summary>
    ''' Inserted and submitted by the constructor, so it has its id before Tiers builds the "id|nom"
    ''' payment mode string from it.
    ''' </summary>
    Protected ReadOnly prelevement As New ModeReglClient With {.nom = "Prélèvement"}
    Protected ReadOnly cheque As New ModeReglClient With {.nom = "Chèque"}
    Protected ReadOnly mails As String = Path.Combine(Path.GetTempPath(), "syvoza-tests-mails")
    ''' <summary>
    ''' The 10th of the current month; Facture dates the first instalment on it and the SEPA test
    ''' expects it as the collection date.
    ''' </summary>
    Protected ReadOnly echeance As New Date(Now.Year, Now.Month, 10)

    Protected Sub New()
        Dim cx As String = Environment.GetEnvironmentVariable("SYVOZA_DB")
        Syvoza.slConnect.defs.gDBConfigMgr.cxString = cx
        Syvoza.slCommun.defs.gIdDepot = 1
        Syvoza.slCommun.defs.gTvaMgr.tauxBase = 0.2D
        Syvoza.slBase.cMailSend.PickupDirectory = mails
        Syvoza.slBase.cMailSend.From = "factures@example.com"
        ' Wiping the pickup folder first leaves only the current test's mails in it, so a test can
        ' take the single file there.
        If Directory.Exists(mails) Then Directory.Delete(mails, True)
        Directory.CreateDirectory(mails)
        ' The dbo schema is dropped with all its contents and rebuilt from dcLivr.sql next to the
        ' test binaries, so no rows carry over between tests.
        Using c As New NpgsqlConnection(cx), cmd As New NpgsqlCommand("DROP SCHEMA IF EXISTS dbo CASCADE;" & File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dcLivr.sql")), c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
        dc = New dcLivrDataContext(cx)
        dc.ModeReglClients.InsertAllOnSubmit({cheque, prelevement})
        dc.SubmitChanges()
        Console.SetOut(sortie)
    End Sub

    ''' <summary>
    ''' Adds a supplier with its Client, which the caller must still submit; nom needs at least
    ''' three characters for numClient, and IBAN and BIC end with its length, so "Durand" gives
    ''' FR766 and BIC6.
    ''' </summary>
    Protected Function Tiers(nom As String, mode As ModeReglClient, typeMandat As Integer, email As String, typeTVA As Integer?) As FournMag
        Dim f As New FournMag With {.raison_sociale = nom, .libelleCompta = nom, .emailFacturation = email, .typeTVA = typeTVA, .pEscompte = 2, .taxe_parafiscale = 1,
            .IBAN = "FR76" & nom.Length, .BIC = "BIC" & nom.Length, .Client = New Client With {.modeRegl = mode.id & "|" & mode.nom, .typeMandat = typeMandat, .numClient = nom.Substring(0, 3), .dateMandat = #1/15/2024#}}
        dc.FournMags.InsertOnSubmit(f)
        Return f
    End Function

    ''' <summary>
    ''' Adds an unsubmitted delivery with one line of article 1 sold at its purchase price; the
    ''' invoice test bills bons built with the defaults but not those with another idMag, type or
    ''' dateLivr.
    ''' </summary>
    Protected Function Bon(f As FournMag, comRetro As Decimal, remise As Decimal, quantite As Integer, prixAchat As Decimal, Optional idMag As Integer = 1, Optional type As Integer = 7, Optional dateLivr As Date = #5/1/2024#) As LivraisonRetour
        Dim l As New LivraisonRetour With {.FournMag1 = f, .idMag = idMag, .type = type, .dateLivr = dateLivr, .comRetro = comRetro, .remise = remise}
        l.LigneLivrs.Add(New LigneLivr With {.idArt = 1, .quantite = quantite, .prixAchat = prixAchat, .prixVente = prixAchat})
        dc.LivraisonRetours.InsertOnSubmit(l)
        Return l
    End Function

    ''' <summary>A direct-debit invoice of f, already billed, with one instalment per amount, a month apart from the due date.</summary>
    Protected Function Facture(f As FournMag, ParamArray montants As Decimal()) As FactureAvoir
        Dim fa As New FactureAvoir With {.type = 5, .numero = "F" & f.raison_sociale, .dateFact = Today, .modeRegl = "Prélèvement", .montant = montants.Sum}
        dc.FactureAvoirs.InsertOnSubmit(fa)
        ' Submitted first so that fa.id exists before the bon and the instalments refer to it.
        dc.SubmitChanges()
        ' The linked bon makes a delivery already billed, with comRetro 1 and no discount so its
        ' amount matches the invoice.
        Bon(f, 1, 0, 1, fa.montant).idFact = fa.id
        For i As Integer = 0 To montants.Length - 1
            ' Instalment i falls i months after echeance; with no amounts the invoice totals 0 and
            ' gets no instalment.
            dc.EchFacts.InsertOnSubmit(New EchFact With {.idFact = fa.id, .dateEch = echeance.AddMonths(i), .montant = montants(i)})
        Next
        dc.SubmitChanges()
        Return fa
    End Function

    Protected Sub Repondre(reponses As String)
        ' Whatever the host reads from the console next comes from this text, such as "o" to
        ' confirm.
        Console.SetIn(New StringReader(reponses))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the real standard output, auto-flushed, before the context is released.
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        dc.Dispose()
    End Sub
End Class
