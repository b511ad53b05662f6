Imports System.Text.RegularExpressions

''' <summary>
''' Drives the search-by-attributes popup and the attended-equipment component through a logged-in
''' browser session, and reads results from rendered labels and page text.
''' </summary>
Public Class ComponentesTest

    ' Model 1 (brand Acme, family 01) has the attributes Instalación (date), Color (option Rojo 1 / Azul 2),
    ' Potencia (integer), Manual (file) and Oculto (not highlighted). Equipment 1 is Rojo, 2 is Azul with
    ' Potencia 50, 3 has Potencia 10. Campaign 1 attended 1 and 2, not 3; campaign 2 attended 3.
    <OneTimeSetUp>
    Public Sub s_datos()
        ' Runs once for the whole fixture, so every test reads the same rows and none may change
        ' them; each table is emptied first so the fixed ids and expected matches depend only on
        ' these inserts.
        Sitio.f_str_sql("delete from gen_familia; delete from cat_marca; delete from cat_seccionAtributo; delete from cat_catalogo; delete from cat_atributo;" &
            "delete from cat_catalogo_equipo_atributo; delete from equ_opcionAtributo; delete from equ_equipo; delete from equ_equipoAtributo; delete from equ_campana_equipo;" &
            "insert into gen_familia(id,familia,familia_codigo) values (1,'Bombas','01');" &
            "insert into cat_marca(id,marca) values (1,'Acme'),(2,'Zeta');" &
            "insert into cat_seccionAtributo(id,seccionAtributo) values (1,'General');" &
            "insert into cat_catalogo(id,catalogo,esEquipo,id_marca,id_familia) values (1,'Bomba B-100',1,1,1);" &
            "insert into cat_atributo(id,atributo,id_tipoAtributo,id_seccionAtributo,resaltado,esVariable) values (1,'Instalación',2,1,1,0),(2,'Color',3,1,1,0),(3,'Potencia',6,1,1,0),(4,'Manual',1,1,1,0),(5,'Oculto',6,1,0,0);" &
            "insert into cat_catalogo_equipo_atributo(id_catalogo,id_atributo) values (1,1),(1,2),(1,3),(1,4),(1,5);" &
            "insert into equ_opcionAtributo(id,id_atributo,opcionAtributo) values (1,2,'Rojo'),(2,2,'Azul');" &
            "insert into equ_equipo(id,equipo,id_catalogo) values (1,'EQ-1',1),(2,'EQ-2',1),(3,'EQ-3',1);" &
            "insert into equ_equipoAtributo(id_equipo,id_atributo,equipoAtributo,id_opcionAtributo) values (1,2,'',1),(2,2,'',2),(2,3,'50',0),(3,3,'10',0);" &
            "insert into equ_campana_equipo(id_campana,id_equipo,atendido) values (1,1,1),(1,2,1),(1,3,0),(2,3,1);")
    End Sub

    Private Function f_nav_buscador() As Navegador
        Dim nav As Navegador = Sitio.f_nav_sesion(1)
        ' Each call logs in a new Navegador, so no test sees another test's form selections.
        nav.f_str_abrir("inicio.aspx?control=equ_pop_buscarXatributos&parametro=1")
        Return nav
    End Function

    <Test>
    Public Sub buscarXatributos_porMarca()
        Dim nav As Navegador = f_nav_buscador()
        ' Only the brand is chosen, so no equipment id list is built: the label holds the filter
        ' expression, the readable condition and a flag, separated by @.
        nav.f_str_enviar("cmp$busMarca$drp", "1", "cmp$btiAceptar", "")
        Assert.AreEqual("filtroAvanzado: [cat_catalogo.equipo_id_marca]=1@Marca = Acme@False", nav.f_str_texto("lbl_aceptar"))
    End Sub

    <Test>
    Public Sub buscarXatributos_porAtributosDelModelo()
        Dim nav As Navegador = f_nav_buscador()
        ' Setting __EVENTTARGET to the model list imitates its automatic postback, which loads
        ' that model's attributes before any search.
        nav.f_str_enviar("__EVENTTARGET", "cmp$bus_modeloEquipo$drp", "cmp$bus_modeloEquipo$drp", "1")
        StringAssert.Contains("Instalación", nav.Pagina)
        ' Manual is a file attribute and Oculto is not highlighted, and neither shows up; option
        ' lists start on Seleccione... with value 0.
        StringAssert.DoesNotContain("Manual", nav.Pagina)
        StringAssert.DoesNotContain("Oculto", nav.Pagina)
        StringAssert.Contains("<option selected=""selected"" value=""0"">Seleccione...</option>", nav.Pagina)

        ' Row ctl02 holds the Color list and ctl03 the Potencia range. The conditions add up
        ' rather than narrow: Rojo (1) brings EQ-1, 50 lies between 20 and 60 and brings EQ-2, and
        ' EQ-3's 10 falls outside.
        nav.f_str_enviar("cmp$grvAtributos$ctl02$drp", "1", "cmp$grvAtributos$ctl03$txt_valor_desde", "20", "cmp$grvAtributos$ctl03$txt_valor_hasta", "60", "cmp$btiAceptar", "")
        Dim str_partes As String() = nav.f_str_texto("lbl_aceptar").Split("@"c)
        Dim mtc As Match = Regex.Match(str_partes(0), "^filtroAvanzado: id in \(([\d,]+)\)$")
        Assert.IsTrue(mtc.Success, str_partes(0))
        ' Distinct lets the id list repeat an id; only the set {1, 2} is checked.
        CollectionAssert.AreEquivalent({"1", "2"}, mtc.Groups(1).Value.Split(","c).Distinct())
        Assert.AreEqual("Color = 1,Potencia > 20,Potencia < 60", str_partes(1))
    End Sub

    <Test>
    Public Sub buscarXatributos_sinCondicionesOSinEquipos_avisa()
        Dim nav As Navegador = f_nav_buscador()
        nav.f_str_enviar("cmp$btiAceptar", "")
        Assert.AreEqual("No se encontro resultados del filtro", nav.f_str_texto("cmp_lbl_mensaje"))

        nav = f_nav_buscador()
        nav.f_str_enviar("__EVENTTARGET", "cmp$bus_modeloEquipo$drp", "cmp$bus_modeloEquipo$drp", "1")
        ' No equipment has a Potencia above 1000, so the id list is empty; the chosen brand does
        ' not turn this into a brand-only filter, and lbl_aceptar stays empty.
        nav.f_str_enviar("cmp$busMarca$drp", "1", "cmp$grvAtributos$ctl03$txt_valor_desde", "1000", "cmp$btiAceptar", "")
        Assert.AreEqual("No se encontro resultados del filtro", nav.f_str_texto("cmp_lbl_mensaje"))
        Assert.AreEqual("", nav.f_str_texto("lbl_aceptar"))
    End Sub

    <Test>
    Public Sub atendidosCampana_soloLosAtendidosDeEsaCampana()
        Dim nav As Navegador = Sitio.f_nav_sesion(1)
        nav.f_str_abrir("inicio.aspx?control=equ_inc_atendidosCampana&id=1")
        StringAssert.Contains("EQ-1", nav.Pagina)
        StringAssert.Contains("EQ-2", nav.Pagina)
        StringAssert.DoesNotContain("EQ-3", nav.Pagina)
        ' EQ-3 is in campaign 1 but not attended there, and is attended in campaign 2, so the list
        ' filters on both the campaign and the attended flag.
        StringAssert.Contains("<td>EQ-3</td>", nav.f_str_abrir("inicio.aspx?control=equ_inc_atendidosCampana&id=2"))
    End Sub

    <Test>
    Public Sub tabsPersonalizados_unaPestanaPorComponenteAbierto()
        Dim nav As Navegador = Sitio.f_nav_sesion(1)
        nav.f_str_abrir("inicio.aspx?control=equ_inc_atendidosCampana&id=1")
        nav.f_str_abrir("inicio.aspx?control=equ_pop_buscarXatributos&parametro=1")
        ' Both openings share the Navegador's session cookie, so the page shows one tab cell per
        ' component opened in that session, with ids built from the control name.
        Assert.AreEqual(2, Regex.Matches(nav.Pagina, "<td id=""ctl00_tab_").Count)
        StringAssert.Contains("id=""ctl00_tab_equ_inc_atendidosCampana""", nav.Pagina)
    End Sub

End Class
