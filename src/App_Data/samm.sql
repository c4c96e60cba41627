-- Schema of the application's database (SQLite, read through Mono.Data.Sqlite) and the settings
-- rows the code reads. Every table: id integer primary key, eid (company) and active (bit, 1).
-- Flags are declared bit so that they come back as Boolean; numbers with decimals double (Mono.Data.Sqlite
-- reads a column declared real as Single and loses digits). Every table that has a list function
-- in capadatos has a view_<table>, with the joined columns the callers name.
-- Load: sqlite3 samm.db < samm.sql, then the demo rows (tests/datos.sql).

-- Documents ---------------------------------------------------------------------------------
create table doc_tipoDocumento (id integer primary key, eid integer default 1, active bit default 1,
  tipoDocumento varchar(100), tipoDocumento_codigo varchar(50), esSalida bit default 0);
create table doc_subtipoDocumento (id integer primary key, eid integer default 1, active bit default 1,
  subtipoDocumento varchar(100), subtipoDocumento_codigo varchar(50), id_tipoDocumento integer default 0);
create table doc_estadoTipoDocumento (id integer primary key, eid integer default 1, active bit default 1,
  estadoTipoDocumento varchar(100), estadoTipoDocumento_codigo varchar(10), id_tipoDocumento integer default 0,
  color varchar(20) default '#FFFFFF', orden integer default 0, descripcion varchar(250) default '',
  afectaInventario bit default 0, observacionesObligatorio bit default 0, motivoObligatorio bit default 0);
-- Transitions: from id_estadotipodocumento to id_estadotipodocumento_destino, for a subtype and a role (0 = every role).
create table doc_estadotipodocumento_subtipodocumento (id integer primary key, eid integer default 1, active bit default 1,
  id_subtipoDocumento integer default 0, id_estadotipodocumento integer default 0,
  id_estadotipodocumento_destino integer default 0, id_rol integer default 0);
create table doc_motivoestado (id integer primary key, eid integer default 1, active bit default 1,
  motivoEstado varchar(100), id_estadoTipoDocumento integer default 0);
create table doc_documento (id integer primary key, eid integer default 1, active bit default 1,
  documento varchar(250) default '', prefijo varchar(20) default '', documento_numero integer default 0,
  id_tipodocumento integer default 0, id_subtipoDocumento integer default 0, id_estadoTipoDocumento integer default 0,
  id_documento integer default 0, id_usuario_enUso integer default 0, id_moneda integer default 1, trm double default 1,
  id_tercero_cliente integer default 0, id_tercero_proveedor integer default 0, id_motivoestado integer default 0,
  fechaSugerida_fh datetime);
-- State history of each document.
create table doc_documento_estadoTipoDocumento (id integer primary key, eid integer default 1, active bit default 1,
  id_documento integer default 0, id_estadoTipoDocumento integer default 0, id_usuario integer default 0,
  fecha datetime, id_motivoestado integer default 0, notas varchar(500) default '');
-- Per-type extensions: id = the document's id.
create table doc_documento_ot (id integer primary key, eid integer default 1, active bit default 1,
  id_equipo integer default 0, id_sucursal integer default 0, id_usuario_coordinador integer default 0);
create table doc_documento_cotizacion (id integer primary key, eid integer default 1, active bit default 1,
  id_equipo integer default 0, id_sucursal integer default 0, id_usuario_asesor integer default 0);
create table doc_documento_solicitud (id integer primary key, eid integer default 1, active bit default 1,
  id_equipo integer default 0, id_sucursal integer default 0);
create table doc_documento_requisicion (id integer primary key, eid integer default 1, active bit default 1,
  id_sucursal integer default 0);
create table doc_documento_entrada (id integer primary key, eid integer default 1, active bit default 1,
  id_sucursal integer default 0, id_usuario_recibe integer default 0, id_tercero_transportador integer default 0);
create table doc_documento_salida (id integer primary key, eid integer default 1, active bit default 1,
  id_sucursal integer default 0, id_usuario_recibe integer default 0, id_tercero_transportador integer default 0);
create table doc_itemDocumento (id integer primary key, eid integer default 1, active bit default 1,
  id_documento integer default 0, itemdocumento integer default 0, id_catalogo integer default 0,
  id_bodega integer default 0, detalle varchar(100) default '', cantidadPlaneado double default 0);
create table doc_documento_contacto (id integer primary key, eid integer default 1, active bit default 1,
  id_documento integer default 0, id_contacto integer default 0);

-- Catalogue, warehouses, equipment -----------------------------------------------------------
create table gen_bodega (id integer primary key, eid integer default 1, active bit default 1, bodega varchar(100));
create table gen_bodega_usuario (id integer primary key, eid integer default 1, active bit default 1,
  id_bodega integer default 0, id_usuario integer default 0, sugerir bit default 0);
