Imports Syvoza.slConnect
Imports Syvoza.slTools
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml

Class SEPA

    ''' <summary>
    ''' Holds one direct-debit transaction in flat form. Generate builds these from the database and
    ''' supplier records, and ProcessPaymentInfo turns each one into a
    ''' DirectDebitTransactionInformation9.
    ''' </summary>
    Private Class debitLine
        Public nomClient As String
        ''' <summary>
        ''' The instalment amount. It is written as the transaction amount and added into both the
        ''' batch and the file control sums.
        ''' </summary>
        Public montant As Decimal
        ''' <summary>
        ''' Comes from configuration, so every line in a run carries the same value.
        ''' </summary>
        Public ICS As String
        Public IBAN As String
        Public BIC As String
        ''' <summary>
        ''' Holds the text "RCUR" or "FRST", because Generate sets no other value. CreateXML and
        ''' ProcessPaymentInfo match it against SequenceType1Code names, so the text must spell an
        ''' enum member exactly.
        ''' </summary>
        Public sequenceType As String
        ''' <summary>
        ''' Not nullable here. Generate can copy the supplier's nullable mandate date into it only
        ''' because the validation pass has already rejected suppliers without one.
        ''' </summary>
        Public dateMandat As Date
        Public RUM As String
    End Class
    ''' <summary>
    ''' Set by Generate before any query runs. It is used both to filter the instalments and as the
    ''' requested collection date of every batch, so the file's date always matches the instalments
    ''' it contains.
    ''' </summary>
    Private Shared _dateEcheance As Date
    ''' <summary>
    ''' Shared across calls and filled by Generate. CreateXML and ProcessPaymentInfo read it
    ''' afterwards, so those two methods depend on Generate having filled it in the same run.
    ''' </summary>
    Private Shared ReadOnly debitLines As New List(Of debitLine)
    ''' <summary>
    ''' Starts each run at zero. Each ProcessPaymentInfo call adds its batch sum, so it holds the
    ''' file total only after every batch is built.
    ''' </summary>
    Private Shared totalMontant As Decimal = 0

    ''' <summary>
    ''' Runs the whole export. It asks for a due date, loads that day's instalments with their
    ''' suppliers, validates the suppliers and builds the debit lines, then has CreateXML write the
    ''' file and reports the path.
    ''' </summary>
    Public Shared Sub Generate()
        ' The file name is stamped before the date prompt, so it records when generation started
        ' and not the chosen due date.
        Dim fileName As String = String.Format("{0}\SEPA_{1:yyyyMMdd_HHmmss}.xml", def.myConfig.GenerationDir, Now)

        ' The proposed due date is the 10th of the current month, and the user can change it.
        _dateEcheance = New Date(Now.Year, Now.Month, 10)

        ' The list and total are shared between runs, so they are reset here. Otherwise a second
        ' generation would repeat the previous run's debits and add to its total.
        debitLines.Clear()
        ' Without this, the header control sum would include amounts from an earlier run, even
        ' when the list itself is correct.
        totalMontant = 0

        ' If the date prompt is cancelled, nothing is queried or written.
        If cTools.EnterDate("Date d'échéance", _dateEcheance) Then
            ' Any failure below, whether a query, a missing supplier key or a file write, is
            ' caught by the matching Catch and rethrown as a SyvozaException. Cancelling the date
            ' prompt skips this block entirely.
            Try
                ' The context is disposed when this block ends. Both queries are deferred and must
                ' be enumerated inside it, which is why the debit lines are fully built before the
                ' Using closes.
                Using db As New dcLivrDataContext(defs.gDBConfigMgr.cxString)

                    ' Joins instalments to their invoices, keeping only those due on the chosen
                    ' date with the type and payment-mode filters shown. Each row carries the
                    ' instalment, the invoice id and the supplier id taken from the invoice's
                    ' first linked delivery. Distinct removes duplicate rows from the join.
                    Dim EchFactIdFourn = From e In db.EchFacts
                       Join f In db.FactureAvoirs On e.idFact Equals f.id
                       Where e.dateEch = _dateEcheance And f.type = 5 And f.modeRegl = "Prélèvement"
                       Select e, f.id, idFourn = f.LivraisonRetours.First.idFourn Distinct


                    ' on récupère la liste des fournisseurs
                    Dim idFourns As List(Of Integer?) = (From x In EchFactIdFourn Select x.idFourn).Distinct.ToList

                    ' The lookup is keyed by supplier id. Each instalment below reads its
                    ' supplier's bank and mandate data from it.
                    Dim dico = (From f In db.FournMags
                                Where idFourns.Contains(f.id)
                                Select f.id, f.raison_sociale, f.libelleCompta, f.Client.dateMandat, f.Client.typeMandat, f.Client.numClient, f.IBAN, f.BIC).ToDictionary(Function(x) x.id, Function(y) y)

                    ' on vérifie que la saisie fournisseur est correcte
                    Dim err As String = ""
                    ' Every supplier is checked before any debit line is built, and all problems
                    ' are reported together. On any error, Exit Sub returns before a file is
                    ' written.
                    For Each v In dico.Values
                        ' Reset for each supplier, so each supplier's messages sit under its own
                        ' name in the combined report.
                        Dim txtErr As String = ""

                        ' Each check appends its own line, so one supplier with several gaps gets
                        ' all of them listed, not just the first.
                        If String.IsNullOrEmpty(v.libelleCompta) Then txtErr &= "   Le libellé comptable est obligatoire" & vbCrLf
                        ' This check also guarantees that the later copy of dateMandat into the
                        ' non-nullable debitLine field will succeed.
                        If Not v.dateMandat.HasValue Then txtErr &= "   La date de mandat est obligatoire" & vbCrLf
                        If String.IsNullOrEmpty(v.numClient) Then txtErr &= "   Le numéro client est obligatoire" & vbCrLf
                        If String.IsNullOrEmpty(v.IBAN) Then txtErr &= "   Le IBAN est obligatoire" & vbCrLf
                        If String.IsNullOrEmpty(v.BIC) Then txtErr &= "   Le BIC est obligatoire" & vbCrLf

                        If txtErr <> "" Then
                            ' For example, a supplier missing both its IBAN and BIC adds its name,
                            ' a colon and then two indented lines.
                            err &= v.raison_sociale & ":" & vbCrLf & txtErr
                        End If
                    Next
                    If err <> "" Then
                        ' The message shows every supplier's problems at once, so all the data can
                        ' be corrected before the next attempt.
                        SyvozaMessage.Show("Erreurs de données:", err, "Génération SEPA")
                        ' Leaving here disposes the data context through the Using block. It also
                        ' returns without showing the success message and without writing a file.
                        Exit Sub
                    End If


                    ' There is one debit line per instalment. A supplier with several instalments
                    ' due that day gets several separate transactions.
                    For Each ech In EchFactIdFourn
                        ' récupération du numéro client attribué par SEPA
                        With dico(ech.idFourn)
                            ' Supplier ids are looked up in dico. An id that matched no FournMags
                            ' row is not a key there, so the lookup throws, and the outer Catch
                            ' then turns that into a generation error.
                            Try
                                ' The sequence type follows typeMandat: 0 gives "RCUR" and any
                                ' other value gives "FRST". The RUM is the fixed prefix followed
                                ' by the supplier's numClient.
                                debitLines.Add(New debitLine With {
                                .BIC = dico(ech.idFourn).BIC,
                                .sequenceType = IIf(dico(ech.idFourn).typeMandat = 0, "RCUR", "FRST"),
                                .IBAN = dico(ech.idFourn).IBAN,
                                .ICS = def.myConfig.NumEmeteur,
                                .montant = ech.e.montant,
                                .nomClient = dico(ech.idFourn).raison_sociale,
                                .dateMandat = dico(ech.idFourn).dateMandat,
                                .RUM = "++SOL" & dico(ech.idFourn).numClient
                            })
                            Catch ex As Exception
                                Throw ex
                            End Try
                        End With
                    Next
                End Using

                ' Called after the Using block closes, because CreateXML works only from the
                ' in-memory debitLines and the shared due date.
                CreateXML(fileName)
                ' Reached only when the file was written without an exception, and it shows the
                ' full path built at the top of this method.
                SyvozaMessage.Show("Génération réussie", fileName, "Génération SEPA")
            Catch ex As Exception
                ' The original exception is kept as the inner exception, so the underlying cause
                ' stays available to whoever handles this one.
                Throw New cTools.SyvozaException("Erreur de génération", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the pain.008 object tree with one group header and one payment block per sequence
    ''' type present, then serializes it to fileName. It depends on the shared list and due date
    ''' that Generate has set.
    ''' </summary>
    Private Shared Sub CreateXML(ByVal fileName As String)
        ' The Document root carries the XmlRoot attribute, so the file's root element is Document
        ' in the pain.008.001.02 namespace.
        Dim Root As New Document()
        Dim custInit As New CustomerDirectDebitInitiationV02()
        Root.CstmrDrctDbtInitn = custInit

        ' The header's NbOfTxs counts transactions across all batches, so it must equal the sum of
        ' the batches' NbOfTxs.
        Dim grpHdr As New GroupHeader39() With {
            .MsgId = String.Format("REF {0:yyyyMMdd_HHmmss}", Now),
            .CreDtTm = Now,
            .NbOfTxs = debitLines.Count,
            .InitgPty = New PartyIdentification32() With {
                .Nm = def.myConfig.Societe
            }
        }

        ' Each entry becomes a separate PmtInf element, in the order added.
        Dim paymentInstructionList As New List(Of PaymentInstructionInformation4)
        ' Because FRST is declared before RCUR, a file holding both types lists the FRST batch
        ' first.
        For Each seqType As SequenceType1Code In System.Enum.GetValues(GetType(SequenceType1Code))
            ' sequenceType holds a SequenceType1Code name as text. Only sequence types that have at
            ' least one debit get a payment block, and the blocks follow the enum's declaration order.
            If debitLines.Exists(Function(d As debitLine) d.sequenceType = seqType.ToString) Then
                ' ProcessPaymentInfo both returns the batch and adds to totalMontant, so it must
                ' run exactly once per sequence type. A second call for the same type would count
                ' that batch twice in the header.
                paymentInstructionList.Add(ProcessPaymentInfo(seqType))
            End If
        Next

        ' This must stay after the loop above, because each ProcessPaymentInfo call adds its batch
        ' sum to totalMontant. Set earlier, the header would carry 0.
        grpHdr.CtrlSum = totalMontant
        ' XmlSerializer writes CtrlSum only when this companion flag is True. Without it, the
        ' header would have no control sum.
        grpHdr.CtrlSumSpecified = True

        custInit.GrpHdr = grpHdr
        ' With no debit lines at all, no sequence type matches and the array is empty. The file is
        ' then written with a header of 0 transactions and a control sum of 0.
        custInit.PmtInf = paymentInstructionList.ToArray()

        ' création du fichier XML
        Dim x As New XmlSerializer(GetType(Document))
        ' The StreamWriter creates or overwrites the file at fileName, and it is closed when the
        ' Using block ends, even if serialization throws.
        Using writer As New StreamWriter(fileName)
            x.Serialize(writer, Root)
        End Using

    End Sub

    ''' <summary>
    ''' Builds one payment block for a single sequence type. It holds the creditor details from
    ''' configuration, the shared due date and one transaction per matching debit line, and it adds
    ''' the block's sum to totalMontant.
    ''' </summary>
    Private Shared Function ProcessPaymentInfo(ByVal seqTypeCode As SequenceType1Code) As PaymentInstructionInformation4
        ' This is a deferred query over the shared list. It is enumerated once for NbOfTxs and
        ' again in the loop, giving the same lines both times.
        Dim slctDebitLines As IEnumerable(Of debitLine) = From d As debitLine In debitLines Where d.sequenceType = seqTypeCode.ToString
        ' The header fields are set first, but XmlSerializer writes them in the class's declared
        ' order, not in the order they are assigned here.
        Dim pmtInf As New PaymentInstructionInformation4()
        ' Local to this batch. Example: FRST lines of 100.00 and 50.00 give 150.00 here, and an
        ' RCUR batch of 200.00 then brings totalMontant to 350.00.
        Dim ctrlSum As Decimal = 0

        ' Adding the sequence type keeps the ids distinct between batches in the same file, since
        ' both batches share the same timestamp.
        pmtInf.PmtInfId = String.Format("{0:g} - {1}", Now, seqTypeCode)
        ' DD is the only member of PaymentMethod2Code, so every block is marked as a direct debit.
        pmtInf.PmtMtd = PaymentMethod2Code.DD
        pmtInf.BtchBookg = True
        ' NbOfTxs is a String field, so the count is converted to text. It matches the number of
        ' transactions built in the loop below because both come from the same filter.
        pmtInf.NbOfTxs = slctDebitLines.Count

        ' pour les infos concernant le type de paiement
        pmtInf.PmtTpInf = New PaymentTypeInformation20() With {
            .SvcLvl = New ServiceLevel8Choice() With {
                .ItemElementName = ItemChoiceType4.Cd,
                .Item = "SEPA"
            },
            .LclInstrm = New LocalInstrument2Choice() With {
                .ItemElementName = ItemChoiceType5.Cd,
                .Item = "CORE"
            },
            .SeqTp = seqTypeCode,
            .SeqTpSpecified = True
        }

        ' date d'échéance
        pmtInf.ReqdColltnDt = _dateEcheance

        ' emetteur du lot de prélèvement
        pmtInf.Cdtr = New PartyIdentification32() With {
            .Nm = def.myConfig.Societe,
            .PstlAdr = New PostalAddress6() With {
                .Ctry = "FR",
                .AdrLine = New String() {def.myConfig.adresse, def.myConfig.codePostal}
            }
        }

        ' compte à créditer
        pmtInf.CdtrAcct = New CashAccount16() With {
            .Id = New AccountIdentification4Choice() With {
                .Item = def.myConfig.IBANSyvoza
            }
        }
        ' The creditor account and agent come from configuration, so every batch credits the same
        ' account.
        pmtInf.CdtrAgt = New BranchAndFinancialInstitutionIdentification4 With {
            .FinInstnId = New FinancialInstitutionIdentification7 With {
                .BIC = def.myConfig.BICSyvoza
            }
        }
        pmtInf.UltmtCdtr = New PartyIdentification32 With {
            .Nm = def.myConfig.Societe
        }
        ' SLEV is set on every batch here, independent of the sequence type.
        pmtInf.ChrgBr = ChargeBearerType1Code.SLEV

        ' Collected as a list because the number of matching lines is known only after
        ' enumeration. It is then turned into the array that the serializer writes as repeated
        ' DrctDbtTxInf elements.
        Dim lst As New List(Of DirectDebitTransactionInformation9)

        For Each debit As debitLine In slctDebitLines
            ' The batch control sum is accumulated from the same amounts written into each
            ' transaction, so the two always agree.
            ctrlSum += debit.montant
            Dim debitInfo As New DirectDebitTransactionInformation9()
            ' These two identifiers are the same fixed texts on every transaction in every batch.
            debitInfo.PmtId = New PaymentIdentification1() With {
                .InstrId = "REF OPERATION",
                .EndToEndId = "REF E2E"
            }
            ' Ccy is serialized as an attribute and Value as the element text, giving an InstdAmt
            ' element with the currency attribute and the amount as its content.
            debitInfo.InstdAmt = New ActiveOrHistoricCurrencyAndAmount() With {
                .Ccy = "EUR",
                .Value = debit.montant
            }
            ' The mandate reference and signature date come from the supplier. Without
            ' DtOfSgntrSpecified set to True, the signature date would be left out of the XML.
            debitInfo.DrctDbtTx = New DirectDebitTransaction6() With {
                .MndtRltdInf = New MandateRelatedInformation6() With {
                    .MndtId = debit.RUM,
                    .DtOfSgntr = debit.dateMandat,
                    .DtOfSgntrSpecified = True
                },
                .CdtrSchmeId = New PartyIdentification32() With {
                    .Id = New Party6Choice() With {
                        .Item = New PersonIdentification5 With {
                            .Othr = New GenericPersonIdentification1() {
                                New GenericPersonIdentification1 With {
                                    .Id = debit.ICS,
                                    .SchmeNm = New PersonIdentificationSchemeName1Choice() With {
                                        .ItemElementName = ItemChoiceType1.Prtry,
                                        .Item = "SEPA"
                                    }
                                }
                            }
                        }
                    }
                }
            }
            ' The debtor's agent and account come from the supplier record, which the validation
            ' pass required to have a non-empty BIC and IBAN.
            debitInfo.DbtrAgt = New BranchAndFinancialInstitutionIdentification4 With {
                .FinInstnId = New FinancialInstitutionIdentification7 With {
                    .BIC = debit.BIC
                }
            }
            debitInfo.Dbtr = New PartyIdentification32 With {
                .Nm = debit.nomClient
            }
            debitInfo.DbtrAcct = New CashAccount16 With {
                .Id = New AccountIdentification4Choice With {
                    .Item = debit.IBAN
                }
            }
            ' Written as a Cd element because ItemElementName selects the Cd choice.
            debitInfo.Purp = New Purpose2Choice With {
                .ItemElementName = ItemChoiceType8.Cd,
                .Item = "LIFI"
            }
            ' Every transaction carries this same single unstructured remittance line.
            debitInfo.RmtInf = New RemittanceInformation5() With {
                .Ustrd = New String() {"PVTSDDCTEST"}
            }

            lst.Add(debitInfo)
        Next

        ' Set after the loop, because the sum is complete only once every matching line has been
        ' added.
        pmtInf.CtrlSum = ctrlSum
        ' Set to True so that the batch control sum is serialized, in the same way as the group
        ' header's sum.
        pmtInf.CtrlSumSpecified = True
        pmtInf.DrctDbtTxInf = lst.ToArray()

        ' Adds to the shared grand total that CreateXML writes into the group header.
        totalMontant += ctrlSum

        ' The caller adds this block to the file in the enum order it iterates.
        Return pmtInf
    End Function
End Class

''' <summary>
''' These enums come from the pain.008.001.02 schema. Member names are written as XML values, so
''' renaming one changes the file's content.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Public Enum CashAccountType4Code
    CASH
    ''' <summary>
    ''' CHAR is bracketed because it is a Visual Basic keyword. It is still serialized as CHAR.
    ''' </summary>
    [CHAR]
    COMM
    TAXE
    CISH
    TRAS
    SACC
    CACC
    SVGS
    ONDP
    MGLD
    NREX
    MOMA
    LOAN
    SLRY
    ODFT
End Enum

''' <summary>
''' Like the other generated types, only the member names matter to the XML, so reordering members
''' changes nothing in the output, but renaming them does.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Public Enum AddressType2Code
    ADDR
    PBOX
    HOME
    BIZZ
    MLTO
    DLVY
