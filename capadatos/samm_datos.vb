Imports System.Data.Common

''' <summary>Document types; the ids are those of the schema's doc_tipoDocumento rows.</summary>
Public Enum eTipoDocumento
    Requisicion = 1
    ''' <summary>
    ''' Documento.f_str_entregarRQ writes CInt(Salida), 2, as the id_tipoDocumento of the outgoing
    ''' document it inserts, so these values must keep matching the rows' ids.
    ''' </summary>
    Salida = 2
End Enum

Namespace samm_datos

    ' One class per table. New(id, id_usuario) loads a row; f_dtt<table><plural>(filter, order, fields, empresa)
    ' returns rows of the table's view (registroBase.f_dtt_vista).

    Public Class seg_usuario
        Inherits registroBase
        ''' <summary>
        ''' registroBase maps each a_ field to the column named by the text after its six-character
        ''' prefix, so these read nombre, empresa, id_rol and id_tercero from v_seg_usuario; the
        ''' start page copies the last three into the session.
        ''' </summary>
        Public a_str_nombre, a_str_empresa As String
        Public a_int_id_rol, a_int_id_tercero As Integer
        ''' <summary>
        ''' The start page passes the same id as both arguments; the second is kept only for
        ''' f_strActualizar, which records it as id_usuario_modifico.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            MyBase.New(p_int_id, p_int_id_usuario)
        End Sub
    End Class

    Public Class tablas
        ''' <summary>The audited tables (column tabla); True or False keeps only the multi-company ones or the others.</summary>
        Public Shared Function f_dtt_tablas(ByVal p_tri_multiempresa As TriState) As DataTable
            ' UseDefault adds no filter, True gives multiempresa=1 and False multiempresa=0; the
            ' rows come from v_tablas ordered by tabla, and the empty empresa keeps them from
            ' being limited to a company.
            Dim str_filtro As String = If(p_tri_multiempresa = TriState.UseDefault, "", "multiempresa=" & If(p_tri_multiempresa = TriState.True, 1, 0))
            Return registroBase.f_dtt_vista("tablas", str_filtro, "tabla", "", "")
        End Function
    End Class

    Public Class doc_documento
        Inherits registroBase
        ''' <summary>
        ''' This is the only field besides the inherited a_int_id, so f_strActualizar on this class
        ''' sets just id_usuario_enUso and the two modification columns.
        ''' </summary>
        Public a_int_id_usuario_enUso As Integer
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            MyBase.New(p_int_id, p_int_id_usuario)
        End Sub
    End Class

    Public Class doc_documento_requisicion
        Inherits registroBase
        ''' <summary>
        ''' a_int_id_tipodocumento reads column id_tipodocumento; DataRow lookup by name ignores
        ''' case, so a column spelled id_tipoDocumento matches too.
        ''' </summary>
        Public a_int_id_tipodocumento, a_int_id_subtipoDocumento, a_int_id_estadoTipoDocumento As Integer
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            MyBase.New(p_int_id, p_int_id_usuario)
        End Sub
        ''' <summary>
        ''' Named with Miscelanea.f_str_plural: requisicion ends in n, so it takes es. Inheriting
        ''' registroBase lets it call f_dtt_vista unqualified.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_requisiciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_vista("doc_documento_requisicion", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class doc_documento_salida
        ''' <summary>
        ''' doc_documento_salida does not inherit registroBase, so it qualifies the call and offers
        ''' no loading or saving of a single row; salida ends in a vowel, hence salidas.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_salidas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return registroBase.f_dtt_vista("doc_documento_salida", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class cat_atributo
        Inherits registroBase
        Public a_str_atributo As String
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            MyBase.New(p_int_id, p_int_id_usuario)
        End Sub
    End Class

End Namespace

Namespace samm_datos

    Public Class cat_tipoAtributo
        ''' <summary>Attribute types; the values are the ids of the schema's cat_tipoAtributo rows.</summary>
        Public Enum enumTipoAtributo
            Archivo = 1
            Fecha = 2
            Opcion = 3
            criticidad = 4
            OpcionMultiple = 5
            Entero = 6
            Numerico = 7
            ''' <summary>
            ''' The brackets let the member take the Decimal keyword as its name; callers still
            ''' write enumTipoAtributo.Decimal.
            ''' </summary>
            [Decimal] = 8
        End Enum
    End Class

    Public Class cat_catalogo_equipo_atributo
        Public Shared Function f_dttcat_catalogo_equipo_atributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return registroBase.f_dtt_vista("cat_catalogo_equipo_atributo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class equ_opcionAtributo
        Public Shared Function f_dttequ_opcionAtributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            ' opcionAtributo ends in o, so the plural adds only s.
            Return registroBase.f_dtt_vista("equ_opcionAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class equ_equipoAtributo
        Public Shared Function f_dttequ_equipoAtributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return registroBase.f_dtt_vista("equ_equipoAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class gen_familia
        Inherits registroBase
        ''' <summary>
        ''' Only the six-character prefix is cut, so the column read is familia_codigo, with its
        ''' underscore kept.
        ''' </summary>
        Public a_str_familia_codigo As String
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            MyBase.New(p_int_id, p_int_id_usuario)
        End Sub
    End Class

    Public Class cat_marca
        Inherits registroBase
        Public a_str_marca As String
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            MyBase.New(p_int_id, p_int_id_usuario)
        End Sub
    End Class

    Public Class gen_bodega
        Inherits registroBase
        ''' <summary>
        ''' Convert.ChangeType turns the column's value, such as an integer 1 or 0, into True or
        ''' False; a null leaves False.
        ''' </summary>
        Public a_bol_usaLocalizacion As Boolean
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            MyBase.New(p_int_id, p_int_id_usuario)
        End Sub
    End Class

    Public Class gen_bodega_usuario
        Public Shared Function f_dttgen_bodega_usuarios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return registroBase.f_dtt_vista("gen_bodega_usuario", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class doc_subtipoDocumento
        Inherits registroBase
        Public a_bol_entregasNegativas As Boolean
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            MyBase.New(p_int_id, p_int_id_usuario)
        End Sub
    End Class

    Public Class doc_flujoDocumento
        Public Shared Function f_dttdoc_flujoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return registroBase.f_dtt_vista("doc_flujoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class doc_itemDocumento
        Public Shared Function f_dttdoc_itemDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return registroBase.f_dtt_vista("doc_itemDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class cat_catalogo_bodega
        Public Shared Function f_dttcat_catalogo_bodegas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            ' Reads v_cat_catalogo_bodega, whereas Documento.f_str_entregarRQ lowers existencia
            ' directly in the table cat_catalogo_bodega, for active rows of the warehouse and
            ' catalogue item.
            Return registroBase.f_dtt_vista("cat_catalogo_bodega", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

End Namespace
