#!/usr/bin/python3
"""Stand-in for Microsoft SQL Server: a small TDS 7.4 listener for tests of Common.SQLPKFill.

SQL Server can't be had on this machine. This answers just enough of the TDS protocol for
System.Data.SqlClient to log in (PRELOGIN without encryption, LOGIN7) and to run one
parameterised command (the RPC sp_executesql that SqlCommand sends, or a plain SQL batch).
Each statement is run for real on PostgreSQL, its @name parameters handed on as bound
parameters; every column comes back as NVARCHAR.

    python3 tds_standin.py <port> <PostgreSQL connection string>
"""
import socket
import struct
import sys
import threading

import psycopg2

COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])


def read_exact(sock, n):
    data = b''
    while len(data) < n:
        chunk = sock.recv(n - len(data))
        if not chunk:
            raise EOFError
        data += chunk
    return data


def read_message(sock):
    """Reads the packets of one message; returns (type, payload)."""
    payload = b''
    while True:
        header = read_exact(sock, 8)
        kind, status, length = header[0], header[1], struct.unpack('>H', header[2:4])[0]
        payload += read_exact(sock, length - 8)
        if status & 0x01:
            return kind, payload


def send_message(sock, kind, payload, size=4096):
    chunks = [payload[i:i + size - 8] for i in range(0, len(payload), size - 8)] or [b'']
    for i, chunk in enumerate(chunks):
        status = 0x01 if i == len(chunks) - 1 else 0x00
        sock.sendall(struct.pack('>BBHHBB', kind, status, len(chunk) + 8, 0, i + 1, 0) + chunk)


def b_varchar(text):
    data = text.encode('utf-16-le')
    return bytes([len(text)]) + data


def prelogin_reply():
    options = [(0x00, bytes([15, 0, 0x07, 0xD0, 0, 0])), (0x01, bytes([2])),  # encryption not supported
               (0x02, bytes([0])), (0x03, b''), (0x04, bytes([0]))]
    offset = len(options) * 5 + 1
    head, body = b'', b''
    for token, data in options:
        head += struct.pack('>BHH', token, offset + len(body), len(data))
        body += data
    return head + b'\xff' + body


def env_change(kind, new, old):
    data = bytes([kind]) + new + old
    return b'\xe3' + struct.pack('<H', len(data)) + data


def login_reply():
    ack = bytes([1]) + struct.pack('>I', 0x74000004) + b_varchar('TDS stand-in') + bytes([15, 0, 0, 0])
    return (env_change(1, b_varchar('master'), b_varchar('master'))
            + env_change(7, bytes([5]) + COLLATION, bytes([0]))
            + env_change(4, b_varchar('4096'), b_varchar('4096'))
            + b'\xad' + struct.pack('<H', len(ack)) + ack
            + b'\xfd' + struct.pack('<HHQ', 0, 0, 0))


def error_reply(message):
    text = message.encode('utf-16-le')
    body = (struct.pack('<iBB', 50000, 1, 16) + struct.pack('<H', len(message)) + text
            + b_varchar('TDS stand-in') + b_varchar('') + struct.pack('<i', 1))
    return b'\xaa' + struct.pack('<H', len(body)) + body + b'\xfd' + struct.pack('<HHQ', 0x02, 0, 0)


def read_type_value(data, pos):
    """Reads TYPE_INFO then the value of one RPC parameter; returns (value, pos)."""
    kind = data[pos]
    pos += 1
    if kind in (0xE7, 0xEF, 0xA7, 0xAF):  # NVARCHAR, NCHAR, VARCHAR, CHAR
        maxlen = struct.unpack('<H', data[pos:pos + 2])[0]
        pos += 2 + 5
        wide = kind in (0xE7, 0xEF)
        if maxlen == 0xFFFF:  # PLP
            total = struct.unpack('<Q', data[pos:pos + 8])[0]
            pos += 8
            if total == 0xFFFFFFFFFFFFFFFF:
                return None, pos
            raw = b''
            while True:
                size = struct.unpack('<I', data[pos:pos + 4])[0]
                pos += 4
                if size == 0:
                    break
                raw += data[pos:pos + size]
                pos += size
        else:
            size = struct.unpack('<H', data[pos:pos + 2])[0]
            pos += 2
            if size == 0xFFFF:
                return None, pos
            raw = data[pos:pos + size]
            pos += size
        return raw.decode('utf-16-le' if wide else 'latin-1'), pos
    if kind == 0x26:  # INTN
        pos += 1
        size = data[pos]
        pos += 1
        if size == 0:
            return None, pos
        value = int.from_bytes(data[pos:pos + size], 'little', signed=True)
        return value, pos + size
    raise ValueError('parameter type 0x%02X is not handled by the stand-in' % kind)


