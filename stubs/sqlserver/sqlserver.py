# Stand-in for Microsoft SQL Server (TDS 7.4 over TCP, handing the T-SQL to SQLite), used by the
# README's start and test commands. One SQLite file per catalog in the data folder; SQL Browser
# (SSRP) answers on UDP 1434 so that "127.0.0.1\DORRITRA" finds TCP port 1433.
#   python3 stubs/sqlserver/sqlserver.py --data DIR     (DIR default /tmp/dorritra-stubs/sqlserver)
# On a first start with an empty DIR it creates MINONIA1 from src/CreateDatabase.txt, then seed.sql.
# It runs the T-SQL the program sends, no more. DATE/DATETIME columns carry the collation DT
# (registered here): they compare as points in time.
import argparse
import datetime
import functools
import glob
import os
import re
import socket
import socketserver
import sqlite3
import struct
import sys
import threading
import time
import traceback

HOST, TCP_PORT, UDP_PORT, INSTANCE, SERVER_NAME = '127.0.0.1', 1433, 1434, 'DORRITRA', 'DORRITRA-STUB'
COLLATION = b'\x09\x04\xd0\x00\x34'          # SQL_Latin1_General_CP1_CI_AS
HERE = os.path.dirname(os.path.abspath(__file__))
DATA_DIR = '/tmp/dorritra-stubs/sqlserver'
SIDE = '__tsql_columns'                      # declared T-SQL column types, one table per catalog file
INT_TYPES = {'int': 4, 'bigint': 8}
DATE_TYPES = {'date', 'datetime'}
_tls = threading.local()


def log(*a):
    print(time.strftime('%H:%M:%S'), 'sqlserver:', *a, flush=True)


class SqlError(Exception):
    def __init__(self, number, msg, cls=16):
        Exception.__init__(self, msg)
        self.number, self.msg, self.cls, self.partial = number, msg, cls, []


# ---------------------------------------------------------------- dates and value conversion
_TM = r'(?:[T ]+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d*))?)?)?\s*$'
_ISO = re.compile(r'^\s*(\d{4})-(\d{1,2})-(\d{1,2})' + _TM)
_MDY = re.compile(r'^\s*(\d{1,2})[/.-](\d{1,2})[/.-](\d{4})' + _TM)


def parse_dt(v):
    """A date/time text -> datetime, or None when it is not one. 'MM/dd/yyyy' as us_english reads it."""
    s = str(v)
    for rx, order in ((_ISO, (0, 1, 2)), (_MDY, (2, 0, 1))):
        m = rx.match(s)
        if m:
            g = m.groups()
            try:
                return datetime.datetime(int(g[order[0]]), int(g[order[1]]), int(g[order[2]]), int(g[3] or 0),
                                         int(g[4] or 0), int(g[5] or 0), int(((g[6] or '') + '000000')[:6]))
            except ValueError:
                return None
    return None


def fmt_date(d):
    return '%04d-%02d-%02d' % (d.year, d.month, d.day)


