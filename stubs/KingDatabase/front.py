#!/usr/bin/env python3
# Stands in for the SELECT TOP dialect of the King ERP database server (SQL Anywhere): a front
# between the ODBC driver and MariaDB that passes the MySQL client/server protocol through
# unchanged, except that it rewrites "SELECT TOP n ..." into "SELECT ... LIMIT n", and the string
# concatenation 'a' + CAST(...) + 'b' (numeric addition in MariaDB) into CONCAT, in COM_QUERY and
# COM_STMT_PREPARE packets. Usage: front.py <listen port> <MariaDB port> (both on 127.0.0.1).
import re
import socket
import sys
import threading

COMMANDS = (b'\x03', b'\x16')  # COM_QUERY, COM_STMT_PREPARE
TOP = re.compile(rb'(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+(\d+)\s+(.*?)(\s*;?\s*)', re.I | re.S)
PLUS = re.compile(rb"('[^']*')\s*\+\s*(CAST\([^()]*\))\s*\+\s*('[^']*')", re.I)


def rewrite(sql):
    sql = PLUS.sub(rb'CONCAT(\1, \2, \3)', sql)
    m = TOP.fullmatch(sql)
    return m.group(1) + m.group(3) + b' LIMIT ' + m.group(2) + m.group(4) if m else sql


def read(sock, n):
    data = b''
    while len(data) < n:
        chunk = sock.recv(n - len(data))
        if not chunk:
            raise EOFError
        data += chunk
    return data


def pump(src, dst, from_client):
    try:
        while True:
            if not from_client:
                data = src.recv(65536)
                if not data:
                    break
                dst.sendall(data)
                continue
            head = read(src, 4)
            length, seq = int.from_bytes(head[:3], 'little'), head[3]
            payload = read(src, length)
            # A command is the first packet (sequence 0) of an exchange; larger ones are split.
            if seq == 0 and length < 0xffffff and payload[:1] in COMMANDS:
                payload = payload[:1] + rewrite(payload[1:])
                head = len(payload).to_bytes(3, 'little') + head[3:]
            dst.sendall(head + payload)
    except (EOFError, OSError):
        pass
    for s in (src, dst):
        try:
            s.shutdown(socket.SHUT_RDWR)
        except OSError:
            pass
        s.close()


def main():
    listener = socket.create_server(('127.0.0.1', int(sys.argv[1])))
    while True:
        client, _ = listener.accept()
        try:
            server = socket.create_connection(('127.0.0.1', int(sys.argv[2])))
        except OSError:
            client.close()
            continue
        threading.Thread(target=pump, args=(client, server, True), daemon=True).start()
        threading.Thread(target=pump, args=(server, client, False), daemon=True).start()


if __name__ == '__main__':
    main()
