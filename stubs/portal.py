"""Stand-in for the Photon solar-monitoring portal (photon-control.net), serving only what
the program uses: login/logout on /pages/status.aspx, /pages/chartdata.aspx that makes a
yield table available, and the table itself under /WebCharts/NAME.txt. Yields are computed.

    python3 stubs/portal.py [--host 127.0.0.1] [--port 8088]
"""
import argparse, calendar, html, math, random, secrets
from datetime import date
from http.cookies import SimpleCookie
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit

ACCOUNTS = {"10001": "<ZUGANGSCODE_1>", "10002": "<ZUGANGSCODE_2>"}
PLANTS = {1596: ("10001", 11.27), 1675: ("10002", 29.88), 1665: ("10002", 84.04)}  # id: owner, kWp
SESSIONS = {}  # session id -> logged-in KdNr or None
FILES = {}     # made WebCharts file name -> text
STATUS = "/pages/status.aspx?lang=1"


def day_yield(pid, day):
    """kWh of plant pid on date day (3 decimals), None for today and later."""
    if day >= date.today():
        return None
    doy = day.timetuple().tm_yday
    season = 1 + 0.75 * math.cos(2 * math.pi * (doy - 172) / 365)  # 0.25 (Dec) .. 1.75 (Jun), mean 1
    # Weather 0.3 .. 1.7 (mean 1): mostly the day's regional weather, partly the plant's own.
    u = 0.8 * random.Random(str(day)).random() + 0.2 * random.Random(f"{pid}/{day}").random()
    return round(PLANTS[pid][1] * 950 / 365 * season * (0.3 + 1.4 * u), 3)


def day_table(pid, y, m):
    days = ((d, day_yield(pid, date(y, m, d))) for d in range(1, calendar.monthrange(y, m)[1] + 1))
    return [(d, v) for d, v in days if v is not None]


def month_table(pid, y):
    months = ((m, day_table(pid, y, m)) for m in range(1, 13))
    return [(m, round(sum(v for _, v in t), 3)) for m, t in months if t]


def minute_table(pid, day):
    """(minute of day, W) every 5 minutes between sunrise and sunset, energy = day's yield."""
    e = day_yield(pid, day)
    if e is None:
        return []
    half = 6 + 2.1 * math.sin(2 * math.pi * (day.timetuple().tm_yday - 80) / 365)  # half day length, h
    rise = 13 - half
    steps = range(math.ceil(rise * 12), math.floor((13 + half) * 12) + 1)  # 5-minute steps
    shape = {s: math.sin(math.pi * (s / 12 - rise) / (2 * half)) ** 2 for s in steps}
    total = round(e * 12000)  # W x 5-minute steps making e kWh
    watts = {s: round(total * v / sum(shape.values())) for s, v in shape.items()}
    watts[max(watts, key=watts.get)] += total - sum(watts.values())  # rounding rest to the peak
    return [(s * 5, w) for s, w in watts.items() if w > 0]


def make_file(pid, y, m, d, group):
    """Name and text of a WebCharts file; raises ValueError for an invalid date or group."""
    if group == "t":
        rows, m, d = day_table(pid, y, m), m, 0
    elif group == "m":
        rows, m, d = month_table(pid, y), 0, 0
    elif group == "min":
        rows = [(f"{t // 60:02d}:{t % 60:02d}", w) for t, w in minute_table(pid, date(y, m, d))]
    else:
        raise ValueError(group)
    fmt = "{};{}\n" if group == "min" else "{};{:.3f}\n"
    return f"{pid}_{y}_{m}_{d}_{group}.txt", "".join(fmt.format(*r) for r in rows)


def page(title, body):
    return (f'<!DOCTYPE html>\n<html><head><meta charset="utf-8"><title>{title}</title></head>'
            f"<body>\n<h1>{title}</h1>\n{body}\n</body></html>\n")


