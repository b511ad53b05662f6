Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Public Class Documento

    ''' <summary>The id of the state of that code for the document type (and company, when given); 0 when none.</summary>
    Public Shared Function f_int_estadoDocumento(ByVal p_str_codigo As String, ByVal p_int_tipoDocumento As Integer, ByVal p_str_empresa As String) As Integer
        Dim dtt As DataTable = registroBase.f_dtt_ejecutar("select id from doc_estadoTipoDocumento where active=1 and codigo=@p0 and id_tipoDocumento=@p1" &
            If(p_str_empresa <> "", " and empresa=@p2", ""), Nothing, p_str_codigo, p_int_tipoDocumento, p_str_empresa)
        Return If(dtt.Rows.Count = 0, 0, CInt(dtt.Rows(0)(0)))
    End Function

    ''' <summary>
    ''' Delivers a requisition in one transaction: an outgoing document of that subtype (of the company given, else
    ''' the requisition's), one item for each row (id of the requisition's item, entregar, saldo) that delivers
    ''' more than 0, each requisition item's cantidadEjecutado raised and the warehouse's stock lowered by what it
    ''' delivers. Answers "" when done, else the message that stopped it.
    ''' </summary>
    Public Shared Function f_str_entregarRQ(ByVal p_int_requisicion As Integer, ByVal p_int_subtipoSalida As Integer, ByVal p_dtt_items As DataTable, ByVal p_int_bodega As Integer,
                                            ByVal p_str_observaciones As String, ByVal p_str_documento As String, ByVal p_int_usuario As Integer, ByVal p_str_empresa As String,
                                            ByVal p_str_licencia As String, ByVal p_int_usuarioRecibe As Integer) As String
        Dim dtr_entregas As DataRow() = p_dtt_items.Select("entregar > 0")
        If dtr_entregas.Length = 0 Then Return Resources.res_mensajes.nadaQueEntregar
        If p_dtt_items.Select("saldo < 0").Length > 0 Then Return Resources.res_mensajes.existenciaInsuficiente

        Using cnn As DbConnection = DatabaseFactory.CreateDatabase("samm2008").CreateConnection()
            cnn.Open()
            Using tx As DbTransaction = cnn.BeginTransaction()
                Try
                    Dim int_salida As Integer = registroBase.f_dtt_ejecutar("insert into doc_documento (empresa, documento, id_tipoDocumento, id_subtipoDocumento, id_bodega, observaciones, " &
                        "id_usuario_recibe, id_documento_origen, id_tercero_cliente, id_tercero_proveedor, id_sucursal, id_usuario_creo) " &
                        "select coalesce(nullif(@p0,''), empresa), @p1, @p2, @p3, @p4, @p5, @p6, id, id_tercero_cliente, id_tercero_proveedor, id_sucursal, @p7 from doc_documento where id=@p8; " &
                        "select last_insert_rowid()", tx, p_str_empresa, p_str_documento, CInt(capadatos.eTipoDocumento.Salida), p_int_subtipoSalida, p_int_bodega, p_str_observaciones,
                        p_int_usuarioRecibe, p_int_usuario, p_int_requisicion).Rows(0)(0)
                    For Each dtr As DataRow In dtr_entregas
                        registroBase.f_dtt_ejecutar("insert into doc_itemdocumento (empresa, id_documento, id_catalogo, id_bodega, itemDocumento, codigoInventario, cantidadPlaneado, cantidadEjecutado, id_usuario_creo) " &
                            "select empresa, @p0, id_catalogo, @p1, itemDocumento, codigoInventario, @p2, @p2, @p3 from doc_itemdocumento where id=@p4 and id_documento=@p5; " &
                            "update doc_itemdocumento set cantidadEjecutado=cantidadEjecutado+@p2, id_usuario_modifico=@p3, fechaModificacion=datetime('now') where id=@p4 and id_documento=@p5; " &
                            "update cat_catalogo_bodega set existencia=existencia-@p2, id_usuario_modifico=@p3, fechaModificacion=datetime('now') " &
                            "where active=1 and id_bodega=@p1 and id_catalogo=(select id_catalogo from doc_itemdocumento where id=@p4)",
                            tx, int_salida, p_int_bodega, CDbl(dtr("entregar")), p_int_usuario, CInt(dtr("id")), p_int_requisicion)
                    Next
                    tx.Commit()
                    Return ""
                Catch ex As Exception
                    tx.Rollback()
                    Return ex.Message
                End Try
            End Using
        End Using
    End Function

End Class
