-- SQLite schema of the application. Every record has id, empresa (its company), active and the audit columns;
-- booleans are 0/1. Each data class reads the view v_<class>, where a joined table's column is named
-- <joined table>_<its column>.
CREATE TABLE seg_usuario (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  usuario TEXT NOT NULL DEFAULT '', nombre TEXT NOT NULL DEFAULT '', id_rol INTEGER NOT NULL DEFAULT 0, id_tercero INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0, habilitado INTEGER NOT NULL DEFAULT 1);
CREATE TABLE seg_rol (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  rol TEXT NOT NULL DEFAULT '', esCliente INTEGER NOT NULL DEFAULT 0, esProveedor INTEGER NOT NULL DEFAULT 0);
CREATE TABLE seg_sesion (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_usuario INTEGER NOT NULL);
-- The audited tables: campoPrincipal names the row in the audit; multiempresa limits their rows to the session's company.
CREATE TABLE tablas (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  tabla TEXT NOT NULL, campoPrincipal TEXT NOT NULL, multiempresa INTEGER NOT NULL DEFAULT 0);

CREATE TABLE doc_tipoDocumento (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  tipoDocumento TEXT NOT NULL);
CREATE TABLE doc_subtipoDocumento (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_tipoDocumento INTEGER NOT NULL, subtipoDocumento TEXT NOT NULL DEFAULT '', entregasNegativas INTEGER NOT NULL DEFAULT 0);
CREATE TABLE doc_estadoTipoDocumento (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_tipoDocumento INTEGER NOT NULL, codigo TEXT NOT NULL, estadoTipoDocumento TEXT NOT NULL DEFAULT '');
CREATE TABLE doc_flujoDocumento (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_estadoTipoDocumento_origen INTEGER NOT NULL DEFAULT 0, id_subtipoDocumento_origen INTEGER NOT NULL, id_subtipoDocumento_destino INTEGER NOT NULL);
CREATE TABLE doc_documento (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  documento TEXT NOT NULL DEFAULT '', id_tipoDocumento INTEGER NOT NULL, id_subtipoDocumento INTEGER NOT NULL DEFAULT 0, id_estadoTipoDocumento INTEGER NOT NULL DEFAULT 0,
  id_bodega INTEGER NOT NULL DEFAULT 0, id_documento_origen INTEGER NOT NULL DEFAULT 0, id_usuario_recibe INTEGER NOT NULL DEFAULT 0, id_usuario_enUso INTEGER NOT NULL DEFAULT 0,
  id_tercero_cliente INTEGER NOT NULL DEFAULT 0, id_tercero_proveedor INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0, observaciones TEXT NOT NULL DEFAULT '');
CREATE TABLE doc_itemdocumento (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_documento INTEGER NOT NULL DEFAULT 0, id_catalogo INTEGER NOT NULL DEFAULT 0, id_bodega INTEGER NOT NULL DEFAULT 0, itemDocumento TEXT NOT NULL DEFAULT '',
  cantidadPlaneado NUMERIC NOT NULL DEFAULT 0, cantidadEjecutado NUMERIC NOT NULL DEFAULT 0, codigoInventario TEXT NOT NULL DEFAULT '', Enviar TEXT NOT NULL DEFAULT 'False');

CREATE TABLE gen_bodega (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  bodega TEXT NOT NULL DEFAULT '', usaLocalizacion INTEGER NOT NULL DEFAULT 0);
CREATE TABLE gen_bodega_usuario (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_bodega INTEGER NOT NULL, id_usuario INTEGER NOT NULL, sugerir INTEGER NOT NULL DEFAULT 0);
CREATE TABLE gen_familia (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  familia TEXT NOT NULL DEFAULT '', familia_codigo TEXT NOT NULL DEFAULT '');
CREATE TABLE cat_tipoCatalogo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  tipoCatalogo TEXT NOT NULL DEFAULT '', afectaInventario INTEGER NOT NULL DEFAULT 0);
CREATE TABLE cat_subtipoCatalogo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  subtipoCatalogo TEXT NOT NULL DEFAULT '', id_tipoCatalogo INTEGER NOT NULL);
CREATE TABLE cat_marca (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  marca TEXT NOT NULL DEFAULT '');
CREATE TABLE cat_catalogo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  catalogo TEXT NOT NULL DEFAULT '', codigoInventario TEXT NOT NULL DEFAULT '', id_subtipoCatalogo INTEGER NOT NULL DEFAULT 0, esEquipo INTEGER NOT NULL DEFAULT 0, id_marca INTEGER NOT NULL DEFAULT 0, id_familia INTEGER NOT NULL DEFAULT 0);
CREATE TABLE cat_catalogo_bodega (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_catalogo INTEGER NOT NULL, id_bodega INTEGER NOT NULL, existencia NUMERIC NOT NULL DEFAULT 0, localizacion TEXT NOT NULL DEFAULT '');

