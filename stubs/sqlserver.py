"""Stand-in for SQL Server: speaks just the TDS that SqlClient sends to log in and run a stored
procedure, and stores each call as a row of a SQLite table named after it. Argument: SQLite file."""
import socketserver, sqlite3, struct, sys

db = sqlite3.connect(sys.argv[1], check_same_thread=False)
DONE = struct.pack('<HHQ', 0, 0, 0)


class Tds(socketserver.StreamRequestHandler):
    def handle(self):
        while True:
            d, status = b'', 0
            while not status & 1:
                head = self.rfile.read(8)
                if len(head) < 8:
                    return
                kind, status, size = struct.unpack('>BBH', head[:4])
                d += self.rfile.read(size - 8)
            body = self.answer(kind, d)
            self.wfile.write(struct.pack('>BBHHBB', 4, 1, len(body) + 8, 0, 1, 0) + body)

    def answer(self, kind, d):
        if kind == 0x12:  # PRELOGIN: VERSION, ENCRYPTION not supported, INSTOPT, MARS
            return bytes.fromhex('00001500060100 1b00010200 1c00010400 1d0001ff 0f0007d00000 02 00 00')
        if kind == 0x10:  # LOGIN7: ENVCHANGE collation, LOGINACK, DONE
            return bytes.fromhex('e30800070509 04d0003400 ad1000 01 74000004 0373007100 6c00 0f0007d0 fd') + DONE
        if kind == 0x03:  # RPC: ALL_HEADERS, name, option flags, parameters
            d = d[struct.unpack('<I', d[:4])[0]:]
            n = 2 + 2 * struct.unpack('<H', d[:2])[0]
            proc, i, cols, vals = d[2:n].decode('utf-16-le'), n + 2, [], []
            while i < len(d):
                k = 1 + 2 * d[i]
                cols.append('"%s"' % d[i + 3:i + k].decode('utf-16-le'))  # name less its @
                i += k + 11  # status, type 0xA7, USHORT max length, 5 collation bytes, USHORT size
                size = struct.unpack('<H', d[i - 2:i])[0]
                vals.append(None if size == 0xFFFF else d[i:i + size].decode('cp1252'))
                i += size % 0xFFFF
            db.execute('create table if not exists "%s" (%s)' % (proc, ','.join(cols)))
            db.execute('insert into "%s" (%s) values (%s)' % (proc, ','.join(cols), ','.join('?' * len(vals))), vals)
            db.commit()
            return bytes.fromhex('7900000000 fe') + DONE
        return b'\xfd' + DONE


socketserver.ThreadingTCPServer.allow_reuse_address = True
server = socketserver.ThreadingTCPServer(('127.0.0.1', 1433), Tds)
print('ready', flush=True)
server.serve_forever()
