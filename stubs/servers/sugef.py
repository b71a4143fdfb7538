#!/usr/bin/env python3
"""Stand-in for the SUGEF credit portals at cic.sugef.fi.cr: CIC_Externo (authorizations and
credit reports) and CICOC (a credit offerer's authorization and report), over HTTPS with a
self-signed certificate (made with openssl unless --cert/--key are given).

Sign-in goes through the BCCR stand-in (bccr.py): the browser is sent to http://oauth2.bccr.fi.cr/
(mapped to it by Chromium's --host-resolver-rules) and comes back with a ticket that is checked at
http://127.0.0.1:<bccr-port>/ticket/<id>. The people the portal knows, their credit operations and
the entities of CICOC come from --datos, a JSON file:

    {"personas": {"0101110111": {"nombre": "ANA", "apellido1": "MORA", "apellido2": "SOTO",
                                 "operaciones": [{"entidad": "BANCO UNO", "tipo": "Consumo",
                                                  "moneda": "Colones", "saldo": 1500000, "atraso": 0}],
                                 "mensaje": "optional: a message the portal shows instead of the report"}},
     "entidades": {"3101123456": "FINANCIERA EJEMPLO S.A."},
     "cargasRechazadas": "optional: how many good CICOC document uploads are refused first"}

    python3 sugef.py --port 8443 --bccr-port 8444 --datos datos.json
"""
import argparse, email, email.policy, html, json, os, ssl, subprocess, tempfile, threading, urllib.request, uuid
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlparse, quote

args = None
datos = {"personas": {}, "entidades": {}}
sesiones = {}
autorizaciones = set()
firmas = {}
lock = threading.Lock()

PAGINA = """<!DOCTYPE html><html><head><meta charset="utf-8"><title>{titulo}</title>
<style>body{{font-family:sans-serif}} .alert{{border:1px solid #c33;padding:6px;margin:6px 0}} .oculto{{display:none}}</style>
</head><body>{cuerpo}</body></html>"""

MENU_CIC = """<h1>Centro de Información Crediticia</h1>
<ul id="MenuAutorizacion"><li><a href="/CIC_Externo/">Principal</a></li>
<li><a href="/cic_externo/Autorizacion/IncluirAutorizacion">Incluir autorización</a></li>
<li><a href="/cic_externo/InformacionCrediticia/GenerarReporte">Generar reporte</a></li>
<li><a href="/CIC_Externo/Cuenta/Salir">Cerrar Sesión</a></li></ul>"""

MENU_CICOC = """<h1>CICOC - Oferentes de crédito</h1>
<ul id="MenuAutorizaciones"><li><a href="/CICOC/Autorizaciones/IncluirNuevaAutorizacion">Incluir Autorización</a></li></ul>
<div id="userDropdown">{usuario} - {entidad}</div>"""

