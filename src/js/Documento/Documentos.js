/* Client functions of the document pop-ups (controles/doc/pop_cambiarEstado.ascx and the page hosting
   it). The code-behind writes the calls into the controls' onchange/onclick/onkeypress attributes. */

/* State id -> state code (ABI, APR, CER, CAN ...), filled by cargarcodigoestados. */
var a_obj_codigosEstados = {};

/* The element of that id (or name), or null. */
function MM_findObj(n, d) {
    d = d || document;
    var x = d.getElementById(n);
    if (!x && d.getElementsByName) { var l = d.getElementsByName(n); if (l.length) x = l[0]; }
    for (var i = 0; !x && d.forms && i < d.forms.length; i++) x = d.forms[i][n];
    return x || null;
}

function f_str_valor(p_id) { var d = MM_findObj(p_id); return d ? d.value : ''; }

/* True when the value is one of the comma-separated list. */
function f_bol_enLista(p_valor, p_lista) {
    if (p_valor === '' || p_valor == null || !p_lista) return false;
    return (',' + String(p_lista).replace(/\s/g, '') + ',').indexOf(',' + p_valor + ',') >= 0;
}

/* Shows or hides the element; a check box's wrapping span (where its style goes) too. */
function s_mostrar(p_el, p_bol) {
    if (!p_el) return;
    p_el.style.display = p_bol ? '' : 'none';
    var p = p_el.parentNode;
    if (p_el.type == 'checkbox' && p && p.tagName == 'SPAN' && !p.id) p.style.display = p_bol ? '' : 'none';
}

/* The text of the option with that value in the dropdown (the helper dropdowns share the state ids). */
function f_str_textoOpcion(p_id, p_valor) {
    var d = MM_findObj(p_id);
    if (!d || !d.options) return '';
    for (var i = 0; i < d.options.length; i++) if (d.options[i].value == p_valor) return d.options[i].text;
    return '';
}

/* The check boxes of a CheckBoxList. */
function f_arr_casillas(p_id) {
    var c = MM_findObj(p_id), r = [];
    if (!c) return r;
    var l = c.getElementsByTagName('input');
    for (var i = 0; i < l.length; i++) if (l[i].type == 'checkbox') r.push(l[i]);
    return r;
}

/* ASP.NET's ValidatorEnable, for validation scripts that have none (Mono's keeps the flag in _enabled). */
if (typeof window.ValidatorEnable !== 'function') {
    window.ValidatorEnable = function (val, enable) {
        if (!val) return;
        val.enabled = enable ? 'True' : 'False';
        val._enabled = !!enable;
        if (!enable) {
            val.isvalid = true; val._isvalid = true;
            if (val.display != 'None') val.style.visibility = 'hidden';
            if (val.display == 'Dynamic') val.style.display = 'none';
        }
    };
}

/* Enables the reason and notes validators when the chosen state requires them. */
function HabilitarCamposObligatorios(p_drpEstados, p_estadosMotivo, p_estadosNotas, p_rfvMotivo, p_rfvNotas) {
    var v = f_str_valor(p_drpEstados);
    ValidatorEnable(MM_findObj(p_rfvMotivo), f_bol_enLista(v, p_estadosMotivo));
    ValidatorEnable(MM_findObj(p_rfvNotas), f_bol_enLista(v, p_estadosNotas));
}

/* Fills the reasons with the entries of the total list whose value ends in "_<chosen state>". */
function CargarHijo_v2(p_drpPadre, p_drpHijo, p_drpTotal, p_hdd) {
    var hijo = MM_findObj(p_drpHijo), total = MM_findObj(p_drpTotal), hdd = MM_findObj(p_hdd);
    if (!hijo || !total) return;
    var padre = f_str_valor(p_drpPadre), suf = '_' + padre;
    hijo.options.length = 0;
    if (padre !== '') {
        for (var i = 0; i < total.options.length; i++) {
            var o = total.options[i];
            if (o.value.length > suf.length && o.value.substr(o.value.length - suf.length) === suf)
                hijo.options.add(new Option(o.text, o.value.substr(0, o.value.length - suf.length)));
        }
    }
    if (hdd) hdd.value = hijo.options.length ? hijo.value : '';
}

