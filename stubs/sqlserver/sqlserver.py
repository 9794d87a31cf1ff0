# Stand-in for Microsoft SQL Server (TDS 7.4 over TCP, handing the T-SQL to SQLite), used by the
# README's start and test commands. One SQLite file per catalog in the data folder; SQL Browser
# (SSRP) answers on UDP 1434 so that "127.0.0.1\DORRITRA" finds TCP port 1433.
#   python3 stubs/sqlserver/sqlserver.py --data DIR     (DIR default /tmp/dorritra-stubs/sqlserver)
# On a first start with an empty DIR it creates MINONIA1 from src/CreateDatabase.txt, then seed.sql.
# DATE/DATETIME columns carry the collation DT (registered here): they compare as points in time.
import argparse
import datetime
import decimal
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
VERSION_TEXT = ('Microsoft SQL Server 2019 (RTM) - 15.0.2000.5 (X64) \n\tExpress Edition (64-bit) on Linux '
                '(DorriTra stand-in on SQLite %s)' % sqlite3.sqlite_version)
COLLATION = b'\x09\x04\xd0\x00\x34'          # SQL_Latin1_General_CP1_CI_AS
HERE = os.path.dirname(os.path.abspath(__file__))
DATA_DIR = '/tmp/dorritra-stubs/sqlserver'
SIDE = '__tsql_columns'                      # declared T-SQL column types, one table per catalog file
INT_TYPES = {'tinyint': 1, 'smallint': 2, 'int': 4, 'bigint': 8}
DATE_TYPES = {'date', 'datetime', 'datetime2', 'smalldatetime'}
NUM_TYPES = {'float', 'real', 'decimal', 'numeric'}
_tls = threading.local()


def log(*a):
    print(time.strftime('%H:%M:%S'), 'sqlserver:', *a, flush=True)


class SqlError(Exception):
    def __init__(self, number, msg, cls=16, state=1):
        Exception.__init__(self, msg)
        self.number, self.msg, self.cls, self.state, self.partial = number, msg, cls, state, []


# ---------------------------------------------------------------- dates and value conversion
_TM = r'(?:[T ]+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d*))?)?\s*([AaPp][Mm])?)?\s*$'
_ISO = re.compile(r'^\s*(\d{4})-(\d{1,2})-(\d{1,2})' + _TM)
_MDY = re.compile(r'^\s*(\d{1,2})[/.-](\d{1,2})[/.-](\d{4})' + _TM)
_YMD8 = re.compile(r'^\s*(\d{4})(\d{2})(\d{2})' + _TM)
_FMTS = ('%d-%b-%Y', '%d %b %Y', '%b %d %Y', '%d-%b-%Y %H:%M:%S', '%d %b %Y %H:%M:%S', '%b %d %Y %I:%M%p')


def parse_dt(v):
    """Any date/time value -> datetime, or None when it is not one. 'MM/dd/yyyy' as us_english reads it."""
    if v is None or isinstance(v, datetime.datetime):
        return v
    if isinstance(v, (int, float)):
        return datetime.datetime(1900, 1, 1) + datetime.timedelta(days=v)
    s = v.decode('utf-8', 'replace') if isinstance(v, bytes) else str(v)
    for rx, order in ((_ISO, (0, 1, 2)), (_MDY, (2, 0, 1)), (_YMD8, (0, 1, 2))):
        m = rx.match(s)
        if m:
            g = m.groups()
            h = int(g[3] or 0)
            if g[7]:
                h = h % 12 + (12 if g[7].lower() == 'pm' else 0)
            try:
                return datetime.datetime(int(g[order[0]]), int(g[order[1]]), int(g[order[2]]), h, int(g[4] or 0),
                                         int(g[5] or 0), int(((g[6] or '') + '000000')[:6]))
            except ValueError:
                return None
    for f in _FMTS:
        try:
            return datetime.datetime.strptime(s.strip(), f)
        except ValueError:
            pass
    return None


def fmt_date(d):
    return '%04d-%02d-%02d' % (d.year, d.month, d.day)


