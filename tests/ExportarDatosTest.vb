Imports System.Text.RegularExpressions

''' <summary>
''' Exports table data, audits and sessions through exportarDatos.aspx as different users and reads
''' the cells of the returned sheet.
''' </summary>
Public Class ExportarDatosTest

    ' Users: 2 of role 2, 3 client of third party 7, 4 supplier of third party 9. Requisitions RQ-1 (client 7,
    ' supplier 9), RQ-2 (client 8, edited) and RQ-3 (client 7, deactivated); outgoing document SA-1.
    <SetUp>
    Public Sub s_datos()
        ' Keeps user 1, whom most tests log in as; the two updates give RQ-2 and RQ-3 the
        ' modification data that the audit export reports.
        Sitio.f_str_sql("delete from seg_usuario where id>1; delete from doc_documento; delete from seg_sesion;" &
            "insert into seg_usuario(id,empresa,usuario,nombre,id_rol,id_tercero) values (2,'1','ana','Ana',2,0),(3,'1','cli','Cliente',3,7),(4,'1','pro','Proveedor',4,9);" &
            "insert into doc_documento(id,empresa,documento,id_tipoDocumento,id_tercero_cliente,id_tercero_proveedor,observaciones,id_usuario_creo) values " &
            "(1,'1','RQ-1',1,7,9,'uno',1),(2,'1','RQ-2',1,8,0,'dos',1),(3,'1','RQ-3',1,7,0,'tres',2),(4,'1','SA-1',2,7,0,'',1);" &
            "update doc_documento set fechaModificacion=datetime('now'), id_usuario_modifico=2 where id=2;" &
            "update doc_documento set active=0, fechaModificacion=datetime('now'), id_usuario_modifico=1 where id=3;")
    End Sub

    Private Function f_str_exportar(ByVal p_int_usuario As Integer, ByVal p_str_consulta As String) As String
        Return Sitio.f_nav_sesion(p_int_usuario).f_str_abrir("exportarDatos.aspx?" & p_str_consulta)
    End Function

    Private Function f_str_celdas(ByVal p_str_hoja As String, ByVal p_str_etiqueta As String) As String()
        ' Non-greedy match of each tag pair in page order, decoded, so header cells (th) and data
        ' cells (td) are read separately.
        Return Regex.Matches(p_str_hoja, "<" & p_str_etiqueta & ">(.*?)</" & p_str_etiqueta & ">").Cast(Of Match)().Select(Function(m) Net.WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    <Test>
    Public Sub exportarTabla_rol1_filaDelFiltroConTodasLasColumnas()
        Dim str_hoja As String = f_str_exportar(1, "tbl=doc_documento_requisicion&f=observaciones in (alt_39unoalt_39,alt_39tresalt_39)&guardarExcel=1")
        StringAssert.Contains("<caption>Requisiciones</caption>", str_hoja)
        CollectionAssert.IsSubsetOf({"id", "active", "id_usuario_creo", "documento"}, f_str_celdas(str_hoja, "th"))
        ' Header cells use th, so counting <tr><td> counts data rows: the filter keeps RQ-1 and
        ' RQ-3, and role 1 still sees the deactivated RQ-3.
        Assert.AreEqual(2, Regex.Matches(str_hoja, "<tr><td>").Count)
        StringAssert.Contains("RQ-3", str_hoja)
    End Sub

    <Test>
    Public Sub exportarTabla_otroRol_sinColumnasInternasYConTitulos()
        ' With an empty filter, role 2 gets titles such as Requisición in place of raw column
        ' names, and internal columns are left out.
        Dim str_titulos As String() = f_str_celdas(f_str_exportar(2, "tbl=doc_documento_requisicion&f="), "th")
        CollectionAssert.Contains(str_titulos, "Requisición")
        CollectionAssert.DoesNotContain(str_titulos, "id")
        CollectionAssert.DoesNotContain(str_titulos, "active")
        CollectionAssert.DoesNotContain(str_titulos, "id_usuario_creo")
    End Sub

    <Test>
    Public Sub exportarTabla_clienteYProveedor_soloSusFilas()
        ' User 3 is client of third party 7, so only RQ-1 and RQ-3 come back, ordered by
        ' documento; c=documento leaves one cell per row.
        CollectionAssert.AreEqual({"RQ-1", "RQ-3"}, f_str_celdas(f_str_exportar(3, "tbl=doc_documento_requisicion&f=&c=documento&o=documento"), "td"))
        CollectionAssert.AreEqual({"RQ-1"}, f_str_celdas(f_str_exportar(4, "tbl=doc_documento_requisicion&f=&c=documento"), "td"))
        ' An or in the filter does not widen the user's rows: RQ-2, with client 8, stays out.
        CollectionAssert.AreEqual({"RQ-1"}, f_str_celdas(f_str_exportar(3, "tbl=doc_documento_requisicion&f=documento=alt_39RQ-2alt_39 or documento=alt_39RQ-1alt_39&c=documento"), "td"))
        CollectionAssert.IsEmpty(f_str_celdas(f_str_exportar(4, "tbl=doc_documento_requisicion&f=observaciones=alt_39dosalt_39&c=documento"), "td"))
        Sitio.f_str_sql("insert into seg_usuario(id,empresa,usuario,nombre,id_rol,id_tercero,id_sucursal) values (5,'1','suc','Sucursal',3,7,5);" &
            "update doc_documento set id_sucursal=5 where id in (1,2);")
        ' User 5 has client 7 and id_sucursal 5, and both must match: RQ-2 has id_sucursal 5 but
        ' client 8, and RQ-3 has the client but not id_sucursal 5.
        CollectionAssert.AreEqual({"RQ-1"}, f_str_celdas(f_str_exportar(5, "tbl=doc_documento_requisicion&f=&c=documento&o=documento"), "td"))
    End Sub

    <Test>
    Public Sub exportarAuditoria_todasLasOperaciones()
        Dim str_hoja As String = f_str_exportar(1, "au=1&tbl=doc_documento_requisicion&op=3&f=")
        ' One row per requisition, covering an addition, RQ-2's edition and RQ-3's deactivation
        ' shown as Eliminación, with Ana as user 2.
        CollectionAssert.IsSubsetOf({"Adición", "Edición", "Eliminación", "RQ-1", "RQ-2", "RQ-3", "Ana"}, f_str_celdas(str_hoja, "td"))
        Assert.AreEqual(3, Regex.Matches(str_hoja, "<tr><td>").Count)
        ' SA-1, absent from the requisition audit, appears with tbl=T and op=0.
        StringAssert.Contains("SA-1", f_str_exportar(1, "au=1&tbl=T&op=0&f="))
    End Sub

    <Test>
    Public Sub exportarSesiones_soloActivas()
        ' Only the session with active 1 is listed, so Ana's appears and Cliente's does not.
        Sitio.f_str_sql("insert into seg_sesion(id_usuario, active) values (2,1),(3,0);")
        Dim str_celdas As String() = f_str_celdas(f_str_exportar(1, "au=2&tbl=S&f="), "td")
        CollectionAssert.Contains(str_celdas, "Ana")
        CollectionAssert.DoesNotContain(str_celdas, "Cliente")
    End Sub

    <Test>
    Public Sub plural_segunLaUltimaLetra()
        ' A word ending in o adds s, one ending in n adds es, and a final z becomes ces.
        Assert.AreEqual("doc_itemDocumentos", samm_logica.Miscelanea.f_str_plural("doc_itemDocumento"))
        Assert.AreEqual("doc_documento_requisiciones", samm_logica.Miscelanea.f_str_plural("doc_documento_requisicion"))
        Assert.AreEqual("luces", samm_logica.Miscelanea.f_str_plural("luz"))
    End Sub

End Class