/* Shows the warning when the chosen state comes before the current one. */
function validarOrdenEstado(p_drpEstados, p_drpOrden, p_lblAviso, p_int_ordenActual) {
    var v = f_str_valor(p_drpEstados);
    var o = parseFloat(f_str_textoOpcion(p_drpOrden, v));
    s_mostrar(MM_findObj(p_lblAviso), v !== '' && !isNaN(o) && o < p_int_ordenActual);
}

function establecerColorEstado(p_drpEstados, p_drpColores, p_pnl) {
    var p = MM_findObj(p_pnl);
    if (p) p.style.backgroundColor = f_str_textoOpcion(p_drpColores, f_str_valor(p_drpEstados)) || '#FFFFFF';
}

function estableceDescripcionEstado(p_drpEstados, p_drpDescripcion, p_lbl) {
    var l = MM_findObj(p_lbl);
    if (l) l.textContent = f_str_textoOpcion(p_drpDescripcion, f_str_valor(p_drpEstados));
}

/* Keeps the codes of the offered states: ["3-APR","5-CER"]. */
function cargarcodigoestados(p_arr) {
    for (var i = 0; i < p_arr.length; i++) {
        var s = String(p_arr[i]), k = s.indexOf('-');
        a_obj_codigosEstados[s.substr(0, k)] = s.substr(k + 1);
    }
}

/* Shows the row when the chosen state's code is the one named. */
function mostrarSeccion(p_drpEstados, p_tr, p_str_codigo) {
    s_mostrar(MM_findObj(p_tr), a_obj_codigosEstados[f_str_valor(p_drpEstados)] === p_str_codigo);
}

/* Shows the exchange-rate row when the chosen state affects inventory. */
function mostrarTRM(p_drpEstados, p_drpInventario, p_tr) {
    var t = f_str_textoOpcion(p_drpInventario, f_str_valor(p_drpEstados)).toLowerCase();
    s_mostrar(MM_findObj(p_tr), t === 'true' || t === '1');
}

/* Shows the reasons row when the chosen state has reasons (more than the "select" entry). */
function validarNumeroDeMotivos(p_drpMotivos, p_tr) {
    var d = MM_findObj(p_drpMotivos);
    s_mostrar(MM_findObj(p_tr), !!d && d.options.length > 1);
}

/* Ticks the print formats that the chosen state's mail rule sends ("state=report|state=report"). */
function s_seleccionarReporte(p_drpEstados, p_cbl, p_str_pares) {
    if (!p_str_pares) return;
    var v = f_str_valor(p_drpEstados), reportes = [];
    var pares = String(p_str_pares).split('|');
    for (var i = 0; i < pares.length; i++) {
        var p = pares[i].split('=');
        if (p[0] == v) reportes.push(p[1]);
    }
    var l = f_arr_casillas(p_cbl);
    for (var j = 0; j < l.length; j++) {
        var id = (l[j].parentNode && l[j].parentNode.getAttribute && l[j].parentNode.getAttribute('idreporte')) || l[j].value;
        l[j].checked = reportes.indexOf(String(id)) >= 0;
    }
}

/* Shows the message when the chosen state is one of the listed ones. */
function s_estadoCerrada(p_drpEstados, p_str_estados, p_lbl) {
    s_mostrar(MM_findObj(p_lbl), f_bol_enLista(f_str_valor(p_drpEstados), p_str_estados));
}

/* True when the chosen state has a mail rule (is in the list). */
function correoContenido(p_drp, p_str_estados) {
    return !!p_drp && f_bol_enLista(p_drp.value, p_str_estados);
}

/* Shows the mail control when the chosen state has a mail rule, else hides it. */
function agregarCorreo(p_id, p_drpEstados, p_str_estados) {
    s_mostrar(MM_findObj(p_id), f_bol_enLista(f_str_valor(p_drpEstados), p_str_estados));
}

/* Puts the default addresses of the chosen state ("estrategia,estado,emails;...") in the box, once
   a state: choosing the same state again keeps what was typed. */
