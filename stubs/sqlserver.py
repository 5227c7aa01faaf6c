#!/usr/bin/env python3
"""Stand-in for the SQL Server backend of CfdDataLoader (stored procedures ADMIN.* and STAGE.*).

Speaks the part of TDS 7.4 that System.Data.SqlClient uses here (PRELOGIN without encryption,
LOGIN7, SQL batches with the staging INSERTs, RPC calls of the stored procedures) and does the
work of each procedure on data kept in a JSON file: loaded at start, written after every change.

    python3 sqlserver.py DATAFILE [PORT]      (PORT defaults to 14330, bound to 127.0.0.1)
"""
import json
import os
import re
import socketserver
import struct
import sys
import threading
from datetime import datetime

DATA_FILE = sys.argv[1] if len(sys.argv) > 1 else "sqlserver-data.json"
PORT = int(sys.argv[2]) if len(sys.argv) > 2 else 14330
LOCK = threading.Lock()
with open(DATA_FILE, encoding="utf-8") as f:
    DB = json.load(f)
COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])


def save():
    """Writes a copy and moves it over the data file, so a reader never sees it half written."""
    with open(DATA_FILE + ".tmp", "w", encoding="utf-8") as f:
        json.dump(DB, f, indent=1)
    os.replace(DATA_FILE + ".tmp", DATA_FILE)


class ProcError(Exception):
    pass


# ---------------------------------------------------------------- TDS encoding helpers
def b_varchar(text):
    data = text.encode("utf-16-le")
    return bytes([len(text)]) + data


def us_varchar(text):
    return struct.pack("<H", len(text)) + text.encode("utf-16-le")


def done(token, status=0, rowcount=0, curcmd=0):
    return bytes([token]) + struct.pack("<HHQ", status, curcmd, rowcount)


def error_token(message, number=50000, severity=16):
    body = struct.pack("<iBB", number, 1, severity) + us_varchar(message) + b_varchar("CFDSTUB") + b_varchar("") + struct.pack("<i", 1)
    return bytes([0xAA]) + struct.pack("<H", len(body)) + body


def envchange(kind, new, old):
    body = bytes([kind]) + new + old
    return bytes([0xE3]) + struct.pack("<H", len(body)) + body


def type_info(value):
    """TYPE_INFO and value encoder for a result column or output value."""
    if isinstance(value, float):
        return bytes([0x6D, 8]), lambda v: b"\x00" if v is None else bytes([8]) + struct.pack("<d", float(v))
    if isinstance(value, int):
        return bytes([0x26, 4]), lambda v: b"\x00" if v is None else bytes([4]) + struct.pack("<i", int(v))
    return (bytes([0xE7]) + struct.pack("<H", 8000) + COLLATION,
            lambda v: b"\xff\xff" if v is None else struct.pack("<H", len(str(v).encode("utf-16-le"))) + str(v).encode("utf-16-le"))


def result_set(columns, rows):
    """COLMETADATA + ROWs; the column types come from the first value of each column's sample."""
    meta = bytes([0x81]) + struct.pack("<H", len(columns))
    encoders = []
    for name, sample in columns:
        info, enc = type_info(sample)
        encoders.append(enc)
        meta += struct.pack("<IH", 0, 0x0001) + info + b_varchar(name)
    out = meta
    for row in rows:
        out += bytes([0xD1]) + b"".join(enc(v) for enc, v in zip(encoders, row))
    return out


def return_value(ordinal, name, param_type, value):
    if param_type == 0x6D:
        info = bytes([0x6D, 8])
        data = b"\x00" if value is None else bytes([8]) + struct.pack("<d", float(value))
    else:
        raw = b"" if value is None else str(value).encode("latin-1")
        info = bytes([0xAF]) + struct.pack("<H", max(len(raw), 1)) + COLLATION
        data = b"\xff\xff" if value is None else struct.pack("<H", len(raw)) + raw
    return bytes([0xAC]) + struct.pack("<H", ordinal) + b_varchar(name) + bytes([1]) + struct.pack("<IH", 0, 0) + info + data


