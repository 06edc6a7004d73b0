'''<summary>
''' Accès à la base de l'ERP: les tables et les procédures utilisées par l'extension
''' </summary>
<Global.System.Data.Linq.Mapping.DatabaseAttribute(Name:="Syvoza")> _
Public Class dcLivrDataContext
    Inherits Global.System.Data.Linq.DataContext

    ''' <summary>
    ''' Shared by every context so the mapping read from the entity attributes is built once rather
    ''' than for each new context.
    ''' </summary>
    Private Shared mappingSource As Global.System.Data.Linq.Mapping.MappingSource = New Global.System.Data.Linq.Mapping.AttributeMappingSource()

    ''' <summary>
    ''' SQL Server can't be had here: the statements go through the stand-in in stubs/.
    ''' </summary>
    Public Sub New(ByVal connection As String)
        ' Given a connection object instead of a string, LINQ to SQL uses it as it is and does not
        ' build a SqlConnection of its own.
        MyBase.New(New SqlServerStandIn.PgConnection(connection), mappingSource)
    End Sub

    Public ReadOnly Property LivraisonRetours() As Global.System.Data.Linq.Table(Of LivraisonRetour)
        Get
            ' GetTable gives the same Table object for a type on each call within one context, and
            ' a query over it runs only when enumerated; the properties below work alike.
            Return Me.GetTable(Of LivraisonRetour)
        End Get
    End Property

    Public ReadOnly Property LigneLivrs() As Global.System.Data.Linq.Table(Of LigneLivr)
        Get
            Return Me.GetTable(Of LigneLivr)
        End Get
    End Property

    Public ReadOnly Property ModeReglClients() As Global.System.Data.Linq.Table(Of ModeReglClient)
        Get
            Return Me.GetTable(Of ModeReglClient)
        End Get
    End Property

    Public ReadOnly Property FactureAvoirs() As Global.System.Data.Linq.Table(Of FactureAvoir)
        Get
            Return Me.GetTable(Of FactureAvoir)
        End Get
    End Property

    Public ReadOnly Property EchFacts() As Global.System.Data.Linq.Table(Of EchFact)
        Get
            Return Me.GetTable(Of EchFact)
        End Get
    End Property

    Public ReadOnly Property FournMags() As Global.System.Data.Linq.Table(Of FournMag)
        Get
            Return Me.GetTable(Of FournMag)
        End Get
    End Property

    ''' <summary>
    ''' Copie le bon idBL et ses lignes dans un nouveau bon du dépôt idMag, dont l'id revient par idNew.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.sls_DuplicateBLClient")> _
    Public Function sls_DuplicateBLClient(<Global.System.Data.Linq.Mapping.ParameterAttribute(DbType:="Int")> ByVal idBL As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(DbType:="Int")> ByVal idMag As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(DbType:="Int")> ByRef idNew As System.Nullable(Of Integer)) As Integer
        ' GetCurrentMethod hands LINQ to SQL this method's own attributes, so the procedure name
        ' and parameter types come from the declarations above; ByRef makes idNew an in-and-out
        ' parameter, so its incoming value is sent too.
        Dim result As Global.System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(Global.System.Reflection.MethodInfo.GetCurrentMethod, Global.System.Reflection.MethodInfo), idBL, idMag, idNew)
        ' Index 2 is idNew's position among the three arguments; reordering the parameters means
        ' changing this index.
        idNew = CType(result.GetParameterValue(2), System.Nullable(Of Integer))
        ' The procedure's RETURN code; a nonzero code raises no exception here, so it is seen only
        ' by a caller that reads it.
        Return CType(result.ReturnValue, Integer)
    End Function

    ''' <summary>
    ''' Rattache le bon idBL à la facture idFact.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.UpdateBL")> _
    Public Function UpdateBL(<Global.System.Data.Linq.Mapping.ParameterAttribute(DbType:="Int")> ByVal idBL As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(DbType:="Int")> ByVal idFact As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(DbType:="VarChar(255)")> ByVal commentaire As String) As Integer
        ' Same call pattern with no output parameter, so only the return code comes back.
        Dim result As Global.System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(Global.System.Reflection.MethodInfo.GetCurrentMethod, Global.System.Reflection.MethodInfo), idBL, idFact, commentaire)
        Return CType(result.ReturnValue, Integer)
    End Function
End Class
