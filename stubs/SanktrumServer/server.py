#!/usr/bin/env python3
"""Stand-in for the game server of 013_Sanktrum (the real one can't be had).

It speaks the client's TCP protocol (framing, packet ids, acknowledgements, zlib packing above 32 bytes,
the fixed-size records) and answers each request from a small state of its own: accounts (register hands
out a new UIN, authorise checks UIN and password), one party with a map, each player's units and castle,
and what the client asks it to change (a move applied, a build or rename recorded, a message passed on, a
vote or user password stored). It is no game engine: no combat rules, no AI, no ticks.

    python3 server.py [--port 8887] [--host 127.0.0.1] [--state FILE]

Accounts 1001 / "alpha" and 1002 / "beta" exist from the start. A second, closed party is listed (its
details browse) but refuses to be joined; each player's first unit carries one artefact. Everything it is
asked to change is written to the log on standard output; --state names a JSON file the accounts are kept
in across runs. To try the client's 80 s timeout, stop the process (kill -STOP <pid>; kill -CONT resumes).
"""
import argparse, json, os, socket, socketserver, struct, sys, threading, time, zlib

PKT_VERSION, PKT_PARAMS, PKT_DATA, PKT_PACKED = 0x20, 0x08, 0x04, 0x02

# client -> server
CMD_ACK, CMD_LOGIN, CMD_PING, CMD_AUTHORIZE, CMD_REGISTER_USER, CMD_LOGOFF = 500, 501, 504, 506, 505, 508
CMD_MAP, CMD_ARMY_SYNC, CMD_MOVE_UNIT, CMD_CASTLE, CMD_CHANGE_CASTLE_NAME = 509, 510, 511, 512, 513
CMD_CHANGE_OWNER_NAME, CMD_PLAYER_REQUEST, CMD_BUILD_REQUEST, CMD_BUILD_UNIT = 514, 515, 520, 521
CMD_CANCEL_UNIT, CMD_CASTLE_UPGRADE, CMD_PRIVATE_MESSAGE, CMD_GET_OFFLINE_MESSAGES = 522, 523, 526, 528
CMD_UNIT_TICKS, CMD_UNIT_SENTRY, CMD_SET_USER_PASSWORD, CMD_SET_VOTE, CMD_VACATION = 534, 535, 536, 537, 538
CMD_PERSONAL_INFO2, CMD_TICK_REQUEST, CMD_NEAREST_TICK_REQUEST, CMD_TEST_COMBAT_MODE = 539, 541, 542, 547
CMD_GIVE_UP, CMD_POWERUP_UNIT, CMD_GET_PROFIT, CMD_ART_REQUEST, CMD_ART_PICKUP_DROP = 551, 555, 557, 560, 561
CMD_ART_USE, CMD_ART_BURN, CMD_VERSION = 562, 563, 564
# server -> client
SVR_PONG = 1005
SVR_LOGIN_YES_NEW, SVR_REGISTRATION_SUCCESSFULL, SVR_REGISTRATION_FAILED = 1007, 1009, 1010
SVR_AUTHORIZE_FAILED, SVR_AUTHORIZE_SUCCESSFULL, SVR_GAME_DESC, SVR_LOGIN_YES_JOIN = 1011, 1012, 1013, 1015
SVR_LOGIN_NO_UNIQUE_UIN, SVR_MAP, SVR_CASTLE, SVR_MOVE_UNIT, SVR_ARMY_SYNC = 1016, 1018, 1019, 1022, 1024
SVR_PLAYER_REQUEST2, SVR_BUILD_REQUEST_START, SVR_BUILD_REQUEST, SVR_BUILD_REQUEST_END = 1030, 1035, 1036, 1037
SVR_CHANGE_OWNER_NAME, SVR_PRIVATE_MESSAGE, SVR_GOLD_SYNC, SVR_ASTERIK_MESSAGE = 1041, 1044, 1045, 1046
SVR_UNIT_SYNC_OWN, SVR_UNIT_SYNC_HIDE, SVR_UNIT_SYNC_ENEMY, SVR_UNIT_TICKS = 1049, 1050, 1051, 1057
SVR_SET_VOTE, SVR_VACATION, SVR_TICK_REQUEST, SVR_NEAREST_TICK_REQUEST = 1058, 1059, 1062, 1063
SVR_ARTS_DESC, SVR_ART_INFO, SVR_ARTF_SYNC, SVR_PLAYERS_SYNC, SVR_NOTICE = 1070, 1071, 1073, 1074, 5000
SVR_LOGIN_NO_UNIQUE_LOGIN, SVR_MDFS_SYNC = 1060, 1072

