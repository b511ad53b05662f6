Imports System.Reflection
Imports System.Resources
Imports capadatos.samm_datos
Imports samm_logica
Imports System.Data
Imports System.Web

Partial Class forms_general_exportarDatos
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Table name taken unchanged from the tbl parameter. It picks the data-layer type and resource
    ''' title in s_exportarTabla, and the client and provider conditions key on its exact value. In
    ''' the audit export the values "T" and "S" act as markers rather than table names.
    ''' </summary>
    Private m_str_tabla As String
    ''' <summary>
    ''' WHERE text built in Page_Init: the rebuilt f parameter in parentheses, followed by any
    ''' client or provider conditions. A missing or empty f leaves it as "", and then only those
    ''' conditions appear.
    ''' </summary>
    Private m_str_filtro As String
    ''' <summary>
    ''' Optional column list from the c parameter. When c is absent it stays Nothing, and VB's
    ''' string "=" treats Nothing as equal to "", so s_exportarTabla falls back to the grid columns.
    ''' </summary>
    Private m_str_campos As String
    ''' <summary>
    ''' Starts as "" so the data method still receives a string for the order argument when o is
    ''' absent.
    ''' </summary>
    Private m_str_orden As String = ""

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' The alt_ markers in f are replaced with the quote and wildcard texts shown before the
        ' text is rebuilt. For example, "nombre like alt_491abcalt_492" becomes "nombre like
        ' '%abc%'", which f_str_sqlSeguro returns as "[nombre] like '%abc%'".
        m_str_filtro = f_str_sqlSeguro(Request.QueryString("f").Replace("alt_39", "'").Replace("alt_491", "'%").Replace("alt_492", "%'"))
        ' The parentheses make conditions appended later with " and " bind to the whole user
        ' filter. For example, "[a] = 1 or [b] = 2" for client 7 on cnt_contrato becomes "([a] = 1
        ' or [b] = 2) and id_tercero=7". An empty filter gets no parentheses, so nothing is joined
        ' to it.
        If (m_str_filtro <> "") Then m_str_filtro = "(" + m_str_filtro + ")"
        m_str_tabla = Request.QueryString("tbl")

        ' These calls must follow the read of m_str_tabla, because both branch on it. If the role
        ' is both client and provider, the provider call sees the client conditions already in the
        ' filter and joins its own with " and ".
        Call s_establecerFiltroParaCliente()
        Call s_establecerFiltroParaProveedor()

        ' The c and o parameters go through the same token rebuild as the filter, but they are not
        ' wrapped in parentheses.
        If Request.QueryString("c") <> "" Then
            m_str_campos = f_str_sqlSeguro(Request.QueryString("c"))
        End If

        If Request.QueryString("o") <> "" Then
            m_str_orden = f_str_sqlSeguro(Request.QueryString("o"))
        End If

        ' The mere presence of au chooses the audit export, whatever its value.
        ' s_exportarAuditoria then reads the value to choose between record history and active
        ' sessions.
        If Not Request.QueryString.Get("au") Is Nothing Then
            Call s_exportarAuditoria()
        Else
            Call s_exportarTabla()
        End If
    End Sub

    ''' <summary>
    ''' Loads a table through a shared method found by reflection, trims the columns for roles other
    ''' than 1, and sends the result with its resource title to s_exportarExcel.
    ''' </summary>
    Private Sub s_exportarTabla()
        Dim rm As New ResourceManager("Resources.res_tituloPagina", System.Reflection.Assembly.Load("App_GlobalResources"))
        ' The first four characters are kept and later underscores become dots. For example,
        ' "doc_documento_ot" becomes "doc_documento.ot", which is the form f_str_columnasGrilla
        ' and f_bol_tablaMultiempresa receive. Substring(0, 4) requires tbl to be at least four
        ' characters long.
        Dim str_entidad = m_str_tabla.Substring(0, 4) + m_str_tabla.Substring(4).Replace("_", ".")

        ' The data-layer assembly is located through a type known to live in it. Entity types are
        ' then looked up by name inside it.
        Dim dll As Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(capadatos.samm_datos.cat_atributo))
        ' Dots are turned back into underscores, so "doc_documento.ot" maps to
        ' "capadatos.samm_datos.doc_documento_ot". GetType returns Nothing when no such type
        ' exists, and then dtt stays Nothing.
        Dim typ As Type = dll.GetType("capadatos.samm_datos." + str_entidad.Replace(".", "_"))
        Dim dtt As DataTable = Nothing
        If (Not typ Is Nothing) Then
            Dim str_columnas = f_str_columnasGrilla(str_entidad, False, False, False)
            ' Moves multiempresa to the end of the column list. For example,
            ' "id,multiempresa,nombre" becomes "id,nombre, multiempresa".
            If (str_columnas.Contains("multiempresa")) Then
                str_columnas = str_columnas.Replace("multiempresa,", "")
                str_columnas = str_columnas + ", multiempresa"
            End If

            ' The method name is "f_dtt" followed by the plural form of the underscored entity
            ' name. Invoke with a Nothing target means the method must be Shared, and it must
            ' accept four strings: filter, order, columns and company.
            Dim info_mth As System.Reflection.MethodInfo = typ.GetMethod("f_dtt" + samm_logica.Miscelanea.f_str_plural(str_entidad.Replace(".", "_")))
            Dim obj_parametros As Object

            If (m_str_campos = "") Then
                ' IIf evaluates both branches, so f_str_empresaActual is called either way. The
                ' company is passed only for multi-company tables; all other tables get "".
                obj_parametros = New String() {m_str_filtro, m_str_orden, str_columnas, IIf(samm_logica.Aplicacion.f_bol_tablaMultiempresa(str_entidad), f_str_empresaActual(), "")}
            Else
                ' An explicit c list replaces the grid columns as given, without the multiempresa
                ' reordering.
                obj_parametros = New String() {m_str_filtro, m_str_orden, m_str_campos, IIf(samm_logica.Aplicacion.f_bol_tablaMultiempresa(str_entidad), f_str_empresaActual(), "")}
            End If
            dtt = info_mth.Invoke(Nothing, obj_parametros)
        End If

        ' Any role other than 1 gets the export without key, owner-user and active columns.
        ' f_colV_nombreColumnas is then applied to the columns that remain. Role 1 receives the
        ' columns exactly as the data method returned them.
        If (f_str_rolActual() <> 1) Then
            If (dtt.Columns.Contains("id")) Then dtt.Columns.Remove("id")
            If (dtt.Columns.Contains("eid")) Then dtt.Columns.Remove("eid")
            If (dtt.Columns.Contains("uid")) Then dtt.Columns.Remove("uid")
            If (dtt.Columns.Contains("id_usuario_creo")) Then dtt.Columns.Remove("id_usuario_creo")
            If (dtt.Columns.Contains("id_usuario_modifico")) Then dtt.Columns.Remove("id_usuario_modifico")
            If (dtt.Columns.Contains("active")) Then dtt.Columns.Remove("active")
            f_colV_nombreColumnas(dtt.Columns, str_entidad)
        End If


        ' The sheet title comes from res_tituloPagina under "forms_" plus the underscored entity.
        ' guardarExcel is passed through unchanged.
        Call s_exportarExcel(dtt, rm.GetString("forms_" + str_entidad.Replace(".", "_")), Request.QueryString("guardarExcel"))
    End Sub

    ''' <summary>
    ''' Exports record history when au is 1, otherwise active sessions. Each audit row is labelled
    ''' with its table title and operation text, and gets a unified movement date and user before
    ''' going to s_exportarExcel.
    ''' </summary>
    Private Sub s_exportarAuditoria()
        Dim dtt_auditoria As DataTable = Nothing
        ' The table names from the tablas table are joined with commas. In the "T" case this list
        ' is split back apart to query every table.
        Dim str_tablas As String = samm_logica.Miscelanea.f_str_campoToComas(capadatos.samm_datos.tablas.f_dtt_tablas(TriState.UseDefault), "tabla", ",")
        Dim rm As New ResourceManager("Resources.res_tituloPagina", System.Reflection.Assembly.Load("App_GlobalResources"))
        Dim dtt_auditoriaDescendente As DataTable = Nothing
        Dim desc As String = ""

        ' desc is forwarded to every f_dtt_obtenerResultados call. It is read only when au is not
        ' literally "desc".
        If Not Request.QueryString("desc") Is Nothing AndAlso Request.QueryString("au") <> "desc" Then
            desc = Request.QueryString("desc")
        End If

        ' The string au is compared to the number 1 through VB numeric conversion, so "1" selects
        ' record history.
        If (Request.QueryString("au") = 1) Then
            ' "T" means all tables. A target table is pre-built so each table's result can be
            ' merged into it. By default, Merge adds any columns from the source that the target
            ' lacks.
            If m_str_tabla = "T" Then
                dtt_auditoriaDescendente = New DataTable
                dtt_auditoriaDescendente.Columns.Add("id_tabla", GetType(Integer))
                dtt_auditoriaDescendente.Columns.Add("id_usuario_modifico", GetType(Integer))
                dtt_auditoriaDescendente.Columns.Add("id_usuario_creo", GetType(Integer))
                dtt_auditoriaDescendente.Columns.Add("fechaModificacion", Type.GetType("System.DateTime"))
                dtt_auditoriaDescendente.Columns.Add("fechaCreacion", Type.GetType("System.DateTime"))
                dtt_auditoriaDescendente.Columns.Add("active", GetType(Boolean))
                dtt_auditoriaDescendente.Columns.Add("campoPrincipal", GetType(String))
                dtt_auditoriaDescendente.Columns.Add("usuarioCreo", GetType(String))
                dtt_auditoriaDescendente.Columns.Add("usuarioModifico", GetType(String))

                For Each str_tabla As String In str_tablas.Split(",")
                    ' The op parameter sets which operations are queried: 0 additions, 1 edits, 2
                    ' deletions, 3 all three. The same number goes as the third argument to
                    ' f_dtt_obtenerResultados, and case 3 makes three calls with 0, 1 and 2. Any
                    ' other value adds no rows for that table.
                    Select Case CInt(Request.QueryString("op"))
                        Case 0
                            dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, str_tabla, 0, desc)
                            For Each dtr As DataRow In dtt_auditoria.Rows
                                ' tabla receives the localized title for display, while
                                ' tablaconsulta keeps the raw table name.
                                dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + str_tabla.Replace(".", "_"))
                                dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "adicion")
                                dtr("tablaconsulta") = str_tabla
                            Next
                            dtt_auditoriaDescendente.Merge(dtt_auditoria)
                        Case 1
                            dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, str_tabla, 1, desc)
                            For Each dtr As DataRow In dtt_auditoria.Rows
                                dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + str_tabla.Replace(".", "_"))
                                dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "edicion")
                                dtr("tablaconsulta") = str_tabla
                            Next
                            dtt_auditoriaDescendente.Merge(dtt_auditoria)
                        Case 2
                            dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, str_tabla, 2, desc)
                            For Each dtr As DataRow In dtt_auditoria.Rows
                                dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + str_tabla.Replace(".", "_"))
                                dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "eliminacion")
                                dtr("tablaconsulta") = str_tabla
                            Next
                            dtt_auditoriaDescendente.Merge(dtt_auditoria)
                        Case 3
                            dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, str_tabla, 0, desc)
                            For Each dtr As DataRow In dtt_auditoria.Rows
                                dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + str_tabla.Replace(".", "_"))
                                dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "adicion")
                                dtr("tablaconsulta") = str_tabla
                            Next
                            dtt_auditoriaDescendente.Merge(dtt_auditoria)
                            dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, str_tabla, 1, desc)
                            For Each dtr As DataRow In dtt_auditoria.Rows
                                dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + str_tabla.Replace(".", "_"))
                                dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "edicion")
                                dtr("tablaconsulta") = str_tabla
                            Next
                            dtt_auditoriaDescendente.Merge(dtt_auditoria)
                            dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, str_tabla, 2, desc)
                            For Each dtr As DataRow In dtt_auditoria.Rows
                                dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + str_tabla.Replace(".", "_"))
                                dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "eliminacion")
                                dtr("tablaconsulta") = str_tabla
                            Next
                            dtt_auditoriaDescendente.Merge(dtt_auditoria)
                    End Select
                Next
            Else
                ' A single table. Cases 0 to 2 leave their rows only in dtt_auditoria, and the
                ' step after this block adopts them.
                Select Case CInt(Request.QueryString("op"))
                    Case 0
                        dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, m_str_tabla, 0, desc)
                        For Each dtr As DataRow In dtt_auditoria.Rows
                            dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + m_str_tabla.Replace(".", "_"))
                            dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "adicion")
                            dtr("tablaconsulta") = m_str_tabla
                        Next
                    Case 1
                        dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, m_str_tabla, 1, desc)
                        For Each dtr As DataRow In dtt_auditoria.Rows
                            dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + m_str_tabla.Replace(".", "_"))
                            dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "edicion")
                            dtr("tablaconsulta") = m_str_tabla
                        Next
                    Case 2
                        dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, m_str_tabla, 2, desc)
                        For Each dtr As DataRow In dtt_auditoria.Rows
                            dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + m_str_tabla.Replace(".", "_"))
                            dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "eliminacion")
                            dtr("tablaconsulta") = m_str_tabla
                        Next
                    Case 3
                        dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, m_str_tabla, 0, desc)
                        For Each dtr As DataRow In dtt_auditoria.Rows
                            dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + m_str_tabla.Replace(".", "_"))
                            dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "adicion")
                            dtr("tablaconsulta") = m_str_tabla
                        Next
                        ' The first result becomes the accumulating table itself rather than a
                        ' copy, so the edit and deletion rows are merged into it.
                        dtt_auditoriaDescendente = dtt_auditoria
                        dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, m_str_tabla, 1, desc)
                        For Each dtr As DataRow In dtt_auditoria.Rows
                            dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + m_str_tabla.Replace(".", "_"))
                            dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "edicion")
                            dtr("tablaconsulta") = m_str_tabla
                        Next
                        dtt_auditoriaDescendente.Merge(dtt_auditoria)
                        dtt_auditoria = samm_logica.Auditoria.f_dtt_obtenerResultados(m_str_filtro, m_str_tabla, 2, desc)
                        For Each dtr As DataRow In dtt_auditoria.Rows
                            dtr("tabla") = f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_" + m_str_tabla.Replace(".", "_"))
                            dtr("tipoOperacion") = f_str_textoDesdeArchivoRecurso("res_controles", "eliminacion")
                            dtr("tablaconsulta") = m_str_tabla
                        Next
                        dtt_auditoriaDescendente.Merge(dtt_auditoria)
                End Select

                ' For op 0, 1 or 2, the one query result is the export table.
                If CInt(Request.QueryString("op")) < 3 Then
                    dtt_auditoriaDescendente = dtt_auditoria
                End If

            End If
            ' Add with only a name creates String columns, so the movement date is stored as text.
            dtt_auditoriaDescendente.Columns.Add("fechaMovimiento")
            dtt_auditoriaDescendente.Columns.Add("usuario")

            ' Chooses which date and user become the movement pair. Additions use the creation
            ' pair, edits and deletions use the modification pair, and op 3 decides per row.
            Select Case CInt(Request.QueryString("op"))
                Case 0
                    For Each dtr As DataRow In dtt_auditoriaDescendente.Rows
                        dtr("fechaMovimiento") = dtr("fechaCreacion")
                        dtr("usuario") = dtr("usuarioCreo")
                    Next
                Case 1, 2
                    For Each dtr As DataRow In dtt_auditoriaDescendente.Rows
                        dtr("fechaMovimiento") = dtr("fechaModificacion")
                        dtr("usuario") = dtr("usuarioModifico")
                    Next
                Case 3
                    For Each dtr As DataRow In dtt_auditoriaDescendente.Rows
                        ' Rows whose active value compares equal to "false" take the modification
                        ' pair; all other rows take the creation pair.
                        If dtr("active") = "false" Then
                            dtr("fechaMovimiento") = dtr("fechaModificacion")
                            dtr("usuario") = dtr("usuarioModifico")
                        Else
                            dtr("fechaMovimiento") = CType(dtr("fechaCreacion"), DateTime)
                            dtr("usuario") = dtr("usuarioCreo")
                        End If
                    Next
            End Select

        Else

            ' Any au value other than 1 exports active sessions. The filter, tbl table and op are
            ' not used in this branch.
            dtt_auditoriaDescendente = samm_logica.Auditoria.f_dttsesionesActivas()

        End If

        Dim nombre_tabla As String = ""

        If (m_str_tabla = "T") Then
            nombre_tabla = "Todos"
        ElseIf (m_str_tabla = "S") Then
            nombre_tabla = "Sesiones"
        Else
            nombre_tabla = rm.GetString("forms_" + m_str_tabla.Replace(".", "_"))
            If (nombre_tabla Is Nothing OrElse nombre_tabla = "") Then
                nombre_tabla = m_str_tabla
            End If
        End If

        Call s_exportarExcel(dtt_auditoriaDescendente, nombre_tabla, Request.QueryString("guardarExcel"))
    End Sub

    ''' <summary>
    ''' Applies only when the current role counts as a client for the current company. It appends
    ''' conditions that limit the listed document and contract tables to rows tied to the
    ''' authenticated client.
    ''' </summary>
    Private Sub s_establecerFiltroParaCliente()
        If (samm_logica.Perfil.f_bool_esCliente(f_str_rolActual, f_str_empresaActual)) Then
            Dim str_unionFiltros As String = ""
            Dim numclient As Integer = f_int_clienteAutenticado()

            ' The joiner is " and " only when there is already a filter. For example, with no f,
            ' client 7 on cnt_contrato gives just "id_tercero=7".
            If (m_str_filtro <> "") Then str_unionFiltros = " and "

            ' The table names in these checks are distinct, so at most one block adds conditions.
            If (m_str_tabla = "cnt_contrato") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "id_tercero=" + numclient.ToString()
            End If

            If (m_str_tabla = "doc_documento_cotizacion") Then
                ' The branch condition returned here is inserted unchanged ahead of the client
                ' condition. When a branch condition is added, the joiner becomes " and " even if
                ' the filter started empty.
                Dim str_sucursalCliente As String = samm_logica.Perfil.f_str_sucursalAutenticado(f_int_usuarioActual(), f_str_empresaActual())

                If (str_sucursalCliente <> "") Then
                    m_str_filtro = m_str_filtro + str_unionFiltros + str_sucursalCliente
                    str_unionFiltros = " and "
                End If
                ' Matches rows where either the equipment third party or the document's client
                ' third party is the client. The outer parentheses keep the "or" from escaping the
                ' appended " and ".
                m_str_filtro = m_str_filtro + str_unionFiltros + "(equ_equipo_id_tercero=" + numclient.ToString() + _
                        " or doc_documento_cotizacion_id_tercero_cliente=" + numclient.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_entrada") Then
                Dim str_sucursalCliente As String = samm_logica.Perfil.f_str_sucursalAutenticado(f_int_usuarioActual(), f_str_empresaActual())

                If (str_sucursalCliente <> "") Then
                    m_str_filtro = m_str_filtro + str_unionFiltros + str_sucursalCliente
                    str_unionFiltros = " and "
                End If
                m_str_filtro = m_str_filtro + str_unionFiltros + "(equ_equipo_id_tercero=" + numclient.ToString() + _
                        " or doc_documento_entrada_id_tercero_cliente=" + numclient.ToString + ")"
            End If

            ' Order and transfer documents are filtered by the client column alone, with no branch
            ' condition.
            If (m_str_tabla = "doc_documento_ordencompra") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "(doc_documento_ordencompra_id_tercero_cliente=" + numclient.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_ot") Then
                Dim str_sucursalCliente As String = samm_logica.Perfil.f_str_sucursalAutenticado(f_int_usuarioActual(), f_str_empresaActual())

                If (str_sucursalCliente <> "") Then
                    m_str_filtro = m_str_filtro + str_unionFiltros + str_sucursalCliente
                    str_unionFiltros = " and "
                End If
                m_str_filtro = m_str_filtro + str_unionFiltros + "(equ_equipo_id_tercero=" + numclient.ToString() + _
                        " or doc_documento_ot_id_tercero_cliente=" + numclient.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_requisicion") Then
                Dim str_sucursalCliente As String = samm_logica.Perfil.f_str_sucursalAutenticado(f_int_usuarioActual(), f_str_empresaActual())

                If (str_sucursalCliente <> "") Then
                    m_str_filtro = m_str_filtro + str_unionFiltros + str_sucursalCliente
                    str_unionFiltros = " and "
                End If
                m_str_filtro = m_str_filtro + str_unionFiltros + "(doc_documento_requisicion_id_tercero_cliente=" + numclient.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_salida") Then
                Dim str_sucursalCliente As String = samm_logica.Perfil.f_str_sucursalAutenticado(f_int_usuarioActual(), f_str_empresaActual())

                If (str_sucursalCliente <> "") Then
                    m_str_filtro = m_str_filtro + str_unionFiltros + str_sucursalCliente
                    str_unionFiltros = " and "
                End If
                m_str_filtro = m_str_filtro + str_unionFiltros + "(doc_documento_salida_id_tercero_cliente=" + numclient.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_solicitud") Then
                Dim str_sucursalCliente As String = samm_logica.Perfil.f_str_sucursalAutenticado(f_int_usuarioActual(), f_str_empresaActual())

                If (str_sucursalCliente <> "") Then
                    m_str_filtro = m_str_filtro + str_unionFiltros + str_sucursalCliente
                    str_unionFiltros = " and "
                End If
                m_str_filtro = m_str_filtro + str_unionFiltros + "(equ_equipo_id_tercero=" + numclient.ToString() + _
                        " or doc_documento_solicitud_id_tercero_cliente=" + numclient.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_traslado") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "(doc_documento_traslado_id_tercero_cliente=" + numclient.ToString + ")"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies only when the role counts as a provider for the user's own company
    ''' (f_str_empresaUsuario rather than the current company). It appends provider conditions like
    ''' the client method does, but never adds a branch condition.
    ''' </summary>
    Private Sub s_establecerFiltroParaProveedor()
        If (samm_logica.Perfil.f_bool_esProveedor(f_str_rolActual, f_str_empresaUsuario())) Then
            Dim str_unionFiltros As String = ""
            Dim numprov As Integer = f_int_proveedorAutenticado()

            ' This joiner is recomputed from a filter that may already hold client conditions, so
            ' provider conditions are added with " and ".
            If (m_str_filtro <> "") Then str_unionFiltros = " and "

            If (m_str_tabla = "doc_documento_ot") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "(equ_equipo_id_tercero=" + numprov.ToString + _
                    " or doc_documento_ot_id_tercero_proveedor=" + numprov.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_cotizacion") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "(equ_equipo_id_tercero=" + numprov.ToString + _
                    " or doc_documento_cotizacion_id_tercero_proveedor=" + numprov.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_entrada") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "doc_documento_entrada_id_tercero_proveedor=" + numprov.ToString
            End If

            If (m_str_tabla = "doc_documento_ordencompra") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "doc_documento_ordencompra_id_tercero_proveedor=" + numprov.ToString
            End If

            If (m_str_tabla = "doc_documento_requisicion") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "doc_documento_requisicion_id_tercero_proveedor=" + numprov.ToString
            End If

            If (m_str_tabla = "doc_documento_salida") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "doc_documento_salida_id_tercero_proveedor=" + numprov.ToString
            End If

            If (m_str_tabla = "doc_documento_solicitud") Then
                ' For requests, the equipment match uses the service third party column instead of
                ' equ_equipo_id_tercero.
                m_str_filtro = m_str_filtro + str_unionFiltros + "(equ_equipo_id_tercero_servicio=" + numprov.ToString + _
                    " or doc_documento_solicitud_id_tercero_proveedor=" + numprov.ToString + ")"
            End If

            If (m_str_tabla = "doc_documento_traslado") Then
                m_str_filtro = m_str_filtro + str_unionFiltros + "doc_documento_traslado_id_tercero_proveedor=" + numprov.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds filter, field or order text from the query string out of names, which it brackets, the words
    ''' below, quoted literals, numbers, operators and balanced parentheses, none right after a name; anything else,
    ''' such as ";", a comment or a function call, throws. So the text stays one expression, and what is
    ''' appended after it in parentheses holds.
    ''' </summary>
    Private Shared Function f_str_sqlSeguro(ByVal p_str_sql As String) As String
        ' int_posicion counts the characters consumed so far, int_nivel holds the parenthesis
        ' depth, and bol_nombre records whether the last non-space token was a name.
        Dim str_resultado As String = ""
        Dim int_posicion As Integer = 0
        Dim int_nivel As Integer = 0
        Dim bol_nombre As Boolean = False
        ' The alternatives are tried in order: whitespace, quoted literals (with '' inside them),
        ' numbers, bracketed names (which may contain dots), words, two-character operators, then
        ' single characters. Two-character operators come first so "<=" is not split into "<" and
        ' "=".
        For Each mtc As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(p_str_sql, "\s+|'(?:[^']|'')*'|\d+(?:\.\d+)?|\[[\w.]+\]|\w+|<>|!=|<=|>=|[=<>(),*-]")
            ' A match that starts past int_posicion means some character fitted no pattern, such
            ' as ";" or a bare dot in "t.col". Stopping here leaves int_posicion short, which
            ' makes the final check throw. Because whitespace does not reset bol_nombre, "f (x)"
            ' stops just as "f(x)" does.
            If mtc.Index <> int_posicion OrElse (mtc.Value = "(" AndAlso bol_nombre) Then Exit For
            int_posicion += mtc.Length
            ' Whitespace still advances the position but emits nothing. Output tokens are joined
            ' by single spaces instead.
            If mtc.Value.Trim() = "" Then Continue For
            Dim str_token As String = mtc.Value
            If str_token = "(" Then int_nivel += 1
            If str_token = ")" Then int_nivel -= 1
            ' A ")" with no open "(" makes the depth negative and stops the loop, so the final
            ' check throws.
            If int_nivel < 0 Then Exit For
            ' A token starting with a digit or an operator is not a name. For example, "12.5"
            ' matches the number pattern and passes through unchanged.
            bol_nombre = Char.IsLetter(str_token(0)) OrElse str_token(0) = "_" OrElse str_token(0) = "["
            ' Listed keywords pass through unbracketed and clear bol_nombre. This lets "in (1,2)"
            ' keep its parenthesis, whereas "nombre(1)" stops.
            If bol_nombre AndAlso {"and", "or", "not", "like", "is", "null", "in", "between", "asc", "desc"}.Contains(str_token.ToLower()) Then
                bol_nombre = False
            ElseIf bol_nombre AndAlso str_token(0) <> "[" Then
                ' Plain words are bracketed, so "nombre" becomes "[nombre]". Already-bracketed
                ' names are left as written.
                str_token = "[" + str_token + "]"
            End If
            str_resultado = str_resultado + " " + str_token
        Next
        ' Throws unless all input was consumed and the parentheses balance. Empty input produces
        ' no matches and a position of 0 equal to its length, so it returns "".
        If (int_posicion <> p_str_sql.Length OrElse int_nivel <> 0) Then Throw New ArgumentException(p_str_sql)
        Return str_resultado.Trim()
    End Function

End Class