# The steps of a new CICOC authorization, run in the page: search the person, upload the
# identification, credit conditions, upload the signed authorization form, sign the declaration
# (a BCCR code confirmed by the signer) and get the report.
CICOC_JS = """
function $(id) { return document.getElementById(id); }
function aviso(mensaje) { $('avisos').innerHTML = '<div data-notify="container" class="alert"><span data-notify="message">' + mensaje + '</span></div>'; }
function post(accion, datos) {
  return fetch('/CICOC/Autorizaciones/' + accion, { method: 'POST', headers: { 'Content-Type': 'application/json' }, body: JSON.stringify(datos) }).then(r => r.json());
}
function subir(input) {
  var datos = new FormData(); datos.append('archivo', input.files[0]);
  return fetch('/CICOC/Autorizaciones/CargarDocumento', { method: 'POST', body: datos }).then(r => r.json());
}
var cargaAutorizacion = null, firma = null;
$('btnBuscarAutorizaciones').onclick = function () {
  $('avisos').innerHTML = '';
  post('BuscarPersona', { IdentificacionID: $('IdentificacionID').value }).then(function (r) {
    if (!r.Ok) { aviso(r.Mensaje); return; }
    if ($('IdTipoPersona').value !== '2') { datosPersona(r); return; }
    $('pasos').innerHTML = '<div id="divBusquedaRepLegal">Representante legal <input type="text" id="IdentificacionRepLegal"> <select id="IdTipoPersonaRepLegal">'
      + $('IdTipoPersona').innerHTML + '</select> <button type="button" id="btnBuscarAutorizacionesPersonaJuridica">Buscar</button></div>';
    $('btnBuscarAutorizacionesPersonaJuridica').onclick = function () {
      post('BuscarPersona', { IdentificacionID: $('IdentificacionRepLegal').value }).then(function (rep) { if (rep.Ok) datosPersona(rep); else aviso(rep.Mensaje); });
    };
  });
};
function datosPersona(r) {
  $('pasos').insertAdjacentHTML('beforeend', '<div id="datosPersona">Nombre <input type="text" id="nombrePersonaFisica" readonly value="' + r.Nombre + '"> Primer apellido <input type="text" id="primerApellido" readonly value="'
    + r.Apellido1 + '"> Segundo apellido <input type="text" id="segundoApellido" readonly value="' + r.Apellido2 + '"></div>'
    + '<p>Documento de identidad <input type="file" id="archivoIdentificacion"></p><p id="errorCarga"></p>');
  $('archivoIdentificacion').onchange = function () {
    subir(this).then(function (c) {
      $('errorCarga').textContent = c.Ok ? '' : c.Mensaje;
      if (c.Ok && !$('telefonoDeudor')) pasoCredito();
    });
  };
}
function pasoCredito() {
  var opciones = function (lista) { return lista.map(function (x, i) { return '<option value="' + (i + 1) + '">' + x + '</option>'; }).join(''); };
  $('pasos').insertAdjacentHTML('beforeend', '<div id="contacto">Teléfono <input type="text" id="telefonoDeudor"> Correo <input type="text" id="correoElectronico"></div>'
    + '<div id="credito">Tipo de crédito <select id="IdTipoCredito">' + opciones(['Consumo', 'Vivienda', 'Vehículo', 'Tarjeta de Crédito', 'Comercial'])
    + '</select> Moneda <select id="IdTipoMoneda">' + opciones(['Colones', 'Dólares', 'Euros']) + '</select> Monto <input type="text" id="montoCredito">'
    + ' Tasa efectiva <input type="text" id="tasaEfectiva"> Tasa nominal <input type="text" id="tasaNominal"> Plazo en meses <input type="text" id="plazoEnMeses"></div>'
    + '<button type="button" onclick="ValidarPrimerPaso()">Siguiente</button>');
}
function ValidarPrimerPaso() {
  post('ValidarPrimerPaso', { telefono: $('telefonoDeudor').value, correo: $('correoElectronico').value, monto: $('montoCredito').value,
    tasaEfectiva: $('tasaEfectiva').value, tasaNominal: $('tasaNominal').value, plazo: $('plazoEnMeses').value }).then(function (r) {
    if (!r.Ok) { aviso(r.Mensaje); return; }
    if ($('archivoFormularioAutorizacion')) return;
    $('pasos').insertAdjacentHTML('beforeend', '<p>Formulario de autorización firmado <input type="file" id="archivoFormularioAutorizacion"></p>'
      + '<button type="button" onclick="ValidarFormularioDeAutorizacion()">Siguiente</button>');
    $('archivoFormularioAutorizacion').onchange = function () { cargaAutorizacion = subir(this); };
  });
}
function ValidarFormularioDeAutorizacion() {
  if (!cargaAutorizacion) { aviso('Hubo un error validando el formulario de autorización.'); return; }
  cargaAutorizacion.then(function (c) {
    if (!c.Ok) { aviso('Hubo un error validando el formulario de autorización. ' + c.Mensaje); return; }
    if ($('btnFirmarDeclaracionJurada')) return;
    $('pasos').insertAdjacentHTML('beforeend', '<button type="button" id="btnFirmarDeclaracionJurada">Firmar declaración jurada</button><div id="firma"></div>');
    $('btnFirmarDeclaracionJurada').onclick = function () {
      post('FirmarDeclaracion', { IdentificacionID: $('IdentificacionID').value }).then(function (f) {
        if (!f.Ok) { aviso(f.Mensaje); return; }
        firma = f.Id;
        $('firma').innerHTML = '<p>Confirme en su dispositivo de firma el código:</p><div class="fvaCodigo">' + f.Codigo.split('').map(function (c) { return '<span>' + c + '</span>'; }).join('') + '</div>';
        var espera = setInterval(function () {
          fetch('/CICOC/Autorizaciones/EstadoFirma?id=' + firma).then(r => r.json()).then(function (e) {
            if (!e.Firmada) return;
            clearInterval(espera);
            $('firma').innerHTML = '<button type="button" onclick="ObtenerReporteCrediticio()">Generar reporte crediticio</button><div id="divReporteCrediticio"></div>';
          });
        }, 700);
      });
    };
  });
}
function ObtenerReporteCrediticio() {
  post('ObtenerReporteCrediticio', { Id: firma }).then(function (r) { if (r.Ok) $('divReporteCrediticio').innerHTML = r.Html; else aviso(r.Mensaje); });
}
"""


