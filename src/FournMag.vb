'''<summary>
''' Fournisseurs et clients (tiers)
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.FournMag")> _
Public Class FournMag

    ''' <summary>
    ''' The Client row with this third party's payment mode and mandate, reached through idClient.
    ''' </summary>
    Private _Client As Global.System.Data.Linq.EntityRef(Of Client)

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property id() As Integer

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(100) NOT NULL", CanBeNull:=false)> _
    Public Property raison_sociale() As String

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(100)")> _
    Public Property libelleCompta() As String

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(100)")> _
    Public Property emailFacturation() As String

    'taxe parafiscale en %
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property taxe_parafiscale() As Decimal

    'escompte en %
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property pEscompte() As Decimal

    'type de TVA: 0 pour la TVA normale
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int")> _
    Public Property typeTVA() As System.Nullable(Of Integer)

    ''' <summary>
    ''' 34 characters is the longest IBAN; BIC below takes the 8 or 11 characters of a BIC.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(34)")> _
    Public Property IBAN() As String

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(11)")> _
    Public Property BIC() As String

    ''' <summary>
    ''' Nothing when the third party has no Client row, and then Client reads Nothing once loaded.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int")> _
    Public Property idClient() As System.Nullable(Of Integer)

    ''' <summary>
    ''' Unlike Client.Pays, the setter only swaps the referenced entity: it neither copies the
    ''' client's id into idClient nor updates anything on the Client side, so code that changes this
    ''' link has to look after idClient as well.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Client_FournMag", Storage:="_Client", ThisKey:="idClient", OtherKey:="id", IsForeignKey:=true)> _
    Public Property Client() As Client
        Get
            Return Me._Client.Entity
        End Get
        Set(ByVal value As Client)
            Me._Client.Entity = value
        End Set
    End Property
End Class
