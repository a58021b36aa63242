CREATE TABLE seg_perfil (id INTEGER PRIMARY KEY, perfil);
CREATE TABLE seg_usuario (id INTEGER PRIMARY KEY, usuario, contrasena, activo INTEGER, id_perfil INTEGER);
CREATE TABLE seg_sesion (id TEXT PRIMARY KEY, id_usuario INTEGER, fecha TEXT);
CREATE TABLE gui_funcionalidad (id INTEGER PRIMARY KEY, id_tipoFuncionalidad INTEGER, nombreControl);
CREATE TABLE seg_perfil_funcionalidad (id INTEGER PRIMARY KEY, id_perfil INTEGER, id_funcionalidad INTEGER, perfil_funcionalidad, active INTEGER);
CREATE VIEW v_seg_perfil_funcionalidad AS SELECT pf.*, f.id_tipoFuncionalidad gui_funcionalidad_id_tipoFuncionalidad,
  f.nombreControl gui_funcionalidad_nombreControl, p.perfil seg_perfil_perfil FROM seg_perfil_funcionalidad pf JOIN gui_funcionalidad f ON f.id = id_funcionalidad JOIN seg_perfil p ON p.id = id_perfil;
CREATE TABLE servicio (id INTEGER PRIMARY KEY, id_tecnico INTEGER, descripcion, cerrado INTEGER);
CREATE TABLE actividad (id INTEGER PRIMARY KEY, id_servicio INTEGER, nombre, reportada INTEGER);
CREATE TABLE lista_chequeo (id INTEGER PRIMARY KEY, id_servicio INTEGER, item);
CREATE TABLE definicion (id INTEGER PRIMARY KEY, nombre);
CREATE TABLE texto_defecto (id INTEGER PRIMARY KEY, texto);
CREATE TABLE sucursal (id INTEGER PRIMARY KEY, nombre);
CREATE TABLE modelo_equipo (id INTEGER PRIMARY KEY, nombre);
CREATE TABLE plantilla (id INTEGER PRIMARY KEY, nombre, id_modelo INTEGER, id_sucursal INTEGER);
CREATE TABLE atributo (id INTEGER PRIMARY KEY, nombre);
CREATE TABLE opcion_atributo (id INTEGER PRIMARY KEY, id_atributo INTEGER, opcion);
CREATE TABLE plantilla_opcion (id_plantilla INTEGER, id_opcion INTEGER, PRIMARY KEY (id_plantilla, id_opcion));
