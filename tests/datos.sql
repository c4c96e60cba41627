-- Demo rows, loaded after src/App_Data/samm.sql. Company (eid) 1 throughout.
-- Users: 1 Ana (role 1: every permission, attaches files, edits rates, has warehouses), 2 Bruno (role 2: no attach
-- permission, no warehouses), 3 and 4 client-portal users (profile paraCliente) of contacts.
-- States: state id = (type id - 1) * 4 + 1 ABI, 2 APR, 3 CER, 4 CAN (OT: 5..8, entrada: 17..20, salida: 21..24).
--
-- Document id -> purpose (each test gets its own document):
-- Opening the pop-up
--   1  OT (subtype 2, mail rules 41/42): states, recipients, default addresses, print formats, attachment lists
--   2  cotizacion (type 4): reply-to = the advisor (user 2); equipment 1 and item files (table mode: guia-rapida.txt of
--      item 2, attached when 2 goes to CER 15 in the test of doc 21)
--   3  entrada in USD: exchange-rate row with the currency's rate (editable for role 1 only)
--   4  solicitud: APR not offered      5 contrato: APR and CER not offered      6 capacidad: CER not offered
--   7  remision: CER offered to role 1 only (transition with id_rol 1)
--   8  OT with items 2 and 5, parent of 9;  9 entrada subtype 12 of OT 8 lacking item 5: elementosNoIncluidosOT
-- Changing the state
--   10 OT held by user 2 (usuarioEnUso)       11 solicitud: open "11|1" and accept the same state (cambioEstado)
--   12 requisicion -> CAN (12) needs a reason  13 requisicion -> APR (10) needs notes
--   14 entrada -> CER adds 3 to item 2 in warehouse 2 (4 -> 7); its activity item is not stock
--   15 salida -> CER takes 2 of item 3 from warehouse 1 (5 -> 3)
--   16 salida of 5 of item 5, warehouse 1 holds 2: noPermiteSalidasRojo
--   17 salida with an item without warehouse: "@"          18 entrada with an item without warehouse: "#"
--   19 entrada in USD -> CER with a typed rate (role 1 also updates the currency's rate)
--   20 OT (subtype 2) -> CER with mail, print format 1 and attachments, the format copied to the folder
--   21 OT (subtype 2) -> CER in table mode (set MostrarArchivosDocumento and tipoFuncionamiento to '1' first): print
--      format kept as gen_archivo, its stored file plano.txt attached to the mail
--   22 solicitud whose child 23 (OT) is not cancelled: cancel refused (cancelarDocumentoHijos)
--   24 alquiler with reserved equipment 1: cancel refused (cancelarAlqEquiposReservados)
-- Cancelling the parent too: 26 OT, child of solicitud 25 (no other child): cancel 26 with chb_cancelaPadre, 25 is cancelled too
-- Rentals
--   27 OT with a fixed visit: cancel with chk_visita, the visit no longer points at it
--   29 OT (equipment 2) in alquiler 28 (RES of equipment 2): cancel with chk_alquiler, the reservation goes
--   31 cotizacion (type 4) in alquiler 30 that liquidated its two details: CAN frees them
--   33 entrada (credit note) in alquiler 32, item 2: CER returns the ENT detail of item 2 (not that of item 1)
-- Affected documents: 35 entrada, parent requisicion 34 in ABI: CER answers "35,34|35"; Actualizar moves 34 to CER (11)
-- Inventory count: 36, item 6 (stock 8, wh 1), item 7 (stock 12.5, wh 2), activity item 4 (no stock),
--   item 7 without warehouse (stock row of warehouse 0: "No asignada")

insert into seg_perfil (id, perfil, paraCliente) values (1, 'Interno', 0), (2, 'Cliente', 1);
insert into seg_usuario (id, nombre, email, id_rol, id_perfil) values
  (1, 'Ana Admin', 'ana@samm.test', 1, 1), (2, 'Bruno Bodega', 'bruno@samm.test', 2, 1),
  (3, 'Portal Cliente', 'portal@cliente1.test', 3, 2), (4, 'Portal Proveedor', 'portal@proveedor2.test', 3, 2);
insert into seg_permiso (id_rol, pagina, accion) values (1, 'pop_archivos', 'adjuntarArchivo'),
  (1, 'documento', 'adjuntarArchivo'), (1, 'gen_moneda', 'editar'), (2, 'documento', 'ver');
insert into gen_moneda (id, moneda, cambio) values (1, 'COP', 1), (2, 'USD', 4000);

insert into doc_tipoDocumento (id, tipoDocumento, tipoDocumento_codigo, esSalida) values
  (1, 'Solicitud', 'solicitud', 0), (2, 'Orden de trabajo', 'ot', 0), (3, 'Requisicion', 'requisicion', 0),
  (4, 'Cotizacion', 'cotizacion', 0), (5, 'Entrada', 'entrada', 0), (6, 'Salida', 'salida', 1),
  (7, 'Remision', 'remision', 0), (8, 'Contrato', 'contrato', 0), (9, 'Alquiler', 'alquiler', 0),
  (10, 'Capacidad instalada', 'capacidad', 0);
-- Subtype id = type id; 11 is an OT without mail rules, 12 an entrada made from an OT.
insert into doc_subtipoDocumento (id, subtipoDocumento, subtipoDocumento_codigo, id_tipoDocumento)
  select id, tipoDocumento, upper(substr(tipoDocumento_codigo, 1, 3)), id from doc_tipoDocumento;
update doc_subtipoDocumento set subtipoDocumento_codigo = 'OT' where id = 2;
insert into doc_subtipoDocumento (id, subtipoDocumento, subtipoDocumento_codigo, id_tipoDocumento) values
  (11, 'OT interna', 'OTI', 2), (12, 'Entrada de OT', 'EOT', 5);
insert into doc_estadoTipoDocumento (id, id_tipoDocumento, estadoTipoDocumento_codigo, estadoTipoDocumento, color, orden,
  descripcion, afectaInventario)
  select (t.id - 1) * 4 + s.k, t.id, s.c, s.n, s.col, s.k, s.d, (s.c = 'CER' and t.id in (5, 6)) from doc_tipoDocumento t,
  (select 1 k, 'ABI' c, 'Abierto' n, '#CFE2F3' col, 'Documento en elaboracion' d
   union all select 2, 'APR', 'Aprobado', '#FFF2CC', 'Aprobado para ejecutar'
   union all select 3, 'CER', 'Cerrado', '#D9EAD3', 'Terminado'
   union all select 4, 'CAN', 'Cancelado', '#F4CCCC', 'Anulado') s;
update doc_estadoTipoDocumento set motivoObligatorio = 1 where id = 12;
update doc_estadoTipoDocumento set observacionesObligatorio = 1 where id = 10;
-- Transitions: from ABI to APR, CER and CAN of its type, for every subtype and role (remision CER: role 1 only).
insert into doc_estadotipodocumento_subtipodocumento (id_subtipoDocumento, id_estadotipodocumento,
  id_estadotipodocumento_destino, id_rol)
  select s.id, a.id, b.id, 0 from doc_subtipoDocumento s
  join doc_estadoTipoDocumento a on a.id_tipoDocumento = s.id_tipoDocumento and a.estadoTipoDocumento_codigo = 'ABI'
  join doc_estadoTipoDocumento b on b.id_tipoDocumento = s.id_tipoDocumento and b.estadoTipoDocumento_codigo <> 'ABI';
update doc_estadotipodocumento_subtipodocumento set id_rol = 1 where id_subtipoDocumento = 7 and id_estadotipodocumento_destino = 27;
insert into doc_motivoestado (motivoEstado, id_estadoTipoDocumento) values
  ('Duplicada', 12), ('Ya no se necesita', 12), ('Cliente desiste', 8), ('Solicitud errada', 4);

-- Print formats of category 1 for the OT (code OT) and quotation (code COT) subtypes; mail rules.
insert into rep_reporte (id, reporte, reporte_codigo) values (1, 'Orden de trabajo', 'rpt_ot'), (2, 'Informe tecnico', 'rpt_informe');
insert into rep_categoria (id, categoria) values (1, 'Documentos'), (2, 'Otros');
insert into rep_reporte_categoria (id_reporte, id_categoria, reporte_categoria) values
  (1, 1, 'OT'), (2, 1, 'OT'), (2, 1, 'COT'), (1, 2, 'COT');
insert into gen_envioCorreo (envioCorreo_codigo, estrategia, id_estadotipodocumento, id_subTipoDocumento, id_reporte,
  adjuntarArchivo, correoAdicional, tabla) values
  ('42', 2, 6, 2, 0, 0, 'ter_sucursal|id_tercero=[id_tercero_cliente]', 'doc_documento'),
  ('41', 1, 7, 2, 1, 1, 'ter_contacto|id_tercero=[id_tercero_cliente]', 'doc_documento'),
  ('43', 1, 15, 4, 2, 0, '', 'doc_documento'),
  ('51', 1, 7, 2, 2, 1, '', 'doc_documento'); -- not a 4x code: ignored

-- Third parties, branch, contacts (3 has accesoActivo = 1: never a document contact).
insert into ter_tercero (id, tercero, email) values (1, 'Cliente Uno SA', 'cliente1@cliente1.test'),
  (2, 'Proveedor Dos', 'ventas@proveedor2.test'), (3, 'Transportes Tres', 'envios@transportes3.test');
insert into ter_sucursal (id, sucursal, email, id_tercero) values (1, 'Sede Norte', 'norte@cliente1.test', 1);
insert into ter_contacto (id, contacto, email, id_tercero, accesoActivo, id_usuario) values
  (1, 'Carla Cliente', 'carla@cliente1.test', 1, 0, 3), (2, 'Diego Sede', 'diego.o''neil@cliente1.test', 1, 0, 0),
  (3, 'Elena Activa', 'elena@cliente1.test', 1, 1, 0), (4, 'Paula Proveedor', 'paula@proveedor2.test', 2, 0, 4);
insert into ter_contacto_sucursal (id_contacto, id_sucursal) values (2, 1), (3, 1);

-- Catalogue: types 1 equipo, 2 repuesto, 5 producto affect stock; subtype id = type id.
insert into cat_tipoCatalogo (id, tipoCatalogo, afectaInventario) values (1, 'Equipo', 1), (2, 'Repuesto', 1),
  (3, 'Actividad', 0), (4, 'Tempario', 0), (5, 'Producto', 1), (6, 'Otro', 0);
insert into cat_subtipoCatalogo (id, subtipoCatalogo, id_tipoCatalogo) select id, tipoCatalogo, id from cat_tipoCatalogo;
insert into cat_catalogo (id, catalogo, id_subtipoCatalogo, id_tipoCatalogo) values (1, 'Compresor X100', 1, 1),
  (2, 'Filtro de aire', 2, 2), (3, 'Aceite 1L', 5, 5), (4, 'Mantenimiento preventivo', 3, 3), (5, 'Correa', 2, 2),
  (6, 'Lubricante', 5, 5), (7, 'Tornillo', 2, 2);
insert into cat_catalogo_equipo (id, id_familia) values (1, 1);
insert into equ_equipo (id, equipo, id_catalogo_equipo) values (1, 'Compresor serie A1', 1), (2, 'Compresor serie A2', 1);
insert into gen_bodega (id, bodega) values (1, 'Principal'), (2, 'Secundaria');
insert into gen_bodega_usuario (id_bodega, id_usuario, sugerir) values (1, 1, 1), (2, 1, 0);
insert into cat_catalogo_bodega (id_catalogo, id_bodega, existencia, disponible, localizacion) values
  (2, 1, 10, 10, 'A-1'), (2, 2, 4, 4, 'B-1'), (3, 1, 5, 5, 'A-2'), (5, 1, 2, 2, 'A-3'), (5, 2, 1, 1, 'B-2'),
  (6, 1, 8, 8, 'A-4'), (7, 2, 12.5, 12.5, 'B-3'), (7, 0, 0, 0, '');

-- Documents: id, name, type, subtype, state, parent, currency, user holding it.
insert into doc_documento (id, documento, id_tipodocumento, id_subtipoDocumento, id_estadoTipoDocumento, id_documento,
  id_moneda, id_usuario_enUso) values
  (1, 'OT con correo', 2, 2, 5, 0, 1, 0), (2, 'Cotizacion', 4, 4, 13, 0, 1, 0), (3, 'Entrada USD', 5, 5, 17, 0, 2, 0),
  (4, 'Solicitud', 1, 1, 1, 0, 1, 0), (5, 'Contrato', 8, 8, 29, 0, 1, 0), (6, 'Capacidad', 10, 10, 37, 0, 1, 0),
  (7, 'Remision', 7, 7, 25, 0, 1, 0), (8, 'OT con items', 2, 11, 5, 0, 1, 0), (9, 'Entrada de OT', 5, 12, 17, 8, 1, 0),
  (10, 'OT en uso', 2, 11, 5, 0, 1, 2), (11, 'Solicitud', 1, 1, 1, 0, 1, 0), (12, 'Requisicion', 3, 3, 9, 0, 1, 0),
  (13, 'Requisicion', 3, 3, 9, 0, 1, 0), (14, 'Entrada', 5, 5, 17, 0, 1, 0), (15, 'Salida', 6, 6, 21, 0, 1, 0),
  (16, 'Salida sin stock', 6, 6, 21, 0, 1, 0), (17, 'Salida sin bodega', 6, 6, 21, 0, 1, 0),
  (18, 'Entrada sin bodega', 5, 5, 17, 0, 1, 0), (19, 'Entrada USD', 5, 5, 17, 0, 2, 0),
  (20, 'OT con correo', 2, 2, 5, 0, 1, 0), (21, 'OT con correo', 2, 2, 5, 0, 1, 0), (22, 'Solicitud', 1, 1, 1, 0, 1, 0),
  (23, 'OT hija', 2, 11, 5, 22, 1, 0), (24, 'Alquiler reservado', 9, 9, 33, 0, 1, 0), (25, 'Solicitud', 1, 1, 1, 0, 1, 0),
  (26, 'OT hija', 2, 11, 5, 25, 1, 0), (27, 'OT de visita', 2, 11, 5, 0, 1, 0), (28, 'Alquiler', 9, 9, 33, 0, 1, 0),
  (29, 'OT de alquiler', 2, 11, 5, 0, 1, 0), (30, 'Alquiler liquidado', 9, 9, 33, 0, 1, 0),
  (31, 'Liquidacion', 4, 4, 13, 30, 1, 0), (32, 'Alquiler entregado', 9, 9, 33, 0, 1, 0),
  (33, 'Nota credito', 5, 5, 17, 0, 1, 0), (34, 'Requisicion', 3, 3, 9, 0, 1, 0), (35, 'Entrada', 5, 5, 17, 34, 1, 0),
  (36, 'Conteo', 5, 5, 17, 0, 1, 0);
update doc_documento set prefijo = (select upper(substr(tipoDocumento_codigo, 1, 3)) from doc_tipoDocumento t
  where t.id = id_tipodocumento), documento_numero = 1000 + id, id_tercero_cliente = 1, id_tercero_proveedor = 2,
  trm = (select cambio from gen_moneda m where m.id = id_moneda), fechaSugerida_fh = '2025-01-15 08:00:00';
-- Per-type rows (id = the document's id): branch 1, coordinator/advisor 1, receiver 2, carrier 3, equipment 1.
insert into doc_documento_ot (id, id_equipo, id_sucursal, id_usuario_coordinador)
  select id, case id when 29 then 2 else 1 end, 1, 1 from doc_documento where id_tipodocumento = 2;
insert into doc_documento_cotizacion (id, id_equipo, id_sucursal, id_usuario_asesor)
  select id, 1, 1, 2 from doc_documento where id_tipodocumento = 4;
insert into doc_documento_solicitud (id, id_equipo, id_sucursal) select id, 1, 1 from doc_documento where id_tipodocumento = 1;
insert into doc_documento_requisicion (id, id_sucursal) select id, 1 from doc_documento where id_tipodocumento = 3;
insert into doc_documento_entrada (id, id_sucursal, id_usuario_recibe, id_tercero_transportador)
  select id, 1, 2, 3 from doc_documento where id_tipodocumento = 5;
insert into doc_documento_salida (id, id_sucursal, id_usuario_recibe, id_tercero_transportador)
  select id, 1, 2, 3 from doc_documento where id_tipodocumento = 6;
insert into doc_documento_contacto (id_documento, id_contacto) values (1, 2), (1, 3), (20, 2), (21, 2);
insert into ort_programacion ([id_documento.ot], id_usuario) values (1, 2), (20, 2);

-- Items: document, item number, catalogue, warehouse (0 none), quantity.
insert into doc_itemDocumento (id_documento, itemdocumento, id_catalogo, id_bodega, cantidadPlaneado) values
  (2, 1, 4, 0, 1), (2, 2, 2, 1, 2), (8, 1, 2, 1, 1), (8, 2, 5, 1, 1), (9, 1, 2, 1, 1), (14, 1, 2, 2, 3), (14, 2, 4, 0, 1),
  (15, 1, 3, 1, 2), (15, 2, 4, 0, 1), (16, 1, 5, 1, 5), (17, 1, 3, 0, 1), (18, 1, 2, 0, 1), (33, 1, 2, 1, 1),
  (35, 1, 5, 2, 1), (36, 1, 6, 1, 0), (36, 2, 7, 2, 0), (36, 3, 4, 0, 0), (36, 4, 7, 0, 0);

-- Rentals: traceability (document -> rental), details, fixed visit.
insert into equ_trazabilidad (id_documento, [id_documento.alquiler], id_equipo) values (29, 28, 2), (31, 30, 0), (33, 32, 0);
insert into equ_detalleAlquiler ([id_documento.alquiler], id_catalogo, id_equipo, detallealquiler_codigo,
  [id_documento.liquidacion]) values
  (24, 1, 1, 'RES', 0), (28, 1, 2, 'RES', 0), (30, 1, 1, 'ENT', 31), (30, 2, 0, 'ENT', 31), (32, 2, 0, 'ENT', 0),
  (32, 1, 1, 'ENT', 0);
insert into cnt_visitaFija ([id_documento.ot]) values (27);
insert into gen_archivo (archivo, tabla, idObjeto, descripcion, archivoBinario) values
  ('plano.txt', 'documento', 21, 'Plano', cast('Plano de la obra' as blob)),
  ('guia-rapida.txt', 'cat_catalogo_repuesto', 2, 'Guia', cast('Guia del filtro' as blob));
