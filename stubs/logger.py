"""Stand-in for the PV data logger's web page (Photon logger), serving only what the program
uses: GET /cgi-bin/menu.cgi?mode=data with the meter reading in the "Feed" row.
The reading is START + KW x hours since this server started, so it grows with time.

    python3 stubs/logger.py [--host 127.0.0.2] [--port 80] [--start 30110.09] [--kw 5]
"""
import argparse, time
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit

PAGE = """<!DOCTYPE html>
<html><head><meta charset="utf-8"><title>Photon Logger Daten</title></head><body>
<table>
<tr><td>Feed</td><td><input type="text" value="{:.2f}" readonly></td><td>kWh</td></tr>
</table>
</body></html>
"""


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        if urlsplit(self.path).path == "/cgi-bin/menu.cgi":
            hours = (time.monotonic() - STARTED) / 3600
            code, body = 200, PAGE.format(ARGS.start + ARGS.kw * hours)
        else:
            code, body = 404, "<html><head><title>404</title></head><body>Not Found</body></html>\n"
        data = body.encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", "text/html; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)


if __name__ == "__main__":
    ap = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    ap.add_argument("--host", default="127.0.0.2")
    ap.add_argument("--port", type=int, default=80)
    ap.add_argument("--start", type=float, default=30110.09)
    ap.add_argument("--kw", type=float, default=5.0)
    ARGS = ap.parse_args()
    STARTED = time.monotonic()
    ThreadingHTTPServer((ARGS.host, ARGS.port), Handler).serve_forever()