create table cat_tipoCatalogo (id integer primary key, eid integer default 1, active bit default 1,
  tipoCatalogo varchar(100), afectaInventario bit default 0);
create table cat_subtipoCatalogo (id integer primary key, eid integer default 1, active bit default 1,
  subtipoCatalogo varchar(100), id_tipoCatalogo integer default 0);
create table cat_catalogo (id integer primary key, eid integer default 1, active bit default 1,
  catalogo varchar(250), id_subtipoCatalogo integer default 0, id_tipoCatalogo integer default 0);
create table cat_catalogo_equipo (id integer primary key, eid integer default 1, active bit default 1,
  id_familia integer default 0);
create table equ_equipo (id integer primary key, eid integer default 1, active bit default 1,
  equipo varchar(250), id_catalogo_equipo integer default 0);
-- Stock of a catalogue item in a warehouse.
create table cat_catalogo_bodega (id integer primary key, eid integer default 1, active bit default 1,
  id_catalogo integer default 0, id_bodega integer default 0, existencia double default 0, disponible double default 0,
  reservado double default 0, enOrdenes double default 0, localizacion varchar(100) default '');

-- General --------------------------------------------------------------------------------------
create table gen_moneda (id integer primary key, eid integer default 1, active bit default 1,
  moneda varchar(50), cambio double default 1);
create table gen_config (id integer primary key, eid integer default 1, active bit default 1,
  modulo varchar(50), config varchar(100), valor varchar(250) default '');
-- Mail rules: correoAdicional is "table|filter-table|filter", the filters with [column] placeholders.
create table gen_envioCorreo (id integer primary key, eid integer default 1, active bit default 1,
  envioCorreo_codigo varchar(20), estrategia integer default 0, id_estadotipodocumento integer default 0,
  id_subTipoDocumento integer default 0, id_reporte integer default 0, adjuntarArchivo integer default 0,
  correoAdicional varchar(500) default '', tabla varchar(100) default '');
create table gen_archivo (id integer primary key, eid integer default 1, active bit default 1,
  archivo varchar(250), archivo_codigo varchar(50) default '', tabla varchar(100), idObjeto integer default 0,
  descripcion varchar(250) default '', archivoBinario blob, esPrincipal bit default 0, link varchar(500) default '');

-- Print formats ------------------------------------------------------------------------------
create table rep_reporte (id integer primary key, eid integer default 1, active bit default 1,
  reporte varchar(100), reporte_codigo varchar(50));
create table rep_categoria (id integer primary key, eid integer default 1, active bit default 1, categoria varchar(100));
create table rep_reporte_categoria (id integer primary key, eid integer default 1, active bit default 1,
  id_reporte integer default 0, id_categoria integer default 0, reporte_categoria varchar(50));

-- Security ------------------------------------------------------------------------------------
create table seg_perfil (id integer primary key, eid integer default 1, active bit default 1,
  perfil varchar(100), paraCliente bit default 0);
create table seg_usuario (id integer primary key, eid integer default 1, active bit default 1,
  nombre varchar(100), email varchar(100), id_rol integer default 0, id_perfil integer default 0);
-- Role permissions: pagina/accion, e.g. pop_archivos/adjuntarArchivo.
create table seg_permiso (id integer primary key, eid integer default 1, active bit default 1,
  id_rol integer default 0, pagina varchar(100), accion varchar(100));

-- Third parties ------------------------------------------------------------------------------
create table ter_tercero (id integer primary key, eid integer default 1, active bit default 1,
  tercero varchar(250), email varchar(100));
create table ter_sucursal (id integer primary key, eid integer default 1, active bit default 1,
  sucursal varchar(250), email varchar(100), id_tercero integer default 0);
create table ter_contacto (id integer primary key, eid integer default 1, active bit default 1,
  contacto varchar(250), email varchar(100), id_tercero integer default 0, accesoActivo bit default 0,
  id_usuario integer default 0);
create table ter_contacto_sucursal (id integer primary key, eid integer default 1, active bit default 1,
  id_contacto integer default 0, id_sucursal integer default 0);

-- Work orders, contracts, rentals -------------------------------------------------------------
create table ort_programacion (id integer primary key, eid integer default 1, active bit default 1,
  [id_documento.ot] integer default 0, id_usuario integer default 0);
create table cnt_visitaFija (id integer primary key, eid integer default 1, active bit default 1,
  [id_documento.ot] integer default 0);
-- Links a document to a rental.
create table equ_trazabilidad (id integer primary key, eid integer default 1, active bit default 1,
  id_documento integer default 0, [id_documento.alquiler] integer default 0, id_equipo integer default 0);