# ---------------------------------------------------------------- TDS decoding helpers
class Reader:
    def __init__(self, data):
        self.data, self.pos = data, 0

    def take(self, n):
        chunk = self.data[self.pos:self.pos + n]
        self.pos += n
        return chunk

    def byte(self):
        return self.take(1)[0]

    def ushort(self):
        return struct.unpack("<H", self.take(2))[0]

    def skip_all_headers(self):
        total = struct.unpack("<I", self.data[self.pos:self.pos + 4])[0]
        self.pos += total


def read_param(r):
    name = r.take(r.byte() * 2).decode("utf-16-le")
    status = r.byte()
    t = r.byte()
    if t in (0xAF, 0xA7, 0xE7, 0xEF, 0xA5, 0xAD):       # (N)(VAR)CHAR, (VAR)BINARY
        r.ushort()
        if t in (0xAF, 0xA7, 0xE7, 0xEF):
            r.take(5)
        length = r.ushort()
        raw = None if length == 0xFFFF else r.take(length)
        if raw is None:
            value = None
        elif t in (0xE7, 0xEF):
            value = raw.decode("utf-16-le")
        else:
            value = raw.decode("latin-1")
    elif t in (0x6D, 0x26, 0x68, 0x6E):                   # FLTN, INTN, BITN, MONEYN
        r.byte()
        length = r.byte()
        raw = r.take(length)
        if length == 0:
            value = None
        elif t == 0x6D:
            value = struct.unpack("<d" if length == 8 else "<f", raw)[0]
        else:
            value = int.from_bytes(raw, "little", signed=True)
    else:
        raise ProcError("Parameter type 0x%02X is not supported by the stand-in." % t)
    return name, status, t, value


# ---------------------------------------------------------------- the stored procedures
def text(value):
    return "" if value is None else str(value).strip()


def user_of(p):
    email, token = text(p.get("@UserEmailAddress")), text(p.get("@AuthenticationToken"))
    for user in DB["users"]:
        if user["email"].lower() == email.lower() and user["token"] == token:
            return user
    raise ProcError("Invalid UserEmailAddress or AuthenticationToken.")


def account_by_id(account_id, user=None):
    for account in DB["accounts"]:
        if account["AccountID"] == int(account_id) and (user is None or account["email"] == user["email"]):
            return account
    raise ProcError("Account %s does not exist." % account_id)


def account_by_reference(user, reference):
    for account in DB["accounts"]:
        if account["email"] == user["email"] and account["Account"] == text(reference):
            return account
    raise ProcError("Account %s does not exist." % text(reference))


def own_accounts(user):
    return sorted((a for a in DB["accounts"] if a["email"] == user["email"]), key=lambda a: a["SortOrder"])


def holds_data(account):
    return any(t["Account"] == account["Account"] and t["email"] == account["email"] for t in DB["transactions"])


ACCOUNT_COLUMNS = [("AccountID", 0), ("Account", ""), ("Description", ""), ("Type", ""), ("Currency", ""),
                   ("APIKEY", ""), ("APIUSER", ""), ("APIPASSWORD", ""), ("APISERVICEACTIVE", 0),
                   ("APILASTSYNCHRONIZED", ""), ("DeleteButtonText", "")]


def evaluate_token(p, out):
    email = text(p.get("@UserEmailAddress"))
    for user in DB["users"]:
        if user["email"].lower() == email.lower():
            out["@AuthenticationToken"] = user["token"]
            return None
    raise ProcError("Unknown UserEmailAddress %s." % email)


def get_account_data(p, out):
    rows = []
    for a in own_accounts(user_of(p)):
        rows.append([a["AccountID"], a["Account"], a["Description"], a["Type"], a["Currency"], a["APIKEY"],
                     a["APIUSER"], a["APIPASSWORD"], a["APISERVICEACTIVE"], a["APILASTSYNCHRONIZED"],
                     "" if holds_data(a) else "Delete"])
    return ACCOUNT_COLUMNS, rows


