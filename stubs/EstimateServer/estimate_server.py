# Stand-in for the convergence assistant's online estimate server (019's OnlineServerSolutionProvider), on this
# machine: HTTPS on 127.0.0.1, port 7182 (the code's https://localhost:7182). GET /getestimate?key=&instance_id=&data=
# where data is URL-encoded Base64 of a 4-byte length and the gzip of the request's JSON. It prints each decoded
# request and answers an estimate as JSON from the thermopack stand-in (PR78 or SRK by the model name): a TP
# flash, or the bubble/dew temperature (PV flash) or pressure (TV flash) at a vapour fraction of 0 or 1; 204
# for anything else. Without --cert/--key it makes a self-signed certificate for localhost (openssl) and writes
# it to --certout. Python standard library only.
import argparse, base64, gzip, http.server, json, os, ssl, struct, subprocess, sys, tempfile, urllib.parse

here = os.path.dirname(os.path.abspath(__file__))
sys.path.insert(0, os.path.join(here, "..", "thermopack"))
from thermopack import cubic  # noqa: E402

ap = argparse.ArgumentParser()
ap.add_argument("--port", type=int, default=7182)
ap.add_argument("--cert")
ap.add_argument("--key")
ap.add_argument("--certout", default=os.path.join(tempfile.gettempdir(), "estimate_server.crt"))
ap.add_argument("--identifiers", default=os.path.join(here, "..", "..", "019_WELNOLIO", "src", "Data", "ThermoPackFluidIdentifiers.txt"))
args = ap.parse_args()

with open(args.identifiers) as f:
    ids = {row[0].lower(): row[2] for row in (line.rstrip("\n").split("\t") for line in list(f)[1:]) if len(row) > 2}


def decode(data):
    buf = base64.b64decode(data)
    length = struct.unpack("<i", buf[:4])[0]
    text = gzip.decompress(buf[4:])
    assert len(text) == length, "length prefix does not match"
    return json.loads(text.decode("ascii"))


def estimate(req):
    names = req["CompoundNames"]
    eos = (cubic.SoaveRedlichKwong if "srk" in req["ModelName"].lower() and "pr" not in req["ModelName"].lower() else cubic.PengRobinson78)(
        ",".join(ids[n.lower()] for n in names))
    z = req["MixtureMolarFlows"]
    kind, vf = req["RequestType"], req["VaporMolarFraction"]
    if kind == 0:  # TPFlash
        r = eos.two_phase_tpflash(req["Temperature"], req["Pressure"], z)
        return {"VaporMolarFlows": [v * r.betaV for v in r.y], "Liquid1MolarFlows": [v * r.betaL for v in r.x],
                "KValuesVL1": [y / x if x > 0 else 0 for x, y in zip(r.x, r.y)]}
    if kind in (2, 3) and vf in (0, 1):  # PVFlash, TVFlash at a saturation point
        f = {(2, 0): eos.bubble_temperature, (2, 1): eos.dew_temperature, (3, 0): eos.bubble_pressure, (3, 1): eos.dew_pressure}[(kind, vf)]
        value, inc = f(req["Pressure"] if kind == 2 else req["Temperature"], z)
        y, x = (inc, z) if vf == 0 else (z, inc)
        return {"Temperature" if kind == 2 else "Pressure": value, "KValuesVL1": [a / b for a, b in zip(y, x)]}
    return None


class Handler(http.server.BaseHTTPRequestHandler):
    def do_GET(self):
        url = urllib.parse.urlparse(self.path)
        q = urllib.parse.parse_qs(url.query)
        if url.path != "/getestimate" or "data" not in q:
            self.send_error(404)
            return
        req = decode(q["data"][0])
        print("request (key=%s): %s" % (q.get("key", [""])[0], json.dumps(req)), flush=True)
        try:
            est = estimate(req)
        except Exception as ex:  # an unknown compound or no saturation point: no estimate
            print("no estimate: %s" % ex, flush=True)
            est = None
        body = json.dumps(est).encode() if est is not None else b""
        print("answer: %s" % (body.decode() or "204"), flush=True)
        self.send_response(200 if est is not None else 204)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *a):
        pass


cert, key = args.cert, args.key
if not cert:
    key = os.path.join(tempfile.mkdtemp(), "key.pem")
    cert = args.certout
    subprocess.run(["openssl", "req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "2", "-subj", "/CN=localhost", "-addext", "subjectAltName=DNS:localhost,IP:127.0.0.1",
                    "-keyout", key, "-out", cert], check=True, capture_output=True)
ctx = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
ctx.load_cert_chain(cert, key)
srv = http.server.ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
srv.socket = ctx.wrap_socket(srv.socket, server_side=True)
print("listening on https://127.0.0.1:%d (certificate %s)" % (srv.server_port, cert), flush=True)
srv.serve_forever()
