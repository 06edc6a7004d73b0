'''<summary>
''' Paramètres de l'extension, lus dans extSyvoza.xml à côté de la dll
''' </summary>
Public Module def

    Public Class Config
        'répertoire des fichiers générés, sans \ final
        Public GenerationDir As String
        'corps et copie des mails de facture
        Public MessageContent As String
        Public CopyTo As String
        'émetteur des prélèvements SEPA (ICS) et données du créancier
        Public NumEmeteur As String
        Public Societe As String
        Public adresse As String
        Public codePostal As String
        Public IBANSyvoza As String
        Public BICSyvoza As String
    End Class

    Public myConfig As Config

    Public Sub LoadConfig()
        Using r As New System.IO.StreamReader(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(New Uri(GetType(Config).Assembly.CodeBase).LocalPath), "extSyvoza.xml"))
            myConfig = CType(New System.Xml.Serialization.XmlSerializer(GetType(Config)).Deserialize(r), Config)
        End Using
    End Sub
End Module