def add_account_data(p, out):
    user = user_of(p)
    reference = text(p.get("@AccountReference"))
    if any(a["Account"] == reference and a["email"] == user["email"] for a in DB["accounts"]):
        raise ProcError("Account %s exists already." % reference)
    DB["accounts"].append({
        "AccountID": max([a["AccountID"] for a in DB["accounts"]] + [0]) + 1, "email": user["email"],
        "Account": reference, "Description": text(p.get("@AccountName")),
        "Type": "DEMO" if int(p.get("@IsDemoAccount") or 0) == 1 else "LIVE", "Currency": "",
        "APIKEY": "", "APIUSER": "", "APIPASSWORD": "", "APISERVICEACTIVE": 0,
        "APILASTSYNCHRONIZED": "2000-01-01 00:00:00", "IsUploadLocked": 0, "UploadLockedBy": "",
        "SortOrder": max([a["SortOrder"] for a in own_accounts(user)] + [0]) + 1})


def delete_account_data(p, out):
    account = account_by_id(p["@AccountID"], user_of(p))
    if holds_data(account):
        raise ProcError("Account %s holds imported data and cannot be deleted." % account["Account"])
    DB["accounts"].remove(account)


def update_account_name(p, out):
    account_by_id(p["@AccountID"])["Description"] = text(p.get("@NewAccountName"))


def update_account_api_data(p, out):
    account = account_by_id(p["@AccountID"])
    account["APIKEY"], account["APIUSER"], account["APIPASSWORD"] = (text(p.get("@NewApiKey")), text(p.get("@NewApiUser")),
                                                                     text(p.get("@NewApiPassword")))


def update_account_service_active(p, out):
    account_by_id(p["@AccountID"])["APISERVICEACTIVE"] = int(p["@NewServiceActive"])


def reorder_account_data(p, out):
    user = user_of(p)
    accounts = own_accounts(user)
    account = account_by_id(p["@AccountID"], user)
    index = accounts.index(account)
    other = index - 1 if int(p["@Direction"]) == 1 else index + 1
    if 0 <= other < len(accounts):
        account["SortOrder"], accounts[other]["SortOrder"] = accounts[other]["SortOrder"], account["SortOrder"]


def get_account_lock(p, out):
    out["@IsUploadLocked"] = account_by_reference(user_of(p), p.get("@AccountReference"))["IsUploadLocked"]


def update_account_lock(p, out):
    account = account_by_reference(user_of(p), p.get("@AccountReference"))
    account["IsUploadLocked"], account["UploadLockedBy"] = int(p["@IsUploadLocked"]), text(p.get("@UploadLockedBy"))


def create_new_upload(p, out):
    user = user_of(p)
    queue_id = max([u["ActivityQueueID"] for u in DB["uploads"]] + [0]) + 1
    DB["uploads"].append({"ActivityQueueID": queue_id, "email": user["email"], "FileName": text(p.get("@FileName")),
                          "Account": text(p.get("@Account")), "RowCount": int(p.get("@RowCount") or 0),
                          "CreatedAt": datetime.now().strftime("%Y-%m-%d %H:%M:%S")})
    out["@NewActivityQueueID"] = queue_id


def upload_of(p):
    for upload in DB["uploads"]:
        if upload["ActivityQueueID"] == int(p["@ActivityQueueID"]):
            return upload
    raise ProcError("ActivityQueueID %s does not exist." % p["@ActivityQueueID"])


def do_import_direct(p, out):
    upload = upload_of(p)
    staged = [s for s in DB["stage_transactions"] if s["FK_ActivityQueue"] == upload["ActivityQueueID"]]
    known = {(t["email"], t["Account"], t["Reference"]) for t in DB["transactions"]}
    for row in staged:
        key = (upload["email"], row["Account"], row["Reference"])
        if key not in known:
            known.add(key)
            DB["transactions"].append(dict(row, email=upload["email"]))
        DB["stage_transactions"].remove(row)
    if upload["FileName"] == "SERVICE/IG-API":
        for account in DB["accounts"]:
            if account["email"] == upload["email"] and account["Account"] == upload["Account"]:
                account["APILASTSYNCHRONIZED"] = upload["CreatedAt"]


def do_import_chart_data(p, out):
    upload = upload_of(p)
    staged = [s for s in DB["stage_chartdata"] if s["FK_ActivityQueue"] == upload["ActivityQueueID"]]
    index = {(c["Instrument"], c["CandleTime"]): i for i, c in enumerate(DB["chartdata"])}
    for row in staged:
        key = (row["Instrument"], row["CandleTime"])
        if key in index:
            DB["chartdata"][index[key]] = row
        else:
            index[key] = len(DB["chartdata"])
            DB["chartdata"].append(row)
        DB["stage_chartdata"].remove(row)