def status_page(kdnr, note=""):
    if kdnr:
        return page("Photon Status", f"<p>Angemeldet: KdNr {kdnr}</p>\n"
                    f'<form method="post" action="{STATUS}">\n'
                    '<input type="submit" id="userLogin_btnLogout" name="userLogin_btnLogout" value="Abmelden">\n</form>')
    return page("Photon Login", (f"<p>{note}</p>\n" if note else "") +
                f'<form method="post" action="{STATUS}">\n'
                'KdNr <input type="text" id="userLogin_txtKdNr" name="userLogin_txtKdNr">\n'
                'Zugangscode <input type="password" id="userLogin_txtZugangsCode" name="userLogin_txtZugangsCode">\n'
                '<input type="submit" id="userLogin_btnLogin" name="userLogin_btnLogin" value="Login">\n</form>')


class Handler(BaseHTTPRequestHandler):
    def session(self):
        c = SimpleCookie(self.headers.get("Cookie", ""))
        sid = c["ASP.NET_SessionId"].value if "ASP.NET_SessionId" in c else None
        self.new_sid = sid not in SESSIONS
        if self.new_sid:
            sid = secrets.token_hex(12)
            SESSIONS[sid] = None
        return sid

    def send(self, code, text, ctype="text/html; charset=utf-8"):
        body = text.encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        if getattr(self, "new_sid", False):
            self.send_header("Set-Cookie", f"ASP.NET_SessionId={self.sid}; path=/; HttpOnly")
        self.end_headers()
        self.wfile.write(body)

    def do_GET(self):
        url = urlsplit(self.path)
        path, q = url.path.lower(), parse_qs(url.query)
        if url.path.startswith("/WebCharts/") and url.path[11:] in FILES:
            return self.send(200, FILES[url.path[11:]], "text/plain; charset=utf-8")
        self.sid = self.session()
        kdnr = SESSIONS[self.sid]
        if path == "/pages/status.aspx":
            return self.send(200, status_page(kdnr))
        if path == "/pages/chartdata.aspx":
            arg = lambda k: q.get(k, [""])[0]
            try:
                pid = int(arg("id"))
                if not kdnr or PLANTS.get(pid, ("",))[0] != kdnr:
                    return self.send(200, page("Photon Chart", "<p>Keine Berechtigung</p>"))
                name, text = make_file(pid, int(arg("y")), int(arg("m")), int(arg("d")), arg("group"))
            except ValueError:
                return self.send(200, page("Photon Chart", "<p>Ung&uuml;ltige Anfrage</p>"))
            FILES[name] = text
            return self.send(200, page("Photon Chart", f"<p>{html.escape(arg('chartTitle'))}</p>\n"
                                       f'<p><a href="/WebCharts/{name}">{name}</a></p>'))
        self.send(404, page("404 Not Found", "<p>Nicht gefunden</p>"))

    def do_POST(self):
        raw = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        if urlsplit(self.path).path.lower() != "/pages/status.aspx":
            return self.send(404, page("404 Not Found", "<p>Nicht gefunden</p>"))
        form = parse_qs(raw.decode("utf-8", "replace"), keep_blank_values=True)
        self.sid = self.session()
        kdnr = form.get("userLogin_txtKdNr", [None])[0]
        if kdnr is None:  # the logout form (its button's name may be missing)
            SESSIONS[self.sid] = None
            return self.send(200, status_page(None))
        ok = ACCOUNTS.get(kdnr) == form.get("userLogin_txtZugangsCode", [""])[0]
        SESSIONS[self.sid] = kdnr if ok else None
        self.send(200, status_page(SESSIONS[self.sid], "" if ok else "Anmeldung fehlgeschlagen"))


if __name__ == "__main__":
    ap = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    ap.add_argument("--host", default="127.0.0.1")
    ap.add_argument("--port", type=int, default=8088)
    a = ap.parse_args()
    ThreadingHTTPServer((a.host, a.port), Handler).serve_forever()
