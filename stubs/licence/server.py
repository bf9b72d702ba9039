#!/usr/bin/env python3
"""Stand-in for the licence server that SMNP's VerificaKey (003_SMNP/src/Module1.vb) asks.

The real licence server cannot be had. This stand-in ALWAYS REFUSES: every request, whatever its
path, key, method or date, gets "200 OK" with the body "0". VerificaKey reads the first line of the
answer; a line that is numeric counts as "no valid licence", so it returns False. (An answer with a
future date "yyyy-mm-dd" would mean "licensed": this server never sends one. An unreachable server
would count as licensed when VerificaKey is called with no_internet_chk = True, which is why the
stand-in answers instead of failing.)

VerificaKey requests GetString299() & key; GetString299 (003_SMNP/src/StringTable.vb) returns the
environment variable LICENCE_URL when it is set. To point SMNP at this stand-in (stubs/licence/start.sh,
run by stubs/start-peers.sh, serves it on port 18099):

    python3 stubs/licence/server.py --port 18099 &
    export LICENCE_URL="http://127.0.0.1:18099/check?mail="

Standard library only; binds 127.0.0.1.
"""
import argparse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

REFUSAL = b"0\n"


class RefuseHandler(BaseHTTPRequestHandler):
    def _refuse(self, body=True):
        self.send_response(200)
        self.send_header("Content-Type", "text/plain; charset=utf-8")
        self.send_header("Content-Length", str(len(REFUSAL)))
        self.end_headers()
        if body:
            self.wfile.write(REFUSAL)

    def do_GET(self):
        self._refuse()

    def do_POST(self):
        length = int(self.headers.get("Content-Length") or 0)
        if length:
            self.rfile.read(length)
        self._refuse()

    def do_HEAD(self):
        self._refuse(body=False)


def main():
    parser = argparse.ArgumentParser(description="Licence server stand-in: refuses every key.")
    parser.add_argument("--port", type=int, default=8099)
    parser.add_argument("--host", default="127.0.0.1")
    args = parser.parse_args()
    server = ThreadingHTTPServer((args.host, args.port), RefuseHandler)
    try:
        server.serve_forever()
    except KeyboardInterrupt:
        pass
    finally:
        server.server_close()


if __name__ == "__main__":
    main()
