#!/usr/bin/env python3
"""Stand-in for the outside HTTP hosts of CfdDataLoader: the broker's REST trading gateway (live
and demo), the update server's manifest folder and the IP echo service.

    python3 httpserver.py BROKER_SEED MANIFEST_FOLDER [PORT]     (PORT defaults to 18080, 127.0.0.1)

  /live/... and /demo/...          broker gateway: POST/DELETE /session, GET /prices/{epic},
                                   GET /history/transactions (accounts and series from BROKER_SEED)
  /download/CfdDataLoader/<file>   files of MANIFEST_FOLDER (the deployment manifests)
  /ip                              the caller's address, as an IP echo service answers it
"""
import json
import os
import secrets
import sys
from datetime import datetime, timedelta
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlparse

SEED_FILE, MANIFESTS = sys.argv[1], sys.argv[2]
PORT = int(sys.argv[3]) if len(sys.argv) > 3 else 18080
with open(SEED_FILE, encoding="utf-8") as f:
    SEED = json.load(f)
SESSIONS = {}      # (CST, X-SECURITY-TOKEN) -> account


def parse_time(text):
    return datetime.strptime(text.replace("/", "-")[:19], "%Y-%m-%dT%H:%M:%S" if "T" in text else "%Y-%m-%d %H:%M:%S")


RESOLUTIONS = {"MINUTE": 1, "MINUTE_2": 2, "MINUTE_3": 3, "MINUTE_5": 5, "MINUTE_10": 10, "MINUTE_15": 15, "MINUTE_30": 30,
               "HOUR": 60, "HOUR_2": 120, "HOUR_3": 180, "HOUR_4": 240, "DAY": 1440, "WEEK": 10080}


def series(spec, minutes):
    """The candles of one market at the given resolution, from the seed's start to its end."""
    time, end, level, step = parse_time(spec["start"]), parse_time(spec["end"]), spec["open"], 0
    while time <= end:
        close = round(level + (step % 7 - 3) * spec["tick"], 2)
        price = lambda bid: {"bid": bid, "ask": round(bid + spec["spread"], 2), "lastTraded": None}
        yield {"snapshotTime": time.strftime("%Y/%m/%d %H:%M:%S"), "snapshotTimeUTC": time.strftime("%Y-%m-%dT%H:%M:%S"),
               "openPrice": price(level), "closePrice": price(close), "highPrice": price(round(max(level, close) + spec["tick"], 2)),
               "lowPrice": price(round(min(level, close) - spec["tick"], 2)), "lastTradedVolume": 100 + step}
        level, time, step = close, time + timedelta(minutes=minutes), step + 1


def transactions(account):
    """The account's transaction history, spec['count'] trades every spec['hours'] hours from start."""
    spec, time = account["transactions"], parse_time(account["transactions"]["start"])
    for number in range(spec["count"]):
        pnl = round((number % 5 - 2) * 12.5, 2)
        yield {"date": time.strftime("%Y-%m-%d"), "dateUtc": time.strftime("%Y-%m-%dT%H:%M:%S"),
               "openDateUtc": (time - timedelta(hours=1)).strftime("%Y-%m-%dT%H:%M:%S"), "instrumentName": spec["instrument"],
               "period": "-", "profitAndLoss": "%s%.2f" % (account["currency"], pnl), "transactionType": "DEAL",
               "reference": "%s-%04d" % (account["accountId"], number + 1), "openLevel": "11500.0", "closeLevel": str(11500.0 + pnl),
               "size": "+1", "currency": account["currency"], "cashTransaction": False}
        time += timedelta(hours=spec["hours"])


