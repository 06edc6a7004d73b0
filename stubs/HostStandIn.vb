' STAND-IN for the host ERP program that loads the extension (it can't be had here): only the
' Syvoza.* members that the extension calls, doing their plain work on the console. Dialogs print
' and read standard input, mail goes to a pickup folder, the invoice renderer writes a placeholder.
Imports System.Configuration
Imports System.IO
Imports Npgsql

Namespace Syvoza
    ''' <summary>The host's Main: reads its settings, loads the extension and runs the job named on the command line.</summary>
    Module Host
        Function Main(args As String()) As Integer
            Dim s = ConfigurationManager.AppSettings
            slConnect.defs.gDBConfigMgr.cxString = s("cxString")
            slCommun.defs.gIdDepot = CInt(s("idDepot"))
            slCommun.defs.gTvaMgr.tauxBase = Decimal.Parse(s("tauxTva"), Globalization.CultureInfo.InvariantCulture)
            slBase.cMailSend.PickupDirectory = s("mailPickupDir")
            slBase.cMailSend.From = s("mailFrom")
            If args.Length <> 1 Then
                Console.WriteLine("Usage: Syvoza.exe GenererFactures|GenererFacturesMail|GenererSEPA")
                Return 2
            End If
            If slBase.cMailSend.CheckMailConfigFilled() Then Directory.CreateDirectory(slBase.cMailSend.PickupDirectory)
            Dim ext = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "extSyvoza.dll"))
            Try
                ext.GetType("extSyvoza.Demarrage").GetMethod(args(0)).Invoke(Nothing, Nothing)
            Catch ex As Reflection.TargetInvocationException
                Console.WriteLine(ex.InnerException.ToString)
                Return 1
            End Try
            Return 0
        End Function
    End Module
End Namespace

Namespace Syvoza.slTools
    Public Enum SyvozaMessageBoxButtons
        OK
        YesNo
    End Enum

    Public Class cTools
        Public Class SyvozaException
            Inherits Exception
            Public Sub New(message As String, inner As Exception)
                MyBase.New(message, inner)
            End Sub
        End Class

        Public Shared Function SubstringBeforeFirst(text As String, separator As String) As String
            Dim i As Integer = text.IndexOf(separator)
            Return If(i < 0, text, text.Substring(0, i))
        End Function

        ''' <summary>Asks a date: an empty line keeps the proposed one, "a" or the end of input cancels.</summary>
        Public Shared Function EnterDate(title As String, ByRef value As Date) As Boolean
            Do
                Console.WriteLine("{0} [{1:dd/MM/yyyy}] (Entrée: garder, a: abandonner)", title, value)
                Dim line As String = Console.ReadLine()
                If line Is Nothing OrElse line.Trim.ToLower = "a" Then Return False
                If line.Trim = "" Then Return True
                Dim d As Date
                If Date.TryParseExact(line.Trim, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
                    value = d
                    Return True
                End If
            Loop
        End Function
    End Class

    Public Class SyvozaMessage
        Public Shared Sub Show(text As String, caption As String)
            Console.WriteLine("[{0}] {1}", caption, text)
        End Sub

        Public Shared Sub Show(title As String, text As String, caption As String)
            Console.WriteLine("[{0}] {1}{2}{3}", caption, title, vbLf, text)
        End Sub

        ''' <summary>Asks a question: "o" answers Yes, anything else or the end of input No.</summary>
        Public Shared Function Show(text As String, caption As String, buttons As SyvozaMessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Console.WriteLine("[{0}] {1} (o/n)", caption, text)
            Dim line As String = Console.ReadLine()
            Return If(line IsNot Nothing AndAlso line.Trim.ToLower = "o", DialogResult.Yes, DialogResult.No)
        End Function
    End Class

    Public Class frmStatus
        Public ShowProgress As Boolean
        Public Progress As Double
        Private _message As String

        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                _message = value
                Console.WriteLine(value)
            End Set
        End Property

        Public Sub Show(text As String)
            Message = text
        End Sub

        Public Sub Hide()
        End Sub
    End Class

    Public Class frmExtendedMessage
        Public Enum MessageLevel
            Info
            Warning
            Err
        End Enum

        Private ReadOnly lines As New List(Of String)

        Public Sub AddLine(text As String, Optional level As MessageLevel = MessageLevel.Info)
            lines.Add(If(level = MessageLevel.Info, "", level.ToString & ": ") & text)
        End Sub

        Public Sub AddLineFormat(format As String, ParamArray args As Object())
            AddLine(String.Format(format, args))
        End Sub

        Public Sub AddLineFormat(level As MessageLevel, format As String, ParamArray args As Object())
            AddLine(String.Format(format, args), level)
        End Sub

        Public Sub ShowDialog(title As String, text As String)
            Console.WriteLine("== {0} == {1}", title, text)
            lines.ForEach(AddressOf Console.WriteLine)
        End Sub
    End Class
End Namespace

Namespace Syvoza.slConnect
    Public Class cDBConfigMgr
        Public cxString As String
    End Class

    Public Module defs
        Public gDBConfigMgr As New cDBConfigMgr
    End Module
End Namespace

Namespace Syvoza.slCommun
    Public Module CV
        Public Function CMoney(value As Decimal) As Decimal
            Return Math.Round(value, 2, MidpointRounding.AwayFromZero)
        End Function

        Public Function CMoney(value As Double) As Double
            Return Math.Round(value, 2, MidpointRounding.AwayFromZero)
        End Function
    End Module

    Public Enum TypeNumerotationBon
        Facture = 5
    End Enum

    Public Enum EtatFactureClient
        Emise
        EnAttente
    End Enum

    Public Class cTvaMgr
        Public tauxBase As Decimal

        ''' <summary>The standard VAT rate as a fraction (0.2 for 20 %).</summary>
        Public Function GetBaseTva() As Decimal
            Return tauxBase
        End Function
    End Class

    Public Module defs
        Public gIdDepot As Integer
        Public gTvaMgr As New cTvaMgr
        Private dernierNumero As Integer

        ''' <summary>The next number of that kind of document: after those in the database and those already given.</summary>
        Public Function CalculateNumBon(type As TypeNumerotationBon, idDepot As Integer) As Integer
            Using cx As New NpgsqlConnection(slConnect.defs.gDBConfigMgr.cxString), cmd As New NpgsqlCommand("SELECT COALESCE(MAX(CAST(""numero"" AS integer)), 0) FROM dbo.""FactureAvoir"" WHERE ""type"" = @type AND ""numero"" ~ '^[0-9]+$'", cx)
                cmd.Parameters.AddWithValue("type", CInt(type))
                cx.Open()
                dernierNumero = Math.Max(dernierNumero, CInt(cmd.ExecuteScalar())) + 1
            End Using
            Return dernierNumero
        End Function
    End Module
End Namespace

Namespace Syvoza.slBase
    Public Class cMailSend
        Public Shared PickupDirectory As String
        Public Shared From As String

        Public Shared Function CheckMailConfigFilled() As Boolean
            Return Not String.IsNullOrEmpty(PickupDirectory) AndAlso Not String.IsNullOrEmpty(From)
        End Function

        ''' <summary>There is no mail server here: the message is written to the pickup folder.</summary>
        Public Shared Sub SendMail(destinataire As String, sujet As String, corps As String, pieceJointe As String, copie As String, html As Boolean)
            Using msg As New Net.Mail.MailMessage(From, destinataire, sujet, corps), smtp As New Net.Mail.SmtpClient
                msg.IsBodyHtml = html
                msg.Attachments.Add(New Net.Mail.Attachment(pieceJointe))
                If Not String.IsNullOrEmpty(copie) Then msg.CC.Add(copie)
                smtp.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                smtp.PickupDirectoryLocation = Path.GetFullPath(PickupDirectory)
                smtp.Send(msg)
            End Using
        End Sub
    End Class
End Namespace

Namespace Syvoza.slBaseGrid
    Public Module defs
        Public Enum AutoPrintMode
            Interactive
            Silent
        End Enum
    End Module
End Namespace

Namespace Syvoza.Detail.dtBons2
    ''' <summary>A client's rates for an invoice, read from its FournMag row.</summary>
    Public Class cCalcFact
        Public PEscompte As Decimal
        Public PTP As Decimal
        Public PTVATransport As Decimal

        Public Sub New(idClient As Integer, montantHT As Decimal, qtt As Integer)
            Using cx As New NpgsqlConnection(slConnect.defs.gDBConfigMgr.cxString), cmd As New NpgsqlCommand("SELECT ""pEscompte"", ""taxe_parafiscale"" FROM dbo.""FournMag"" WHERE ""id"" = @id", cx)
                cmd.Parameters.AddWithValue("id", idClient)
                cx.Open()
                Using r = cmd.ExecuteReader()
                    If r.Read() Then
                        PEscompte = r.GetDecimal(0)
                        PTP = r.GetDecimal(1)
                    End If
                End Using
            End Using
            PTVATransport = slCommun.defs.gTvaMgr.GetBaseTva * 100
        End Sub
    End Class

    Public Class FrmPrintFactOptions
        Public Enum PrintFactOption
            FactADestinationSeule
        End Enum
    End Class

    ''' <summary>The invoice renderer is not rebuilt: ShowDialog writes a placeholder file naming the invoice.</summary>
    Public Class FrmDetailFa
        Implements IDisposable
        Public LastPrintFactOptions As FrmPrintFactOptions.PrintFactOption
        Public OutputFile As String

        Public Sub ShowDialog(idFact As Integer, mode As slBaseGrid.defs.AutoPrintMode)
            File.WriteAllText(OutputFile, "Facture " & idFact & " (placeholder du rendu PDF)")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