End Enum

''' <summary>
''' Generated from the same schema as the rest of these types. Nothing in SEPA sets a value of this
''' type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Public Enum Authorisation1Code
    AUTH
    FDET
    FSUM
    ILEV
End Enum


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"), _
 System.Xml.Serialization.XmlRootAttribute("Document", [Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02", IsNullable:=False)> _
Partial Public Class Document
    ''' <summary>
    ''' The single child of the root. CreateXML sets it to the initiation object that holds the
    ''' header and the payment blocks.
    ''' </summary>
    Public CstmrDrctDbtInitn As CustomerDirectDebitInitiationV02
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class CustomerDirectDebitInitiationV02
    Public GrpHdr As GroupHeader39
    ''' <summary>
    ''' XmlElement with an explicit name makes the array serialize as repeated PmtInf siblings, with
    ''' no wrapping element around them.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("PmtInf")> Public PmtInf() As PaymentInstructionInformation4
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class GroupHeader39
    Public MsgId As String
    Public CreDtTm As Date
    ''' <summary>
    ''' Declared as String, so CreateXML's integer count is converted before it is serialized.
    ''' </summary>
    Public NbOfTxs As String
    Public CtrlSum As Decimal
    ''' <summary>
    ''' XmlIgnore keeps this flag out of the XML. XmlSerializer reads it only to decide whether
    ''' CtrlSum is written at all.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> Public CtrlSumSpecified As Boolean
    Public InitgPty As PartyIdentification32
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class PartyIdentification32
    Public Nm As String
    Public PstlAdr As PostalAddress6
    ''' <summary>
    ''' Left unset for the initiating party, creditor and debtor, and filled only for the creditor
    ''' scheme identification inside each transaction.
    ''' </summary>
    Public Id As Party6Choice
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class PostalAddress6
    Public Ctry As String
    ''' <summary>
    ''' Serialized as one AdrLine element per array entry. ProcessPaymentInfo passes two entries,
    ''' the configured address and the postal code.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AdrLine")> Public AdrLine() As String
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class PaymentInstructionInformation4
    Public PmtInfId As String
    Public PmtMtd As PaymentMethod2Code
    Public BtchBookg As Boolean
    Public NbOfTxs As String
    Public CtrlSum As Decimal
    <System.Xml.Serialization.XmlIgnoreAttribute()> Public CtrlSumSpecified As Boolean
    Public PmtTpInf As PaymentTypeInformation20
    ''' <summary>
    ''' DataType date makes the serializer write only the date part, so any time component of the
    ''' due date is dropped.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> Public ReqdColltnDt As Date
    Public Cdtr As PartyIdentification32
    Public CdtrAcct As CashAccount16
    Public CdtrAgt As BranchAndFinancialInstitutionIdentification4
    Public UltmtCdtr As PartyIdentification32
    Public ChrgBr As ChargeBearerType1Code
    ''' <summary>
    ''' Each transaction becomes its own DrctDbtTxInf element directly inside PmtInf.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DrctDbtTxInf")> Public DrctDbtTxInf() As DirectDebitTransactionInformation9
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class PaymentTypeInformation20
    Public SvcLvl As ServiceLevel8Choice
    Public LclInstrm As LocalInstrument2Choice
    Public SeqTp As SequenceType1Code
    ''' <summary>
    ''' Must be True for SeqTp to be written. ProcessPaymentInfo always sets it, so every block
    ''' states its sequence type.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> Public SeqTpSpecified As Boolean
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class ServiceLevel8Choice
    ''' <summary>
    ''' The two XmlElement attributes together with XmlChoiceIdentifier make the serializer write
    ''' Item as either Cd or Prtry, depending on ItemElementName. The string value itself does not
    ''' choose the element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)), System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)), System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")> Public Item As String
    <System.Xml.Serialization.XmlIgnoreAttribute()> Public ItemElementName As ItemChoiceType4
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class LocalInstrument2Choice
    ''' <summary>
    ''' Works the same way as the service-level choice, with ItemChoiceType5 selecting the element
    ''' name.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)), System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)), System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")> Public Item As String
    <System.Xml.Serialization.XmlIgnoreAttribute()> Public ItemElementName As ItemChoiceType5
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class CashAccount16
    Public Id As AccountIdentification4Choice
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class AccountIdentification4Choice
    ''' <summary>
    ''' The account identifier is always written as an IBAN element, because this is the only
    ''' element name mapped to Item.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("IBAN")> Public Item As String
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class BranchAndFinancialInstitutionIdentification4
    Public FinInstnId As FinancialInstitutionIdentification7
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class FinancialInstitutionIdentification7
    Public BIC As String
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class DirectDebitTransactionInformation9
    Public PmtId As PaymentIdentification1
    Public InstdAmt As ActiveOrHistoricCurrencyAndAmount
    Public DrctDbtTx As DirectDebitTransaction6
    Public DbtrAgt As BranchAndFinancialInstitutionIdentification4
    Public Dbtr As PartyIdentification32
    Public DbtrAcct As CashAccount16
    Public Purp As Purpose2Choice
    Public RmtInf As RemittanceInformation5
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class PaymentIdentification1
    Public InstrId As String
    Public EndToEndId As String
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class ActiveOrHistoricCurrencyAndAmount
    <System.Xml.Serialization.XmlAttributeAttribute()> Public Ccy As String
    ''' <summary>
    ''' Written through the serializer's invariant XML conversion, so the decimal separator is a dot
    ''' whatever the machine's culture.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> Public Value As Decimal
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class DirectDebitTransaction6
    Public MndtRltdInf As MandateRelatedInformation6
    Public CdtrSchmeId As PartyIdentification32
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class MandateRelatedInformation6
    Public MndtId As String
    ''' <summary>
    ''' As with the collection date, only the date part of the mandate signature date reaches the
    ''' file.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> Public DtOfSgntr As Date
    <System.Xml.Serialization.XmlIgnoreAttribute()> Public DtOfSgntrSpecified As Boolean
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class Party6Choice
    ''' <summary>
    ''' Item is always written as a PrvtId element containing the Othr entries.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("PrvtId")> Public Item As PersonIdentification5
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class PersonIdentification5
    ''' <summary>
    ''' Each array entry becomes a separate Othr element. ProcessPaymentInfo supplies exactly one
    ''' entry.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Othr")> Public Othr() As GenericPersonIdentification1
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class GenericPersonIdentification1
    Public Id As String
    Public SchmeNm As PersonIdentificationSchemeName1Choice
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class PersonIdentificationSchemeName1Choice
    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)), System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)), System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")> Public Item As String
    ''' <summary>
    ''' Set to Prtry by ProcessPaymentInfo, so the scheme name is written as a Prtry element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> Public ItemElementName As ItemChoiceType1
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class Purpose2Choice
    <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)), System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)), System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")> Public Item As String
    <System.Xml.Serialization.XmlIgnoreAttribute()> Public ItemElementName As ItemChoiceType8
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Partial Public Class RemittanceInformation5
    ''' <summary>
    ''' Each string becomes its own Ustrd element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Ustrd")> Public Ustrd() As String
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Public Enum SequenceType1Code
    ''' <summary>
    ''' Generate produces only FRST and RCUR, so FNAL and OOFF never match a debit line, and
    ''' CreateXML builds no block for them.
    ''' </summary>
    FRST
    RCUR
    FNAL
    OOFF