def parse_rpc(data):
    pos = struct.unpack('<I', data[0:4])[0]  # skip ALL_HEADERS
    name_length = struct.unpack('<H', data[pos:pos + 2])[0]
    pos += 2
    if name_length == 0xFFFF:
        proc = struct.unpack('<H', data[pos:pos + 2])[0]
        pos += 2
    else:
        proc = data[pos:pos + name_length * 2].decode('utf-16-le')
        pos += name_length * 2
    pos += 2  # option flags
    params = []
    while pos < len(data):
        length = data[pos]
        name = data[pos + 1:pos + 1 + length * 2].decode('utf-16-le')
        pos += 1 + length * 2 + 1  # name, status flags
        value, pos = read_type_value(data, pos)
        params.append((name, value))
    if proc not in (10, 'sp_executesql'):
        raise ValueError('only sp_executesql is handled by the stand-in')
    statement = params[0][1]
    named = {name.lstrip('@'): value for name, value in params[2:]}
    return statement, named


def to_postgres(statement):
    out, i = '', 0
    while i < len(statement):
        c = statement[i]
        if c == '%':
            out += '%%'
        elif c == '@':
            j = i + 1
            while j < len(statement) and (statement[j].isalnum() or statement[j] == '_'):
                j += 1
            out += '%(' + statement[i + 1:j] + ')s'
            i = j
            continue
        else:
            out += c
        i += 1
    return out


def result_reply(cursor):
    reply = b''
    if cursor.description is not None:
        reply += b'\x81' + struct.pack('<H', len(cursor.description))
        for column in cursor.description:
            name = column[0] if column[0] not in (None, '?column?', 'max') else ''
            reply += struct.pack('<IH', 0, 0x0001) + b'\xe7' + struct.pack('<H', 8000) + COLLATION + b_varchar(name)
        rows = cursor.fetchall()
        for row in rows:
            reply += b'\xd1'
            for value in row:
                if value is None:
                    reply += struct.pack('<H', 0xFFFF)
                else:
                    text = str(value).encode('utf-16-le')
                    reply += struct.pack('<H', len(text)) + text
        count = len(rows)
    else:
        count = max(cursor.rowcount, 0)
    return reply + b'\xfd' + struct.pack('<HHQ', 0x10, 0xC1, count)


def serve(sock, dsn):
    database = psycopg2.connect(dsn)
    database.autocommit = True
    try:
        while True:
            kind, payload = read_message(sock)
            if kind == 0x12:
                send_message(sock, 0x04, prelogin_reply())
            elif kind == 0x10:
                send_message(sock, 0x04, login_reply())
            elif kind in (0x01, 0x03):
                try:
                    if kind == 0x03:
                        statement, params = parse_rpc(payload)
                    else:
                        statement = payload[struct.unpack('<I', payload[0:4])[0]:].decode('utf-16-le')
                        params = {}
                    with database.cursor() as cursor:
                        cursor.execute(to_postgres(statement), params)
                        send_message(sock, 0x04, result_reply(cursor))
                except Exception as ex:  # reported to the client as a SQL error
                    send_message(sock, 0x04, error_reply(str(ex).strip()))
            elif kind == 0x06:
                send_message(sock, 0x04, b'\xfd' + struct.pack('<HHQ', 0x20, 0, 0))
    except EOFError:
        pass
    finally:
        database.close()
        sock.close()


def main():
    port, dsn = int(sys.argv[1]), sys.argv[2]
    server = socket.socket(socket.AF_INET, socket.SOCK_STREAM)
    server.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    server.bind(('127.0.0.1', port))
    server.listen(8)
    print('listening', flush=True)
    while True:
        client, _ = server.accept()
        threading.Thread(target=serve, args=(client, dsn), daemon=True).start()


if __name__ == '__main__':
    main()