def opciones(valores, seleccionado=""):
    return "".join(f'<option value="{v}"{" selected" if str(v) == str(seleccionado) else ""}>{html.escape(t)}</option>' for v, t in valores)


TIPOS_PERSONA = [(1, "Persona Física Nacional"), (2, "Persona Jurídica Nacional"), (3, "Persona Física Extranjera"), (4, "Persona Física con Actividad Económica")]


def reporte(identificacion, publico):
    """The credit report of a person, as the portal shows it."""
    p = datos["personas"][identificacion]
    filas = "" if publico else "".join(
        f'<tr class="operacion"><td>{html.escape(o["entidad"])}</td><td>{html.escape(o["tipo"])}</td><td>{html.escape(o["moneda"])}</td>'
        f'<td>{float(o["saldo"]):.2f}</td><td>{int(o["atraso"])}</td></tr>' for o in p.get("operaciones", []))
    nombre = f'{p["nombre"]} {p.get("apellido1", "")} {p.get("apellido2", "")}'.strip()
    return (f'<h2>Reporte de información crediticia {"pública" if publico else "con autorización"}</h2>'
            f'<table><tr><td>Identificación:</td><td id="repIdentificacion">{identificacion}</td></tr>'
            f'<tr><td>Nombre:</td><td id="repNombre">{html.escape(nombre)}</td></tr>'
            f'<tr><td>Fecha:</td><td id="repFecha">{datetime.now():%d/%m/%Y %H:%M}</td></tr></table>'
            f'<table id="operaciones"><tr><th>Entidad</th><th>Tipo</th><th>Moneda</th><th>Saldo</th><th>Días de atraso</th></tr>{filas}</table>')


def mensaje_persona(identificacion):
    """The message the portal gives instead of a person's data: unknown person, or the person's own message."""
    p = datos["personas"].get(identificacion)
    if p is None:
        return "La identificación no existe en el padrón."
    return p.get("mensaje")


def partes(handler):
    """The fields of a posted form: urlencoded, multipart (files as bytes) or JSON."""
    length = int(handler.headers.get("Content-Length") or 0)
    raw = handler.rfile.read(length)
    tipo = handler.headers.get("Content-Type", "")
    if tipo.startswith("multipart/form-data"):
        mensaje = email.message_from_bytes(b"Content-Type: " + tipo.encode() + b"\r\n\r\n" + raw, policy=email.policy.default)
        campos = {}
        for parte in mensaje.iter_parts():
            nombre = parte.get_param("name", header="content-disposition")
            valor = parte.get_payload(decode=True) or b""
            campos[nombre] = valor if parte.get_filename() is not None else valor.decode("utf-8")
        return campos
    if tipo.startswith("application/json"):
        return json.loads(raw or b"{}")
    return {k: v[0] for k, v in parse_qs(raw.decode("utf-8")).items()}


