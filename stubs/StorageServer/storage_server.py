#!/usr/bin/env python3
"""Stand-in for the storage server that 025's updater talks to (a small part of a Supabase-style
Storage REST API). Each sub-folder of ROOT is a bucket; its files are the objects. Serves:
  POST /storage/v1/object/list/<bucket>             JSON array of the bucket's files
  GET  /storage/v1/object/public/<bucket>/<name>    the file, no key needed
  GET  /storage/v1/object/<bucket>/<name>           the file, key needed when --key is given
Binds to 127.0.0.1 only. Prints 'listening on http://127.0.0.1:<port>/' first (--port 0 picks one).
"""
import argparse, datetime, json, mimetypes, os, sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import unquote

PREFIX = "/storage/v1/object/"


def iso(ts):
    return datetime.datetime.fromtimestamp(ts, datetime.timezone.utc).isoformat().replace("+00:00", "Z")


class Handler(BaseHTTPRequestHandler):
    def send_json(self, status, obj):
        body = json.dumps(obj).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def fail(self, status, error, message):
        self.send_json(status, {"statusCode": str(status), "error": error, "message": message})

    def key_ok(self):
        key = self.server.key
        return not key or self.headers.get("Authorization") == "Bearer " + key

    def bucket_path(self, rest):
        """Splits '<bucket>/<name>' into the bucket folder and the object's path, or None."""
        bucket, _, name = unquote(rest).partition("/")
        folder = os.path.realpath(os.path.join(self.server.root, bucket))
        target = os.path.realpath(os.path.join(folder, name))
        if not bucket or os.path.dirname(folder) != self.server.root or not os.path.isdir(folder):
            return None, None
        if target != folder and not target.startswith(folder + os.sep):
            return folder, None
        return folder, target

    def do_POST(self):
        if not self.path.startswith(PREFIX + "list/"):
            return self.fail(404, "not_found", "Route not found")
        if not self.key_ok():
            return self.fail(403, "Unauthorized", "Invalid key")
        length = int(self.headers.get("Content-Length") or 0)
        query = json.loads(self.rfile.read(length) or b"{}")
        folder, target = self.bucket_path(self.path[len(PREFIX + "list/"):] + "/" + query.get("prefix", ""))
        if folder is None:
            return self.fail(404, "not_found", "Bucket not found")
        items = []
        if target and os.path.isdir(target):
            for name in os.listdir(target):
                full = os.path.join(target, name)
                if not os.path.isfile(full):
                    continue
                st = os.stat(full)
                items.append({"name": name, "id": os.path.relpath(full, folder), "updated_at": iso(st.st_mtime),
                              "created_at": iso(st.st_ctime), "metadata": {"size": st.st_size,
                              "mimetype": mimetypes.guess_type(name)[0] or "application/octet-stream"}})
        sort = query.get("sortBy") or {}
        items.sort(key=lambda i: i.get(sort.get("column", "name")) or "", reverse=sort.get("order") == "desc")
        offset = int(query.get("offset", 0))
        self.send_json(200, items[offset:offset + int(query.get("limit", 100))])

    def do_GET(self):
        if not self.path.startswith(PREFIX):
            return self.fail(404, "not_found", "Route not found")
        rest = self.path[len(PREFIX):]
        if rest.startswith("public/"):
            rest = rest[len("public/"):]
        elif not self.key_ok():
            return self.fail(403, "Unauthorized", "Invalid key")
        folder, target = self.bucket_path(rest)
        if folder is None:
            return self.fail(404, "not_found", "Bucket not found")
        if target is None or not os.path.isfile(target):
            return self.fail(404, "not_found", "Object not found")
        self.send_response(200)
        self.send_header("Content-Type", mimetypes.guess_type(target)[0] or "application/octet-stream")
        self.send_header("Content-Length", str(os.path.getsize(target)))
        self.end_headers()
        with open(target, "rb") as f:
            while chunk := f.read(65536):
                self.wfile.write(chunk)


def main():
    ap = argparse.ArgumentParser(description="Local stand-in storage server for the WELNOLIO updater.")
    ap.add_argument("root", help="folder whose sub-folders are the buckets")
    ap.add_argument("--port", type=int, default=54321)
    ap.add_argument("--key", default="", help="key that list and non-public downloads must carry")
    args = ap.parse_args()
    server = ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    server.root, server.key = os.path.realpath(args.root), args.key
    print(f"listening on http://127.0.0.1:{server.server_port}/", flush=True)
    try:
        server.serve_forever()
    except KeyboardInterrupt:
        pass


if __name__ == "__main__":
    sys.exit(main())
