-- SQLite schema of the application. Every record has id, empresa, active and the audit columns;
-- each data class reads the view v_<class>, where a joined table's column is <joined table>_<its column>.
CREATE TABLE doc_itemdocumento (id INTEGER PRIMARY KEY, empresa TEXT NOT NULL DEFAULT '', active INTEGER NOT NULL DEFAULT 1, id_usuario_creo INTEGER, id_usuario_modifico INTEGER, fechaCreacion DATETIME DEFAULT CURRENT_TIMESTAMP, fechaModificacion DATETIME,
  id_documento INTEGER, id_catalogo INTEGER, id_bodega INTEGER, itemDocumento TEXT NOT NULL DEFAULT '', cantidadPlaneado NUMERIC NOT NULL DEFAULT 0, cantidadEjecutado NUMERIC NOT NULL DEFAULT 0,
  codigoInventario TEXT NOT NULL DEFAULT '', Enviar TEXT NOT NULL DEFAULT 'False');
