' Turns the current depot's unbilled customer delivery notes of type 7 into invoices, and can also
' email each invoice as a PDF. Generate reads the payment mode names into the shared _modesRegl
' cache. It then groups delivery lines into one FactElem per note, duplicates each note and
' inserts an invoice for it, and submits. A second pass links each duplicate to its invoice and
' adds three instalments for direct-debit customers. FactElem's modeReglClient setter reads
' _modesRegl, so the cache must be loaded before the query runs.
Imports Syvoza
Imports Syvoza.slTools.cTools
Imports Syvoza.slCommun.defs
Imports Syvoza.slCommun
Imports Syvoza.slBase

Friend Class Facture

	''' <summary>
	''' Totals for one delivery note, with the client settings needed to price and invoice it.
	''' </summary>
	Private Class FactElem
		Public idBLModel As Integer
		Public idClient As Integer
		Public email As String
		Public nomCli As String
		Public fileName As String
		Public idBL As Integer
		Public comRetro As Decimal
		Public remise As Decimal
		Public montant As Decimal
		Public qtt As Integer
		Public escompte As Decimal
		Public taxeP As Decimal
		Public fact As FactureAvoir
		Public modeReglId As Integer
		Public isPrelevement As Boolean


		''' <summary>
		''' Takes the text before the first "|" as the payment mode id, then looks it up in
		''' _modesRegl. A non-numeric prefix or an id missing from the cache raises an exception.
		''' </summary>
		Public WriteOnly Property modeReglClient As String
			Set(value As String)
				modeReglId = CInt(SubstringBeforeFirst(value, "|"))
				isPrelevement = (_modesRegl(modeReglId) = "Prélèvement")
			End Set
		End Property


		Public ReadOnly Property MontantHT As Decimal
			Get
				Return montant * comRetro
			End Get
		End Property

		Public ReadOnly Property MontantTVA As Decimal
			Get
				' Only typeTVA = 0 adds VAT; Nothing or any other value gives zero VAT.
				If typeTVA = 0 Then
					' Example: MontantHT 100, a base rate of 0.2, remise 10, escompte 0 and taxeP
					' 0 give 100 × 0.2 × 0.9 = 18.
					Return CMoney(MontantHT * gTvaMgr.GetBaseTva * (1 - remise / 100) * (1 - escompte / 100) * (1 + taxeP / 100))
				Else
					Return 0
				End If
			End Get
		End Property

		Public ReadOnly Property MontantTTC As Double
			Get
				If typeTVA = 0 Then
					' With the same figures the result is 100 × 1.2 × 0.9 = 108; without VAT it
					' would be 90.
					Return CMoney(MontantHT * (1 + gTvaMgr.GetBaseTva) * (1 - remise / 100) * (1 - escompte / 100) * (1 + taxeP / 100))
				Else
					Return CMoney(MontantHT * (1 - remise / 100) * (1 - escompte / 100) * (1 + taxeP / 100))
				End If
			End Get
		End Property

		Private _typeTVA As Integer?
		Public Property typeTVA As Integer?
			Get
				Return _typeTVA
			End Get
			Set(value As Integer?)
				_typeTVA = value
			End Set
		End Property

	End Class

	''' <summary>
	''' Payment mode names by id, reloaded on every Generate call.
	''' </summary>
	Private Shared _modesRegl As Dictionary(Of Integer, String)

	Public Shared Sub Generate(Optional SendMail As Boolean = False)
		' Stops the whole run, even when no mail will be sent.
		If Not cMailSend.CheckMailConfigFilled() Then
			slTools.SyvozaMessage.Show("Vérifiez que vos paramètres de mail ont bien été renseignés", "Attention")
			Exit Sub
		End If
		If slTools.SyvozaMessage.Show("Confirmez-vous la création de factures ?", "Factures", slTools.SyvozaMessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

		Dim suivi As New slTools.frmExtendedMessage
		Dim stat As New slTools.frmStatus
		suivi.AddLineFormat("Début de la génération: {0:HH:mm}", Now)

		' One data context holds every insert until SubmitChanges, so the two passes below share
		' the same tracked objects.
		Using dc As New dcLivrDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
			Try
				stat.Show("Recherche des bons de livraison clients à facturer ...")

				_modesRegl = dc.ModeReglClients.Select(Function(m) New With {.id = m.id, .nom = m.nom}).ToDictionary(Function(x) x.id, Function(y) y.nom)

				' One row per unbilled note. montant is the sum of prixAchat × quantite over the
				' note's lines, and qtt is the total quantity.
				Dim liste As List(Of FactElem) = (From l In dc.LivraisonRetours Join ll In dc.LigneLivrs On l.id Equals ll.idLivr Where l.idFact Is Nothing And l.type = 7 And l.idMag = gIdDepot And l.dateLivr >= New DateTime(2018, 1, 1) Group By l.id, l.idFourn, l.comRetro, l.remise, modeRegl = l.FournMag1.Client.modeRegl, l.FournMag1.taxe_parafiscale, l.FournMag1.pEscompte, l.FournMag1.emailFacturation, l.FournMag1.raison_sociale, l.FournMag1.typeTVA Into Group Select New FactElem With {.idBLModel = id, .idClient = idFourn, .modeReglClient = modeRegl, .email = emailFacturation, .nomCli = raison_sociale, .comRetro = comRetro, .remise = remise, .escompte = pEscompte, .taxeP = taxe_parafiscale, .typeTVA = typeTVA, .montant = Group.Sum(Function(x) x.ll.prixAchat * x.ll.quantite), .qtt = Group.Sum(Function(x) x.ll.quantite)}).ToList
				suivi.AddLineFormat("Nombre de bons trouvés: {0}", liste.Count)
				Dim nb As Integer = 0
				stat.ShowProgress = True
				stat.Message = "Création des factures ..."
				Application.DoEvents()
				For Each elem In liste
					nb += 1
					stat.Progress = nb / liste.Count * 100
					Dim idBonNew As Integer
					' The stored procedure copies the model note and returns the new note's id
					' through its output argument.
					dc.sls_DuplicateBLClient(elem.idBLModel, gIdDepot, idBonNew)
					elem.idBL = idBonNew
					' Supplies the escompte, parafiscal tax and transport VAT percentages used for
					' the invoice below.
					Dim calc As New Syvoza.Detail.dtBons2.cCalcFact(elem.idClient, elem.MontantHT, elem.qtt)

					' Direct-debit invoices are flagged ech and start as EnAttente; all others
					' start as Emise.
					elem.fact = New FactureAvoir With {.type = 5, .numero = CalculateNumBon(TypeNumerotationBon.Facture, gIdDepot).ToString, .dateFact = Now.Date, .montant = elem.MontantTTC, _
							.montantHT = elem.MontantHT, .ech = elem.isPrelevement, .montantTVA1 = elem.MontantTVA, .montantTVA2 = 0, .montantTVA3 = 0, .montantTVA4 = 0, .montantTVA5 = 0, .remise = elem.remise, _
							.escompte = calc.PEscompte, .taxePara = calc.PTP, .transportHT = 0, .transportTVA = calc.PTVATransport, .tvaFixe = False, .etat = IIf(elem.isPrelevement, EtatFactureClient.EnAttente, EtatFactureClient.Emise), _
							.modeRegl = _modesRegl(elem.modeReglId), .qtt = -1}
					dc.FactureAvoirs.InsertOnSubmit(elem.fact)
				Next

				' Submitting here fills in each fact.id, which the linking pass and the
				' instalments need.
				dc.SubmitChanges()

				nb = 0
				stat.Message = "Mise à jour des bons ..."
				Application.DoEvents()
				For Each elem In liste
					nb += 1
					stat.Progress = nb / liste.Count * 100
					' Attaches the duplicated note to its new invoice.
					dc.UpdateBL(elem.idBL, elem.fact.id, "")

					If elem.isPrelevement Then
						' Splits the total into three instalments rounded down to the cent, and
						' the first one absorbs the remainder. Example: 100.00 gives v = 33.33 and
						' a first instalment of 33.34. The due dates fall on the 10th of this
						' month and of the next two months.
						Dim v As Double = Math.Floor(elem.MontantTTC / 3.0 * 100.0) / 100.0
						Dim dateEch As Date = New Date(Now.Year, Now.Month, 10)
						dc.EchFacts.InsertOnSubmit(New EchFact With {.dateEch = dateEch, .idFact = elem.fact.id, .montant = Syvoza.slCommun.CV.CMoney(elem.MontantTTC - v * 2)})
						dc.EchFacts.InsertOnSubmit(New EchFact With {.dateEch = dateEch.AddMonths(1), .idFact = elem.fact.id, .montant = v})
						dc.EchFacts.InsertOnSubmit(New EchFact With {.dateEch = dateEch.AddMonths(2), .idFact = elem.fact.id, .montant = v})
					End If
				Next
				dc.SubmitChanges()
				If SendMail Then

					' Calendar quarter; for example, May gives (5 − 1) \ 3 + 1 = 2.
					Dim numTrimestre As Integer = (Now.Month - 1) \ 3 + 1

					Dim trimestre As String = String.Format("{0}_{1}", Now.Year, numTrimestre)
					Dim DirTrim As String = String.Format("{0}\{1}\", myConfig.GenerationDir, trimestre)

					Dim tmpdir As String = DirTrim & "\tmp\"

					System.IO.Directory.CreateDirectory(tmpdir)
					suivi.AddLine("Génération des fichiers pdf dans le répertoire " & tmpdir, slTools.frmExtendedMessage.MessageLevel.Warning)

					nb = 0
					stat.Message = "Génération des pdf ..."
					Application.DoEvents()
					For Each elem In liste
						nb += 1
						stat.Progress = nb / liste.Count * 100

						' The invoice number keeps file names unique within the quarter.
						elem.fileName = String.Format("{0}\Syvoza_{1}_{2}.pdf", tmpdir, trimestre, elem.fact.numero)

						Using frm As New Syvoza.Detail.dtBons2.FrmDetailFa
							frm.LastPrintFactOptions = Syvoza.Detail.dtBons2.FrmPrintFactOptions.PrintFactOption.FactADestinationSeule
							frm.OutputFile = elem.fileName
							' Prints silently into OutputFile rather than showing the form to the
							' user.
							frm.ShowDialog(elem.fact.id, Syvoza.slBaseGrid.defs.AutoPrintMode.Silent)
						End Using

					Next

					suivi.AddLine("Envoi des fichiers pdf par mail puis déplacement dans le répertoire " & DirTrim, slTools.frmExtendedMessage.MessageLevel.Warning)

					Dim sujet As String

					' The first quarter uses "1er"; the others use "em".
					If numTrimestre = 1 Then
						sujet = String.Format("Facture Syvoza 1er Trimestre {0}", Now.Year)
					Else
						sujet = String.Format("Facture Syvoza {0}em Trimestre {1}", numTrimestre, Now.Year)
					End If
					nb = 0
					stat.Message = "Envoi des mails ..."
					Application.DoEvents()
					For Each elem In liste
						nb += 1
						stat.Progress = nb / liste.Count * 100
						' A PDF moves to the quarter folder only after its mail has been sent;
						' failures and clients with no email leave it in tmp.
						If Not String.IsNullOrEmpty(elem.email) Then
							Try
								cMailSend.SendMail(elem.email, sujet, myConfig.MessageContent, elem.fileName, myConfig.CopyTo, False)
								System.IO.File.Move(elem.fileName, DirTrim & System.IO.Path.GetFileName(elem.fileName))
							Catch ex As Exception
								suivi.AddLineFormat(slTools.frmExtendedMessage.MessageLevel.Err, "Erreur d'envoi de mail pour le client {0}: {1}", elem.nomCli, ex.Message)
							End Try
						Else
							suivi.AddLineFormat(slTools.frmExtendedMessage.MessageLevel.Err, "Le client {0} n'a pas de mail de facturation configuré", elem.nomCli)
						End If
					Next
				End If

			Catch ex As Exception
				' Logs the error and wraps it; the summary dialog in Finally still appears before
				' the exception propagates.
				stat.Hide()
				suivi.AddLine("EXCEPTION:", slTools.frmExtendedMessage.MessageLevel.Warning)
				suivi.AddLine(ex.ToString, slTools.frmExtendedMessage.MessageLevel.Warning)
				Throw New slTools.cTools.SyvozaException("Erreur de création des factures", ex)
			Finally
				' Runs on both success and failure, so the user always sees the log with its end
				' time.
				stat.Hide()
				suivi.AddLineFormat("Fin de la génération: {0:HH:mm}", Now)
				suivi.ShowDialog("Résultat de la génération des factures", "")
			End Try

		End Using
	End Sub

End Class