def page(items, query, key, extra):
    size, number = int(query.get("pageSize", ["20"])[0]), int(query.get("pageNumber", ["1"])[0])
    total_pages = max(1, -(-len(items) // size))
    body = {key: items[(number - 1) * size:number * size], "metadata": {"pageData": {"pageSize": size, "pageNumber": number, "totalPages": total_pages}, "size": len(items)}}
    body.update(extra)
    return body


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, body, headers=None, content_type="application/json"):
        data = (json.dumps(body) if content_type == "application/json" else body).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        self.send_header("Content-Length", str(len(data)))
        for name, value in (headers or {}).items():
            self.send_header(name, value)
        self.end_headers()
        self.wfile.write(data)

    def session(self):
        account = SESSIONS.get((self.headers.get("CST"), self.headers.get("X-SECURITY-TOKEN")))
        if account is None or account["apiKey"] != self.headers.get("X-IG-API-KEY"):
            self.answer(401, {"errorCode": "error.security.client-token-invalid"})
        return account

    def gateway(self):
        url = urlparse(self.path)
        parts = url.path.strip("/").split("/")
        if len(parts) < 2 or parts[0] not in ("live", "demo"):
            return None
        return parts[0], "/" + "/".join(parts[1:]), parse_qs(url.query)

    def do_POST(self):
        route = self.gateway()
        if not route or route[1] != "/session":
            return self.answer(404, {"errorCode": "error.not-found"})
        body = json.loads(self.rfile.read(int(self.headers.get("Content-Length", 0))) or b"{}")
        for account in SEED["accounts"]:
            if account["environment"] == route[0] and account["identifier"] == body.get("identifier"):
                if account["apiKey"] != self.headers.get("X-IG-API-KEY"):
                    return self.answer(403, {"errorCode": "error.security.api-key-invalid"})
                if account["password"] != body.get("password"):
                    return self.answer(401, {"errorCode": "error.security.invalid-details"})
                tokens = (secrets.token_hex(16), secrets.token_hex(16))
                SESSIONS[tokens] = account
                return self.answer(200, {
                    "currentAccountId": account["accountId"], "currencyIsoCode": account["currency"], "clientId": account["clientId"],
                    "accounts": [{"accountId": account["accountId"], "accountName": account["accountName"], "preferred": True}]
                                + [dict(other, preferred=False) for other in account.get("otherAccounts", [])],
                    "accountInfo": account["accountInfo"]}, {"CST": tokens[0], "X-SECURITY-TOKEN": tokens[1]})
        self.answer(401, {"errorCode": "error.security.invalid-details"})

    def do_DELETE(self):
        route = self.gateway()
        if not route or route[1] != "/session":
            return self.answer(404, {"errorCode": "error.not-found"})
        if self.session() is not None:
            del SESSIONS[(self.headers.get("CST"), self.headers.get("X-SECURITY-TOKEN"))]
            self.answer(204, "", content_type="text/plain")

    def do_GET(self):
        if self.path == "/ip":
            return self.answer(200, self.client_address[0], content_type="text/plain")
        if self.path.startswith("/download/CfdDataLoader/"):
            name = os.path.normpath(self.path[len("/download/CfdDataLoader/"):]).lstrip("./")
            file_name = os.path.join(MANIFESTS, name)
            if os.path.isfile(file_name):
                with open(file_name, encoding="utf-8") as f:
                    return self.answer(200, f.read(), content_type="application/xml")
            return self.answer(404, "not found", content_type="text/plain")
        route = self.gateway()
        if not route:
            return self.answer(404, {"errorCode": "error.not-found"})
        _, path, query = route
        account = self.session()
        if account is None:
            return
        try:
            start, end = parse_time(query["from"][0]), parse_time(query["to"][0])
        except (KeyError, ValueError):
            return self.answer(400, {"errorCode": "error.malformed.date"})
        if path.startswith("/prices/"):
            market = SEED["markets"].get(path[len("/prices/"):])
            if market is None:
                return self.answer(404, {"errorCode": "error.price-history.io-exception"})
            minutes = RESOLUTIONS.get(query.get("resolution", ["MINUTE"])[0])
            if minutes is None:
                return self.answer(400, {"errorCode": "error.malformed.resolution"})
            candles = [c for c in series(market, minutes) if start <= parse_time(c["snapshotTime"]) <= end]
            return self.answer(200, page(candles, query, "prices", {"instrumentType": market["instrumentType"]}))
        if path == "/history/transactions":
            items = [t for t in transactions(account) if start <= parse_time(t["dateUtc"]) <= end]
            return self.answer(200, page(items, query, "transactions", {}))
        self.answer(404, {"errorCode": "error.not-found"})

    def log_message(self, fmt, *args):
        sys.stderr.write("%s %s\n" % (self.command, self.path))


if __name__ == "__main__":
    print("HTTP stand-in on 127.0.0.1:%d" % PORT, flush=True)
    ThreadingHTTPServer(("127.0.0.1", PORT), Handler).serve_forever()