MSG_NOTICE = 4
MAP_W, MAP_H = 40, 40
PARTY_ID, PARTY_NAME, TICK_MINUTES = 7, "Stand-in party", 30
CLOSED_ID, CLOSED_NAME = 8, "Closed party"
ART_INFO_ID, ART_STAMP = 1, 3
DIRECTIONS = {1: (1, -1), 2: (1, 0), 3: (1, 1), 4: (0, 1), 5: (-1, 1), 6: (-1, 0), 7: (-1, -1), 8: (0, -1)}
# unit types the castles offer: (type, turns to build, cost)
BUILD_MENU = [(0, 2, 10), (1, 3, 20), (2, 3, 25)]


def log(*a):
    print(time.strftime("%H:%M:%S"), *a, flush=True)


def cstr(b):
    """A NUL-terminated / NUL-padded text field as the client writes it (its default encoding)."""
    return b.split(b"\0", 1)[0].decode("utf-8", "replace")


def fixed(text, size):
    return text.encode("utf-8")[:size].ljust(size, b"\0")


def terrain(x, y):
    """The party's map: plains with a lake, a forest and a range of hills (the client's terrain bytes)."""
    if (x - 28) ** 2 + (y - 10) ** 2 < 16:
        return 70            # water
    if 5 <= x <= 12 and 25 <= y <= 32:
        return 170           # forest
    if x == 20 and 15 <= y <= 30:
        return 100           # hills
    return 1 + (x * 7 + y * 3) % 32   # plains


def artefact_info():
    """ArtefactInfo, 8344 bytes: usable at once, dropable, a description and a 32x32 PNG image."""
    r = bytearray(8344)
    struct.pack_into("<IIBB", r, 0, ART_INFO_ID, ART_STAMP, 1, 1)
    r[96:96 + 5120] = fixed("<b>Amulet of the stand-in</b><br>Worn by a unit: +1 defence.", 5120)
    rows = b"".join(b"\0" + bytes([230, 170, 40, 255]) * 32 for _ in range(32))   # one colour, RGBA
    chunk = lambda kind, body: struct.pack(">I", len(body)) + kind + body + struct.pack(">I", zlib.crc32(kind + body))
    png = b"\x89PNG\r\n\x1a\n" + chunk(b"IHDR", struct.pack(">IIBBBBB", 32, 32, 8, 6, 0, 0, 0))
    png += chunk(b"IDAT", zlib.compress(rows)) + chunk(b"IEND", b"")
    r[5216:5216 + len(png)] = png
    return bytes(r)


def artefact_record(a, x, y):
    """Artefact, 53 bytes: id, the ArtefactInfo id, the cell, counters, is_artefact, worn (2)."""
    r = bytearray(53)
    struct.pack_into("<I", r, 0, a["id"])
    struct.pack_into("<H", r, 12, ART_INFO_ID)
    struct.pack_into("<HH", r, 16, x, y)
    r[28], r[29] = 1, 2 if a["unit"] else 1
    return bytes(r)


class Packet:
    def __init__(self, cmd, params=b"", data=None, pid=0):
        self.cmd, self.params, self.data, self.pid = cmd, bytearray(params), data, pid

    def p(self, i):
        return struct.unpack_from("<I", self.params.ljust(40, b"\0"), (i - 1) * 4)[0]

    def pw(self, i, c):
        return struct.unpack_from("<H", self.params.ljust(40, b"\0"), (i - 1) * 4 + (c - 1) * 2)[0]

    def pb(self, i, c):
        return self.params.ljust(40, b"\0")[(i - 1) * 4 + c - 1]


