#!/usr/bin/env python3
# Stand-in for the licence web service (CLS_LicenseServiceProxy's LicenseServiceUrl setting).
# A loopback HTTP server that refuses every request (403): the service can't be had, and the
# programs go on as they do when the real one says no.
import argparse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer


class Refuse(BaseHTTPRequestHandler):
    def _refuse(self):
        body = b"refused"
        self.send_response(403)
        self.send_header("Content-Type", "text/plain")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    do_GET = do_POST = do_PUT = do_DELETE = _refuse

    def log_message(self, *args):
        pass


if __name__ == "__main__":
    parser = argparse.ArgumentParser()
    parser.add_argument("--port", type=int, required=True)
    args = parser.parse_args()
    ThreadingHTTPServer(("127.0.0.1", args.port), Refuse).serve_forever()