def fmt_datetime(d):
    return d.strftime('%Y-%m-%d %H:%M:%S.') + '%03d' % (d.microsecond // 1000)


def fmt_datetime2(d):
    return d.strftime('%Y-%m-%d %H:%M:%S.%f') + '0'


@functools.lru_cache(maxsize=100000)
def _dt_key(s):
    d = parse_dt(s) if s[:1].isdigit() else None
    return s if d is None else d.strftime('%Y-%m-%d %H:%M:%S.%f')


def collate_dt(a, b):
    """Collation DT: a DATE '2026-01-10' equals a DATETIME '2026-01-10 00:00:00.000' and '01/10/2026'."""
    ka, kb = _dt_key(a), _dt_key(b)
    return (ka > kb) - (ka < kb)


def conv_fail(v, t):
    if t in DATE_TYPES:
        _tls.err = SqlError(241, 'Conversion failed when converting date and/or time from character string.')
    else:
        _tls.err = SqlError(245, "Conversion failed when converting the nvarchar value '%s' to data type %s." % (v, t))
    raise ValueError(_tls.err.msg)


def coerce(v, t):
    """What SQL Server does to a value stored into a column of type t."""
    if v is None or t is None:
        return v
    if t in DATE_TYPES:
        d = parse_dt('1900-01-01' if isinstance(v, str) and not v.strip() else v)
        if d is None:
            conv_fail(v, t)
        return fmt_date(d) if t == 'date' else fmt_datetime2(d) if t == 'datetime2' else fmt_datetime(d)
    if isinstance(v, str) and (t == 'bit' or t in INT_TYPES or t in NUM_TYPES):
        s = v.strip().lower()
        if t == 'bit' and s in ('true', 'false'):
            return int(s == 'true')
        try:
            f = int(s or 0) if re.match(r'^[-+]?\d*$', s) else float(s)
        except ValueError:
            conv_fail(v, t)
        return int(f != 0) if t == 'bit' else int(f) if t in INT_TYPES else f
    if t == 'bit':
        return 1 if v else 0
    return int(v) if t in INT_TYPES and isinstance(v, float) else v


PARTS = {'yy': 'year', 'yyyy': 'year', 'qq': 'quarter', 'q': 'quarter', 'mm': 'month', 'm': 'month', 'dd': 'day',
         'd': 'day', 'dy': 'day', 'y': 'day', 'wk': 'week', 'ww': 'week', 'hh': 'hour', 'mi': 'minute',
         'n': 'minute', 'ss': 'second', 's': 'second', 'ms': 'millisecond', 'dw': 'weekday'}


def f_dateadd(part, n, d):
    dt, part = parse_dt(d), PARTS.get(part.lower(), part.lower())
    if dt is None or n is None:
        return None
    if part in ('year', 'quarter', 'month'):
        y, m = divmod(dt.month - 1 + int(n) * {'year': 12, 'quarter': 3, 'month': 1}[part], 12)
        last = (datetime.date(dt.year + y + (m + 1) // 12, (m + 1) % 12 + 1, 1) - datetime.timedelta(days=1)).day
        dt = dt.replace(year=dt.year + y, month=m + 1, day=min(dt.day, last))
    else:
        secs = {'day': 86400, 'weekday': 86400, 'week': 604800, 'hour': 3600, 'minute': 60, 'second': 1,
                'millisecond': 0.001}[part]
        dt = dt + datetime.timedelta(seconds=secs * int(n))
    return fmt_date(dt) if isinstance(d, str) and len(d.strip()) <= 10 else fmt_datetime(dt)


def f_datepart(part, d):
    dt, part = parse_dt(d), PARTS.get(part.lower(), part.lower())
    if dt is None:
        return None
    if part in ('year', 'month', 'day', 'hour', 'minute', 'second'):
        return getattr(dt, part)
    return {'quarter': (dt.month + 2) // 3, 'weekday': dt.isoweekday() % 7 + 1,
            'millisecond': dt.microsecond // 1000}.get(part)


def f_datediff(part, a, b):
    da, db, part = parse_dt(a), parse_dt(b), PARTS.get(part.lower(), part.lower())
    if da is None or db is None:
        return None
    if part in ('year', 'month'):
        return (db.year - da.year) * (12 if part == 'month' else 1) + (db.month - da.month if part == 'month' else 0)
    if part in ('day', 'week'):
        return (db.date() - da.date()).days // (7 if part == 'week' else 1)
    unit, base = {'hour': 3600, 'minute': 60}.get(part, 1), datetime.datetime(1900, 1, 1)
    return int((db - base).total_seconds() // unit - (da - base).total_seconds() // unit)


def f_tostr(v, style=None):
    d = parse_dt(v) if style is not None and isinstance(v, str) else None
    fmt = {101: '%m/%d/%Y', 103: '%d/%m/%Y', 105: '%d-%m-%Y', 112: '%Y%m%d', 23: '%Y-%m-%d',
           120: '%Y-%m-%d %H:%M:%S'}.get(int(style)) if d else None
    return d.strftime(fmt) if fmt else None if v is None else to_text(v)


def to_text(v):
    if isinstance(v, bytes):
        return v.decode('utf-8', 'replace')
    return str(int(v)) if isinstance(v, float) and v.is_integer() else str(v)


def guarded(fn):
    def g(*a):
        try:
            return fn(*a)
        except (ValueError, KeyError):
            if getattr(_tls, 'err', None) is None:
                _tls.err = SqlError(241, 'Conversion failed when converting date and/or time from character string.')
            raise ValueError(_tls.err.msg)
    return g


# ---------------------------------------------------------------- T-SQL tokens and statements
class Tok:
    __slots__ = ('k', 't')

    def __init__(self, k, t):
        self.k, self.t = k, t        # kinds: str, qid (quoted name), id, num, var (@x), op

    def up(self):
        return self.t.upper() if self.k == 'id' else None


_TOKRE = re.compile(r"""(?P<ws>\s+)|(?P<c1>--[^\n]*)|(?P<c2>/\*.*?\*/)|(?P<str>[Nn]?'(?:[^']|'')*')|
 (?P<br>\[(?:[^\]]|\]\])*\])|(?P<dq>"(?:[^"]|"")*")|(?P<num>0[xX][0-9A-Fa-f]*|(?:\d+\.?\d*|\.\d+)(?:[eE][-+]?\d+)?)|
 (?P<var>@@?[\w#$@]+)|(?P<id>[^\W\d][\w#$@]*|\#[\w#$@]+)|(?P<op><>|!=|<=|>=|!<|!>|\|\||.)""", re.S | re.X)


def tokenize(sql):
    out = []
    for m in _TOKRE.finditer(sql):
        k, t = m.lastgroup, m.group()
        if k == 'str':
            out.append(Tok('str', t[1:] if t[0] in 'Nn' else t))
        elif k in ('br', 'dq'):
            out.append(Tok('qid', t[1:-1].replace(']]', ']') if k == 'br' else t[1:-1].replace('""', '"')))
        elif k not in ('ws', 'c1', 'c2'):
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


def split_top(toks):
    """Split on commas outside parentheses."""
    parts, cur, depth = [], [], 0
    for t in toks:
        depth += is_op(t, '(') - is_op(t, ')')
        if depth == 0 and is_op(t, ','):
            parts.append(cur)
            cur = []
        else:
            cur.append(t)
    return parts + [cur]


STARTERS = {'SELECT', 'INSERT', 'UPDATE', 'DELETE', 'CREATE', 'ALTER', 'DROP', 'USE', 'BACKUP', 'SET', 'DECLARE',
            'PRINT', 'TRUNCATE', 'EXEC', 'EXECUTE', 'IF', 'BEGIN', 'COMMIT', 'ROLLBACK', 'SAVE', 'GO', 'WHILE'}


def split_statements(toks):
    """A batch -> its statements, split at ';' and where a new statement starts without one."""
    stmts, cur, depth = [], [], 0
    for t in toks:
        if is_op(t, ';') and depth == 0:
            stmts.append(cur)
            cur = []
            continue
        depth += is_op(t, '(') - is_op(t, ')')
        u = t.up()
        if depth == 0 and cur and u in STARTERS:
            first, prev, ups = cur[0].up(), cur[-1].up() or cur[-1].t, [c.up() for c in cur]
            part = {'SELECT': prev in ('UNION', 'ALL', 'EXCEPT', 'INTERSECT') or
                    (first == 'INSERT' and 'VALUES' not in ups and 'SELECT' not in ups) or
                    (first == 'CREATE' and 'VIEW' in ups and 'SELECT' not in ups),
                    'SET': (first == 'UPDATE' and 'SET' not in ups) or first == 'ALTER',
                    'IF': prev in ('TABLE', 'VIEW', 'INDEX', 'DATABASE')}.get(u, prev in ('ON', 'FOR', 'AFTER', 'OF'))
            if not part:
                stmts.append(cur)
                cur = []
        cur.append(t)
    return [s for s in stmts + [cur] if s and not (len(s) == 1 and s[0].up() == 'GO')]


def read_name(toks, i):
    """Multi-part name at toks[i] ([db].[dbo].[t], db..t, t) -> (list of parts, next index)."""
    parts, want = [], True
    while i < len(toks):
        t = toks[i]
        if want and t.k in ('id', 'qid'):
            parts.append(t.t)
            want = False
        elif is_op(t, '.') and not (i + 1 < len(toks) and is_op(toks[i + 1], '*')):
            if want:
                parts.append('')
            want = True
        else:
            break
        i += 1
    return parts, i


def qname(n):
    return '"' + n.replace('"', '""') + '"'


def parse_type(toks, i):
    """T-SQL data type at toks[i] -> ((dtype, maxlen, prec, scale), next index); maxlen -1 is MAX."""
    name = orig = toks[i].t.lower()
    i += 1
    args = []
    if i < len(toks) and is_op(toks[i], '('):
        j = match_paren(toks, i)
        args = [a[0].t for a in split_top(toks[i + 1:j]) if a]
        i = j + 1
    name = {'integer': 'int', 'dec': 'decimal', 'sysname': 'nvarchar', 'image': 'varbinary', 'ntext': 'nvarchar',
            'text': 'varchar', 'money': 'decimal', 'smallmoney': 'decimal', 'xml': 'nvarchar'}.get(name, name)
    ln = prec = scale = None
    if name in ('char', 'varchar', 'nchar', 'nvarchar', 'binary', 'varbinary'):
        ln = -1 if args and args[0].upper() == 'MAX' else int(args[0]) if args else 1
        ln = -1 if orig in ('ntext', 'text', 'image', 'xml') else 128 if orig == 'sysname' else ln
    elif name in ('decimal', 'numeric'):
        prec, scale = (19, 4) if 'money' in orig else (int(args[0]) if args else 18, int(args[1]) if args[1:] else 0)
    return (name, ln, prec, scale), i


def sqlite_decl(t):
    d = t[0]
    return ('INTEGER' if d in INT_TYPES or d == 'bit' else 'REAL' if d in ('float', 'real') else 'NUMERIC'
            if d in NUM_TYPES else 'TEXT COLLATE DT' if d in DATE_TYPES else 'BLOB' if 'binary' in d
            else 'TEXT COLLATE NOCASE')


def norm_type(t):
    """Any column type -> one this server encodes in TDS (unknown types travel as NVARCHAR(MAX))."""
    t = (tuple(t) + (None, None, None))[:4]
    d, ln = t[0], t[1]
    if d in ('char', 'varchar', 'nchar', 'nvarchar', 'binary', 'varbinary'):
        bad = ln is None or ln < 0 or ln > (4000 if d[0] == 'n' else 8000)
        return (d, -1 if bad else ln, None, None)
    if d in INT_TYPES or d in DATE_TYPES or d in ('bit', 'float', 'real'):
        return t
    if d in ('decimal', 'numeric'):
        return (d, None, t[2] or 18, t[3] or 0)
    return ('nvarchar', -1, None, None)


# ---------------------------------------------------------------- TDS encoding
def b_varchar(s):
    b = s.encode('utf-16-le')
    return bytes([len(b) // 2]) + b


def us_varchar(s):
    b = s.encode('utf-16-le')
    return struct.pack('<H', len(b) // 2) + b


def msg_token(tok, number, msg, cls, state=1):
    """ERROR (0xAA) or INFO (0xAB) token."""
    body = struct.pack('<iBB', number, state, cls) + us_varchar(msg) + b_varchar(SERVER_NAME) + b_varchar('') + \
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


def dec_size(p):
    return 5 if p <= 9 else 9 if p <= 19 else 13 if p <= 28 else 17


def type_info(t):
    d, ln, p, s = t
    if d in INT_TYPES:
        return bytes([0x26, INT_TYPES[d]])
    if d in ('decimal', 'numeric'):
        return bytes([0x6a if d == 'decimal' else 0x6c, dec_size(p), p, s])
    fixed = {'bit': b'\x68\x01', 'float': b'\x6d\x08', 'real': b'\x6d\x04', 'date': b'\x28', 'datetime': b'\x6f\x08',
             'smalldatetime': b'\x6f\x08', 'datetime2': b'\x2a\x07'}
    if d in fixed:
        return fixed[d]
    code = {'nvarchar': 0xe7, 'nchar': 0xef, 'varchar': 0xa7, 'char': 0xaf, 'varbinary': 0xa5, 'binary': 0xad}[d]
    size = 0xffff if ln == -1 else ln * (2 if d[0] == 'n' else 1)
    return bytes([code]) + struct.pack('<H', size) + (b'' if 'binary' in d else COLLATION)


def enc_value(t, v):
    """One value of a ROW token, for a column of (normalized) type t."""
    d, ln, p, s = t
    try:
        if v is None and ln is None:
            return b'\x00'
        if d in INT_TYPES:
            n = INT_TYPES[d]
            return bytes([n]) + int(float(v) if isinstance(v, str) else v).to_bytes(n, 'little', signed=True)
        if d == 'bit':
            return b'\x01\x01' if coerce(v, 'bit') else b'\x01\x00'
        if d in ('float', 'real'):
            return b'\x08' + struct.pack('<d', float(v)) if d == 'float' else b'\x04' + struct.pack('<f', float(v))
        if d in ('decimal', 'numeric'):
            q = int(decimal.Decimal(str(v)).scaleb(s).to_integral_value(decimal.ROUND_HALF_UP))
            return bytes([dec_size(p), int(q >= 0)]) + abs(q).to_bytes(dec_size(p) - 1, 'little')
        if d in DATE_TYPES:
            dt = parse_dt(v)
            if dt is None:
                return b'\x00'
            days = (dt.toordinal() - 1).to_bytes(3, 'little')
            if d == 'date':
                return b'\x03' + days
            t100 = ((dt.hour * 60 + dt.minute) * 60 + dt.second) * 10000000 + dt.microsecond * 10
            if d == 'datetime2':
                return b'\x08' + t100.to_bytes(5, 'little') + days
            dd, ticks = (dt.date() - datetime.date(1900, 1, 1)).days, round(t100 * 3 / 100000)
            if ticks >= 300 * 86400:
                dd, ticks = dd + 1, 0
            return b'\x08' + struct.pack('<iI', dd, ticks)
        if v is None:
            b = None
        elif 'binary' in d:
            b = v if isinstance(v, bytes) else to_text(v).encode('utf-8')
        else:
            txt = to_text(v).ljust(ln) if d in ('nchar', 'char') and ln > 0 else to_text(v)
            b = txt.encode('utf-16-le') if d[0] == 'n' else txt.encode('cp1252', 'replace')
        if ln == -1:           # PLP: total length, one chunk, terminator
            return b'\xff' * 8 if b is None else struct.pack('<QI', len(b), len(b)) + b + b'\0\0\0\0' if b else \
                b'\0' * 12
        return b'\xff\xff' if b is None else struct.pack('<H', len(b)) + b
    except (ValueError, TypeError, OverflowError, decimal.InvalidOperation):
        return enc_value(t, None)


def result_tokens(cols, rows):
    out = bytearray(b'\x81' + struct.pack('<H', len(cols)))
    for name, t in cols:
        out += struct.pack('<IH', 0, 0x0009) + type_info(t) + b_varchar(name)
    for r in rows:
        out += b'\xd1' + b''.join(enc_value(t, v) for (_, t), v in zip(cols, r))
    return bytes(out)


# ---------------------------------------------------------------- TDS decoding of RPC parameters
FIXED_LEN = {0x30: 1, 0x32: 1, 0x34: 2, 0x38: 4, 0x7f: 8, 0x3b: 4, 0x3d: 8, 0x3e: 8, 0x1f: 0}
LONG_LEN = (0xa5, 0xad, 0xa7, 0xaf, 0xe7, 0xef)


def read_param(b, p):
    """One RPC parameter at b[p] -> (name, SQLite value, next offset)."""
    n = b[p]
    name = b[p + 1:p + 1 + n * 2].decode('utf-16-le')
    p += 2 + n * 2                       # name and status flags
    t, ti = b[p], {}
    p += 1
    if t in FIXED_LEN:
        ti['len'] = FIXED_LEN[t]
    elif t in (0x26, 0x68, 0x6d, 0x6f):
        ti['len'], p = b[p], p + 1
    elif t in (0x6a, 0x6c):
        ti['len'], ti['scale'], p = b[p], b[p + 2], p + 3
    elif t in (0x29, 0x2a):
        ti['scale'], p = b[p], p + 1
    elif t in LONG_LEN:
        ti['len'], p = struct.unpack_from('<H', b, p)[0], p + (2 if t in (0xa5, 0xad) else 7)
    elif t != 0x28:
        raise SqlError(8016, 'The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is '
                             'incorrect. Parameter %d (""%s""): type 0x%02X is not supported by the stand-in.'
                             % (n, name, t))
    if t in LONG_LEN and ti['len'] == 0xffff:          # PLP
        total, p = struct.unpack_from('<Q', b, p)[0], p + 8
        if total == 0xffffffffffffffff:
            return name, None, p
        raw = bytearray()
        while True:
            n, p = struct.unpack_from('<I', b, p)[0], p + 4
            if n == 0:
                break
            raw, p = raw + b[p:p + n], p + n
    elif t in LONG_LEN:
        n, p = struct.unpack_from('<H', b, p)[0], p + 2
        if n == 0xffff:
            return name, None, p
        raw, p = b[p:p + n], p + n
    elif t in FIXED_LEN:
        raw, p = b[p:p + ti['len']], p + ti['len']
        if t == 0x1f:
            return name, None, p
    else:
        n, p = b[p], p + 1
        if n == 0:
            return name, None, p
        raw, p = b[p:p + n], p + n
    return name, decode_value(t, ti, bytes(raw)), p


def decode_value(t, ti, raw):
    if t in (0xe7, 0xef):
        return raw.decode('utf-16-le', 'replace')
    if t in (0xa7, 0xaf):
        return raw.decode('cp1252', 'replace')
    if t in (0xa5, 0xad):
        return raw
    if t in (0x30, 0x34, 0x38, 0x7f, 0x26):
        return int.from_bytes(raw, 'little', signed=len(raw) > 1)
    if t in (0x32, 0x68):
        return int(raw[0] != 0)
    if t in (0x3b, 0x3e, 0x6d):
        return struct.unpack('<f' if len(raw) == 4 else '<d', raw)[0]
    if t in (0x6a, 0x6c):
        q = int.from_bytes(raw[1:], 'little') * (1 if raw[0] else -1)
        return float(decimal.Decimal(q).scaleb(-ti['scale'])) if ti['scale'] else q
    if t in (0x3d, 0x6f):
        days, ticks = struct.unpack('<iI', raw)
        return fmt_datetime(datetime.datetime(1900, 1, 1) + datetime.timedelta(days=days, milliseconds=round(ticks * 10 / 3)))
    if t == 0x28:
        return fmt_date(datetime.date.fromordinal(int.from_bytes(raw, 'little') + 1))
    scale = ti['scale']                   # TIME (0x29), DATETIME2 (0x2a)
    tl = 3 if scale <= 2 else 4 if scale <= 4 else 5
    tm = datetime.timedelta(seconds=int.from_bytes(raw[:tl], 'little') / 10 ** scale)
    if t == 0x29:
        return (datetime.datetime(1900, 1, 1) + tm).strftime('%H:%M:%S.%f')
    return fmt_datetime2(datetime.datetime.fromordinal(int.from_bytes(raw[tl:tl + 3], 'little') + 1) + tm)


# ---------------------------------------------------------------- catalogs and the session
N128 = ('nvarchar', 128)
VIRTUAL = {   # catalog views, filled into TEMP tables when a statement names them
    '__is_tables': [('TABLE_CATALOG', N128), ('TABLE_SCHEMA', N128), ('TABLE_NAME', N128), ('TABLE_TYPE', ('varchar', 10))],
    '__is_columns': [('TABLE_CATALOG', N128), ('TABLE_SCHEMA', N128), ('TABLE_NAME', N128), ('COLUMN_NAME', N128),
                     ('ORDINAL_POSITION', ('int',)), ('IS_NULLABLE', ('varchar', 3)), ('DATA_TYPE', N128),
                     ('CHARACTER_MAXIMUM_LENGTH', ('int',)), ('NUMERIC_PRECISION', ('tinyint',)),
                     ('NUMERIC_SCALE', ('int',))],
    '__sys_databases': [('name', N128), ('database_id', ('int',)), ('state_desc', ('nvarchar', 60))],
    '__sys_database_files': [('file_id', ('int',)), ('type', ('tinyint',)), ('type_desc', ('nvarchar', 60)),
                             ('name', N128), ('physical_name', ('nvarchar', 260)), ('size', ('int',))],
}
VIRT_NAMES = {('information_schema', 'tables'): '__is_tables', ('information_schema', 'columns'): '__is_columns',
              ('sys', 'databases'): '__sys_databases', ('sys', 'database_files'): '__sys_database_files'}
FUNC_RENAME = {'GETDATE': '__getdate', 'SYSDATETIME': '__getdate', 'GETUTCDATE': '__getutcdate', 'ISNULL': 'ifnull',
               'LEN': '__len', 'SUBSTRING': 'substr', 'SCOPE_IDENTITY': '__scope_identity', 'DB_NAME': '__db_name',
               'SERVERPROPERTY': '__serverproperty', 'DATALENGTH': 'length', 'CEILING': 'ceil'}
HINTS = {'NOLOCK', 'ROWLOCK', 'READPAST', 'UPDLOCK', 'HOLDLOCK', 'TABLOCK', 'READUNCOMMITTED', 'INDEX'}
CURCMD = {'SELECT': 0xc1, 'INSERT': 0xc3, 'DELETE': 0xc4, 'UPDATE': 0xc5}
PROPS = {'productversion': '15.0.2000.5', 'edition': 'Express Edition (64-bit)', 'instancename': INSTANCE,
         'servername': SERVER_NAME + '\\' + INSTANCE, 'machinename': SERVER_NAME, 'productlevel': 'RTM',
         'collation': 'SQL_Latin1_General_CP1_CI_AS', 'engineedition': 4}


def catalogs():
    return sorted(os.path.splitext(os.path.basename(f))[0] for f in glob.glob(os.path.join(DATA_DIR, '*.db')))


def find_catalog(name):
    return next((c for c in catalogs() if c.lower() == (name or '').lower()), None)


def open_sqlite(path, session):
    con = sqlite3.connect(path, isolation_level=None, check_same_thread=False, timeout=15)
    con.create_collation('DT', collate_dt)
    for name, n, fn in [('__cv', 2, guarded(coerce)), ('__getdate', 0, lambda: fmt_datetime(datetime.datetime.now())),
                        ('__getutcdate', 0, lambda: fmt_datetime(datetime.datetime.utcnow())),
                        ('__to_date', 1, guarded(lambda v: coerce(v, 'date'))),
                        ('__to_datetime', 1, guarded(lambda v: coerce(v, 'datetime'))),
                        ('__dateadd', 3, guarded(f_dateadd)), ('__datediff', 3, guarded(f_datediff)),
                        ('__datepart', 2, guarded(f_datepart)), ('__tostr', 1, f_tostr), ('__tostr', 2, f_tostr),
                        ('__len', 1, lambda v: None if v is None else len(to_text(v).rstrip(' '))),
                        ('__scope_identity', 0, lambda: session.scope_identity),
                        ('__db_name', 0, lambda: session.db),
                        ('__serverproperty', 1, lambda n: PROPS.get(str(n).lower()))]:
        con.create_function(name, n, fn)
    con.execute('CREATE TABLE IF NOT EXISTS %s (tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, pos INTEGER, '
                'dtype TEXT, maxlen INTEGER, prec INTEGER, scale INTEGER, is_identity INTEGER, PRIMARY KEY (tbl, col))'
                % SIDE)
    return con


class Result:
    """What one statement gives back: tokens before it, a result set or not, and its DONE."""
    def __init__(self, pre=b'', cols=None, rows=None, curcmd=0, count=None):
        self.pre, self.cols, self.rows, self.curcmd, self.count = pre, cols, rows, curcmd, count


def new_ctx():
    return {'virtual': set(), 'names': [], 'params': set()}


class Session:
    """One client connection: its catalog, its SQLite connection and its T-SQL state."""
    _spid, _lock = [50], threading.Lock()

    def __init__(self):
        with Session._lock:
            Session._spid[0] += 1
            self.spid = Session._spid[0]
        self.db = self.login_db = self.con = self.scope_identity = None
        self.rowcount, self.fmtonly = 0, False

    def use(self, name):
        real = 'master' if name.lower() == 'master' else find_catalog(name)
        if real is None:
            raise SqlError(911, "Database '%s' does not exist. Make sure that the name is entered correctly." % name)
        old = self.db or 'master'
        self.close()
        self.con = open_sqlite(':memory:' if real == 'master' else os.path.join(DATA_DIR, real + '.db'), self)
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
        rows = self.con.execute('SELECT col, dtype, maxlen, prec, scale, is_identity FROM %s WHERE tbl = ? ORDER BY pos'
                                % SIDE, (table,)).fetchall()
        if rows:
            return [(r[0], tuple(r[1:5]), bool(r[5])) for r in rows]
        info = self.con.execute('PRAGMA table_info(%s)' % qname(table)).fetchall()   # a table made some other way
        return [(r[1], parse_type(tokenize(r[2] or 'nvarchar(max)'), 0)[0], bool(r[5]) and (r[2] or '').upper() == 'INTEGER')
                for r in info]

    def tables(self):
        return [r[0] for r in self.con.execute("SELECT name FROM sqlite_master WHERE type IN ('table', 'view') AND "
                                               "name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_%' ESCAPE '\\' ORDER BY name")]

    def refresh_virtual(self, name):
        cols = VIRTUAL[name]
        self.con.execute('DROP TABLE IF EXISTS temp.%s' % name)
        self.con.execute('CREATE TEMP TABLE %s (%s)' % (name, ', '.join(
            '%s %s' % (qname(c), 'INTEGER' if t[0] in INT_TYPES else 'TEXT COLLATE NOCASE') for c, t in cols)))
        rows = []
        if name == '__sys_databases':
            rows = [('master', 1, 'ONLINE')] + [(c, 5 + i, 'ONLINE') for i, c in enumerate(catalogs())]
        elif name == '__sys_database_files' and self.db != 'master':
            path = os.path.abspath(os.path.join(DATA_DIR, self.db + '.db'))
            rows = [(1, 0, 'ROWS', self.db, path, os.path.getsize(path) // 8192)]
        elif name == '__is_tables':
            rows = [(self.db, 'dbo', t, 'BASE TABLE') for t in self.tables()]
        elif name == '__is_columns':
            for t in self.tables():
                for pos, (c, ty, _) in enumerate(self.table_types(t), 1):
                    prec = {'tinyint': 3, 'smallint': 5, 'int': 10, 'bigint': 19, 'float': 53}.get(ty[0], ty[2])
                    rows.append((self.db, 'dbo', t, c, pos, 'YES', ty[0], ty[1], prec, ty[3]))
        if rows:
            self.con.executemany('INSERT INTO temp.%s VALUES (%s)' % (name, ','.join('?' * len(cols))), rows)

    # -- T-SQL -> SQLite
    def tr(self, toks, ctx):
        toks, out, i = fix_top(toks), [], 0
        while i < len(toks):
            t, u = toks[i], toks[i].up()
            nxt = toks[i + 1] if i + 1 < len(toks) else None
            if t.k in ('id', 'qid') and is_op(nxt, '.') and i + 2 < len(toks) and toks[i + 2].k in ('id', 'qid'):
                parts, i = read_name(toks, i)                    # [db].[dbo].[t], sys.x, INFORMATION_SCHEMA.x
                low = [p.lower() for p in parts]
                virt = [VIRT_NAMES[k] for k in zip(low, low[1:]) if k in VIRT_NAMES]
                if virt:
                    ctx['virtual'].add(virt[0])
                    out.append(virt[0])
                    continue
                parts = parts[low.index('dbo') + 1:] if 'dbo' in low[:-1] else parts[-1:] if '' in parts else parts
                out.append('.'.join(qname(p) for p in parts))
                ctx['names'].extend(parts)
                continue
            if t.k == 'id' and is_op(nxt, '('):
                if u in ('CONVERT', 'TRY_CONVERT', 'CAST', 'TRY_CAST', 'DATEADD', 'DATEDIFF', 'DATEPART', 'YEAR',
                         'MONTH', 'DAY'):
                    j = match_paren(toks, i + 1)
                    out.append(self.function(u, toks[i + 2:j], ctx))
                    i = j + 1
                    continue
                if u in FUNC_RENAME:
                    out.append(FUNC_RENAME[u])
                    i += 1
                    continue
                if u == 'WITH' and i + 2 < len(toks) and toks[i + 2].up() in HINTS:    # table hints
                    i = match_paren(toks, i + 1) + 1
                    continue
            if u == 'CURRENT_TIMESTAMP':
                out.append('__getdate()')
            elif u == 'COLLATE' and nxt is not None:
                out.append('COLLATE ' + ('BINARY' if re.search(r'_CS_|_BIN', nxt.t.upper()) else 'NOCASE'))
                i += 1
            elif u in ('CLUSTERED', 'NONCLUSTERED'):
                pass
            elif t.k in ('id', 'qid'):
                out.append(t.t if t.k == 'id' else qname(t.t))
                ctx['names'].append(t.t)
            elif t.k == 'var':
                out.append(self.variable(t.t, ctx))
            elif is_op(t, '+') and (nxt is not None and nxt.k == 'str' or out and out[-1][:1] == "'"):
                out.append('||')                                  # 'text' + x concatenates
            elif t.k == 'num' and t.t[:2].lower() == '0x':
                out.append("X'%s'" % t.t[2:])
            else:
                out.append(t.t)
            i += 1
        return join_sql(out)

    def function(self, u, inner, ctx):
        if u in ('YEAR', 'MONTH', 'DAY'):
            return "__datepart('%s', %s)" % (u.lower(), self.tr(inner, ctx))
        if u.startswith('DATE'):
            args = split_top(inner)
            return "__%s('%s', %s)" % (u.lower(), args[0][0].t.strip("'").lower(),
                                        ', '.join(self.tr(a, ctx) for a in args[1:]))
        if u.endswith('CAST'):
            k = max(x for x in range(len(inner)) if inner[x].up() == 'AS')
            ty, expr, style = parse_type(inner, k + 1)[0], self.tr(inner[:k], ctx), None
        else:
            args = split_top(inner)
            ty, expr = parse_type(args[0], 0)[0], self.tr(args[1], ctx)
            style = self.tr(args[2], ctx) if len(args) > 2 else None
        d = ty[0]
        if d in DATE_TYPES:
            return '(__to_%s(%s) COLLATE DT)' % ('date' if d == 'date' else 'datetime', expr)
        if d in INT_TYPES or d in NUM_TYPES:
            return 'CAST(%s AS %s)' % (expr, 'INTEGER' if d in INT_TYPES else 'REAL')
        if d == 'bit':
            return "__cv(%s, 'bit')" % expr
        return 'CAST(%s AS BLOB)' % expr if 'binary' in d else '__tostr(%s%s)' % (expr, ', ' + style if style else '')

    def variable(self, name, ctx):
        u = name.upper()
        if not u.startswith('@@'):
            ctx['params'].add(name[1:].lower())
            return ':p_' + name[1:].lower()
        lit = {'@@VERSION': VERSION_TEXT, '@@SERVERNAME': SERVER_NAME + '\\' + INSTANCE, '@@SERVICENAME': INSTANCE,
               '@@LANGUAGE': 'us_english'}.get(u)
        if lit is not None:
            return "'%s'" % lit.replace("'", "''")
        if u == '@@IDENTITY':
            return '__scope_identity()'
        num = {'@@ROWCOUNT': self.rowcount, '@@SPID': self.spid, '@@ERROR': 0, '@@TEXTSIZE': 2147483647,
               '@@TRANCOUNT': int(self.con is not None and self.con.in_transaction)}.get(u)
        return 'NULL' if num is None else str(num)

    # -- statements
    def execute(self, sql, params=None):
        """Run a T-SQL batch -> list of Result; a SqlError carries the results before it in .partial."""
        results = []
        try:
            for st in split_statements(tokenize(sql)):
                r = self.statement(st, params or {})
                if r is not None:
                    results.append(r)
        except SqlError as e:
            e.partial = results
            raise
        return results

    def statement(self, toks, params):
        u = [t.up() for t in toks[:3]] + [None] * 3
        if u[0] == 'SET':                    # session options: FMTONLY is kept, the others are taken as given
            if len(toks) > 1 and toks[1].k == 'var':
                raise SqlError(137, 'Must declare the scalar variable "%s".' % toks[1].t)
            if u[1] == 'FMTONLY':
                self.fmtonly = u[2] == 'ON'
            return None
        if u[0] == 'USE':
            return Result(pre=self.use(read_name(toks, 1)[0][-1]))
        if u[0] in ('COMMIT', 'ROLLBACK', 'SAVE') or (u[0] == 'BEGIN' and u[1] in ('TRAN', 'TRANSACTION')):
            return Result(pre=self.tran(u[0]))
        if u[0] == 'CREATE' and u[1] == 'DATABASE':
            return self.create_database(read_name(toks, 2)[0][-1])
        if u[0] == 'ALTER' and u[1] == 'DATABASE':
            return Result()
        if u[0] == 'BACKUP':
            return self.backup(toks, params)
        if u[1] == 'TABLE' and u[0] in ('CREATE', 'ALTER', 'DROP'):
            return getattr(self, u[0].lower() + '_table')(toks)
        if u[0] == 'TRUNCATE' and u[1] == 'TABLE':
            toks, u[0] = [Tok('id', 'DELETE'), Tok('id', 'FROM')] + toks[2:], 'DELETE'
        if u[0] in ('SELECT', 'INSERT', 'UPDATE', 'DELETE', 'WITH') or \
                (u[0] in ('CREATE', 'DROP') and ('INDEX' in u or 'VIEW' in u)):
            return self.dml(u[0], toks, params)
        if u[0] in ('EXEC', 'EXECUTE'):
            raise SqlError(2812, "Could not find stored procedure '%s'." % (toks[1].t if len(toks) > 1 else ''))
        raise SqlError(102, "Incorrect syntax near '%s'. (The SQL Server stand-in does not run %s statements.)"
                       % (toks[0].t, toks[0].t.upper()))

    def tran(self, what):
        desc = struct.pack('<Q', self.spid)
        if what == 'BEGIN':
            if not self.con.in_transaction:
                self.con.execute('BEGIN')
            return envchange(8, desc, b'')
        if what == 'SAVE':
            return b''
        if self.con.in_transaction:
            self.con.execute(what)
        return envchange(9 if what == 'COMMIT' else 10, b'', desc)

    def create_database(self, name):
        if name.lower() == 'master' or find_catalog(name):
            raise SqlError(1801, "Database '%s' already exists. Choose a different database name." % name)
        if not re.match(r'^[\w.-]+$', name):
            raise SqlError(102, "Incorrect syntax near '%s'." % name)
        open_sqlite(os.path.join(DATA_DIR, name + '.db'), self).close()      # ON PRIMARY (FILENAME=...) is ignored
        log('created database', name)
        return Result()

    def backup(self, toks, params):
        """BACKUP DATABASE [db] TO DISK = @p|'path' WITH ...: a copy of the catalog file at that path."""
        parts, i = read_name(toks, 2)
        real = find_catalog(parts[-1] if parts else '')
        if real is None:
            raise SqlError(911, "Database '%s' does not exist. Make sure that the name is entered correctly."
                           % (parts or [''])[-1])
        while i < len(toks) and not is_op(toks[i], '='):
            i += 1
        v = toks[i + 1] if i + 1 < len(toks) else Tok('op', '')
        path = params.get(v.t[1:].lower()) if v.k == 'var' else v.t[1:-1].replace("''", "'") if v.k == 'str' else None
        if path is None:
            raise SqlError(102, "Incorrect syntax near 'DISK'.")
        target = str(path).replace('\\', '/')
        if not os.path.isdir(os.path.dirname(target) or '.'):
            raise SqlError(3201, "Cannot open backup device '%s'. Operating system error 3(The system cannot find the "
                                 "path specified.)." % path)
        if os.path.exists(target):
            os.remove(target)
        src, dst = sqlite3.connect(os.path.join(DATA_DIR, real + '.db')), sqlite3.connect(target)
        try:
            src.backup(dst)
        finally:
            dst.close()
            src.close()
        pages = max(1, os.path.getsize(target) // 8192)
        log('backup of', real, 'written to', target)
        return Result(pre=msg_token(0xab, 4035, "Processed %d pages for database '%s', file '%s' on file 1."
                                    % (pages, real, real), 0) +
                      msg_token(0xab, 3014, 'BACKUP DATABASE successfully processed %d pages in 0.010 seconds '
                                '(1.000 MB/sec).' % pages, 0))

    def column_def(self, toks, ctx):
        """T-SQL column definition -> (name, SQLite text, type, identity, primary key)."""
        ty, i = parse_type(toks, 1)
        ident = pk = False
        extra = []
        while i < len(toks):
            u = toks[i].up()
            if u == 'IDENTITY':
                ident, i = True, i + 1
                if i < len(toks) and is_op(toks[i], '('):
                    i = match_paren(toks, i) + 1
                continue
            if u == 'NOT' and i + 1 < len(toks) and toks[i + 1].up() == 'NULL':
                extra.append('NOT NULL')
                i += 1
            elif u == 'PRIMARY':
                pk = True
            elif u == 'UNIQUE':
                extra.append('UNIQUE')
            elif u == 'CONSTRAINT':
                i += 1
            elif u == 'DEFAULT':
                e = i + 1 if is_op(toks[i + 1], '(') else i + 2
                e = match_paren(toks, e) + 1 if e < len(toks) and is_op(toks[e], '(') else e
                expr = toks[i + 1:e]
                if any(t.up() in ('GETDATE', 'SYSDATETIME', 'CURRENT_TIMESTAMP') for t in expr):
                    extra.append("DEFAULT (strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime'))")
                else:
                    extra.append('DEFAULT (%s)' % self.tr(expr, ctx))
                i = e
                continue
            elif u in ('REFERENCES', 'CHECK', 'FOREIGN'):
                break
            i += 1
        if ident:
            extra = ['PRIMARY KEY AUTOINCREMENT'] + [x for x in extra if x != 'NOT NULL']
        sql = ' '.join([qname(toks[0].t), 'INTEGER' if ident else sqlite_decl(ty)] + extra)
        return toks[0].t, sql, ty, ident, pk

    def record_columns(self, table, defs, start):
        for pos, (name, _, ty, ident, _) in enumerate(defs, start):
            self.con.execute('INSERT OR REPLACE INTO %s VALUES (?,?,?,?,?,?,?,?)' % SIDE,
                             (table, name, pos, ty[0], ty[1], ty[2], ty[3], int(ident)))

    def create_table(self, toks):
        parts, i = read_name(toks, 2)
        table = parts[-1] if parts else ''
        if i >= len(toks) or not is_op(toks[i], '('):
            raise SqlError(102, "Incorrect syntax near '%s'." % table)
        ctx, defs, keys = new_ctx(), [], []
        for item in split_top(toks[i + 1:match_paren(toks, i)]):
            k = 2 if item and item[0].up() == 'CONSTRAINT' else 0
            head = item[k].up() if k < len(item) else 'CHECK'
            if head in ('PRIMARY', 'UNIQUE'):                  # table constraints
                p = next(x for x in range(k, len(item)) if is_op(item[x], '('))
                keys.append((head, [c[0].t for c in split_top(item[p + 1:match_paren(item, p)]) if c]))
            elif head not in ('FOREIGN', 'CHECK', 'INDEX'):
                defs.append(self.column_def(item, ctx))
        ident = [d[0].lower() for d in defs if d[3]]
        lines = [d[1] for d in defs]
        pk = next((cols for head, cols in keys if head == 'PRIMARY'), [d[0] for d in defs if d[4]])
        for head, cols in ([('PRIMARY', pk)] if pk else []) + [k for k in keys if k[0] == 'UNIQUE']:
            if [c.lower() for c in cols] != ident:             # the IDENTITY column is already the rowid key
                lines.append('%s (%s)' % ('UNIQUE' if ident or head == 'UNIQUE' else 'PRIMARY KEY',
                                          ', '.join(qname(c) for c in cols)))
        if table.lower() in [t.lower() for t in self.tables()]:
            raise SqlError(2714, "There is already an object named '%s' in the database." % table)
        self.run('CREATE TABLE %s (%s)' % (qname(table), ', '.join(lines)), {})
        self.con.execute('DELETE FROM %s WHERE tbl = ?' % SIDE, (table,))
        self.record_columns(table, defs, 1)
        return Result()

    def alter_table(self, toks):
        """ALTER TABLE t ADD c type [, c2 type]; other ALTER TABLE forms are taken and ignored."""
        parts, i = read_name(toks, 2)
        table = next((t for t in self.tables() if t.lower() == (parts or [''])[-1].lower()), None)
        if table is None:
            raise SqlError(4902, 'Cannot find the object "%s" because it does not exist or you do not have '
                                 'permissions.' % (parts or [''])[-1])
        if i >= len(toks) or toks[i].up() != 'ADD' or i + 1 >= len(toks) or \
                toks[i + 1].up() in ('CONSTRAINT', 'PRIMARY', 'UNIQUE', 'FOREIGN', 'CHECK', 'DEFAULT'):
            return Result()
        cur = self.table_types(table)
        defs = [self.column_def(item, new_ctx()) for item in split_top(toks[i + 1:]) if item]
        for d in defs:
            if d[0].lower() in [c[0].lower() for c in cur]:
                raise SqlError(2705, "Column names in each table must be unique. Column name '%s' in table '%s' is "
                                     "specified more than once." % (d[0], table))
        if not self.con.execute('SELECT 1 FROM %s WHERE tbl = ?' % SIDE, (table,)).fetchall():
            self.record_columns(table, [(c, '', t, ident, False) for c, t, ident in cur], 1)
        for d in defs:
            self.run('ALTER TABLE %s ADD COLUMN %s' % (qname(table), d[1].replace(' UNIQUE', '')), {})
        self.record_columns(table, defs, len(cur) + 1)
        return Result()

    def drop_table(self, toks):
        exists = len(toks) > 3 and toks[2].up() == 'IF' and toks[3].up() == 'EXISTS'
        for item in split_top(toks[4 if exists else 2:]):
            name = (read_name(item, 0)[0] or [''])[-1]
            if name.lower() not in [t.lower() for t in self.tables()]:
                if exists:
                    continue
                raise SqlError(3701, "Cannot drop the table '%s', because it does not exist or you do not have "
                                     "permission." % name)
            self.run('DROP TABLE %s' % qname(name), {})
            self.con.execute('DELETE FROM %s WHERE tbl = ?' % SIDE, (name,))
        return Result()

    def wrap_writes(self, first, toks):
        """INSERT ... VALUES / UPDATE ... SET: values for typed columns go through __cv(value, type)."""
        parts, i = read_name(toks, 2 if first == 'INSERT' and toks[1].up() == 'INTO' else 1)
        if not parts:
            return toks
        cols = self.table_types(parts[-1])
        types = {c.lower(): t for c, t, _ in cols}
        if first == 'INSERT':
            names = [c for c, _, ident in cols if not ident]
            if i < len(toks) and is_op(toks[i], '('):
                j = match_paren(toks, i)
                names, i = [c[-1].t for c in split_top(toks[i + 1:j]) if c], j + 1
            if i >= len(toks) or toks[i].up() != 'VALUES':
                return toks
            out, i = toks[:i + 1], i + 1
            while i < len(toks) and is_op(toks[i], '('):
                j = match_paren(toks, i)
                vals = [wrap(v, types.get(names[x].lower()) if x < len(names) else None)
                        for x, v in enumerate(split_top(toks[i + 1:j]))]
                out += [Tok('op', '(')] + sum([([Tok('op', ',')] if x else []) + v for x, v in enumerate(vals)], []) + \
                    [Tok('op', ')')]
                i = j + 1
                if i < len(toks) and is_op(toks[i], ','):
                    out.append(toks[i])
                    i += 1
            return out + toks[i:]
        if i >= len(toks) or toks[i].up() != 'SET':
            return toks
        end, depth = i + 1, 0
        while end < len(toks) and not (depth == 0 and toks[end].up() in ('WHERE', 'FROM', 'OUTPUT', 'OPTION')):
            depth += is_op(toks[end], '(') - is_op(toks[end], ')')
            end += 1
        out = toks[:i + 1]
        for x, a in enumerate(split_top(toks[i + 1:end])):
            eq = next((k for k, t in enumerate(a) if is_op(t, '=')), None)
            out += ([Tok('op', ',')] if x else []) + \
                (a if not eq else a[:eq + 1] + wrap(a[eq + 1:], types.get(a[eq - 1].t.lower())))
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
        if first == 'DELETE' and len(toks) > 1 and toks[1].up() != 'FROM':
            toks = toks[:1] + [Tok('id', 'FROM')] + toks[1:]
        ctx = new_ctx()
        aliases = {a: self.tr(body, new_ctx()) for a, body in select_aliases(toks).items()}
        sql = self.tr(toks, ctx)
        for v in ctx['virtual']:
            self.refresh_virtual(v)
        missing = sorted(p for p in ctx['params'] if p not in params)
        if missing:
            raise SqlError(137, 'Must declare the scalar variable "@%s".' % missing[0])
        if self.fmtonly and first != 'SELECT':
            return None
        cur = self.run(sql, {'p_' + k: v for k, v in params.items() if k in ctx['params']})
        rows = cur.fetchall() if cur.description else None
        target = first == 'INSERT' and read_name(toks, 2 if toks[1].up() == 'INTO' else 1)[0]
        if target and cur.lastrowid and any(ident for _, _, ident in self.table_types(target[-1])):
            self.scope_identity = cur.lastrowid
        self.rowcount = len(rows) if rows is not None else max(cur.rowcount, 0)
        if rows is None:
            return Result(curcmd=CURCMD[first], count=self.rowcount) if first in CURCMD else Result()
        return Result(cols=self.result_types(cur.description, rows, ctx, aliases), rows=[] if self.fmtonly else rows,
                      curcmd=CURCMD.get(first, 0xc1), count=len(rows))

    def result_types(self, desc, rows, ctx, aliases):
        """TDS types of the result columns: declared types of the tables named, else from the expression."""
        known = {t.lower(): t for t in self.tables()}
        lookup = {}
        for name in reversed(list(ctx['virtual']) + [known[n.lower()] for n in ctx['names'] if n.lower() in known]):
            lookup.update((c.lower(), ty) for c, ty, _ in self.table_types(name))
        cols = []
        for x, d in enumerate(desc):
            name, vals = d[0] or '', [r[x] for r in rows]
            key = re.sub(r'\s+', '', aliases.get(name.lower(), name).lower())
            ty = lookup.get(key.split('.')[-1].strip('"'))
            m = re.match(r'^(min|max)\("?(\w+)"?\)$', key)
            if ty is not None:
                pass
            elif key.startswith('count('):
                ty = ('int',)
            elif key.startswith('count_big('):
                ty = ('bigint',)
            elif '__scope_identity(' in key:
                ty = ('numeric', None, 38, 0)
            elif re.match(r'^\(?__to_date\(', key):
                ty = ('date',)
            elif re.match(r'^\(?__(to_datetime|getdate|getutcdate)\(', key):
                ty = ('datetime',)
            elif key.startswith('__dateadd('):
                ty = ('date',) if all(v is None or len(str(v)) == 10 for v in vals) else ('datetime',)
            elif m and m.group(2) in lookup:
                ty = lookup[m.group(2)]
            elif name.lower() in lookup and name.lower() in aliases:
                ty = lookup[name.lower()]
            else:
                ty = infer(vals)
            if re.search(r"[()'+*/=<>|]", name) or re.match(r'^[\d.:-]', name):
                name = ''                                          # an expression without a name
            cols.append((name, norm_type(ty)))
        return cols


def wrap(expr, t):
    if t is None or not (t[0] in DATE_TYPES or t[0] in INT_TYPES or t[0] in NUM_TYPES or t[0] == 'bit') or \
            (len(expr) == 1 and expr[0].up() in ('NULL', 'DEFAULT')):
        return expr
    return [Tok('id', '__cv'), Tok('op', '(')] + expr + [Tok('op', ','), Tok('str', "'%s'" % t[0]), Tok('op', ')')]


def infer(vals):
    nn = [v for v in vals if v is not None]
    if all(isinstance(v, int) for v in nn):
        return ('int',) if all(-2 ** 31 <= v < 2 ** 31 for v in nn) else ('bigint',)
    if all(isinstance(v, (int, float)) for v in nn):
        return ('float',)
    if all(isinstance(v, bytes) for v in nn):
        return ('varbinary', -1)
    return ('nvarchar', 4000 if max(len(to_text(v)) for v in nn) <= 4000 else -1)


def select_aliases(toks):
    """alias -> tokens of the item, for 'SELECT expr [AS] alias' items of the outer select list."""
    if not toks or toks[0].up() != 'SELECT':
        return {}
    end, depth = len(toks), 0
    for k, t in enumerate(toks):
        depth += is_op(t, '(') - is_op(t, ')')
        if depth == 0 and t.up() == 'FROM':
            end = k
            break
    out = {}
    for item in split_top(toks[1:end]):
        if len(item) >= 2 and item[-1].k in ('id', 'qid') and not is_op(item[-2], '.'):
            body = item[:-2] if len(item) >= 3 and item[-2].up() == 'AS' else item[:-1]
            if body and (item[-2].up() == 'AS' or body[-1].k in ('id', 'qid') or is_op(body[-1], ')')):
                out[item[-1].t.lower()] = body
    return out


def fix_top(toks):
    """SELECT TOP n ... -> SELECT ... LIMIT n at the end of that SELECT."""
    toks, i = list(toks), 0
    while i < len(toks):
        k = i + 1 + (i + 1 < len(toks) and toks[i + 1].up() in ('DISTINCT', 'ALL'))
        if toks[i].up() == 'SELECT' and k + 1 < len(toks) and toks[k].up() == 'TOP':
            e = match_paren(toks, k + 1) if is_op(toks[k + 1], '(') else k + 1
            end, depth = e + 1, 0
            while end < len(toks) and not (depth == 0 and (is_op(toks[end], ')') or
                                                           toks[end].up() in ('UNION', 'EXCEPT', 'INTERSECT'))):
                depth += is_op(toks[end], '(') - is_op(toks[end], ')')
                end += 1
            toks = toks[:k] + toks[e + 1:end] + [Tok('id', 'LIMIT')] + toks[k + 1:e + 1] + toks[end:]
        i += 1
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
            (r'NOT NULL constraint failed: \w+\.(\w+)', 515, "Cannot insert the value NULL into column '%s'; column "
                                                              "does not allow nulls. INSERT fails."),
            (r'UNIQUE constraint failed: (.*)', 2627, 'Violation of PRIMARY KEY or UNIQUE constraint. Cannot insert '
                                                       'duplicate key (%s).'),
            (r'near "([^"]*)": syntax error', 102, "Incorrect syntax near '%s'."),
            (r'binding parameter :p_(\w+)', 137, 'Must declare the scalar variable "@%s".'),
            (r'no such function: (\w+)', 195, "'%s' is not a recognized built-in function name.")):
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
            if status & 1 or typ == 6:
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
                if status & 0x18 and self.sess.con is not None:     # reset connection (pooled reuse)
                    if not status & 0x10 and self.sess.con.in_transaction:
                        self.sess.con.execute('ROLLBACK')
                    self.sess.fmtonly = False
                    if self.sess.db != self.sess.login_db:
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
                elif typ == 0x0e:
                    self.send(self.tm(payload))
                elif typ == 0x06:                                    # attention: acknowledge
                    self.send(done_token(0xfd, 0x20, 0, 0))
                else:
                    log('unsupported packet type 0x%02x' % typ)
                    self.send(msg_token(0xaa, 4002, 'The incoming tabular data stream (TDS) protocol stream is '
                                                    'incorrect.', 20) + done_token(0xfd, 2, 0, 0))
        except (EOFError, OSError):
            pass
        except Exception:
            traceback.print_exc()
            sys.stderr.flush()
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
                  msg_token(0xab, 5703, 'Changed language setting to us_english.', 0) +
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
            out += msg_token(0xaa, error.number, error.msg, error.cls, error.state)
            if not rpc:
                out += done_token(0xfd, 2, 0, 0)
        elif not rpc and not results:
            out += done_token(0xfd, 0, 0, 0)
        if rpc:
            out += b'\x79' + struct.pack('<i', 0 if error is None else -6) + done_token(0xfe, 2 if error else 0, 0xe0, 0)
        return bytes(out)

    def rpc(self, b):
        """RPC request: sp_executesql (by id 10 or by name) with its typed parameters."""
        p = struct.unpack_from('<I', b)[0]
        n, p = struct.unpack_from('<H', b, p)[0], p + 2
        if n == 0xffff:
            pid, p = struct.unpack_from('<H', b, p)[0], p + 2
            name = {10: 'sp_executesql'}.get(pid, 'procedure id %d' % pid)
        else:
            name, p = b[p:p + n * 2].decode('utf-16-le'), p + n * 2
        p += 2
        params = []
        try:
            while p < len(b) and b[p] not in (0x80, 0xff, 0xfe):
                pname, val, p = read_param(b, p)
                params.append((pname, val))
        except SqlError as e:
            return msg_token(0xaa, e.number, e.msg, e.cls) + done_token(0xfe, 2, 0, 0)
        if name.lower().split('.')[-1] == 'sp_reset_connection':
            return b'\x79\0\0\0\0' + done_token(0xfe, 0, 0, 0)
        if name.lower().split('.')[-1] != 'sp_executesql':
            return msg_token(0xaa, 2812, "Could not find stored procedure '%s'." % name, 16) + done_token(0xfe, 2, 0, 0)
        decl = re.findall(r'@[\w#$@]+', params[1][1] or '') if len(params) > 1 else []
        values = {}
        for x, (pname, val) in enumerate(params[2:]):
            values[(pname or (decl[x] if x < len(decl) else '@p%d' % x)).lstrip('@').lower()] = val
        return self.batch(params[0][1] or '' if params else '', values, True)

    def tm(self, b):
        """Transaction manager request: begin / commit / rollback / save."""
        req = struct.unpack_from('<H', b, struct.unpack_from('<I', b)[0])[0]
        what = {5: 'BEGIN', 7: 'COMMIT', 8: 'ROLLBACK', 9: 'SAVE'}.get(req)
        try:
            return (self.sess.tran(what) if what else b'') + done_token(0xfd, 0, 0, 0)
        except sqlite3.Error as e:
            return msg_token(0xaa, 3902, str(e), 16) + done_token(0xfd, 2, 0, 0)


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
        try:
            data, addr = sock.recvfrom(4096)
        except OSError:
            continue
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
    """First start: MINONIA1 as a DBA makes it (CREATE DATABASE, then the script), then the seed."""
    s = Session()
    try:
        s.use('master')
        s.execute('CREATE DATABASE [MINONIA1]')
        for path in (os.path.join(HERE, '..', '..', 'src', 'CreateDatabase.txt'), os.path.join(HERE, 'seed.sql')):
            path = os.path.normpath(path)
            with open(path, encoding='utf-8-sig') as f:
                for b in split_go(f.read()):
                    s.execute(b)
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