MAPPING_FIELDS = ["InstrumentName", "StockExchange", "IndexName", "RegularTimeStart", "RegularTimeEnd"]


def check_exist_mapping(p, out):
    out["@TradingViewMappingExists"] = 1 if text(p.get("@FileName")) in DB["mappings"] else 0


def get_mapping(p, out):
    mapping = DB["mappings"].get(text(p.get("@FileName")), {})
    out["@TradingViewMappingID"] = mapping.get("ID", 0)
    for field in MAPPING_FIELDS:
        out["@" + field] = mapping.get(field, "")


def create_mapping(p, out):
    name = text(p.get("@FileName"))
    mapping = DB["mappings"].setdefault(name, {"ID": max([m["ID"] for m in DB["mappings"].values()] + [0]) + 1})
    for field in MAPPING_FIELDS:
        mapping[field] = text(p.get("@" + field))


PROCEDURES = {
    "ADMIN.EvaluateToken": evaluate_token, "ADMIN.GetAccountData": get_account_data,
    "ADMIN.AddAccountData": add_account_data, "ADMIN.DeleteAccountData": delete_account_data,
    "ADMIN.UpdateAccountName": update_account_name, "ADMIN.UpdateAccountApiData": update_account_api_data,
    "ADMIN.UpdateAccountServiceActive": update_account_service_active, "ADMIN.ReorderAccountData": reorder_account_data,
    "ADMIN.GetAccountLock": get_account_lock, "ADMIN.UpdateAccountLock": update_account_lock,
    "ADMIN.CreateNewUploadFromFile": create_new_upload, "STAGE.DoImportDirect": do_import_direct,
    "STAGE.DoImportChartData": do_import_chart_data, "ADMIN.CheckExistTradingViewMapping": check_exist_mapping,
    "ADMIN.GetTradingViewMapping": get_mapping, "ADMIN.CreateTradingViewMapping": create_mapping,
}

# ---------------------------------------------------------------- the staging INSERTs
INSERT = re.compile(r"^\s*INSERT\s+INTO\s+\[STAGE\]\.\[(\w+)\]\s*\((.*?)\)\s*VALUES\s*\((.*)\)\s*;?\s*$", re.S | re.I)
STAGE_TABLES = {"TransactionsUpload": "stage_transactions", "ChartDataUpload": "stage_chartdata"}


def sql_values(text_):
    values, i = [], 0
    while i < len(text_):
        c = text_[i]
        if c in " \t\r\n,":
            i += 1
        elif c == "'":
            i, chars = i + 1, []
            while True:
                if text_[i] == "'" and text_[i + 1:i + 2] == "'":
                    chars.append("'")
                    i += 2
                elif text_[i] == "'":
                    i += 1
                    break
                else:
                    chars.append(text_[i])
                    i += 1
            values.append("".join(chars))
        else:
            j = i
            while j < len(text_) and text_[j] not in ",":
                j += 1
            token = text_[i:j].strip()
            values.append(None if token.upper() == "NULL" else int(token) if re.fullmatch(r"-?\d+", token) else float(token))
            i = j
    return values


def run_batch(sql):
    match = INSERT.match(sql)
    if not match or match.group(1) not in STAGE_TABLES:
        raise ProcError("Statement not supported by the stand-in: %s" % sql.strip()[:80])
    columns = [c.strip().strip("[]") for c in match.group(2).split(",")]
    values = sql_values(match.group(3))
    if len(columns) != len(values):
        raise ProcError("There are fewer columns in the INSERT statement than values specified in the VALUES clause.")
    DB[STAGE_TABLES[match.group(1)]].append(dict(zip(columns, values)))
    return 1