function correosPrecargados(p_str_valor, p_txt, p_drp) {
    if (!p_txt || !p_drp || p_txt.getAttribute('data-estado') === p_drp.value) return;
    p_txt.setAttribute('data-estado', p_drp.value);
    var r = [], e = String(p_str_valor || '').split(';');
    for (var i = 0; i < e.length; i++) {
        var a = e[i].indexOf(','), b = e[i].indexOf(',', a + 1);
        if (a < 0 || b < 0) continue;
        var correos = e[i].substr(b + 1);
        if (e[i].substring(a + 1, b) == p_drp.value && correos !== '') r.push(correos);
    }
    p_txt.value = r.join(',');
}

/* Shows the items of that class (dest, corr, tipodest) when the radio button is checked. */
function mostrarEsconderItem(p_rdb, p_str_clase) {
    var r = MM_findObj(p_rdb);
    if (!r) return;
    var l = document.getElementsByClassName(p_str_clase);
    for (var i = 0; i < l.length; i++) l[i].style.display = r.checked ? '' : 'none';
}

/* Ticks or clears every box of the list as the "all" box. */
function s_checkTodopersonalizado(p_chb, p_cbl) {
    var c = MM_findObj(p_chb), l = f_arr_casillas(p_cbl);
    for (var i = 0; c && i < l.length; i++) l[i].checked = c.checked;
}

/* Adds the address to the box, or takes it out when it is there. */
function cambiarTexto(p_txt, p_str_correo) {
    if (!p_txt || !p_str_correo) return;
    var l = [], a = p_txt.value.split(','), esta = false;
    for (var i = 0; i < a.length; i++) {
        var s = a[i].replace(/^\s+|\s+$/g, '');
        if (s === '') continue;
        if (s.toLowerCase() === p_str_correo.toLowerCase()) esta = true; else l.push(s);
    }
    if (!esta) l.push(p_str_correo);
    p_txt.value = l.join(',');
}

/* Shows or hides the file list of that image. */
function s_verAdjunto(p_img, p_cbl) {
    var c = MM_findObj(p_cbl);
    if (c) s_mostrar(c, c.style.display == 'none');
}

/* Keeps the notes within the column's size; the notice (lbl_maxNotas, beside chk_comentario) shows
   when the limit is reached. Returns false to drop a key past it. */
function maxCaracteres(p_txt, p_e, p_int_max, p_chk) {
    var e = p_e || window.event || {}, aviso = MM_findObj(String(p_chk).replace(/chk_comentario$/, 'lbl_maxNotas'));
    if (e.type == 'keypress') {
        var k = e.which || e.keyCode;
        if (e.ctrlKey || e.metaKey || (k < 32 && k != 13)) return true;
        s_mostrar(aviso, p_txt.value.length >= p_int_max);
        return p_txt.value.length < p_int_max;
    }
    if (e.type == 'paste') {
        window.setTimeout(function () { maxCaracteres(p_txt, { type: 'blur' }, p_int_max, p_chk); }, 0);
        return true;
    }
    s_mostrar(aviso, p_txt.value.length > p_int_max);
    if (p_txt.value.length > p_int_max) p_txt.value = p_txt.value.substr(0, p_int_max);
    return true;
}

/* With a comma decimal separator: the "." key (e.g. of the number pad) writes ",". */
function pulsaNumero(p_e, p_id) {
    var e = p_e || window.event, t = MM_findObj(p_id);
    var k = e.key || String.fromCharCode(e.which || e.keyCode);
    if (k !== '.' || !t) return true;
    if (e.preventDefault) e.preventDefault();
    var a = t.selectionStart, b = t.selectionEnd;
    t.value = t.value.substr(0, a) + ',' + t.value.substr(b);
    t.selectionStart = t.selectionEnd = a + 1;
    return false;
}

/* Opens a page in a new window: 'doc_bodegasItem' is ../doc/bodegasItem.aspx, with the parameters
   ('&idd=5&sal=1'), and the width and height when given. */
function popup_ventanaNuevo(p_str_pagina, p_str_nombre, p_ancho, p_alto, p_str_parametros) {
    var p = String(p_str_pagina).split('_');
    var url = '../' + p[0] + '/' + p.slice(1).join('_') + '.aspx?' + String(p_str_parametros || '').replace(/^&/, '');
    var f = 'resizable=yes,scrollbars=yes' + (p_ancho ? ',width=' + p_ancho : '') + (p_alto ? ',height=' + p_alto : '');
    return window.open(url, p_str_nombre, f);
}