End Enum

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Public Enum PaymentMethod2Code
    ''' <summary>
    ''' The only member, so every payment block carries DD as its method.
    ''' </summary>
    DD
End Enum

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")> _
Public Enum ChargeBearerType1Code
    DEBT
    CRED
    SHAR
    ''' <summary>
    ''' This is the member ProcessPaymentInfo assigns to each batch's ChrgBr.
    ''' </summary>
    SLEV
End Enum

''' <summary>
''' IncludeInSchema False marks these helper enums as serializer-only. Their member names must match
''' the Cd and Prtry element names declared on the choice fields that use them.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02", IncludeInSchema:=False)> _
Public Enum ItemChoiceType1
    Cd
    Prtry
End Enum

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02", IncludeInSchema:=False)> _
Public Enum ItemChoiceType4
    ''' <summary>
    ''' Drives ServiceLevel8Choice. ProcessPaymentInfo sets Cd.
    ''' </summary>
    Cd
    Prtry
End Enum

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02", IncludeInSchema:=False)> _
Public Enum ItemChoiceType5
    ''' <summary>
    ''' Drives LocalInstrument2Choice. ProcessPaymentInfo sets Cd.
    ''' </summary>
    Cd
    Prtry
End Enum

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02", IncludeInSchema:=False)> _
Public Enum ItemChoiceType8
    ''' <summary>
    ''' Drives Purpose2Choice. ProcessPaymentInfo sets Cd, so the purpose is written as a Cd
    ''' element.
    ''' </summary>
    Cd
    Prtry
End Enum
