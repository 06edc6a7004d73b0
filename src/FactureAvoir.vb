'''<summary>
''' Factures (type 5) et avoirs clients
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.FactureAvoir")> _
Public Class FactureAvoir

    ''' <summary>
    ''' Bills billed by this invoice. Unlike LivraisonRetour's line set, this set is built with no
    ''' attach or detach handlers, so adding or removing a bill here does not change that bill's
    ''' idFact at that moment.
    ''' </summary>
    Private _LivraisonRetours As New Global.System.Data.Linq.EntitySet(Of LivraisonRetour)

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property id() As Integer

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL")> _
    Public Property type() As Integer

    ''' <summary>
    ''' Mapped as not nullable, so it must be set before the row is inserted; at most 20 characters
    ''' fit.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(20) NOT NULL", CanBeNull:=false)> _
    Public Property numero() As String

    ''' <summary>
    ''' DateTime keeps the time of day, while EchFact.dateEch is a plain Date.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="DateTime NOT NULL")> _
    Public Property dateFact() As Date

    'montant TTC
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montant() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montantHT() As Decimal

    'payée par échéances (EchFact)
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Bit NOT NULL")> _
    Public Property ech() As Boolean

    ''' <summary>
    ''' The five VAT amounts, like every decimal column of this class, are Decimal(19,2), so the
    ''' database keeps two decimals of whatever is stored.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montantTVA1() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montantTVA2() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montantTVA3() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montantTVA4() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montantTVA5() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property remise() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property escompte() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property taxePara() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property transportHT() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property transportTVA() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Bit NOT NULL")> _
    Public Property tvaFixe() As Boolean

    'EtatFactureClient
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL")> _
    Public Property etat() As Integer

    'nom du mode de réglement
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(25)")> _
    Public Property modeRegl() As String

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL")> _
    Public Property qtt() As Integer

    ''' <summary>
    ''' Holds each LivraisonRetour whose idFact equals this id; a bill whose idFact is Nothing is in
    ''' no invoice's set.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FactureAvoir_LivraisonRetour", Storage:="_LivraisonRetours", ThisKey:="id", OtherKey:="idFact")> _
    Public Property LivraisonRetours() As Global.System.Data.Linq.EntitySet(Of LivraisonRetour)
        Get
            ' The getter always hands out the same tracked set, which is loaded from the database
            ' the first time it is enumerated.
            Return Me._LivraisonRetours
        End Get
        Set(ByVal value As Global.System.Data.Linq.EntitySet(Of LivraisonRetour))
            ' Assign copies value's items into the existing set instead of replacing the field, so
            ' LINQ to SQL keeps tracking the one set it knows.
            Me._LivraisonRetours.Assign(value)
        End Set
    End Property
End Class