# ---------------------------------------------------------------- the connection
class Handler(socketserver.BaseRequestHandler):
    def read_message(self):
        data, kind = b"", None
        while True:
            header = self.recv_exact(8)
            if header is None:
                return None, None
            kind, status, length = header[0], header[1], struct.unpack(">H", header[2:4])[0]
            data += self.recv_exact(length - 8)
            if status & 0x01:
                return kind, data

    def recv_exact(self, n):
        buf = b""
        while len(buf) < n:
            chunk = self.request.recv(n - len(buf))
            if not chunk:
                return None
            buf += chunk
        return buf

    def send(self, payload, kind=0x04):
        size, packet_id = 4088, 1
        for start in range(0, max(len(payload), 1), size):
            chunk = payload[start:start + size]
            last = start + size >= len(payload)
            self.request.sendall(struct.pack(">BBHHBB", kind, 1 if last else 0, len(chunk) + 8, 0, packet_id % 256, 0) + chunk)
            packet_id += 1

    def handle(self):
        while True:
            kind, data = self.read_message()
            if kind is None:
                return
            if kind == 0x12:
                self.send(self.prelogin())
            elif kind == 0x10:
                if not self.login(data):
                    return
            elif kind == 0x01:
                self.send(self.batch(data))
            elif kind == 0x03:
                self.send(self.rpc(data))
            elif kind == 0x06:
                self.send(done(0xFD, 0x0020))

    def prelogin(self):
        options = [(0x00, bytes([14, 0, 0, 0, 0, 0])), (0x01, bytes([0x02]))]
        offset, head, body = 5 * len(options) + 1, b"", b""
        for token, value in options:
            head += struct.pack(">BHH", token, offset + len(body), len(value))
            body += value
        return head + b"\xff" + body

    def login(self, data):
        def field(pos):
            offset, count = struct.unpack("<HH", data[pos:pos + 4])
            return data[offset:offset + count * 2]
        user = field(40).decode("utf-16-le")
        password = bytes((((b ^ 0xA5) & 0x0F) << 4) | ((b ^ 0xA5) >> 4) for b in field(44)).decode("utf-16-le")
        database = field(68).decode("utf-16-le") or "master"
        if DB["logins"].get(user) != password:
            self.send(error_token("Login failed for user '%s'." % user, 18456, 14) + done(0xFD, 0x0002))
            return False
        ack_body = bytes([1]) + bytes([0x74, 0, 0, 4]) + b_varchar("CfdDataStub") + bytes([14, 0, 0, 0])
        self.send(bytes([0xAD]) + struct.pack("<H", len(ack_body)) + ack_body
                  + envchange(1, b_varchar(database), b_varchar("master"))
                  + envchange(7, bytes([5]) + COLLATION, b"\x00")
                  + envchange(4, b_varchar("4096"), b_varchar("4096"))
                  + done(0xFD))
        return True

    def batch(self, data):
        r = Reader(data)
        r.skip_all_headers()
        sql = data[r.pos:].decode("utf-16-le")
        try:
            with LOCK:
                count = run_batch(sql)
                save()
            return done(0xFD, 0x0010, count)
        except (ProcError, ValueError, IndexError) as ex:
            return error_token(str(ex), 110 if "columns" in str(ex) else 50000) + done(0xFD, 0x0002)

    def rpc(self, data):
        r = Reader(data)
        r.skip_all_headers()
        name = r.take(r.ushort() * 2).decode("utf-16-le")
        r.ushort()
        params, order = {}, []
        try:
            while r.pos < len(data):
                pname, status, ptype, value = read_param(r)
                params[pname] = value
                order.append((pname, status, ptype))
            procedure = PROCEDURES.get(re.sub(r"[\[\]]|^dbo\.", "", name))
            if procedure is None:
                raise ProcError("Could not find stored procedure '%s'." % name)
            out = {}
            with LOCK:
                result = procedure(params, out)
                save()
        except ProcError as ex:
            return error_token(str(ex)) + done(0xFE, 0x0002)
        payload = b""
        if result:
            columns, rows = result
            payload += result_set(columns, rows) + done(0xFF, 0x0010, len(rows))
        payload += bytes([0x79]) + struct.pack("<i", 0)
        for ordinal, (pname, status, ptype) in enumerate(order):
            if status & 0x01:
                payload += return_value(ordinal, pname, ptype, out.get(pname))
        return payload + done(0xFE)


class Server(socketserver.ThreadingMixIn, socketserver.TCPServer):
    allow_reuse_address = True
    daemon_threads = True


if __name__ == "__main__":
    print("SQL Server stand-in on 127.0.0.1:%d with %s" % (PORT, DATA_FILE), flush=True)
    Server(("127.0.0.1", PORT), Handler).serve_forever()