-- Rental details: RES reserved, ENT delivered, DEV returned; liquidacion 0 = not liquidated.
create table equ_detalleAlquiler (id integer primary key, eid integer default 1, active bit default 1,
  [id_documento.alquiler] integer default 0, id_catalogo integer default 0, id_equipo integer default 0,
  detallealquiler_codigo varchar(10), [id_documento.liquidacion] integer default 0,
  [id_documento.devolucion] integer default 0, fecha_devolucion datetime);

-- Views ----------------------------------------------------------------------------------------
create view view_doc_documento as select * from doc_documento;
create view view_doc_tipoDocumento as select * from doc_tipoDocumento;
create view view_doc_estadoTipoDocumento as select * from doc_estadoTipoDocumento;
create view view_doc_motivoestado as select * from doc_motivoestado;
create view view_doc_itemDocumento as
  select i.*, b.bodega as gen_bodega_bodega from doc_itemDocumento i left join gen_bodega b on b.id = i.id_bodega;
create view view_doc_documento_ot as
  select o.*, d.prefijo || '-' || d.documento_numero as doc_documento_ot_documento_codigo, t.email as email
  from doc_documento_ot o left join doc_documento d on d.id = o.id left join ter_tercero t on t.id = d.id_tercero_cliente;
create view view_doc_documento_cotizacion as
  select o.*, d.prefijo || '-' || d.documento_numero as doc_documento_cotizacion_documento_codigo, t.email as email
  from doc_documento_cotizacion o left join doc_documento d on d.id = o.id left join ter_tercero t on t.id = d.id_tercero_cliente;
create view view_doc_documento_solicitud as
  select o.*, d.prefijo || '-' || d.documento_numero as doc_documento_solicitud_documento_codigo, t.email as email
  from doc_documento_solicitud o left join doc_documento d on d.id = o.id left join ter_tercero t on t.id = d.id_tercero_cliente;
create view view_doc_documento_contacto as select * from doc_documento_contacto;
create view view_gen_envioCorreo as select * from gen_envioCorreo;
create view view_gen_archivo as select * from gen_archivo;
create view view_gen_bodega_usuario as select * from gen_bodega_usuario;
create view view_gen_config as select * from gen_config;
create view view_cat_subtipoCatalogo as
  select s.*, t.afectaInventario as cat_tipocatalogo_afectaInventario
  from cat_subtipoCatalogo s left join cat_tipoCatalogo t on t.id = s.id_tipoCatalogo;
create view view_cat_catalogo_bodega as
  select cb.*, b.bodega as gen_bodega_bodega, c.id_subtipoCatalogo as cat_catalogo_id_subtipocatalogo
  from cat_catalogo_bodega cb left join gen_bodega b on b.id = cb.id_bodega left join cat_catalogo c on c.id = cb.id_catalogo;
create view view_rep_reporte_categoria as
  select rc.*, c.id as rep_categoria_id_categoria, r.reporte as rep_reporte_reporte, r.reporte_codigo as rep_reporte_reporte_codigo
  from rep_reporte_categoria rc left join rep_categoria c on c.id = rc.id_categoria left join rep_reporte r on r.id = rc.id_reporte;
create view view_seg_usuario as select * from seg_usuario;
create view view_ter_tercero as select * from ter_tercero;
create view view_ter_sucursal as select * from ter_sucursal;
create view view_ter_contacto as
  select c.*, u.id_perfil as seg_usuario_id_perfil from ter_contacto c left join seg_usuario u on u.id = c.id_usuario;
create view view_ter_contacto_sucursal as select * from ter_contacto_sucursal;
create view view_ort_programacion as select * from ort_programacion;
create view view_cnt_visitaFija as select * from cnt_visitaFija;
create view view_equ_trazabilidad as select * from equ_trazabilidad;
create view view_equ_detalleAlquiler as select * from equ_detalleAlquiler;

-- Settings (company 1) ------------------------------------------------------------------------
-- tipoFuncionamiento "0": attachments live in folders under archivos/ (else gen_archivo rows).
-- MostrarArchivosDocumento "0": print formats are copied into the document's folder (else stored as gen_archivo rows).
-- boolean_enviarItemsCotizacion_cambiarEstado: offer the files of a quotation's items.
insert into gen_config (eid, modulo, config, valor) values
  (1, 'documentos', 'devolverElementosOT', '0'),
  (1, 'general', 'tipoFuncionamiento', '0'),
  (1, 'general', 'MostrarArchivosDocumento', '0'),
  (1, 'documentos', 'boolean_enviarItemsCotizacion_cambiarEstado', 'True');