def params(**slots):
    """Builds the 40-byte parameter block: p1=u32, pw2=(u16, u16), pb4=(b, b, b, b) ... Trailing zeros cut."""
    block = bytearray(40)
    for key, v in slots.items():
        i = int(key.lstrip("pwb")) - 1
        if key.startswith("pw"):
            struct.pack_into("<HH", block, i * 4, *v)
        elif key.startswith("pb"):
            block[i * 4:i * 4 + len(v)] = bytes(v)
        else:
            struct.pack_into("<I", block, i * 4, v & 0xFFFFFFFF)
    return bytes(block).rstrip(b"\0") or b"\0"


def encode(pkt):
    """Frames a packet: header (id, version, params, data), cmd, body; bodies above 32 bytes go zlib-packed."""
    head = (pkt.pid << 6) | PKT_VERSION
    body = b""
    if pkt.params:
        head |= PKT_PARAMS
        body += bytes([len(pkt.params)]) + bytes(pkt.params)
    if pkt.data is not None:
        head |= PKT_DATA
        body += struct.pack("<H", len(pkt.data)) + pkt.data
    if len(body) > 32:
        packed = zlib.compress(body, 9)
        return struct.pack("<BHHH", head | PKT_PACKED, pkt.cmd, len(packed), len(body)) + packed
    return struct.pack("<BH", head, pkt.cmd) + body


def read_exact(sock, n):
    buf = b""
    while len(buf) < n:
        chunk = sock.recv(n - len(buf))
        if not chunk:
            raise ConnectionError("closed")
        buf += chunk
    return buf


def decode(sock):
    """Reads one packet of the client's framing (packed or not)."""
    head, cmd = struct.unpack("<BH", read_exact(sock, 3))
    pkt = Packet(cmd, pid=head >> 6)
    if head & PKT_PACKED:
        csize, usize = struct.unpack("<HH", read_exact(sock, 4))
        body = zlib.decompress(read_exact(sock, csize))[:usize]
        at = 0
        if head & PKT_PARAMS:
            n = body[0]
            pkt.params = bytearray(body[1:1 + n])
            at = 1 + n
        if head & PKT_DATA:
            n = struct.unpack_from("<H", body, at)[0]
            pkt.data = body[at + 2:at + 2 + n]
    else:
        if head & PKT_PARAMS:
            n = read_exact(sock, 1)[0]
            pkt.params = bytearray(read_exact(sock, n))
        if head & PKT_DATA:
            n = struct.unpack("<H", read_exact(sock, 2))[0]
            pkt.data = read_exact(sock, n)
    return pkt


