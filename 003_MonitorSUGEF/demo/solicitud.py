#!/usr/bin/env python3
"""Makes a request in the backend stand-in as a requester would: a CIC request with authorization
(JobType 7) or a CICOC request, with a signature and identification images (plain PNGs).

    python3 solicitud.py cic|cicoc [--backend http://127.0.0.1:8445] [--cliente 1001] [--identificacion 0101110111]
"""
import argparse, base64, json, struct, urllib.request, zlib


def png(ancho, alto, color):
    fila = b"\x00" + bytes(color) * ancho
    bloque = lambda tipo, datos: struct.pack(">I", len(datos)) + tipo + datos + struct.pack(">I", zlib.crc32(tipo + datos))
    return base64.b64encode(b"\x89PNG\r\n\x1a\n" + bloque(b"IHDR", struct.pack(">IIBBBBB", ancho, alto, 8, 2, 0, 0, 0))
                            + bloque(b"IDAT", zlib.compress(fila * alto)) + bloque(b"IEND", b"")).decode()


parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
parser.add_argument("tipo", choices=["cic", "cicoc"])
parser.add_argument("--backend", default="http://127.0.0.1:8445")
parser.add_argument("--cliente", type=int, default=1001)
parser.add_argument("--identificacion", default="0101110111")
args = parser.parse_args()
solicitud = {"CustomerId": args.cliente, "Identification": args.identificacion, "IdentificationType": 1,
             "Signature": png(300, 100, (20, 20, 120)), "IdDocumentFront": png(320, 200, (200, 220, 240)), "IdDocumentBack": png(320, 200, (240, 220, 200))}
if args.tipo == "cic":
    solicitud.update(JobType=7, PersonName="ANA MORA SOTO")
else:
    solicitud.update(UserEmail="ana@example.com", RequesterCellPhone="+506 8888-1234", RequesterEmail="ana@example.com",
                     CreditType=1, Currency=1, Amount=1500000, EffectiveRate=12.5, NominalRate=11, Periods=36)
peticion = urllib.request.Request(f"{args.backend}/api/request/{args.tipo}", data=json.dumps(solicitud).encode(), headers={"Content-Type": "application/json"})
print(json.loads(urllib.request.urlopen(peticion).read())["RequestID"])