CREATE TABLE cat_tipoAtributo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  tipoAtributo TEXT NOT NULL);
CREATE TABLE cat_seccionAtributo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  seccionAtributo TEXT NOT NULL DEFAULT '');
CREATE TABLE cat_atributo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  atributo TEXT NOT NULL DEFAULT '', id_tipoAtributo INTEGER NOT NULL, id_seccionAtributo INTEGER NOT NULL DEFAULT 0, resaltado INTEGER NOT NULL DEFAULT 1, esVariable INTEGER NOT NULL DEFAULT 0);
CREATE TABLE cat_catalogo_equipo_atributo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_catalogo INTEGER NOT NULL, id_atributo INTEGER NOT NULL);
CREATE TABLE equ_opcionAtributo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_atributo INTEGER NOT NULL, opcionAtributo TEXT NOT NULL DEFAULT '');
CREATE TABLE equ_equipo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  equipo TEXT NOT NULL DEFAULT '', id_catalogo INTEGER NOT NULL DEFAULT 0);
CREATE TABLE equ_equipoAtributo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_equipo INTEGER NOT NULL, id_atributo INTEGER NOT NULL, equipoAtributo TEXT NOT NULL DEFAULT '', id_opcionAtributo INTEGER NOT NULL DEFAULT 0);
CREATE TABLE equ_campana (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  campana TEXT NOT NULL DEFAULT '');
CREATE TABLE equ_campana_equipo (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_campana INTEGER NOT NULL, id_equipo INTEGER NOT NULL, atendido INTEGER NOT NULL DEFAULT 0);

CREATE VIEW v_seg_usuario AS SELECT * FROM seg_usuario;
CREATE VIEW v_tablas AS SELECT * FROM tablas;
CREATE VIEW v_doc_subtipoDocumento AS SELECT * FROM doc_subtipoDocumento;
CREATE VIEW v_doc_flujoDocumento AS SELECT f.*, s.id_tipoDocumento AS doc_subtipoDocumento_destino_id_tipoDocumento
  FROM doc_flujoDocumento f LEFT JOIN doc_subtipoDocumento s ON s.id = f.id_subtipoDocumento_destino;
CREATE VIEW v_doc_documento AS SELECT * FROM doc_documento;
CREATE VIEW v_doc_documento_requisicion AS SELECT *, id_tercero_cliente AS doc_documento_requisicion_id_tercero_cliente,
  id_tercero_proveedor AS doc_documento_requisicion_id_tercero_proveedor FROM doc_documento WHERE id_tipoDocumento = 1;
CREATE VIEW v_doc_documento_salida AS SELECT *, id_tercero_cliente AS doc_documento_salida_id_tercero_cliente,
  id_tercero_proveedor AS doc_documento_salida_id_tercero_proveedor FROM doc_documento WHERE id_tipoDocumento = 2;
CREATE VIEW v_doc_itemDocumento AS SELECT i.*, c.codigoInventario AS cat_catalogo_codigoInventario, c.id_subtipoCatalogo AS cat_catalogo_id_subtipoCatalogo,
  b.usaLocalizacion AS gen_bodega_usaLocalizacion FROM doc_itemdocumento i LEFT JOIN cat_catalogo c ON c.id = i.id_catalogo LEFT JOIN gen_bodega b ON b.id = i.id_bodega;
CREATE VIEW v_gen_bodega AS SELECT * FROM gen_bodega;
CREATE VIEW v_gen_bodega_usuario AS SELECT * FROM gen_bodega_usuario;
CREATE VIEW v_gen_familia AS SELECT * FROM gen_familia;
CREATE VIEW v_cat_marca AS SELECT * FROM cat_marca;
CREATE VIEW v_cat_catalogo_equipo AS SELECT * FROM cat_catalogo WHERE esEquipo = 1;
CREATE VIEW v_cat_catalogo_bodega AS SELECT * FROM cat_catalogo_bodega;
CREATE VIEW v_cat_seccionAtributo AS SELECT * FROM cat_seccionAtributo;
CREATE VIEW v_cat_atributo AS SELECT * FROM cat_atributo;
CREATE VIEW v_cat_catalogo_equipo_atributo AS SELECT ca.*, ca.id_catalogo AS [id_catalogo.equipo], a.atributo AS cat_atributo_atributo,
  a.id_tipoAtributo AS cat_atributo_id_tipoAtributo, a.id_seccionAtributo AS cat_atributo_id_seccionAtributo, a.resaltado AS cat_atributo_resaltado,
  a.esVariable AS cat_atributo_esVariable FROM cat_catalogo_equipo_atributo ca JOIN cat_atributo a ON a.id = ca.id_atributo;
CREATE VIEW v_equ_opcionAtributo AS SELECT * FROM equ_opcionAtributo;
CREATE VIEW v_equ_equipoAtributo AS SELECT * FROM equ_equipoAtributo;

-- Reference rows whose ids the code names.
INSERT INTO doc_tipoDocumento (id, tipoDocumento) VALUES (1, 'Requisición'), (2, 'Salida');
INSERT INTO doc_estadoTipoDocumento (id, id_tipoDocumento, codigo, estadoTipoDocumento) VALUES (1, 1, 'ABI', 'Abierta'), (2, 1, 'CER', 'Cerrada'), (3, 2, 'ABI', 'Abierta');
INSERT INTO cat_tipoAtributo (id, tipoAtributo) VALUES (1, 'Archivo'), (2, 'Fecha'), (3, 'Opción'), (4, 'Criticidad'), (5, 'Opción múltiple'), (6, 'Entero'), (7, 'Numérico'), (8, 'Decimal');
INSERT INTO tablas (tabla, campoPrincipal, multiempresa) VALUES ('doc_documento_requisicion', 'documento', 1), ('doc_documento_salida', 'documento', 1);
INSERT INTO seg_rol (id, rol, esCliente, esProveedor) VALUES (1, 'Administrador', 0, 0), (2, 'Usuario', 0, 0), (3, 'Cliente', 1, 0), (4, 'Proveedor', 0, 1);
INSERT INTO seg_usuario (id, empresa, usuario, nombre, id_rol) VALUES (1, '1', 'admin', 'Administrador', 1);