def bccr(ruta, datos_json=None):
    peticion = urllib.request.Request(f"http://127.0.0.1:{args.bccr_port}{ruta}", data=None if datos_json is None else json.dumps(datos_json).encode(),
                                      headers={"Content-Type": "application/json"})
    try:
        with urllib.request.urlopen(peticion, timeout=10) as respuesta:
            return json.loads(respuesta.read())
    except Exception:
        return None


class Handler(BaseHTTPRequestHandler):
    def log_message(self, *a):
        pass

    def send(self, status, body, content_type="text/html; charset=utf-8", headers=()):
        data = body.encode("utf-8") if isinstance(body, str) else body
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        self.send_header("Content-Length", str(len(data)))
        for k, v in headers:
            self.send_header(k, v)
        self.end_headers()
        self.wfile.write(data)

    def page(self, titulo, cuerpo):
        self.send(200, PAGINA.format(titulo=titulo, cuerpo=cuerpo))

    def json(self, value):
        self.send(200, json.dumps(value), "application/json")

    def redirect(self, location, headers=()):
        self.send(302, "", headers=[("Location", location)] + list(headers))

    def sesion(self):
        for parte in self.headers.get("Cookie", "").split(";"):
            k, _, v = parte.strip().partition("=")
            if k == "SESION" and v in sesiones:
                return sesiones[v]
        return None

    def login(self, retorno):
        self.redirect("http://oauth2.bccr.fi.cr/login?retorno=" + quote(f"https://{self.headers.get('Host', 'cic.sugef.fi.cr')}{retorno}", safe=""))

    def ingresar(self, query, app, destino):
        ticket = bccr("/ticket/" + query.get("ticket", ""))
        if ticket is None:
            return self.page("Error", '<div id="MensajeError" class="alert">No se pudo validar el ingreso.</div>')
        sid = uuid.uuid4().hex
        sesiones[sid] = {"identificacion": ticket["identificacion"], "app": app, "entidad": None}
        self.redirect(destino, [("Set-Cookie", f"SESION={sid}; Path=/")])

    def do_GET(self):
        self.route("GET")

    def do_POST(self):
        self.route("POST")

    def route(self, method):
        url = urlparse(self.path)
        ruta = url.path.lower().rstrip("/")
        query = {k: v[0] for k, v in parse_qs(url.query).items()}
        form = partes(self) if method == "POST" else {}
        s = self.sesion()
        if ruta == "/cic_externo/cuenta/ingresar":
            return self.ingresar(query, "cic", "/CIC_Externo/")
        if ruta == "/cicoc/home/ingresar":
            return self.ingresar(query, "cicoc", "/CICOC/Usuario/SeleccionarEntidad")
        if ruta.startswith("/cic_externo"):
            if s is None or s["app"] != "cic":
                return self.login("/CIC_Externo/Cuenta/Ingresar")
            return self.cic(ruta, method, form, s)
        if ruta.startswith("/cicoc"):
            if ruta.startswith("/cicoc/js/"):
                return self.send(200, CICOC_JS, "text/javascript")
            if s is None or s["app"] != "cicoc":
                return self.login("/CICOC/Home/Ingresar")
            return self.cicoc(ruta, method, query, form, s)
        self.send(404, "no encontrado")

    # ---------------- CIC_Externo ----------------
    def cic(self, ruta, method, form, s):
        if ruta == "/cic_externo/cuenta/salir":
            sesiones.pop(next(k for k, v in sesiones.items() if v is s), None)
            return self.redirect("/CIC_Externo/")
        if ruta == "/cic_externo/autorizacion/incluirautorizacion":
            return self.autorizacion(method, form)
        if ruta == "/cic_externo/informacioncrediticia/generarreporte":
            return self.generar_reporte(method, form)
        self.page("Centro de Información Crediticia", MENU_CIC + f"<p>Bienvenido, {s['identificacion']}.</p>")

    def autorizacion(self, method, form):
        tipo_aut, tipo_persona, identificacion = form.get("IdTipoAutorizacion", ""), form.get("TipoPersona", ""), form.get("IdentificacionID", "")
        resultado = ""
        if method == "POST" and form.get("accion") == "buscar":
            mensaje = "La persona ya tiene una autorización activa." if identificacion in autorizaciones else \
                ("La identificación no existe en el padrón." if identificacion not in datos["personas"] else None)
            resultado = f'<div id="MensajeError" class="alert">{mensaje}</div>' if mensaje else (
                '<table id="tbDocumentos"><tr><th>Documento</th><th>Archivo</th></tr>'
                '<tr><td>Documento de identidad</td><td><input type="file" name="DocumentoIdentidad"></td></tr>'
                '<tr><td>Autorización firmada</td><td><input type="file" name="DocumentoAutorizacion"></td></tr></table>'
                '<button type="submit" name="accion" value="guardar"><span>Guardar Autorización</span></button>')
        elif method == "POST" and form.get("accion") == "guardar":
            archivos = [form.get("DocumentoIdentidad") or b"", form.get("DocumentoAutorizacion") or b""]
            if any(len(a) > 3 * 1024 * 1024 for a in archivos):
                resultado = '<div id="MensajeError" class="alert">El archivo no debe exceder de 3 MB.</div>'
            elif not all(a.startswith(b"%PDF") for a in archivos):
                resultado = '<div id="MensajeError" class="alert">Error: los documentos deben ser archivos PDF.</div>'
            else:
                autorizaciones.add(identificacion)
                resultado = '<div id="divIdMensajeExitoso" class="exito">La autorización se registró correctamente.</div>'
        self.page("Incluir Autorización", MENU_CIC + f"""<form method="post" enctype="multipart/form-data">
<p>Tipo de autorización <select id="IdTipoAutorizacion" name="IdTipoAutorizacion">{opciones([(1, "Física"), (2, "Electrónica"), (3, "Digital")], tipo_aut)}</select></p>
<p>Tipo de persona <select id="TipoPersona" name="TipoPersona">{opciones(TIPOS_PERSONA, tipo_persona)}</select></p>
<p>Identificación <input type="text" id="IdentificacionID" name="IdentificacionID" value="{html.escape(identificacion)}">
<button type="submit" name="accion" value="buscar"><span>Buscar</span></button></p>{resultado}</form>""")

    def generar_reporte(self, method, form):
        tipo_persona, identificacion, tipo_reporte = form.get("TiposPersona", ""), form.get("Identificacion", ""), form.get("TiposReporte", "2")
        resultado = ""
        if method == "POST":
            mensaje = mensaje_persona(identificacion)
            if mensaje is None and tipo_reporte == "2" and identificacion not in autorizaciones:
                mensaje = "La persona no ha autorizado la consulta de su información crediticia."
            resultado = f'<div id="MensajeError" class="alert">{html.escape(mensaje)}</div>' if mensaje else \
                f'<div class="contenido">{reporte(identificacion, tipo_reporte == "3")}</div>'
        self.page("Generar Reporte", MENU_CIC + f"""<form method="post">
<p>Tipo de persona <select id="TiposPersona" name="TiposPersona">{opciones(TIPOS_PERSONA, tipo_persona)}</select></p>
<p>Identificación <input type="text" id="Identificacion" name="Identificacion" value="{html.escape(identificacion)}"></p>
<p>Tipo de reporte <select id="TiposReporte" name="TiposReporte">{opciones([(2, "Reporte con autorización"), (3, "Reporte público")], tipo_reporte)}</select></p>
<button type="submit" id="btn_Generar">Generar</button></form>{resultado}""")

    # ---------------- CICOC ----------------
    def cicoc(self, ruta, method, query, form, s):
        if ruta == "/cicoc/usuario/seleccionarentidad":
            if method == "POST" and form.get("Entidad") in datos["entidades"]:
                s["entidad"] = form["Entidad"]
                return self.redirect("/CICOC/")
            return self.page("Seleccionar entidad", f"""<h1>CICOC</h1><form method="post">
<p>Entidad <select id="Entidad" name="Entidad">{opciones(datos["entidades"].items())}</select></p>
<button type="submit"><span>Seleccionar</span></button></form>""")
        if s["entidad"] is None:
            return self.redirect("/CICOC/Usuario/SeleccionarEntidad")
        menu = MENU_CICOC.format(usuario=s["identificacion"], entidad=html.escape(datos["entidades"][s["entidad"]]))
        if ruta == "/cicoc/autorizaciones/incluirnuevaautorizacion":
            return self.page("Incluir Autorización", menu + f"""<h2>Nueva autorización</h2>
<p>Identificación <input type="text" id="IdentificacionID"> Tipo de persona <select id="IdTipoPersona">{opciones(TIPOS_PERSONA)}</select>
<button type="button" id="btnBuscarAutorizaciones">Buscar</button></p><div id="pasos"></div><div id="avisos"></div>
<script src="/CICOC/js/autorizacion.js"></script>""")
        if ruta == "/cicoc/autorizaciones/buscarpersona":
            mensaje = mensaje_persona(form.get("IdentificacionID", ""))
            if mensaje:
                return self.json({"Ok": False, "Mensaje": mensaje})
            p = datos["personas"][form["IdentificacionID"]]
            return self.json({"Ok": True, "Nombre": p["nombre"], "Apellido1": p.get("apellido1", ""), "Apellido2": p.get("apellido2", "")})
        if ruta == "/cicoc/autorizaciones/cargardocumento":
            archivo = form.get("archivo") or b""
            ok = archivo.startswith(b"%PDF") and len(archivo) <= 3 * 1024 * 1024
            if ok and datos.get("cargasRechazadas", 0) > 0:
                datos["cargasRechazadas"] -= 1
                ok = False
            return self.json({"Ok": ok, "Consecutivo": uuid.uuid4().int % 100000} if ok else {"Ok": False, "Mensaje": "No se ha podido cargar el documento."})
        if ruta == "/cicoc/autorizaciones/validarprimerpaso":
            faltan = [k for k in ("telefono", "correo", "monto", "tasaEfectiva", "tasaNominal", "plazo") if not str(form.get(k, "")).strip()]
            return self.json({"Ok": not faltan, "Mensaje": "Complete los campos: " + ", ".join(faltan)})
        if ruta == "/cicoc/autorizaciones/firmardeclaracion":
            solicitud = bccr("/solicitudes", {"identificacion": s["identificacion"]})
            if solicitud is None:
                return self.json({"Ok": False, "Mensaje": "No se logró realizar la firma."})
            firmas[solicitud["id"]] = form.get("IdentificacionID", "")
            return self.json({"Ok": True, "Id": solicitud["id"], "Codigo": solicitud["codigo"]})
        if ruta == "/cicoc/autorizaciones/estadofirma":
            estado = bccr("/estado?id=" + query.get("id", ""))
            return self.json({"Firmada": bool(estado and estado["confirmada"])})
        if ruta == "/cicoc/autorizaciones/obtenerreportecrediticio":
            estado = bccr("/estado?id=" + form.get("Id", ""))
            if not (estado and estado["confirmada"]):
                return self.json({"Ok": False, "Mensaje": "No se puede firmar la declaración."})
            return self.json({"Ok": True, "Html": reporte(firmas[form["Id"]], False)})
        self.page("CICOC", menu + "<p>Seleccione una opción del menú.</p>")


def main():
    global args, datos
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument("--port", type=int, required=True)
    parser.add_argument("--bccr-port", type=int, required=True)
    parser.add_argument("--datos")
    parser.add_argument("--cert")
    parser.add_argument("--key")
    args = parser.parse_args()
    if args.datos:
        with open(args.datos, encoding="utf-8") as f:
            datos.update(json.load(f))
    if not args.cert:
        carpeta = tempfile.mkdtemp(prefix="sugef-")
        args.cert, args.key = os.path.join(carpeta, "cert.pem"), os.path.join(carpeta, "key.pem")
        subprocess.run(["openssl", "req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "30", "-subj", "/CN=cic.sugef.fi.cr",
                        "-keyout", args.key, "-out", args.cert], check=True, capture_output=True)
    servidor = ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    contexto = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    contexto.load_cert_chain(args.cert, args.key)
    servidor.socket = contexto.wrap_socket(servidor.socket, server_side=True)
    servidor.serve_forever()


if __name__ == "__main__":
    main()
