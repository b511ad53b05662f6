' Exposes one web method that reads inventory codes flagged for sending from a replica database,
' clears that flag on each code read, and returns the codes as XML. The read must finish before
' any flag is cleared.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Random
Imports System.Math


<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class elementosParaConsultar
    Inherits System.Web.Services.WebService

    <WebMethod()> _
    Public Function consultarElementos() As String
        Dim dsRes As New DataSet
        Dim db As Database
        Dim dbCmd As Common.DbCommand
        Dim dtResultados As New DataTable

        Dim appread As New AppSettingsReader

        ' The setting is joined into both SQL statements as a database name prefix, so a value
        ' such as ReplicaDb gives ReplicaDb.dbo.[doc_itemdocumento].
        Dim accesoBDReplica As String = appread.GetValue("DBReplica", GetType(String))
        Dim dbConfigReplica As String = "samm2008"
        db = DatabaseFactory.CreateDatabase(dbConfigReplica)

        dbCmd = db.GetSqlStringCommand("Select [codigoInventario] FROM " + accesoBDReplica + ".dbo.[doc_itemdocumento] where Enviar='True'")
        dbCmd.CommandType = CommandType.Text
        Try
            dsRes = db.ExecuteDataSet(dbCmd)
            ' The table name becomes the element name of each row in the returned XML.
            dsRes.Tables(0).TableName = "cat_catalogo"
            dtResultados = dsRes.Tables(0)
        Catch ex As Exception
            ' Each step rethrows with its own prefix, so a read failure can be told apart from an
            ' update failure.
            Throw New Exception("replica-itemDoc" & ex.Message)
        End Try
        Try
            ' Runs only after a successful read, since a failed read throws first. Clears the mark
            ' only on the codes returned, so a row marked after the read keeps it for the next call.
            For Each dtr As DataRow In dtResultados.Rows
                ' Repeating Enviar='True' makes a code that was already cleared, or repeated in
                ' the results, a no-op update.
                dbCmd = db.GetSqlStringCommand("UPDATE " + accesoBDReplica + ".dbo.doc_itemdocumento set Enviar='False' where Enviar='True' and codigoInventario=@codigo")
                Dim prm As Common.DbParameter = dbCmd.CreateParameter()
                prm.ParameterName = "@codigo"
                prm.Value = dtr("codigoInventario")
                dbCmd.Parameters.Add(prm)
                db.ExecuteNonQuery(dbCmd)
            Next
        Catch exRepitemDocUpt As Exception
            Throw New Exception("replicaUPT-itemDoc" & exRepitemDocUpt.Message)
        End Try

        ' An empty result still returns dataset XML, with no row elements.
        Return dtResultados.DataSet.GetXml()
    End Function


End Class