def fmt_datetime(d):
    return d.strftime('%Y-%m-%d %H:%M:%S.') + '%03d' % (d.microsecond // 1000)


@functools.lru_cache(maxsize=100000)
def _dt_key(s):
    d = parse_dt(s) if s[:1].isdigit() else None
    return s if d is None else d.strftime('%Y-%m-%d %H:%M:%S.%f')


def collate_dt(a, b):
    """Collation DT: a DATE '2026-01-10' equals a DATETIME '2026-01-10 00:00:00.000' and '01/10/2026'."""
    ka, kb = _dt_key(a), _dt_key(b)
    return (ka > kb) - (ka < kb)


def coerce(v, t):
    """What SQL Server does to a value stored into a DATE, DATETIME or BIT column."""
    if v is None:
        return v
    if t in DATE_TYPES:
        d = parse_dt('1900-01-01' if isinstance(v, str) and not v.strip() else v)
        if d is None:
            _tls.err = SqlError(241, 'Conversion failed when converting date and/or time from character string.')
            raise ValueError(_tls.err.msg)
        return fmt_date(d) if t == 'date' else fmt_datetime(d)
    return 1 if v else 0


def to_text(v):
    return str(int(v)) if isinstance(v, float) and v.is_integer() else str(v)


# ---------------------------------------------------------------- T-SQL tokens and statements
class Tok:
    __slots__ = ('k', 't')

    def __init__(self, k, t):
        self.k, self.t = k, t        # kinds: str, qid (quoted name), id, num, var (@x), op

    def up(self):
        return self.t.upper() if self.k == 'id' else None


_TOKRE = re.compile(r"""(?P<ws>\s+)|(?P<c1>--[^\n]*)|(?P<str>[Nn]?'(?:[^']|'')*')|(?P<br>\[(?:[^\]]|\]\])*\])|
 (?P<num>\d+\.?\d*)|(?P<var>@[\w#$@]+)|(?P<id>[^\W\d][\w#$@]*)|(?P<op><>|!=|<=|>=|.)""", re.S | re.X)


def tokenize(sql):
    out = []
    for m in _TOKRE.finditer(sql):
        k, t = m.lastgroup, m.group()
        if k == 'str':
            out.append(Tok('str', t[1:] if t[0] in 'Nn' else t))
        elif k == 'br':
            out.append(Tok('qid', t[1:-1].replace(']]', ']')))
        elif k not in ('ws', 'c1'):
            out.append(Tok(k, t))
    return out


def is_op(tok, t):
    return tok is not None and tok.k == 'op' and tok.t == t


def match_paren(toks, i):
    """toks[i] is '(' -> index of its ')'."""
    depth = 0
    for j in range(i, len(toks)):
        depth += is_op(toks[j], '(') - is_op(toks[j], ')')
        if depth == 0:
            return j
    raise SqlError(102, "Incorrect syntax near '('.")


def split_top(toks, sep=','):
    """Split on a separator outside parentheses."""
    parts, cur, depth = [], [], 0
    for t in toks:
        depth += is_op(t, '(') - is_op(t, ')')
        if depth == 0 and is_op(t, sep):
            parts.append(cur)
            cur = []
        else:
            cur.append(t)
    return parts + [cur]


def read_name(toks, i):
    """Multi-part name at toks[i] ([db].[dbo].[t], sys.x, t) -> (list of parts, next index)."""
    parts, want = [], True
    while i < len(toks):
        t = toks[i]
        if want and t.k in ('id', 'qid'):
            parts.append(t.t)
            want = False
        elif is_op(t, '.'):
            want = True
        else:
            break
        i += 1
    return parts, i


def qname(n):
    return '"' + n.replace('"', '""') + '"'


def parse_type(toks, i):
    """T-SQL data type at toks[i] -> ((dtype, maxlen), next index); maxlen -1 is MAX."""
    name = toks[i].t.lower()
    name = {'integer': 'int'}.get(name, name)
    i += 1
    ln = None
    if i < len(toks) and is_op(toks[i], '('):
        j = match_paren(toks, i)
        ln = -1 if toks[i + 1].t.upper() == 'MAX' else int(toks[i + 1].t)
        i = j + 1
    return (name, ln), i


def sqlite_decl(t):
    d = t[0]
    return 'INTEGER' if d in INT_TYPES or d == 'bit' else 'TEXT COLLATE DT' if d in DATE_TYPES else 'TEXT COLLATE NOCASE'


# ---------------------------------------------------------------- TDS encoding
def b_varchar(s):
    b = s.encode('utf-16-le')
    return bytes([len(b) // 2]) + b


def us_varchar(s):
    b = s.encode('utf-16-le')
    return struct.pack('<H', len(b) // 2) + b


def msg_token(tok, number, msg, cls):
    """ERROR (0xAA) or INFO (0xAB) token."""
    body = struct.pack('<iBB', number, 1, cls) + us_varchar(msg) + b_varchar(SERVER_NAME) + b_varchar('') + \
        struct.pack('<i', 1)
    return bytes([tok]) + struct.pack('<H', len(body)) + body


def envchange(typ, new, old):
    if isinstance(new, str):
        body = bytes([typ]) + b_varchar(new) + b_varchar(old)
    else:
        body = bytes([typ, len(new)]) + new + bytes([len(old)]) + old
    return b'\xe3' + struct.pack('<H', len(body)) + body


def done_token(tok, status, curcmd, count):
    return struct.pack('<BHHQ', tok, status, curcmd, count or 0)


def type_info(t):
    d, ln = t
    if d in INT_TYPES:
        return bytes([0x26, INT_TYPES[d]])
    fixed = {'bit': b'\x68\x01', 'date': b'\x28', 'datetime': b'\x6f\x08'}
    if d in fixed:
        return fixed[d]
    code = {'nvarchar': 0xe7, 'nchar': 0xef, 'varchar': 0xa7}[d]
    size = 0xffff if ln == -1 else ln * (2 if d[0] == 'n' else 1)
    return bytes([code]) + struct.pack('<H', size) + COLLATION


def enc_value(t, v):
    """One value of a ROW token, for a column of type t."""
    d, ln = t
    if d in INT_TYPES:
        return b'\x00' if v is None else bytes([INT_TYPES[d]]) + int(v).to_bytes(INT_TYPES[d], 'little', signed=True)
    if d == 'bit':
        return b'\x00' if v is None else b'\x01\x01' if v else b'\x01\x00'
    if d in DATE_TYPES:
        dt = None if v is None else parse_dt(v)
        if dt is None:
            return b'\x00'
        if d == 'date':
            return b'\x03' + (dt.toordinal() - 1).to_bytes(3, 'little')
        ms = ((dt.hour * 60 + dt.minute) * 60 + dt.second) * 1000 + dt.microsecond // 1000
        return b'\x08' + struct.pack('<iI', (dt.date() - datetime.date(1900, 1, 1)).days, round(ms * 0.3))
    if v is None:
        b = None
    else:
        txt = to_text(v).ljust(ln) if d == 'nchar' and ln > 0 else to_text(v)
        b = txt.encode('utf-16-le') if d[0] == 'n' else txt.encode('cp1252', 'replace')
    if ln == -1:           # PLP: total length, one chunk, terminator
        return b'\xff' * 8 if b is None else struct.pack('<QI', len(b), len(b)) + b + b'\0\0\0\0' if b else b'\0' * 12
    return b'\xff\xff' if b is None else struct.pack('<H', len(b)) + b


def result_tokens(cols, rows):
    out = bytearray(b'\x81' + struct.pack('<H', len(cols)))
    for name, t in cols:
        out += struct.pack('<IH', 0, 0x0009) + type_info(t) + b_varchar(name)
    for r in rows:
        out += b'\xd1' + b''.join(enc_value(t, v) for (_, t), v in zip(cols, r))
    return bytes(out)


# ---------------------------------------------------------------- TDS decoding of RPC parameters
def read_param(b, p):
    """One RPC parameter at b[p] (INT, BIGINT, BIT, FLOAT, DATETIME, DATE, NVARCHAR) -> (name, value, next offset)."""
    n = b[p]
    name = b[p + 1:p + 1 + n * 2].decode('utf-16-le')
    p += 2 + n * 2                       # name and status flags
    t = b[p]
    p += 1
    if t in (0x26, 0x68, 0x6d, 0x6f):
        p += 1
    elif t == 0xe7:
        ln, p = struct.unpack_from('<H', b, p)[0], p + 7
    elif t != 0x28:
        raise SqlError(8016, 'The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is '
                             'incorrect. Parameter (""%s""): type 0x%02X is not supported by the stand-in.' % (name, t))
    if t == 0xe7 and ln == 0xffff:          # PLP
        total, p = struct.unpack_from('<Q', b, p)[0], p + 8
        if total == 0xffffffffffffffff:
            return name, None, p
        raw = bytearray()
        while True:
            n, p = struct.unpack_from('<I', b, p)[0], p + 4
            if n == 0:
                break
            raw, p = raw + b[p:p + n], p + n
    elif t == 0xe7:
        n, p = struct.unpack_from('<H', b, p)[0], p + 2
        if n == 0xffff:
            return name, None, p
        raw, p = b[p:p + n], p + n
    else:
        n, p = b[p], p + 1
        if n == 0:
            return name, None, p
        raw, p = b[p:p + n], p + n
    return name, decode_value(t, bytes(raw)), p


def decode_value(t, raw):
    if t == 0xe7:
        return raw.decode('utf-16-le', 'replace')
    if t == 0x26:
        return int.from_bytes(raw, 'little', signed=True)
    if t == 0x68:
        return int(raw[0] != 0)
    if t == 0x6d:
        return struct.unpack('<f' if len(raw) == 4 else '<d', raw)[0]
    if t == 0x6f:
        days, ticks = struct.unpack('<iI', raw)
        return fmt_datetime(datetime.datetime(1900, 1, 1) + datetime.timedelta(days=days, milliseconds=round(ticks * 10 / 3)))
    return fmt_date(datetime.date.fromordinal(int.from_bytes(raw, 'little') + 1))


# ---------------------------------------------------------------- catalogs and the session
N128 = ('nvarchar', 128)
VIRTUAL = {   # catalog views, filled into TEMP tables when a statement names them
    '__is_tables': [('TABLE_NAME', N128)],
    '__is_columns': [('TABLE_NAME', N128), ('COLUMN_NAME', N128)],
    '__sys_databases': [('name', N128)],
    '__sys_database_files': [('type', ('int', None)), ('physical_name', ('nvarchar', 260))],
}
VIRT_NAMES = {('information_schema', 'tables'): '__is_tables', ('information_schema', 'columns'): '__is_columns',
              ('sys', 'databases'): '__sys_databases', ('sys', 'database_files'): '__sys_database_files'}
CURCMD = {'SELECT': 0xc1, 'INSERT': 0xc3, 'DELETE': 0xc4, 'UPDATE': 0xc5}


def catalogs():
    return sorted(os.path.splitext(os.path.basename(f))[0] for f in glob.glob(os.path.join(DATA_DIR, '*.db')))


def find_catalog(name):
    return next((c for c in catalogs() if c.lower() == (name or '').lower()), None)


def open_sqlite(path):
    con = sqlite3.connect(path, isolation_level=None, check_same_thread=False, timeout=15)
    con.create_collation('DT', collate_dt)
    con.create_function('__cv', 2, coerce)
    con.create_function('__to_date', 1, lambda v: coerce(v, 'date'))
    con.execute('CREATE TABLE IF NOT EXISTS %s (tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, pos INTEGER, '
                'dtype TEXT, maxlen INTEGER, is_identity INTEGER, PRIMARY KEY (tbl, col))' % SIDE)
    return con


class Result:
    """What one statement gives back: tokens before it, a result set or not, and its DONE."""
    def __init__(self, pre=b'', cols=None, rows=None, curcmd=0, count=None):
        self.pre, self.cols, self.rows, self.curcmd, self.count = pre, cols, rows, curcmd, count


def new_ctx():
    return {'virtual': set(), 'names': [], 'params': set()}


class Session:
    """One client connection: its catalog and its SQLite connection."""
    _spid, _lock = [50], threading.Lock()

    def __init__(self):
        with Session._lock:
            Session._spid[0] += 1
            self.spid = Session._spid[0]
        self.db = self.login_db = self.con = None

    def use(self, name):
        real = 'master' if name.lower() == 'master' else find_catalog(name)
        if real is None:
            raise SqlError(911, "Database '%s' does not exist. Make sure that the name is entered correctly." % name)
        old = self.db or 'master'
        self.close()
        self.con = open_sqlite(':memory:' if real == 'master' else os.path.join(DATA_DIR, real + '.db'))
        self.db = real
        return envchange(1, real, old) + msg_token(0xab, 5701, "Changed database context to '%s'." % real, 0)

    def close(self):
        if self.con is not None:
            self.con.close()
            self.con = None

    def table_types(self, table):
        """[(column, type, is_identity)] of a table or catalog view, in column order."""
        if table.lower() in VIRTUAL:
            return [(c, t, False) for c, t in VIRTUAL[table.lower()]]
        rows = self.con.execute('SELECT col, dtype, maxlen, is_identity FROM %s WHERE tbl = ? ORDER BY pos'
                                % SIDE, (table,)).fetchall()
        return [(r[0], tuple(r[1:3]), bool(r[3])) for r in rows]

    def tables(self):
        return [r[0] for r in self.con.execute("SELECT name FROM sqlite_master WHERE type = 'table' AND "
                                               "name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_%' ESCAPE '\\' ORDER BY name")]

    def refresh_virtual(self, name):
        cols = VIRTUAL[name]
        self.con.execute('DROP TABLE IF EXISTS temp.%s' % name)
        self.con.execute('CREATE TEMP TABLE %s (%s)' % (name, ', '.join(
            '%s %s' % (qname(c), 'INTEGER' if t[0] in INT_TYPES else 'TEXT COLLATE NOCASE') for c, t in cols)))
        rows = []
        if name == '__sys_databases':
            rows = [('master',)] + [(c,) for c in catalogs()]
        elif name == '__sys_database_files' and self.db != 'master':
            rows = [(0, os.path.abspath(os.path.join(DATA_DIR, self.db + '.db')))]
        elif name == '__is_tables':
            rows = [(t,) for t in self.tables()]
        elif name == '__is_columns':
            rows = [(t, c) for t in self.tables() for c, _, _ in self.table_types(t)]
        if rows:
            self.con.executemany('INSERT INTO temp.%s VALUES (%s)' % (name, ','.join('?' * len(cols))), rows)

    # -- T-SQL -> SQLite
    def tr(self, toks, ctx):
        toks, out, i = fix_top(toks), [], 0
        while i < len(toks):
            t, u = toks[i], toks[i].up()
            nxt = toks[i + 1] if i + 1 < len(toks) else None
            if t.k in ('id', 'qid') and is_op(nxt, '.') and i + 2 < len(toks) and toks[i + 2].k in ('id', 'qid'):
                parts, i = read_name(toks, i)                    # [dbo].[t], sys.x, INFORMATION_SCHEMA.x
                low = [p.lower() for p in parts]
                virt = [VIRT_NAMES[k] for k in zip(low, low[1:]) if k in VIRT_NAMES]
                if virt:
                    ctx['virtual'].add(virt[0])
                    out.append(virt[0])
                    continue
                parts = parts[low.index('dbo') + 1:] if 'dbo' in low[:-1] else parts
                out.append('.'.join(qname(p) for p in parts))
                ctx['names'].extend(parts)
                continue
            if u == 'CONVERT' and is_op(nxt, '('):              # CONVERT(DATE, x)
                j = match_paren(toks, i + 1)
                out.append('(__to_date(%s) COLLATE DT)' % self.tr(split_top(toks[i + 2:j])[1], ctx))
                i = j + 1
                continue
            if t.k in ('id', 'qid'):
                out.append(t.t if t.k == 'id' else qname(t.t))
                ctx['names'].append(t.t)
            elif t.k == 'var':
                ctx['params'].add(t.t[1:].lower())
                out.append(':p_' + t.t[1:].lower())
            else:
                out.append(t.t)
            i += 1
        return join_sql(out)

    # -- statements
    def execute(self, sql, params=None):
        """Run a T-SQL batch -> list of Result; a SqlError carries the results before it in .partial."""
        results = []
        try:
            for st in split_top(tokenize(sql), ';'):
                r = self.statement(st, params or {}) if st else None
                if r is not None:
                    results.append(r)
        except SqlError as e:
            e.partial = results
            raise
        return results

    def statement(self, toks, params):
        u = [t.up() for t in toks[:2]] + [None]
        if u[0] == 'SET':                    # session options are taken as given
            return None
        if u[0] == 'USE':
            return Result(pre=self.use(read_name(toks, 1)[0][-1]))
        if u[0] == 'CREATE' and u[1] == 'DATABASE':
            return self.create_database(read_name(toks, 2)[0][-1])
        if u[0] == 'BACKUP':
            return self.backup(toks, params)
        if u[0] == 'CREATE' and u[1] == 'TABLE':
            return self.create_table(toks)
        if u[0] == 'ALTER' and u[1] == 'TABLE':
            return self.alter_table(toks)
        if u[0] in CURCMD:
            return self.dml(u[0], toks, params)
        raise SqlError(102, "Incorrect syntax near '%s'. (The SQL Server stand-in does not run %s statements.)"
                       % (toks[0].t, toks[0].t.upper()))

    def create_database(self, name):
        if name.lower() == 'master' or find_catalog(name):
            raise SqlError(1801, "Database '%s' already exists. Choose a different database name." % name)
        open_sqlite(os.path.join(DATA_DIR, name + '.db')).close()      # ON PRIMARY (FILENAME=...) is ignored
        log('created database', name)
        return Result()

    def backup(self, toks, params):
        """BACKUP DATABASE [db] or @db TO DISK = @p WITH ...: a copy of the catalog file at that path."""
        real = find_catalog(str(params.get(toks[2].t[1:].lower())) if toks[2].k == 'var' else read_name(toks, 2)[0][-1])
        path = params.get([t for t in toks if t.k == 'var'][-1].t[1:].lower())
        target = str(path).replace('\\', '/')
        if not os.path.isdir(os.path.dirname(target) or '.'):
            raise SqlError(3201, "Cannot open backup device '%s'. Operating system error 3(The system cannot find the "
                                 "path specified.)." % path)
        src, dst = sqlite3.connect(os.path.join(DATA_DIR, real + '.db')), sqlite3.connect(target)
        try:
            src.backup(dst)
        finally:
            dst.close()
            src.close()
        pages = max(1, os.path.getsize(target) // 8192)
        log('backup of', real, 'written to', target)
        return Result(pre=msg_token(0xab, 3014, 'BACKUP DATABASE successfully processed %d pages in 0.010 seconds '
                                    '(1.000 MB/sec).' % pages, 0))

    def column_def(self, toks):
        """T-SQL column definition -> (name, SQLite text, type, identity, primary key)."""
        ty, i = parse_type(toks, 1)
        ups = [t.up() for t in toks[i:]]
        ident, pk = 'IDENTITY' in ups, 'PRIMARY' in ups
        sql = ' '.join([qname(toks[0].t), 'INTEGER PRIMARY KEY AUTOINCREMENT' if ident else sqlite_decl(ty)])
        return toks[0].t, sql, ty, ident, pk

    def record_columns(self, table, defs, start):
        for pos, (name, _, ty, ident, _) in enumerate(defs, start):
            self.con.execute('INSERT OR REPLACE INTO %s VALUES (?,?,?,?,?,?)' % SIDE,
                             (table, name, pos, ty[0], ty[1], int(ident)))

    def create_table(self, toks):
        parts, i = read_name(toks, 2)
        table = parts[-1]
        defs = [self.column_def(item) for item in split_top(toks[i + 1:match_paren(toks, i)])
                if item and item[0].up() != 'CONSTRAINT']    # the PRIMARY KEY constraint names the IDENTITY column
        self.run('CREATE TABLE %s (%s)' % (qname(table), ', '.join(d[1] for d in defs)), {})
        self.record_columns(table, defs, 1)
        return Result()

    def alter_table(self, toks):
        """ALTER TABLE t ADD c type."""
        parts, i = read_name(toks, 2)
        table = next((t for t in self.tables() if t.lower() == parts[-1].lower()), parts[-1])
        cur = self.table_types(table)
        d = self.column_def(toks[i + 1:])
        self.run('ALTER TABLE %s ADD COLUMN %s' % (qname(table), d[1]), {})
        self.record_columns(table, [d], len(cur) + 1)
        return Result()

    def wrap_writes(self, first, toks):
        """INSERT ... VALUES / UPDATE ... SET: values for DATE and BIT columns go through __cv(value, type)."""
        parts, i = read_name(toks, 2 if first == 'INSERT' else 1)
        types = {c.lower(): t for c, t, _ in self.table_types(parts[-1])}
        if first == 'INSERT':
            j = match_paren(toks, i)
            names, i = [c[-1].t for c in split_top(toks[i + 1:j])], j + 2
            out = toks[:i]
            while i < len(toks) and is_op(toks[i], '('):
                j = match_paren(toks, i)
                vals = [wrap(v, types.get(names[x].lower())) for x, v in enumerate(split_top(toks[i + 1:j]))]
                out += [Tok('op', '(')] + sum([([Tok('op', ',')] if x else []) + v for x, v in enumerate(vals)], []) + \
                    [Tok('op', ')')]
                i = j + 1
                if i < len(toks) and is_op(toks[i], ','):
                    out.append(toks[i])
                    i += 1
            return out + toks[i:]
        end = i + 1
        while end < len(toks) and toks[end].up() != 'WHERE':
            end += 1
        out = toks[:i + 1]
        for x, a in enumerate(split_top(toks[i + 1:end])):
            eq = next(k for k, t in enumerate(a) if is_op(t, '='))
            out += ([Tok('op', ',')] if x else []) + a[:eq + 1] + wrap(a[eq + 1:], types.get(a[eq - 1].t.lower()))
        return out + toks[end:]

    def run(self, sql, params):
        _tls.err = None
        try:
            return self.con.execute(sql, params)
        except (sqlite3.Error, sqlite3.Warning) as e:
            raise map_error(e, sql)

    def dml(self, first, toks, params):
        if first in ('INSERT', 'UPDATE'):
            toks = self.wrap_writes(first, toks)
        ctx = new_ctx()
        sql = self.tr(toks, ctx)
        for v in ctx['virtual']:
            self.refresh_virtual(v)
        cur = self.run(sql, {'p_' + k: v for k, v in params.items() if k in ctx['params']})
        rows = cur.fetchall() if cur.description else None
        if rows is None:
            return Result(curcmd=CURCMD[first], count=max(cur.rowcount, 0))
        return Result(cols=self.result_types(cur.description, ctx), rows=rows, curcmd=CURCMD[first], count=len(rows))

    def result_types(self, desc, ctx):
        """TDS types of the result columns: declared types of the tables named, else from the expression."""
        known = {t.lower(): t for t in self.tables()}
        lookup = {}
        for name in reversed(list(ctx['virtual']) + [known[n.lower()] for n in ctx['names'] if n.lower() in known]):
            lookup.update((c.lower(), ty) for c, ty, _ in self.table_types(name))
        cols = []
        for d in desc:
            name = d[0] or ''
            key = re.sub(r'\s+', '', name.lower())
            m = re.match(r'^(min|max)\("?(\w+)"?\)$', key)
            ty = lookup.get(key.strip('"')) or (('int', None) if key.startswith('count(') else lookup[m.group(2)]
                                                if m and m.group(2) in lookup else ('nvarchar', -1))
            if re.search(r"[()'+*/=<>|]", name):
                name = ''                                          # an expression without a name
            cols.append((name, ty))
        return cols


def wrap(expr, t):
    if t is None or not (t[0] in DATE_TYPES or t[0] == 'bit') or (len(expr) == 1 and expr[0].up() == 'NULL'):
        return expr
    return [Tok('id', '__cv'), Tok('op', '(')] + expr + [Tok('op', ','), Tok('str', "'%s'" % t[0]), Tok('op', ')')]


def fix_top(toks):
    """SELECT TOP n ... -> SELECT ... LIMIT n."""
    if len(toks) > 2 and toks[0].up() == 'SELECT' and toks[1].up() == 'TOP':
        return toks[:1] + toks[3:] + [Tok('id', 'LIMIT'), toks[2]]
    return toks


def join_sql(parts):
    out = ''
    for p in parts:
        if out and not (p[0] in ',).' or out[-1] in '(.' or (p == '(' and (out[-1].isalnum() or out[-1] in '_"'))):
            out += ' '
        out += p
    return out


def map_error(e, sql):
    """sqlite3 error -> SqlError with the number SQL Server would give."""
    msg, fe = str(e), getattr(_tls, 'err', None)
    if fe is not None:
        _tls.err = None
        return fe
    for rx, num, text in (
            (r'no such table: (?:\w+\.)?(\S+)', 208, "Invalid object name '%s'."),
            (r'(?:no such column: |has no column named )(?:\w+\.)?(\S+)', 207, "Invalid column name '%s'."),
            (r'duplicate column name: (\S+)', 2705, "Column names in each table must be unique. Column name '%s' is "
                                                    "specified more than once."),
            (r'near "([^"]*)": syntax error', 102, "Incorrect syntax near '%s'."),
            (r'binding parameter :p_(\w+)', 137, 'Must declare the scalar variable "@%s".')):
        m = re.search(rx, msg)
        if m:
            return SqlError(num, text % m.group(1))
    log('sqlite error:', msg, '| sql:', sql)
    return SqlError(50000, 'SQL Server stand-in: %s' % msg)


# ---------------------------------------------------------------- the TDS connection
class Connection(socketserver.BaseRequestHandler):
    def setup(self):
        self.sess, self.packet_size, self.pkt_id = Session(), 4096, 1

    def recv_exact(self, n):
        buf = bytearray()
        while len(buf) < n:
            chunk = self.request.recv(n - len(buf))
            if not chunk:
                raise EOFError
            buf += chunk
        return bytes(buf)

    def read_message(self):
        payload, first_status = bytearray(), None
        while True:
            typ, status, length = struct.unpack('>BBH4x', self.recv_exact(8))
            payload += self.recv_exact(length - 8)
            first_status = status if first_status is None else first_status
            if status & 1:
                return typ, first_status, bytes(payload)

    def send(self, data):
        size = self.packet_size - 8
        chunks = [data[i:i + size] for i in range(0, len(data), size)] or [b'']
        for x, c in enumerate(chunks):
            self.request.sendall(struct.pack('>BBHHBB', 4, int(x == len(chunks) - 1), len(c) + 8, self.sess.spid,
                                             self.pkt_id, 0) + c)
            self.pkt_id = (self.pkt_id + 1) % 256

    def handle(self):
        try:
            while True:
                typ, status, payload = self.read_message()
                if status & 0x08 and self.sess.db != self.sess.login_db:     # reset connection (pooled reuse)
                    self.sess.use(self.sess.login_db)
                if typ == 0x12:
                    self.send(prelogin_reply())
                elif typ == 0x10:
                    if not self.login(payload):
                        return
                elif typ == 0x01:
                    sql = payload[struct.unpack_from('<I', payload)[0]:].decode('utf-16-le', 'replace')
                    self.send(self.batch(sql, {}, False))
                elif typ == 0x03:
                    self.send(self.rpc(payload))
        except (EOFError, OSError):
            pass
        finally:
            self.sess.close()

    def login(self, p):
        self.packet_size = max(512, min(32767, struct.unpack_from('<I', p, 8)[0] or 4096))

        def field(off):
            o, n = struct.unpack_from('<HH', p, off)
            return p[o:o + n * 2].decode('utf-16-le', 'replace')
        user, app, dbname = field(40), field(48), field(68) or 'master'
        try:
            pre = self.sess.use(dbname)
        except SqlError:
            log('login refused: no catalog', dbname)
            self.send(msg_token(0xaa, 4060, 'Cannot open database "%s" requested by the login. The login failed.'
                                % dbname, 11) +
                      msg_token(0xaa, 18456, "Login failed for user '%s'." % user, 14) + done_token(0xfd, 2, 0, 0))
            return False
        self.sess.login_db = self.sess.db
        ack = b'\x01\x74\x00\x00\x04' + b_varchar('Microsoft SQL Server') + bytes([15, 0, 0x07, 0xd0])
        self.send(pre + envchange(7, COLLATION, b'') + envchange(2, 'us_english', '') +
                  b'\xad' + struct.pack('<H', len(ack)) + ack + envchange(4, str(self.packet_size), '4096') +
                  done_token(0xfd, 0, 0, 0))
        log('login', user or '?', 'to', self.sess.db, 'spid', self.sess.spid, app)
        return True

    def batch(self, sql, params, rpc):
        """Run a batch (or the statement of sp_executesql when rpc) -> the reply's tokens."""
        try:
            results, error = self.sess.execute(sql, params), None
        except SqlError as e:
            results, error = e.partial, e
        except Exception as e:
            traceback.print_exc()
            results, error = [], SqlError(50000, 'SQL Server stand-in internal error: %s' % e)
        out = bytearray()
        for x, r in enumerate(results):
            out += r.pre
            if r.cols is not None:
                out += result_tokens(r.cols, r.rows)
            more = x < len(results) - 1 or rpc or error is not None
            out += done_token(0xff if rpc else 0xfd, int(more) | (0x10 if r.count is not None else 0), r.curcmd, r.count)
        if error is not None:
            log('error %d: %s | %s' % (error.number, error.msg, ' '.join(sql.split())[:200]))
            out += msg_token(0xaa, error.number, error.msg, error.cls)
            if not rpc:
                out += done_token(0xfd, 2, 0, 0)
        elif not rpc and not results:
            out += done_token(0xfd, 0, 0, 0)
        if rpc:
            out += b'\x79' + struct.pack('<i', 0 if error is None else -6) + done_token(0xfe, 2 if error else 0, 0xe0, 0)
        return bytes(out)

    def rpc(self, b):
        """RPC request: sp_executesql (procedure id 10) with its typed parameters."""
        p = struct.unpack_from('<I', b)[0] + 6                # name length 0xffff, procedure id, option flags
        params = []
        try:
            while p < len(b) and b[p] not in (0x80, 0xff, 0xfe):
                pname, val, p = read_param(b, p)
                params.append((pname, val))
        except SqlError as e:
            return msg_token(0xaa, e.number, e.msg, e.cls) + done_token(0xfe, 2, 0, 0)
        values = {pname.lstrip('@').lower(): val for pname, val in params[2:]}
        return self.batch(params[0][1], values, True)


def prelogin_reply():
    """VERSION 15.0.2000, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT ok, MARS off."""
    opts = [(0, bytes([15, 0, 0x07, 0xd0, 0, 0])), (1, b'\x02'), (2, b'\x00'), (4, b'\x00')]
    head, body = bytearray(), bytearray()
    for tok, data in opts:
        head += struct.pack('>BHH', tok, len(opts) * 5 + 1 + len(body), len(data))
        body += data
    return bytes(head) + b'\xff' + bytes(body)


class TcpServer(socketserver.ThreadingTCPServer):
    allow_reuse_address = daemon_threads = True


def browser(sock):
    """SQL Server Browser (SSRP): CLNT_BCAST_EX / CLNT_UCAST_EX / CLNT_UCAST_INST get the instance's TCP port."""
    while True:
        data, addr = sock.recvfrom(4096)
        inst = data[1:].split(b'\x00')[0].decode('ascii', 'ignore')
        if data and (data[0] in (2, 3) or (data[0] == 4 and inst.upper() == INSTANCE)):
            msg = ('ServerName;%s;InstanceName;%s;IsClustered;No;Version;15.0.2000.5;tcp;%d;;'
                   % (SERVER_NAME, INSTANCE, TCP_PORT)).encode('ascii')
            sock.sendto(b'\x05' + struct.pack('<H', len(msg)) + msg, addr)


def split_go(text):
    """A script -> its batches, split on lines that are just GO."""
    batches = re.split(r'(?im)^[ \t]*GO[ \t]*\r?$', text)
    return [b for b in batches if b.strip()]


def bootstrap():
    """First start: MINONIA1 as a DBA makes it (CREATE DATABASE, then the script), then the seed, whose
    leads are dated by @MonthStart, @MidMonth and @Today."""
    today = datetime.date.today()
    first = today.replace(day=1)
    dates = {'monthstart': fmt_date(first), 'midmonth': fmt_date(first + datetime.timedelta(days=(today.day - 1) // 2)),
             'today': fmt_date(today)}
    s = Session()
    try:
        s.use('master')
        s.execute('CREATE DATABASE [MINONIA1]')
        for path in (os.path.join(HERE, '..', '..', 'src', 'CreateDatabase.txt'), os.path.join(HERE, 'seed.sql')):
            path = os.path.normpath(path)
            with open(path, encoding='utf-8-sig') as f:
                for b in split_go(f.read()):
                    s.execute(b, dates)
            log('ran', path)
    except Exception:
        for f in glob.glob(os.path.join(DATA_DIR, '*.db')):      # no half-made catalog on the next start
            os.remove(f)
        raise
    finally:
        s.close()


def main():
    global DATA_DIR
    ap = argparse.ArgumentParser(description='SQL Server stand-in (TDS 7.4 over TCP, T-SQL run by SQLite)')
    ap.add_argument('--data', default=DATA_DIR, help='folder of the catalogs, one SQLite file each')
    DATA_DIR = os.path.abspath(ap.parse_args().data)
    os.makedirs(DATA_DIR, exist_ok=True)
    if not catalogs():
        bootstrap()
    udp = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
    udp.bind((HOST, UDP_PORT))
    threading.Thread(target=browser, args=(udp,), daemon=True).start()
    server = TcpServer((HOST, TCP_PORT), Connection)
    log('listening on tcp %s:%d, instance %s (browser on udp %d), data %s, catalogs %s'
        % (HOST, TCP_PORT, INSTANCE, UDP_PORT, DATA_DIR, ', '.join(catalogs())))
    try:
        server.serve_forever()
    except KeyboardInterrupt:
        pass


if __name__ == '__main__':
    main()