class Game:
    """The stand-in's whole state: accounts, the one party, its players, units and castles."""

    def __init__(self, state_file=None):
        self.lock = threading.RLock()
        self.state_file = state_file
        self.accounts = {1001: {"password": "alpha"}, 1002: {"password": "beta"}}
        if state_file and os.path.exists(state_file):
            self.accounts = {int(k): v for k, v in json.load(open(state_file)).items()}
        self.players = {}        # uin -> player
        self.units = {}          # unit id -> unit
        self.castles = {}        # (x, y) -> castle
        self.sessions = {}       # uin -> Session
        self.offline = {}        # uid -> [(sender uid, time, text)]
        self.next_unit = 100
        self.next_castle = 11
        self.arts = {}           # artefact id -> {"id", "unit": unit id or None, "cell": (x, y) on the ground}

    def save(self):
        if self.state_file:
            json.dump(self.accounts, open(self.state_file, "w"))

    def register(self, password):
        with self.lock:
            uin = max(self.accounts) + 1
            self.accounts[uin] = {"password": password}
            self.save()
            return uin

    def authorise(self, uin, password):
        """"main" for the account's password, "user" for the user password its owner set, else None."""
        with self.lock:
            acc = self.accounts.get(uin)
            if acc is not None and password and password in (acc["password"], acc.get("user_password")):
                return "main" if password == acc["password"] else "user"
            return None

    def arts_of(self, unit_id):
        return [a for a in self.arts.values() if a["unit"] == unit_id]

    def arts_at(self, cell):
        return [a for a in self.arts.values() if a["unit"] is None and a["cell"] == cell]

    def closed_party_record(self):
        """A second PartyDescription: listed with an access list, frozen and a quorum, but never joinable."""
        r = bytearray(125)
        r[0], r[2:4] = 60, b"\1\1"
        r[9:15] = b"\1" * 6
        struct.pack_into("<II", r, 33, CLOSED_ID, 2)
        r[41:72] = fixed(CLOSED_NAME, 31)
        struct.pack_into("<HHHHHH", r, 72, 64, 48, 12, 0, 11, 1)
        r[85 + 1], r[85 + 2], r[85 + 6] = 1, 1, 50
        return bytes(r)

    def party_record(self, uin):
        """PartyDescription, 125 bytes."""
        r = bytearray(125)
        r[0] = TICK_MINUTES
        r[2:9] = b"\1" * 7                                   # plays every day
        r[9 + 8:9 + 21] = b"\1" * 13                         # from 08:00 to 20:59
        struct.pack_into("<II", r, 33, PARTY_ID, 1)
        r[41:72] = fixed(PARTY_NAME, 31)
        struct.pack_into("<HHHHHH", r, 72, MAP_W, MAP_H, len(self.players) + 1, len(self.sessions),
                         len(self.castles), 20 - len(self.castles))
        r[84] = 1 if uin in self.players else 0
        r[85 + 15] = 1                                       # artefacts
        return bytes(r)

    def join(self, uin):
        """The player of this account, made with a castle and two units on first join."""
        with self.lock:
            if uin in self.players:
                return self.players[uin], False
            n = len(self.castles) % 9            # nine castle places on the map
            cx, cy = 6 + (n % 3) * 12, 6 + (n // 3) * 12
            uid = 5000 + uin
            player = {"uid": uid, "uin": uin, "name": "Player%d" % uin, "vote": 0, "castle": (cx, cy),
                      "gold": 100.0, "personal": b"", "colour": 0x2050FF}
            self.players[uin] = player
            self.castles[(cx, cy)] = {"id": self.next_castle, "owner": uid, "x": cx, "y": cy, "type": 5,
                                      "level": 1, "name": "Castle of %d" % uin, "builds": []}
            self.next_castle += 1
            for dx, utype in ((2, 0), (3, 1)):
                self.add_unit(uid, cx + dx, cy, utype)
            art_id = 900 + n
            self.arts[art_id] = {"id": art_id, "unit": self.next_unit - 2, "cell": None}
            return player, True

    def add_unit(self, uid, x, y, utype):
        self.units[self.next_unit] = {"id": self.next_unit, "owner": uid, "x": x, "y": y, "type": utype,
                                      "level": 1, "misc": 0}
        self.next_unit += 1

    def unit_at(self, x, y):
        return next((u for u in self.units.values() if u["x"] == x and u["y"] == y), None)

    def unit_record(self, u, viewer_uid):
        """Unit, 32 bytes."""
        r = bytearray(32)
        struct.pack_into("<IBIHH", r, 0, u["id"], 1, u["owner"], u["x"], u["y"])
        r[13] = u["type"]
        r[14], r[15], r[16], r[17], r[18] = 2 + u["type"], 2 + u["level"], 2, 3, 3   # attack, defence, view, turns
        r[24] = (u["level"] << 4) | 0
        r[25], r[26] = 10, 10                                                        # hit points
        relation = 0 if u["owner"] == viewer_uid else 2
        r[27] = (u["misc"] & 1) | (relation << 2)
        return bytes(r)

    def castle_record(self, c):
        """Castle, 124 bytes."""
        r = bytearray(124)
        struct.pack_into("<IBIIHH", r, 0, c["id"], 1, 0, c["owner"], c["x"], c["y"])
        r[17] = 1
        r[18] = (c["type"] << 4) | c["level"]
        owner = next((p for p in self.players.values() if p["uid"] == c["owner"]), None)
        r[27:58] = fixed(c["name"], 31)
        r[58:89] = fixed(owner["name"] if owner else "", 31)
        r[89:120] = fixed("Kingdom", 31)
        return bytes(r)

    def player_record(self, p):
        """PlayerInfo, 3089 bytes."""
        r = bytearray(3089)
        struct.pack_into("<IIB", r, 0, p["uin"], p["uid"], 1)
        r[9:40] = fixed(p["name"], 31)
        struct.pack_into("<I", r, 3045, p["colour"])
        return bytes(r)


class Session(socketserver.BaseRequestHandler):
    """One client connection: acknowledges every packet and answers from the Game."""

    def setup(self):
        self.game = self.server.game
        self.out_id = 1
        self.uin = None
        self.player = None
        self.send_lock = threading.Lock()

    def send(self, cmd, params=b"", data=None):
        with self.send_lock:
            pkt = Packet(cmd, params, data, self.out_id)
            self.out_id = (self.out_id + 1) % 4
            self.request.sendall(encode(pkt))

    def notice(self, text, x=0, y=0, kind=MSG_NOTICE):
        self.send(SVR_NOTICE, params(p1=int(time.time()), pw2=(kind, 0), pw3=(x, y)), fixed(text, len(text.encode()) + 1))

    def handle(self):
        log("connection from", self.client_address)
        try:
            while True:
                pkt = decode(self.request)
                if pkt.cmd == CMD_ACK:
                    continue
                self.send(CMD_ACK)
                getattr(self, "on_%d" % pkt.cmd, self.unknown)(pkt)
        except (ConnectionError, OSError) as e:
            log("connection closed:", e)
        finally:
            with self.game.lock:
                if self.uin is not None and self.game.sessions.get(self.uin) is self:
                    del self.game.sessions[self.uin]

    def unknown(self, pkt):
        log("command %d recorded" % pkt.cmd, bytes(pkt.params).hex(), (pkt.data or b"")[:40])

    # ---- accounts
    def on_505(self, pkt):
        uin = self.game.register(cstr(pkt.data[0:20]))
        log("registered UIN", uin)
        self.send(SVR_REGISTRATION_SUCCESSFULL, params(p1=uin))

    def on_506(self, pkt):
        uin, password = struct.unpack_from("<I", pkt.data)[0], cstr(pkt.data[8:28])
        kind = self.game.authorise(uin, password)
        if kind is None:
            log("authorisation refused for", uin)
            self.send(SVR_AUTHORIZE_FAILED)
            return
        self.uin = uin
        with self.game.lock:
            self.game.sessions[uin] = self
        log("authorised", uin if kind == "main" else "%d with the user password" % uin)
        self.send(SVR_AUTHORIZE_SUCCESSFULL)
        self.send(SVR_GAME_DESC, params(p1=2, pb2=(1 if kind == "main" else 0,)), self.game.party_record(uin) + self.game.closed_party_record())
        self.send(SVR_ARTS_DESC, params(p1=1), struct.pack("<II", ART_INFO_ID, ART_STAMP))
        threading.Thread(target=self.keep_alive, daemon=True).start()

    def keep_alive(self):
        """The client sends what it has queued only when a packet arrives: a pong every 2 s lets it."""
        try:
            while True:
                time.sleep(2)
                self.send(SVR_PONG)
        except OSError:
            pass

    def on_560(self, pkt):
        self.send(SVR_ART_INFO, data=artefact_info())

    def on_564(self, pkt):
        pass

    def on_504(self, pkt):
        pass

    def on_508(self, pkt):
        log("logoff", self.uin)

    def on_536(self, pkt):
        # the user password: a second password the player may give to allies (the client warns when used)
        self.game.accounts[self.uin]["user_password"] = cstr(pkt.data)
        self.game.save()
        log("user password of", self.uin, "set")

    # ---- joining
    def on_501(self, pkt):
        uin, party = struct.unpack_from("<II", pkt.data)
        if party != PARTY_ID:
            log("join of the closed party refused for", uin)
            self.send(SVR_LOGIN_NO_UNIQUE_LOGIN)
            return
        if uin != self.uin:
            self.send(SVR_LOGIN_NO_UNIQUE_UIN)
            return
        self.player, new = self.game.join(uin)
        cx, cy = self.player["castle"]
        name = fixed(self.player["name"], len(self.player["name"]) + 1)
        if new:
            self.send(SVR_LOGIN_YES_NEW, params(p1=self.player["uid"], pw3=(cx, cy)), name)
        else:
            self.send(SVR_LOGIN_YES_JOIN, params(p1=self.player["uid"], pw2=(cx, cy)), name)
        self.gold()
        with self.game.lock:
            for c in self.game.castles.values():
                self.send(SVR_CASTLE, data=self.game.castle_record(c))

    def gold(self):
        # gold, income and upkeep as doubles in P1-P6, the number of buildings in PW(7,1)
        self.send(SVR_GOLD_SYNC, struct.pack("<dddHH", self.player["gold"], 15.0, 5.0, 1, 0))

    def on_510(self, pkt):
        uid = self.player["uid"]
        with self.game.lock:
            own = [self.game.unit_record(u, uid) for u in self.game.units.values() if u["owner"] == uid]
            others = [self.game.unit_record(u, uid) for u in self.game.units.values() if u["owner"] != uid]
            players = [p for p in self.game.players.values()]
        self.send(SVR_ARMY_SYNC, data=b"".join(own))
        for r in others:
            self.send(SVR_UNIT_SYNC_ENEMY, data=r)
        self.send(SVR_PLAYERS_SYNC, data=b"".join(struct.pack("<II", p["uid"], 1) for p in players))
        with self.game.lock:
            worn = [artefact_record(a, u["x"], u["y"]) for u in self.game.units.values() if u["owner"] == uid
                    for a in self.game.arts_of(u["id"])]
        if worn:
            self.send(SVR_MDFS_SYNC, data=b"".join(worn))

    def unit_sync(self, u):
        """UNIT_SYNC_OWN: the unit and the artefacts it carries."""
        arts = b"".join(artefact_record(a, u["x"], u["y"]) for a in self.game.arts_of(u["id"]))
        self.send(SVR_UNIT_SYNC_OWN, data=self.game.unit_record(u, self.player["uid"]) + arts)

    def on_561(self, pkt):
        # PW(1) the unit's cell, P2 the artefact: a worn one is dropped there, one on the ground picked up
        cell = (pkt.pw(1, 1), pkt.pw(1, 2))
        with self.game.lock:
            u, a = self.own_unit_at(*cell), self.game.arts.get(pkt.p(2))
            if u is None or a is None:
                return
            if a["unit"] == u["id"]:
                a["unit"], a["cell"] = None, cell
            elif a["unit"] is None and a["cell"] == cell:
                a["unit"], a["cell"] = u["id"], None
            ground = [artefact_record(g, *cell) for g in self.game.arts_at(cell)]
        log("artefact", a["id"], "dropped at" if a["unit"] is None else "picked up at", cell)
        self.unit_sync(u)
        self.send(SVR_ARTF_SYNC, params(p1=len(ground), pw2=cell), b"".join(ground) if ground else None)

    def on_563(self, pkt):
        with self.game.lock:
            u = self.own_unit_at(pkt.pw(1, 1), pkt.pw(1, 2))
            a = self.game.arts.get(pkt.p(3))
            if u is None or a is None or a["unit"] != u["id"]:
                return
            del self.game.arts[a["id"]]
        log("artefact", a["id"], "burnt")
        self.unit_sync(u)

    def on_562(self, pkt):
        x, y = pkt.pw(1, 1), pkt.pw(1, 2)
        log("artefact", pkt.p(3), "used by the unit at", (x, y))
        self.notice("<SOLNEVO> The amulet glows: your unit feels stronger.", x, y)

    def on_509(self, pkt):
        cells = [struct.unpack_from("<HH", pkt.data, i) for i in range(0, len(pkt.data) - 3, 4)]
        points = b"".join(struct.pack("<HHB", x, y, terrain(x, y)) for x, y in cells if x < MAP_W and y < MAP_H)
        for i in range(0, len(points), 5 * 2000):
            self.send(SVR_MAP, data=points[i:i + 5 * 2000])

    def on_528(self, pkt):
        with self.game.lock:
            waiting = self.game.offline.pop(self.player["uid"], [])
        for sender, when, text in waiting:
            self.send(SVR_PRIVATE_MESSAGE, params(p1=sender, p3=when, pb4=(1,)), fixed(text, len(text.encode()) + 1))
        self.notice("List of offline messages ended.")

    def on_515(self, pkt):
        uid = pkt.p(1)
        with self.game.lock:
            p = next((p for p in self.game.players.values() if p["uid"] == uid), None)
        if p:
            self.send(SVR_PLAYER_REQUEST2, data=self.game.player_record(p))

    def on_512(self, pkt):
        c = self.game.castles.get((pkt.pw(1, 1), pkt.pw(1, 2)))
        if c:
            self.send(SVR_CASTLE, data=self.game.castle_record(c))

    # ---- units
    def on_511(self, pkt):
        # P1 the unit, PW(2) the cell it stands on, PB(3,1) the direction of the step
        uid_ = pkt.p(1)
        step = DIRECTIONS.get(pkt.pb(3, 1), (0, 0))
        dx, dy = pkt.pw(2, 1) + step[0], pkt.pw(2, 2) + step[1]
        with self.game.lock:
            u = self.game.units.get(uid_)
            ok = (u is not None and u["owner"] == self.player["uid"] and max(abs(u["x"] - dx), abs(u["y"] - dy)) == 1
                  and dx < MAP_W and dy < MAP_H and self.game.unit_at(dx, dy) is None and not 65 <= terrain(dx, dy) <= 95)
            sx, sy = (u["x"], u["y"]) if u else (0, 0)
            if ok:
                u["x"], u["y"] = dx, dy
        log("move of unit", uid_, "to", (dx, dy), "applied" if ok else "refused")
        # A move costs no turns here: the stand-in has no tick engine to give them back.
        self.send(SVR_MOVE_UNIT, params(pw2=(dx, dy), pw3=(sx, sy), pb4=(0, 1 if ok else 0)))

    def own_unit_at(self, x, y):
        u = self.game.unit_at(x, y)
        return u if u and u["owner"] == self.player["uid"] else None

    def on_535(self, pkt):
        with self.game.lock:
            u = self.own_unit_at(pkt.pw(1, 1), pkt.pw(1, 2))
            if u:
                u["misc"] ^= 1
        if u:
            log("sentry of unit", u["id"], "now", u["misc"] & 1)
            self.unit_sync(u)

    def on_522(self, pkt):
        x, y = pkt.pw(1, 1), pkt.pw(1, 2)
        with self.game.lock:
            u = self.own_unit_at(x, y)
            if u:
                del self.game.units[u["id"]]
        if u:
            log("unit", u["id"], "disbanded")
            self.send(SVR_UNIT_SYNC_HIDE, params(pw1=(x, y)))

    def on_555(self, pkt):
        with self.game.lock:
            u = self.own_unit_at(pkt.pw(2, 1), pkt.pw(2, 2))
            if u:
                u["level"] = min(u["level"] + 1, 15)
        if u:
            log("unit", u["id"], "powered up to level", u["level"])
            self.unit_sync(u)

    def on_534(self, pkt):
        self.send(SVR_UNIT_TICKS, params(pw1=(pkt.pw(1, 1), pkt.pw(1, 2)), pw2=(TICK_MINUTES, 0)))

    # ---- castles
    def on_520(self, pkt):
        self.send(SVR_BUILD_REQUEST_START)
        for utype, turns, cost in BUILD_MENU:
            self.send(SVR_BUILD_REQUEST, params(pw1=(turns, cost), pb2=(utype,)))
        self.send(SVR_BUILD_REQUEST_END)

    def castle_of_player(self):
        return self.game.castles.get(self.player["castle"])

    def on_521(self, pkt):
        c = self.castle_of_player()
        order = (pkt.pw(1, 1), pkt.pw(1, 2), pkt.pb(2, 1))
        c["builds"].append(order)
        log("build recorded in", c["name"], ": slot", order[:2], "unit type", order[2])

    def on_523(self, pkt):
        c = self.castle_of_player()
        c["level"] = min(c["level"] + 1, 3)
        log(c["name"], "upgraded to level", c["level"])
        self.send(SVR_CASTLE, data=self.game.castle_record(c))

    def on_513(self, pkt):
        c = self.game.castles.get((pkt.pw(1, 1), pkt.pw(1, 2)))
        if c and c["owner"] == self.player["uid"]:
            c["name"] = cstr(pkt.data)
            log("castle renamed to", c["name"])
            self.send(SVR_CASTLE, data=self.game.castle_record(c))

    # ---- players and messages
    def on_514(self, pkt):
        name = cstr(pkt.data)
        with self.game.lock:
            taken = any(p["name"] == name for p in self.game.players.values())
            if not taken:
                self.player["name"] = name
        log("nickname", name, "refused" if taken else "set")
        answer = "This name is taken." if taken else "Welcome, %s!" % name
        self.send(SVR_CHANGE_OWNER_NAME, data=fixed(answer, len(answer) + 1))

    def on_539(self, pkt):
        self.player["personal"] = bytes(pkt.data)
        log("personal data of", self.uin, "stored:", [cstr(pkt.data[i:i + 31]) for i in range(0, 186, 31)])

    def on_526(self, pkt):
        to, text, now = pkt.p(1), cstr(pkt.data), int(time.time())
        sender = self.player["uid"]
        log("message from", sender, "to", "all" if to == 0xFFFFFFFF else to, ":", text)
        with self.game.lock:
            targets = [p for p in self.game.players.values() if p["uid"] != sender and (to == 0xFFFFFFFF or p["uid"] == to)]
            for p in targets:
                s = self.game.sessions.get(p["uin"])
                if s is not None and s.player is not None:
                    s.send(SVR_PRIVATE_MESSAGE, params(p1=sender, p3=now, pb4=(1,)), fixed(text, len(text.encode()) + 1))
                else:
                    self.game.offline.setdefault(p["uid"], []).append((sender, now, text))

    def on_537(self, pkt):
        self.player["vote"] = pkt.pb(1, 1)
        log("vote of", self.uin, "=", self.player["vote"])
        self.send(SVR_SET_VOTE, params(pb1=(self.player["vote"],)))

    def on_551(self, pkt):
        log("player", self.uin, "surrendered")
        with self.game.lock:
            uid = self.player["uid"]
            for k in [k for k, u in self.game.units.items() if u["owner"] == uid]:
                del self.game.units[k]
            self.game.castles[self.player["castle"]]["owner"] = 0      # the castle goes to the rebels
            self.game.players.pop(self.uin, None)

    # ---- information
    def on_538(self, pkt):
        self.send(SVR_VACATION, params(pw1=(14, 0)))

    def on_541(self, pkt):
        self.send(SVR_TICK_REQUEST, params(pb1=(TICK_MINUTES,)))

    def on_542(self, pkt):
        cx, cy = self.player["castle"]
        self.send(SVR_NEAREST_TICK_REQUEST, params(pw1=(cx, cy), pw2=(TICK_MINUTES, 0)))

    def on_557(self, pkt):
        text = "Your profit: income 15, upkeep 5 per turn."
        self.send(SVR_ASTERIK_MESSAGE, data=fixed(text, len(text) + 1))

    def on_547(self, pkt):
        log("test combat mode toggled by", self.uin)


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main():
    ap = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    ap.add_argument("--host", default="127.0.0.1")
    ap.add_argument("--port", type=int, default=8887)
    ap.add_argument("--state")
    a = ap.parse_args()
    srv = Server((a.host, a.port), Session)
    srv.game = Game(a.state)
    log("Sanktrum game server stand-in on %s:%d" % (a.host, srv.server_address[1]))
    srv.serve_forever()


if __name__ == "__main__":
    main()
