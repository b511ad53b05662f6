Imports System.Diagnostics
Imports System.Text.RegularExpressions

''' <summary>
''' Drives the requisition-delivery popup for document 100 as user 1, and checks both the grid after
''' each postback and what an accepted delivery writes to the database.
''' </summary>
Public Class EntregarRequisicionTest

    ' Requisition 100 (subtype 1, open) asks for Filtro 6 (0 executed), Correa 4 (1) and Tornillo 2 (2), and a
    ' service that does not affect inventory. The user's warehouses: Central (suggested: 10, 3, 5), Norte (Filtro 1
    ' at E-4) and Ubicaciones (uses locations). Subtype 3 refuses deliveries above the planned quantity.
    <SetUp>
    Public Sub s_datos()
        ' Runs before each test because accepting writes documents and stock. Ana goes in with
        ' insert or ignore, which keeps a user 2 that another fixture may already have made; flow
        ' rows lead from subtypes 1 and 3 to subtype 2, and only Central has sugerir set.
        Sitio.f_str_sql("delete from doc_documento; delete from doc_itemdocumento; delete from cat_catalogo_bodega; delete from gen_bodega_usuario; delete from gen_bodega;" &
            "delete from doc_flujoDocumento; delete from doc_subtipoDocumento; delete from cat_catalogo; delete from cat_subtipoCatalogo; delete from cat_tipoCatalogo;" &
            "insert or ignore into seg_usuario(id,empresa,usuario,nombre,id_rol) values (2,'1','ana','Ana',2);" &
            "insert into doc_subtipoDocumento(id,id_tipoDocumento,subtipoDocumento,entregasNegativas) values (1,1,'Requisición',0),(2,2,'Salida',0),(3,1,'Estricta',1);" &
            "insert into doc_flujoDocumento(id_estadoTipoDocumento_origen,id_subtipoDocumento_origen,id_subtipoDocumento_destino) values (0,1,2),(0,3,2);" &
            "insert into gen_bodega(id,bodega,usaLocalizacion) values (1,'Central',0),(2,'Norte',0),(3,'Ubicaciones',1);" &
            "insert into gen_bodega_usuario(empresa,id_bodega,id_usuario,sugerir) values ('1',1,1,1),('1',2,1,0),('1',3,1,0);" &
            "insert into cat_tipoCatalogo(id,tipoCatalogo,afectaInventario) values (1,'Repuesto',1),(2,'Servicio',0);" &
            "insert into cat_subtipoCatalogo(id,subtipoCatalogo,id_tipoCatalogo) values (1,'Repuestos',1),(2,'Servicios',2);" &
            "insert into cat_catalogo(id,catalogo,codigoInventario,id_subtipoCatalogo) values (10,'Filtro','F-1',1),(11,'Correa','C-1',1),(12,'Tornillo','T-1',1),(13,'Servicio','S-1',2);" &
            "insert into cat_catalogo_bodega(id_catalogo,id_bodega,existencia,localizacion) values (10,1,10,''),(11,1,3,''),(12,1,5,''),(10,2,1,'E-4');" &
            "insert into doc_documento(id,empresa,documento,id_tipoDocumento,id_subtipoDocumento,id_estadoTipoDocumento) values (100,'1','RQ-100',1,1,1);" &
            "insert into doc_itemdocumento(id,id_documento,id_catalogo,id_bodega,itemDocumento,cantidadPlaneado,cantidadEjecutado) values " &
            "(1001,100,10,1,'Filtro',6,0),(1002,100,11,1,'Correa',4,1),(1003,100,12,1,'Tornillo',2,2),(1004,100,13,1,'Servicio',1,0);")
    End Sub

    Private Function f_nav_entrega() As Navegador
        Dim nav As Navegador = Sitio.f_nav_sesion(1)
        nav.f_str_abrir("inicio.aspx?control=controles_doc_pop_entregarRequisicion&parametro=100")
        Return nav
    End Function

    Private Function f_str_existencias(ByVal p_nav As Navegador) As String()
        ' Reads the text of each lbl_existencia_<n> label in page order, which is the grid's row
        ' order.
        Return Regex.Matches(p_nav.Pagina, "lbl_existencia_\d+"">([^<]*)<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Test>
    Public Sub abrir_itemsDeInventarioConLaExistenciaDeLaBodegaSugerida()
        Dim nav As Navegador = f_nav_entrega()
        StringAssert.Contains("<option selected=""selected"" value=""1"">Central</option>", nav.Pagina)
        StringAssert.Contains("class=""aspNetDisabled"">", nav.Pagina)
        ' Stock comes from Central, the suggested warehouse, in the order Filtro, Correa,
        ' Tornillo; S-1 is left out because its catalogue type does not affect inventory, and
        ' Central does not use locations.
        CollectionAssert.AreEqual({"10", "3", "5"}, f_str_existencias(nav))
        StringAssert.DoesNotContain("S-1", nav.Pagina)
        StringAssert.DoesNotContain("Localización", nav.Pagina)
    End Sub

    <Test>
    Public Sub cambiarBodega_recargaLaExistenciaYLaLocalizacion()
        Dim nav As Navegador = f_nav_entrega()
        nav.f_str_enviar("__EVENTTARGET", "cmp$bus_bodega$drp", "cmp$bus_bodega$drp", "2")
        ' Norte holds only Filtro (1); items with no cat_catalogo_bodega row there show 0, and
        ' Filtro's location E-4 appears.
        CollectionAssert.AreEqual({"1", "0", "0"}, f_str_existencias(nav))
        StringAssert.Contains("E-4", nav.Pagina)
        nav.f_str_enviar("__EVENTTARGET", "cmp$bus_bodega$drp", "cmp$bus_bodega$drp", "3")
        ' Warehouse 3 has usaLocalizacion set, which brings this message.
        StringAssert.StartsWith("La bodega usa localizaciones", nav.f_str_texto("cmp_lbl_mensaje"))
    End Sub

    <Test>
    Public Sub ordenar_cadaClicInvierteElSentido()
        Dim nav As Navegador = f_nav_entrega()
        ' A GridView sort postback: the same Sort$existencia argument sorts ascending the first
        ' time (3, 5, 10) and descending the second (10, 5, 3).
        nav.f_str_enviar("__EVENTTARGET", "cmp$grd_entrega", "__EVENTARGUMENT", "Sort$existencia")
        CollectionAssert.AreEqual({"3", "5", "10"}, f_str_existencias(nav))
        nav.f_str_enviar("__EVENTTARGET", "cmp$grd_entrega", "__EVENTARGUMENT", "Sort$existencia")
        CollectionAssert.AreEqual({"10", "5", "3"}, f_str_existencias(nav))
    End Sub

    <Test>
    Public Sub aceptar_entregaYLiberaElDocumento()
        Dim nav As Navegador = f_nav_entrega()
        ' Rows ctl02 and ctl03 are Filtro and Correa; user 2 is chosen as receiver before the
        ' image button is clicked.
        nav.f_str_enviar("cmp$grd_entrega$ctl02$txt_entrega", "4", "cmp$grd_entrega$ctl03$txt_entrega", "2", "cmp$bus_usuario$drp", "2", "cmp$bti_aceptar", "")
        Assert.AreEqual("entregar: 100", nav.f_str_texto("lbl_aceptar"))
        ' sqlite3 joins columns with |: the new document is type 2 subtype 2 from Central, has 100
        ' as origin and Ana as receiver, and the requisition's id_usuario_enUso is back to 0.
        Assert.AreEqual("2|2|1|100|2|0", Sitio.f_str_sql("select id_tipoDocumento, id_subtipoDocumento, id_bodega, id_documento_origen, id_usuario_recibe, (select id_usuario_enUso from doc_documento where id=100) from doc_documento where id<>100;"))
        Assert.AreEqual("2", Sitio.f_str_sql("select count(*) from doc_itemdocumento where id_documento<>100;"))
        ' Executed quantities add the delivery: Filtro 0 + 4 = 4, Correa 1 + 2 = 3, and Tornillo
        ' stays 2; only the first two get items in the new document.
        Assert.AreEqual("4,3,2", Sitio.f_str_sql("select group_concat(cantidadEjecutado) from (select cantidadEjecutado from doc_itemdocumento where id_documento=100 and id<1004 order by id);"))
        ' Central's stock drops by the same amounts: 10 - 4 = 6, 3 - 2 = 1, and 5 is unchanged.
        Assert.AreEqual("6,1,5", Sitio.f_str_sql("select group_concat(existencia) from (select existencia from cat_catalogo_bodega where id_bodega=1 order by id_catalogo);"))
    End Sub

    <Test>
    Public Sub aceptar_rechazaSinGuardar()
        Sitio.f_str_sql("update doc_documento set id_subtipoDocumento=3 where id=100;")
        Dim nav As Navegador = f_nav_entrega()
        ' Under subtype 3, Correa's 3.4 is refused because 1 already executed + 3.4 = 4.4 exceeds
        ' the planned 4, and the field is marked input-error.
        nav.f_str_enviar("cmp$grd_entrega$ctl02$txt_entrega", "", "cmp$grd_entrega$ctl03$txt_entrega", "3.4", "cmp$bti_aceptar", "")
        StringAssert.Contains("input-error", nav.Pagina)
        StringAssert.Contains("La entrega supera la cantidad planeada", nav.Pagina)

        Sitio.f_str_sql("update doc_documento set id_subtipoDocumento=1, id_usuario_enUso=2 where id=100;")
        nav = f_nav_entrega()
        nav.f_str_enviar("cmp$grd_entrega$ctl02$txt_entrega", "1", "cmp$bti_aceptar", "")
        ' The requisition is held by Ana, so user 1 is refused and the hold stays with user 2.
        Assert.AreEqual("El documento está en uso por: Ana", nav.f_str_texto("cmp_lbl_mensaje"))
        Assert.AreEqual("2", Sitio.f_str_sql("select id_usuario_enUso from doc_documento where id=100;"))

        Sitio.f_str_sql("update doc_documento set id_estadoTipoDocumento=2, id_usuario_enUso=0 where id=100;")
        nav = f_nav_entrega()
        nav.f_str_enviar("cmp$grd_entrega$ctl02$txt_entrega", "1", "cmp$bti_aceptar", "")
        Assert.AreEqual("La requisición está cerrada", nav.f_str_texto("cmp_lbl_mensaje"))
        ' Still one document after all three attempts, so no refusal wrote a delivery.
        Assert.AreEqual("1", Sitio.f_str_sql("select count(*) from doc_documento;"))
    End Sub

    <Test>
    Public Sub entregarRQ_nadaQueEntregarOExistenciaInsuficiente()
        Dim dtt As New DataTable
        For Each str_columna As String In {"id", "ejecutado", "entregar", "existencia", "saldo"}
            dtt.Columns.Add(str_columna, GetType(Decimal))
        Next
        dtt.Rows.Add(1001, 0, 0, 10, 10)
        ' The logic is called directly with a table of decimal columns; with only a row whose
        ' entregar is 0 there is nothing to deliver.
        Assert.AreEqual("No hay cantidades para entregar", samm_logica.Documento.f_str_entregarRQ(100, 2, dtt, 1, "", "", 1, "", "", 0))
        dtt.Rows.Add(1002, 1, 4, 3, -1)
        ' Correa asks for 4 with 3 in stock, a saldo of -1, so the delivery is refused before any
        ' document is created.
        Assert.AreEqual("La existencia no alcanza para entregar el ítem", samm_logica.Documento.f_str_entregarRQ(100, 2, dtt, 1, "", "", 1, "", "", 0))
        Assert.AreEqual("1", Sitio.f_str_sql("select count(*) from doc_documento;"))
    End Sub

    <Test>
    Public Sub funcionesDelNavegador_limpiarValidarYPulsar()
        ' Takes the page's inline script that begins with the // Empties comment, to run it in
        ' Node against a fake document.
        Dim str_guion As String = Regex.Match(f_nav_entrega().Pagina, "<script type=""text/javascript"">\s*(// Empties.*?)</script>", RegexOptions.Singleline).Groups(1).Value
        ' Both grid rows share the input t, so the empty first output field shows limpiar emptied
        ' it; validarEntrega shows label l when 2 executed + 5 = 7 exceeds the planned 6 and hides
        ' it when 2 + 4 = 6 does not; pulsaNumero accepts the digit and refuses ',' and 'a' here.
        Dim str_prueba As String = str_guion & ";var t={value:'3'},l={style:{}},c=[{},{getElementsByTagName:function(){return [t]}}];" &
            "var document={getElementById:function(id){return id=='g'?{rows:[{cells:c},{cells:c}]}:id=='l'?l:{value:'1,5'}}};" &
            "limpiar('g',1);validarEntrega({value:'5'},'6','2','l');var a=l.style.display;validarEntrega({value:'4'},'6','2','l');" &
            "console.log([t.value,a,l.style.display,pulsaNumero({key:'7'},'x',false,false,','),pulsaNumero({key:','},'x',false,false,','),pulsaNumero({key:'a'},'x',false,false,',')].join('|'))"
        ' node - reads its program from standard input, so closing that stream lets it run.
        Dim psi As New ProcessStartInfo("node", "-") With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False}
        Using prc As Process = Process.Start(psi)
            prc.StandardInput.Write(str_prueba)
            prc.StandardInput.Close()
            Assert.AreEqual("|block|none|true|false|false", prc.StandardOutput.ReadToEnd().Trim())
        End Using
    End Sub

End Class
