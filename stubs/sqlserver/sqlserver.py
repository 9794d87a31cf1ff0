# Stand-in for Microsoft SQL Server (TDS 7.4 over TCP, handing the T-SQL to SQLite), used by the
# README's start and test commands. One SQLite file per catalog in the data folder; SQL Browser
# (SSRP) answers on UDP so that "127.0.0.1\DORRITRA" finds the TCP port.
#   python3 stubs/sqlserver/sqlserver.py --data DIR     (DIR default /tmp/dorritra-stubs/sqlserver)
# On a first start with an empty DIR it creates MINONIA1 from src/CreateDatabase.txt, then seed.sql.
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
import uuid

HOST, TCP_PORT, UDP_PORT, INSTANCE = '127.0.0.1', 1433, 1434, 'DORRITRA'
SERVER_NAME = 'DORRITRA-STUB'
VERSION_TEXT = ('Microsoft SQL Server 2019 (RTM) - 15.0.2000.5 (X64) \n\tExpress Edition (64-bit) '
                'on Linux (DorriTra stand-in on SQLite %s)' % sqlite3.sqlite_version)
COLLATION = b'\x09\x04\xd0\x00\x34'          # SQL_Latin1_General_CP1_CI_AS
HERE = os.path.dirname(os.path.abspath(__file__))
DATA_DIR = '/tmp/dorritra-stubs/sqlserver'
SIDE = '__tsql_columns'


def log(*a):
    print(time.strftime('%H:%M:%S'), 'sqlserver:', *a, flush=True)


class SqlError(Exception):
    def __init__(self, number, msg, cls=16, state=1):
        Exception.__init__(self, msg)
        self.number, self.msg, self.cls, self.state = number, msg, cls, state


# ---------------------------------------------------------------- dates and value conversion
_ISO = re.compile(r'^\s*(\d{4})-(\d{1,2})-(\d{1,2})(?:[T ]+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d*))?)?\s*([AaPp][Mm])?)?\s*$')
_MDY = re.compile(r'^\s*(\d{1,2})[/.-](\d{1,2})[/.-](\d{4})(?:\s+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d*))?)?\s*([AaPp][Mm])?)?\s*$')
_YMD8 = re.compile(r'^\s*(\d{4})(\d{2})(\d{2})(?:\s+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d*))?)?)?\s*$')
_TIME = re.compile(r'^\s*(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d*))?)?\s*([AaPp][Mm])?\s*$')
_FMTS = ('%d-%b-%Y', '%d %b %Y', '%b %d %Y', '%d-%b-%Y %H:%M:%S', '%d %b %Y %H:%M:%S',
         '%b %d %Y %I:%M%p', '%b %d %Y %H:%M:%S', '%d-%B-%Y', '%B %d, %Y')


def _mk(y, mo, d, h=None, mi=None, s=None, fr=None, ap=None):
    h, mi, s = int(h or 0), int(mi or 0), int(s or 0)
    if ap:
        h = h % 12 + (12 if ap.lower() == 'pm' else 0)
    us = int(((fr or '') + '000000')[:6])
    return datetime.datetime(int(y), int(mo), int(d), h, mi, s, us)


def parse_dt(v):
    """Any date/time value -> datetime (or None when it is not one)."""
    if v is None:
        return None
    if isinstance(v, datetime.datetime):
        return v
    if isinstance(v, datetime.date):
        return datetime.datetime(v.year, v.month, v.day)
    if isinstance(v, (int, float)) and not isinstance(v, bool):
        return datetime.datetime(1900, 1, 1) + datetime.timedelta(days=v)
    if isinstance(v, bytes):
        v = v.decode('utf-8', 'replace')
    s = str(v)
    try:
        m = _ISO.match(s)
        if m:
            return _mk(*m.groups())
        m = _MDY.match(s)
        if m:
            g = m.groups()
            return _mk(g[2], g[0], g[1], *g[3:])
        m = _YMD8.match(s)
        if m:
            return _mk(*m.groups())
        m = _TIME.match(s)
        if m:
            return _mk(1900, 1, 1, *m.groups())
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
    d = parse_dt(s) if s and s[0].isdigit() else None
    return s if d is None else d.strftime('%Y-%m-%d %H:%M:%S.%f')


def collate_dt(a, b):
    """Collation DT of DATE/DATETIME columns: values compare as points in time, whatever the
    text form (a DATE '2026-01-10' equals a DATETIME '2026-01-10 00:00:00.000', '12/01/2026' is
    read as MM/dd/yyyy as SQL Server does with us_english)."""
    ka, kb = _dt_key(a), _dt_key(b)
    return (ka > kb) - (ka < kb)


INT_TYPES = {'tinyint': 1, 'smallint': 2, 'int': 4, 'bigint': 8}
DATE_TYPES = {'date', 'datetime', 'datetime2', 'smalldatetime', 'time', 'datetimeoffset'}
NUM_TYPES = {'float', 'real', 'decimal', 'numeric', 'money', 'smallmoney'}
TEXT_TYPES = {'char', 'varchar', 'nchar', 'nvarchar', 'text', 'ntext', 'xml', 'uniqueidentifier', 'sysname'}
_tls = threading.local()


def conv_fail(v, t):
    kind = 'nvarchar' if isinstance(v, str) else type(v).__name__
    if t in DATE_TYPES:
        err = SqlError(241, 'Conversion failed when converting date and/or time from character string.')
    else:
        err = SqlError(245, "Conversion failed when converting the %s value '%s' to data type %s." % (kind, v, t))
    _tls.err = err
    raise ValueError(err.msg)


def coerce(v, t):
    """What SQL Server does to a value stored into a column of type t."""
    if v is None or t is None:
        return v
    t = t.lower()
    if t in DATE_TYPES:
        if isinstance(v, str) and not v.strip():
            v = '1900-01-01'
        d = parse_dt(v)
        if d is None:
            conv_fail(v, t)
        if t == 'date':
            return fmt_date(d)
        if t == 'time':
            return d.strftime('%H:%M:%S.%f') + '0'
        return fmt_datetime2(d) if t in ('datetime2', 'datetimeoffset') else fmt_datetime(d)
    if t == 'bit':
        if isinstance(v, str):
            s = v.strip().lower()
            if s in ('true', 'false'):
                return 1 if s == 'true' else 0
            try:
                return 1 if float(s) else 0
            except ValueError:
                conv_fail(v, t)
        return 1 if v else 0
    if t in INT_TYPES:
        if isinstance(v, str):
            try:
                return int(v.strip())
            except ValueError:
                try:
                    return int(float(v.strip()))
                except ValueError:
                    conv_fail(v, t)
        return int(v) if isinstance(v, float) else v
    if t in NUM_TYPES and isinstance(v, str):
        try:
            return float(v.strip()) if v.strip() else 0.0
        except ValueError:
            conv_fail(v, t)
    return v


# ---------------------------------------------------------------- SQLite functions
def f_dateadd(part, n, d):
    dt = parse_dt(d)
    if dt is None or n is None:
        return None
    part, n = part.lower(), int(n)
    if part in ('year', 'yy', 'yyyy', 'month', 'mm', 'm', 'quarter', 'qq', 'q'):
        months = n * (12 if part in ('year', 'yy', 'yyyy') else 3 if part in ('quarter', 'qq', 'q') else 1)
        y, m = divmod(dt.month - 1 + months, 12)
        y += dt.year
        day = min(dt.day, [31, 29 if y % 4 == 0 and (y % 100 or y % 400 == 0) else 28, 31, 30, 31, 30,
                           31, 31, 30, 31, 30, 31][m])
        dt = dt.replace(year=y, month=m + 1, day=day)
    else:
        secs = {'day': 86400, 'dd': 86400, 'd': 86400, 'dy': 86400, 'y': 86400, 'dayofyear': 86400,
                'week': 604800, 'wk': 604800, 'ww': 604800, 'weekday': 86400, 'dw': 86400,
                'hour': 3600, 'hh': 3600, 'minute': 60, 'mi': 60, 'n': 60, 'second': 1, 'ss': 1,
                's': 1, 'millisecond': 0.001, 'ms': 0.001}.get(part)
        if secs is None:
            raise ValueError('bad datepart')
        dt = dt + datetime.timedelta(seconds=secs * n)
    date_only = isinstance(d, str) and len(d.strip()) <= 10
    return fmt_date(dt) if date_only else fmt_datetime(dt)


def f_datepart(part, d):
    dt = parse_dt(d)
    if dt is None:
        return None
    part = part.lower()
    table = {'year': dt.year, 'yy': dt.year, 'yyyy': dt.year, 'month': dt.month, 'mm': dt.month,
             'm': dt.month, 'day': dt.day, 'dd': dt.day, 'd': dt.day, 'hour': dt.hour, 'hh': dt.hour,
             'minute': dt.minute, 'mi': dt.minute, 'n': dt.minute, 'second': dt.second, 'ss': dt.second,
             's': dt.second, 'quarter': (dt.month - 1) // 3 + 1, 'qq': (dt.month - 1) // 3 + 1,
             'dayofyear': dt.timetuple().tm_yday, 'dy': dt.timetuple().tm_yday,
             'weekday': dt.isoweekday() % 7 + 1, 'dw': dt.isoweekday() % 7 + 1,
             'millisecond': dt.microsecond // 1000, 'ms': dt.microsecond // 1000}
    return table.get(part)


def f_datediff(part, a, b):
    da, db = parse_dt(a), parse_dt(b)
    if da is None or db is None:
        return None
    part = part.lower()
    if part in ('year', 'yy', 'yyyy'):
        return db.year - da.year
    if part in ('month', 'mm', 'm'):
        return (db.year - da.year) * 12 + db.month - da.month
    if part in ('day', 'dd', 'd', 'dy', 'y'):
        return (db.date() - da.date()).days
    if part in ('week', 'wk', 'ww'):
        return ((db.date() - da.date()).days + (da.isoweekday() % 7) - (db.isoweekday() % 7)) // 7
    unit = {'hour': 3600, 'hh': 3600, 'minute': 60, 'mi': 60, 'n': 60, 'second': 1, 'ss': 1, 's': 1}.get(part, 1)
    base = datetime.datetime(1900, 1, 1)
    return int((db - base).total_seconds() // unit - (da - base).total_seconds() // unit)


def f_tostr(v, style=None):
    if v is None:
        return None
    if style is not None and isinstance(v, str):
        d = parse_dt(v)
        fmt = {101: '%m/%d/%Y', 103: '%d/%m/%Y', 104: '%d.%m.%Y', 105: '%d-%m-%Y', 110: '%m-%d-%Y',
               111: '%Y/%m/%d', 112: '%Y%m%d', 23: '%Y-%m-%d', 120: '%Y-%m-%d %H:%M:%S',
               108: '%H:%M:%S'}.get(int(style))
        if d is not None and fmt:
            return d.strftime(fmt)
        if d is not None and int(style) in (121, 126):
            return fmt_datetime(d)
    if isinstance(v, float) and v.is_integer():
        return str(int(v))
    return v.decode('utf-8', 'replace') if isinstance(v, bytes) else str(v)


def f_charindex(needle, hay, start=1):
    if needle is None or hay is None:
        return None
    return str(hay).lower().find(str(needle).lower(), max(int(start or 1), 1) - 1) + 1


def guarded(fn):
    def g(*a):
        try:
            return fn(*a)
        except ValueError:
            if getattr(_tls, 'err', None) is None:
                _tls.err = SqlError(241, 'Conversion failed when converting date and/or time from character string.')
            raise
    return g


# ---------------------------------------------------------------- T-SQL tokens
class Tok:
    __slots__ = ('k', 't')

    def __init__(self, k, t):
        self.k, self.t = k, t

    def up(self):
        return self.t.upper() if self.k == 'id' else None

    def __repr__(self):
        return '%s:%s' % (self.k, self.t)


_TOKRE = re.compile(r"""(?P<ws>\s+)|(?P<c1>--[^\n]*)|(?P<c2>/\*.*?\*/)|(?P<str>[Nn]?'(?:[^']|'')*')|
 (?P<br>\[(?:[^\]]|\]\])*\])|(?P<dq>"(?:[^"]|"")*")|(?P<num>0[xX][0-9A-Fa-f]*|(?:\d+\.?\d*|\.\d+)(?:[eE][-+]?\d+)?)|
 (?P<var>@@?[\w#$@]+)|(?P<id>[^\W\d][\w#$@]*|\#[\w#$@]+)|(?P<op><>|!=|<=|>=|!<|!>|\|\||.)""", re.S | re.X)


def tokenize(sql):
    out = []
    for m in _TOKRE.finditer(sql):
        k, t = m.lastgroup, m.group()
        if k in ('ws', 'c1', 'c2'):
            continue
        if k == 'str':
            out.append(Tok('str', t[1:] if t[0] in 'Nn' else t))
        elif k == 'br':
            out.append(Tok('qid', t[1:-1].replace(']]', ']')))
        elif k == 'dq':
            out.append(Tok('qid', t[1:-1].replace('""', '"')))
        else:
            out.append(Tok(k, t))
    return out


def is_op(tok, t):
    return tok is not None and tok.k == 'op' and tok.t == t


def match_paren(toks, i):
    """toks[i] is '(' -> index of its ')'."""
    depth = 0
    for j in range(i, len(toks)):
        if is_op(toks[j], '('):
            depth += 1
        elif is_op(toks[j], ')'):
            depth -= 1
            if depth == 0:
                return j
    raise SqlError(102, "Incorrect syntax near '('.")


def split_top(toks, sep=','):
    parts, cur, depth = [], [], 0
    for t in toks:
        if is_op(t, '('):
            depth += 1
        elif is_op(t, ')'):
            depth -= 1
        if depth == 0 and ((is_op(t, sep)) or (t.k == 'id' and t.up() == sep)):
            parts.append(cur)
            cur = []
        else:
            cur.append(t)
    parts.append(cur)
    return parts


STARTERS = {'SELECT', 'INSERT', 'UPDATE', 'DELETE', 'CREATE', 'ALTER', 'DROP', 'USE', 'BACKUP', 'SET',
            'DECLARE', 'PRINT', 'TRUNCATE', 'EXEC', 'EXECUTE', 'IF', 'BEGIN', 'COMMIT', 'ROLLBACK',
            'SAVE', 'GO', 'WHILE', 'RESTORE', 'GRANT', 'DENY', 'REVOKE'}


def split_statements(toks):
    stmts, cur, depth = [], [], 0
    for i, t in enumerate(toks):
        if is_op(t, ';') and depth == 0:
            if cur:
                stmts.append(cur)
            cur = []
            continue
        if is_op(t, '('):
            depth += 1
        elif is_op(t, ')'):
            depth -= 1
        u = t.up()
        if depth == 0 and cur and u in STARTERS:
            first = cur[0].up()
            prev = cur[-1].up() or cur[-1].t
            ups = [c.up() for c in cur]
            part = False
            if u == 'SELECT':
                part = prev in ('UNION', 'ALL', 'EXCEPT', 'INTERSECT', '(') or \
                    (first == 'INSERT' and 'VALUES' not in ups and 'SELECT' not in ups) or \
                    (first == 'CREATE' and 'VIEW' in ups and 'SELECT' not in ups)
            elif u == 'SET':
                part = (first == 'UPDATE' and 'SET' not in ups) or first == 'ALTER'
            elif u in ('DELETE', 'UPDATE', 'INSERT'):
                part = prev in ('ON', 'FOR', 'AFTER', 'OF')
            elif u in ('TRAN', 'TRANSACTION'):
                part = True
            elif u in ('COMMIT', 'ROLLBACK', 'SAVE') and first == 'BEGIN':
                part = False
            if not part:
                stmts.append(cur)
                cur = []
        cur.append(t)
    if cur:
        stmts.append(cur)
    return [s for s in stmts if not (len(s) == 1 and s[0].up() == 'GO')]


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


# ---------------------------------------------------------------- type parsing
def parse_type(toks, i):
    """T-SQL data type at toks[i] -> ((dtype, maxlen, prec, scale), next index). maxlen -1 = MAX."""
    name = orig = toks[i].t.lower()
    i += 1
    if name in ('double', 'national', 'character') and i < len(toks) and toks[i].k == 'id':
        name = {'double': 'float', 'national': 'nvarchar', 'character': 'char'}[name]
        i += 1
        if i < len(toks) and toks[i].up() == 'VARYING':
            name = 'nvarchar' if name == 'nvarchar' else 'varchar'
            i += 1
    args = []
    if i < len(toks) and is_op(toks[i], '('):
        j = match_paren(toks, i)
        args = [a[0].t for a in split_top(toks[i + 1:j]) if a]
        i = j + 1
    name = {'integer': 'int', 'dec': 'decimal', 'sysname': 'nvarchar', 'rowversion': 'binary',
            'timestamp': 'binary', 'image': 'varbinary', 'ntext': 'nvarchar', 'text': 'varchar'}.get(name, name)
    ln = prec = scale = None
    if name in ('char', 'varchar', 'nchar', 'nvarchar', 'binary', 'varbinary'):
        ln = -1 if args and args[0].upper() == 'MAX' else int(args[0]) if args else 1
        ln = -1 if orig in ('ntext', 'text', 'image') else 128 if orig == 'sysname' else ln
    elif name in ('decimal', 'numeric'):
        prec = int(args[0]) if args else 18
        scale = int(args[1]) if len(args) > 1 else 0
    elif name in ('money', 'smallmoney'):
        name, prec, scale = 'decimal', 19, 4
    return (name, ln, prec, scale), i


def sqlite_decl(t):
    d = t[0]
    if d in INT_TYPES or d == 'bit':
        return 'INTEGER'
    if d in ('float', 'real'):
        return 'REAL'
    if d in ('decimal', 'numeric'):
        return 'NUMERIC'
    if d in DATE_TYPES:
        return 'TEXT COLLATE DT'
    if d in ('binary', 'varbinary'):
        return 'BLOB'
    return 'TEXT COLLATE NOCASE'


def type_from_decl(decl):
    """Fallback for tables not in the side table: SQLite declared type -> T-SQL type."""
    toks = tokenize(decl or 'nvarchar(max)')
    try:
        t, _ = parse_type(toks, 0)
    except Exception:
        t = ('nvarchar', -1, None, None)
    if t[0] in INT_TYPES or t[0] in DATE_TYPES or t[0] in NUM_TYPES or t[0] in TEXT_TYPES or \
            t[0] in ('bit', 'binary', 'varbinary', 'decimal'):
        return t
    return ('nvarchar', -1, None, None)


# ---------------------------------------------------------------- TDS encoding of results
def b_varchar(s):
    b = s.encode('utf-16-le')
    return bytes([len(b) // 2]) + b


def us_varchar(s):
    b = s.encode('utf-16-le')
    return struct.pack('<H', len(b) // 2) + b


def msg_token(tok, number, msg, cls, state=1, line=1):
    body = struct.pack('<iBB', number, state, cls) + us_varchar(msg) + b_varchar(SERVER_NAME) + \
        b_varchar('') + struct.pack('<i', line)
    return bytes([tok]) + struct.pack('<H', len(body)) + body


def envchange(typ, new, old):
    if isinstance(new, str):
        body = bytes([typ]) + b_varchar(new) + b_varchar(old)
    else:
        body = bytes([typ, len(new)]) + new + bytes([len(old)]) + old
    return b'\xe3' + struct.pack('<H', len(body)) + body


def done_token(tok, status, curcmd, count):
    return struct.pack('<BHHQ', tok, status, curcmd, count or 0)


def norm_type(t):
    d, ln = t[0], t[1]
    if d in ('char', 'varchar', 'nchar', 'nvarchar', 'binary', 'varbinary'):
        lim = 4000 if d[0] == 'n' else 8000
        if ln is None or ln < 0 or ln > lim:
            ln = -1
        return (d, ln, None, None)
    if d in ('text', 'xml', 'ntext', 'uniqueidentifier'):
        return ('nvarchar', -1 if d != 'uniqueidentifier' else 36, None, None)
    if d == 'datetimeoffset':
        return ('datetime2', None, None, None)
    if d in ('money', 'smallmoney'):
        return ('decimal', None, 19, 4)
    if d in INT_TYPES or d in DATE_TYPES or d in ('bit', 'float', 'real', 'decimal', 'numeric'):
        return t
    return ('nvarchar', -1, None, None)


def dec_size(p):
    return 5 if p <= 9 else 9 if p <= 19 else 13 if p <= 28 else 17


def type_info(t):
    d, ln, p, s = t
    if d in INT_TYPES:
        return bytes([0x26, INT_TYPES[d]])
    if d == 'bit':
        return b'\x68\x01'
    if d in ('float', 'real'):
        return bytes([0x6d, 8 if d == 'float' else 4])
    if d in ('decimal', 'numeric'):
        p = p or 18
        return bytes([0x6a if d == 'decimal' else 0x6c, dec_size(p), p, s or 0])
    if d == 'date':
        return b'\x28'
    if d == 'time':
        return b'\x29\x07'
    if d in ('datetime', 'smalldatetime'):
        return b'\x6f\x08'
    if d == 'datetime2':
        return b'\x2a\x07'
    code = {'nvarchar': 0xe7, 'nchar': 0xef, 'varchar': 0xa7, 'char': 0xaf, 'varbinary': 0xa5, 'binary': 0xad}[d]
    size = 0xffff if ln == -1 else ln * (2 if d[0] == 'n' else 1)
    return bytes([code]) + struct.pack('<H', size) + (b'' if 'binary' in d else COLLATION)


def plp(b):
    if b is None:
        return b'\xff' * 8
    return struct.pack('<Q', len(b)) + (struct.pack('<I', len(b)) + b if b else b'') + b'\x00\x00\x00\x00'


def to_text(v):
    if isinstance(v, bytes):
        return v.decode('utf-8', 'replace')
    if isinstance(v, float) and v.is_integer():
        return str(int(v))
    return str(v)


def enc_value(t, v):
    d, ln, p, s = t
    try:
        if d in INT_TYPES:
            if v is None:
                return b'\x00'
            n = INT_TYPES[d]
            return bytes([n]) + int(float(v) if isinstance(v, str) else v).to_bytes(n, 'little', signed=True)
        if d == 'bit':
            if v is None:
                return b'\x00'
            return b'\x01\x01' if coerce(v, 'bit') else b'\x01\x00'
        if d in ('float', 'real'):
            if v is None:
                return b'\x00'
            return b'\x08' + struct.pack('<d', float(v)) if d == 'float' else b'\x04' + struct.pack('<f', float(v))
        if d in ('decimal', 'numeric'):
            if v is None:
                return b'\x00'
            q = int(decimal.Decimal(str(v)).scaleb(s or 0).to_integral_value(decimal.ROUND_HALF_UP))
            n = dec_size(p or 18) - 1
            return bytes([n + 1, 1 if q >= 0 else 0]) + abs(q).to_bytes(n, 'little')
        if d in DATE_TYPES:
            dt = parse_dt(v)
            if dt is None:
                return b'\x00'
            days = dt.toordinal() - 1
            t100 = ((dt.hour * 60 + dt.minute) * 60 + dt.second) * 10000000 + dt.microsecond * 10
            if d == 'date':
                return b'\x03' + days.to_bytes(3, 'little')
            if d == 'time':
                return b'\x05' + t100.to_bytes(5, 'little')
            if d == 'datetime2':
                return b'\x08' + t100.to_bytes(5, 'little') + days.to_bytes(3, 'little')
            ticks = round((t100 / 10000000) * 300)
            dd = (dt.date() - datetime.date(1900, 1, 1)).days
            if ticks >= 300 * 86400:
                dd, ticks = dd + 1, 0
            return b'\x08' + struct.pack('<iI', dd, ticks)
        if 'binary' in d:
            b = None if v is None else v if isinstance(v, bytes) else to_text(v).encode('utf-8')
        else:
            if v is None:
                b = None
            else:
                txt = to_text(v)
                if d in ('nchar', 'char') and ln and ln > 0:
                    txt = txt.ljust(ln)
                b = txt.encode('utf-16-le') if d[0] == 'n' else txt.encode('cp1252', 'replace')
        if ln == -1:
            return plp(b)
        return b'\xff\xff' if b is None else struct.pack('<H', len(b)) + b
    except (ValueError, TypeError, OverflowError, decimal.InvalidOperation):
        return enc_value(t, None)


def result_tokens(cols, rows):
    out = bytearray(b'\x81' + struct.pack('<H', len(cols)))
    for name, t in cols:
        out += struct.pack('<IH', 0, 0x0009) + type_info(t) + b_varchar(name)
    for r in rows:
        out += b'\xd1'
        for (name, t), v in zip(cols, r):
            out += enc_value(t, v)
    return bytes(out)


# ---------------------------------------------------------------- TDS decoding of RPC params
def read_typeinfo(b, p):
    t = b[p]
    p += 1
    ti = {'t': t, 'len': None, 'scale': None}
    fixed = {0x30: 1, 0x32: 1, 0x34: 2, 0x38: 4, 0x7f: 8, 0x3a: 4, 0x3b: 4, 0x3c: 8, 0x3d: 8, 0x3e: 8, 0x7a: 4, 0x1f: 0}
    if t in fixed:
        ti['len'] = fixed[t]
    elif t in (0x24, 0x26, 0x68, 0x6d, 0x6e, 0x6f):
        ti['len'] = b[p]
        p += 1
    elif t in (0x6a, 0x6c, 0x37, 0x3f):
        ti['len'], ti['prec'], ti['scale'] = b[p], b[p + 1], b[p + 2]
        p += 3
    elif t == 0x28:
        pass
    elif t in (0x29, 0x2a, 0x2b):
        ti['scale'] = b[p]
        p += 1
    elif t in (0xa5, 0xad, 0xa7, 0xaf, 0xe7, 0xef):
        ti['len'] = struct.unpack_from('<H', b, p)[0]
        p += 2
        if t in (0xa7, 0xaf, 0xe7, 0xef):
            p += 5
    elif t == 0xf1:
        ti['len'] = 0xffff
        has_schema = b[p]
        p += 1
        if has_schema:
            for _ in range(2):
                p += 1 + b[p] * 2
            p += 2 + struct.unpack_from('<H', b, p)[0] * 2
    else:
        raise SqlError(8016, 'The incoming tabular data stream (TDS) remote procedure call (RPC) protocol '
                             'stream is incorrect. Parameter type 0x%02X is not supported by the stand-in.' % t)
    return ti, p


def read_value(b, p, ti):
    t = ti['t']
    if ti['len'] == 0xffff and t in (0xa5, 0xad, 0xa7, 0xaf, 0xe7, 0xef, 0xf1):
        total = struct.unpack_from('<Q', b, p)[0]
        p += 8
        if total == 0xffffffffffffffff:
            return None, p
        data = bytearray()
        while True:
            n = struct.unpack_from('<I', b, p)[0]
            p += 4
            if n == 0:
                break
            data += b[p:p + n]
            p += n
        raw = bytes(data)
    elif t in (0xa5, 0xad, 0xa7, 0xaf, 0xe7, 0xef):
        n = struct.unpack_from('<H', b, p)[0]
        p += 2
        if n == 0xffff:
            return None, p
        raw = b[p:p + n]
        p += n
    elif t in (0x30, 0x32, 0x34, 0x38, 0x7f, 0x3a, 0x3b, 0x3c, 0x3d, 0x3e, 0x7a, 0x1f):
        n = ti['len']
        raw = b[p:p + n]
        p += n
        if t == 0x1f:
            return None, p
    else:
        n = b[p]
        p += 1
        if n == 0:
            return None, p
        raw = b[p:p + n]
        p += n
    return decode_value(t, ti, raw), p


def decode_value(t, ti, raw):
    if t in (0xe7, 0xef, 0xf1):
        return raw.decode('utf-16-le', 'replace')
    if t in (0xa7, 0xaf):
        return raw.decode('cp1252', 'replace')
    if t in (0xa5, 0xad):
        return bytes(raw)
    if t in (0x30, 0x34, 0x38, 0x7f, 0x26):
        return int.from_bytes(raw, 'little', signed=(t != 0x30 and len(raw) > 1))
    if t in (0x32, 0x68):
        return 1 if raw[0] else 0
    if t in (0x3b, 0x3e, 0x6d):
        return struct.unpack('<f' if len(raw) == 4 else '<d', raw)[0]
    if t in (0x3c, 0x7a, 0x6e):
        if len(raw) == 4:
            return struct.unpack('<i', raw)[0] / 10000.0
        hi, lo = struct.unpack('<iI', raw)
        return ((hi << 32) | lo) / 10000.0
    if t in (0x6a, 0x6c, 0x37, 0x3f):
        q = int.from_bytes(raw[1:], 'little') * (1 if raw[0] else -1)
        return q if not ti['scale'] else float(decimal.Decimal(q).scaleb(-ti['scale']))
    if t in (0x3d, 0x3a, 0x6f):
        if len(raw) == 4:
            days, mins = struct.unpack('<HH', raw)
            return fmt_datetime(datetime.datetime(1900, 1, 1) + datetime.timedelta(days=days, minutes=mins))
        days, ticks = struct.unpack('<iI', raw)
        ms = int(round(ticks * 10 / 3.0))
        return fmt_datetime(datetime.datetime(1900, 1, 1) + datetime.timedelta(days=days, milliseconds=ms))
    if t == 0x28:
        return fmt_date(datetime.date.fromordinal(int.from_bytes(raw, 'little') + 1))
    if t in (0x29, 0x2a, 0x2b):
        scale = ti['scale'] if ti['scale'] is not None else 7
        tl = {0: 3, 1: 3, 2: 3, 3: 4, 4: 4, 5: 5, 6: 5, 7: 5}[scale]
        secs = int.from_bytes(raw[:tl], 'little') / (10 ** scale)
        tm = datetime.timedelta(seconds=secs)
        if t == 0x29:
            return (datetime.datetime(1900, 1, 1) + tm).strftime('%H:%M:%S.%f') + '0'
        dt = datetime.datetime.fromordinal(int.from_bytes(raw[tl:tl + 3], 'little') + 1) + tm
        if t == 0x2b:
            dt += datetime.timedelta(minutes=struct.unpack('<h', raw[tl + 3:tl + 5])[0])
        return fmt_datetime2(dt)
    if t == 0x24:
        return str(uuid.UUID(bytes_le=bytes(raw))).upper()
    return None


# ---------------------------------------------------------------- catalogs
VIRTUAL = {
    '__is_tables': [('TABLE_CATALOG', ('nvarchar', 128)), ('TABLE_SCHEMA', ('nvarchar', 128)),
                    ('TABLE_NAME', ('nvarchar', 128)), ('TABLE_TYPE', ('varchar', 10))],
    '__is_columns': [('TABLE_CATALOG', ('nvarchar', 128)), ('TABLE_SCHEMA', ('nvarchar', 128)),
                     ('TABLE_NAME', ('nvarchar', 128)), ('COLUMN_NAME', ('nvarchar', 128)),
                     ('ORDINAL_POSITION', ('int',)), ('COLUMN_DEFAULT', ('nvarchar', 4000)),
                     ('IS_NULLABLE', ('varchar', 3)), ('DATA_TYPE', ('nvarchar', 128)),
                     ('CHARACTER_MAXIMUM_LENGTH', ('int',)), ('NUMERIC_PRECISION', ('tinyint',)),
                     ('NUMERIC_SCALE', ('int',))],
    '__sys_databases': [('name', ('nvarchar', 128)), ('database_id', ('int',)), ('create_date', ('datetime',)),
                        ('state_desc', ('nvarchar', 60)), ('compatibility_level', ('tinyint',))],
    '__sys_database_files': [('file_id', ('int',)), ('type', ('tinyint',)), ('type_desc', ('nvarchar', 60)),
                             ('name', ('nvarchar', 128)), ('physical_name', ('nvarchar', 260)),
                             ('state_desc', ('nvarchar', 60)), ('size', ('int',))],
    '__sys_tables': [('name', ('nvarchar', 128)), ('object_id', ('int',)), ('schema_id', ('int',)),
                     ('type', ('char', 2)), ('type_desc', ('nvarchar', 60))],
}
VIRT_NAMES = {('information_schema', 'tables'): '__is_tables', ('information_schema', 'columns'): '__is_columns',
              ('sys', 'databases'): '__sys_databases', ('sys', 'database_files'): '__sys_database_files',
              ('sys', 'tables'): '__sys_tables', ('sys', 'objects'): '__sys_tables'}


def vtype(spec):
    return (spec + (None, None, None))[:4]


def catalogs():
    return sorted(os.path.splitext(os.path.basename(f))[0] for f in glob.glob(os.path.join(DATA_DIR, '*.db')))


def find_catalog(name):
    for c in catalogs():
        if c.lower() == (name or '').lower():
            return c
    return None


def open_sqlite(path, session):
    con = sqlite3.connect(path, isolation_level=None, check_same_thread=False, timeout=15)
    con.create_collation('DT', collate_dt)
    fns = [('__cv', 2, guarded(coerce)), ('__getdate', 0, lambda: fmt_datetime(datetime.datetime.now())),
           ('__getutcdate', 0, lambda: fmt_datetime(datetime.datetime.utcnow())),
           ('__to_date', 1, guarded(lambda v: coerce(v, 'date'))),
           ('__to_datetime', 1, guarded(lambda v: coerce(v, 'datetime'))),
           ('__dateadd', 3, guarded(f_dateadd)), ('__datediff', 3, guarded(f_datediff)),
           ('__datepart', 2, guarded(f_datepart)), ('__tostr', 1, f_tostr), ('__tostr', 2, f_tostr),
           ('__charindex', 2, f_charindex), ('__charindex', 3, f_charindex),
           ('__len', 1, lambda v: None if v is None else len(to_text(v).rstrip(' '))),
           ('__newid', 0, lambda: str(uuid.uuid4()).upper()),
           ('__scope_identity', 0, lambda: session.scope_identity),
           ('__db_name', 0, lambda: session.db),
           ('__serverproperty', 1, lambda n: {'productversion': '15.0.2000.5', 'edition': 'Express Edition (64-bit)',
                                              'servername': SERVER_NAME + '\\' + INSTANCE, 'instancename': INSTANCE,
                                              'machinename': SERVER_NAME, 'productlevel': 'RTM',
                                              'collation': 'SQL_Latin1_General_CP1_CI_AS',
                                              'engineedition': 4}.get(str(n).lower()))]
    for name, n, fn in fns:
        con.create_function(name, n, fn)
    con.execute('PRAGMA busy_timeout=15000')
    con.execute('CREATE TABLE IF NOT EXISTS %s (tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, pos INTEGER, '
                'dtype TEXT, maxlen INTEGER, prec INTEGER, scale INTEGER, is_identity INTEGER, nullable INTEGER, '
                'PRIMARY KEY (tbl, col))' % SIDE)
    return con


FUNC_RENAME = {'GETDATE': '__getdate', 'SYSDATETIME': '__getdate', 'GETUTCDATE': '__getutcdate',
               'SYSUTCDATETIME': '__getutcdate', 'ISNULL': 'ifnull', 'LEN': '__len', 'SUBSTRING': 'substr',
               'CHARINDEX': '__charindex', 'SCOPE_IDENTITY': '__scope_identity', 'NEWID': '__newid',
               'DB_NAME': '__db_name', 'SERVERPROPERTY': '__serverproperty', 'DATALENGTH': 'length',
               'CEILING': 'ceil'}
HINTS = {'NOLOCK', 'ROWLOCK', 'READPAST', 'UPDLOCK', 'HOLDLOCK', 'TABLOCK', 'TABLOCKX', 'READUNCOMMITTED',
         'READCOMMITTED', 'PAGLOCK', 'XLOCK', 'NOWAIT', 'SERIALIZABLE', 'REPEATABLEREAD', 'INDEX'}
CURCMD = {'SELECT': 0xc1, 'INSERT': 0xc3, 'DELETE': 0xc4, 'UPDATE': 0xc5}


class Result:
    def __init__(self, pre=b'', cols=None, rows=None, curcmd=0, count=None, done=True):
        self.pre, self.cols, self.rows, self.curcmd, self.count, self.done = pre, cols, rows, curcmd, count, done


class Session:
    """One client connection: its catalog, its SQLite connection and its T-SQL state."""
    _spid = [50]
    _lock = threading.Lock()

    def __init__(self):
        with Session._lock:
            Session._spid[0] += 1
            self.spid = Session._spid[0]
        self.db = self.login_db = None
        self.con = None
        self.scope_identity = None
        self.rowcount = 0
        self.fmtonly = False

    # -- catalogs
    def use(self, name):
        if name.lower() == 'master':
            real, path = 'master', ':memory:'
        else:
            real = find_catalog(name)
            if real is None:
                raise SqlError(911, "Database '%s' does not exist. Make sure that the name is entered correctly." % name)
            path = os.path.join(DATA_DIR, real + '.db')
        old = self.db or 'master'
        if self.con is not None:
            self.con.close()
        self.con = open_sqlite(path, self)
        self.db = real
        return envchange(1, real, old) + msg_token(0xab, 5701, "Changed database context to '%s'." % real, 0)

    def close(self):
        if self.con is not None:
            self.con.close()
            self.con = None

    def table_types(self, table):
        """[(column, type, is_identity)] of a table or virtual table, in column order."""
        low = table.lower()
        if low in VIRTUAL:
            return [(c, vtype(t), False) for c, t in VIRTUAL[low]]
        rows = self.con.execute('SELECT col, dtype, maxlen, prec, scale, is_identity FROM %s WHERE tbl = ? '
                                'ORDER BY pos' % SIDE, (table,)).fetchall()
        if rows:
            return [(r[0], (r[1], r[2], r[3], r[4]), bool(r[5])) for r in rows]
        info = self.con.execute('PRAGMA table_info(%s)' % qname(table)).fetchall()
        return [(r[1], type_from_decl(r[2]), bool(r[5]) and (r[2] or '').upper() == 'INTEGER') for r in info]

    def tables(self):
        return [r[0] for r in self.con.execute("SELECT name FROM sqlite_master WHERE type IN ('table','view') "
                                               "AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_%' ESCAPE '\\' "
                                               "ORDER BY name")]

    def refresh_virtual(self, name):
        cols = VIRTUAL[name]
        decl = ', '.join('%s %s' % (qname(c), 'TEXT COLLATE NOCASE' if t[0] in TEXT_TYPES else 'TEXT COLLATE DT'
                                    if t[0] in DATE_TYPES else 'INTEGER') for c, t in cols)
        self.con.execute('DROP TABLE IF EXISTS temp.%s' % name)
        self.con.execute('CREATE TEMP TABLE %s (%s)' % (name, decl))
        rows = []
        if name == '__sys_databases':
            rows = [('master', 1, '2003-04-08 09:13:36.390', 'ONLINE', 150)]
            for i, c in enumerate(catalogs()):
                st = os.stat(os.path.join(DATA_DIR, c + '.db'))
                rows.append((c, 5 + i, fmt_datetime(datetime.datetime.fromtimestamp(st.st_mtime)), 'ONLINE', 150))
        elif name == '__sys_database_files':
            if self.db != 'master':
                path = os.path.abspath(os.path.join(DATA_DIR, self.db + '.db'))
                rows = [(1, 0, 'ROWS', self.db, path, 'ONLINE', os.path.getsize(path) // 8192)]
        elif name in ('__is_tables', '__sys_tables'):
            for i, t in enumerate(self.tables()):
                rows.append((self.db, 'dbo', t, 'BASE TABLE') if name == '__is_tables' else
                            (t, 1000 + i, 1, 'U', 'USER_TABLE'))
        elif name == '__is_columns':
            for t in self.tables():
                for pos, (c, ty, ident) in enumerate(self.table_types(t), 1):
                    ln = ty[1]
                    prec = {'tinyint': 3, 'smallint': 5, 'int': 10, 'bigint': 19, 'float': 53, 'real': 24}.get(ty[0], ty[2])
                    rows.append((self.db, 'dbo', t, c, pos, None, 'YES', ty[0], ln, prec,
                                 0 if ty[0] in INT_TYPES else ty[3]))
        if rows:
            self.con.executemany('INSERT INTO temp.%s VALUES (%s)' % (name, ','.join('?' * len(cols))), rows)

    # -- translation of T-SQL into SQLite
    def tr(self, toks, ctx):
        toks = fix_paging(toks)
        out, i, n = [], 0, len(toks)
        while i < n:
            t = toks[i]
            u = t.up()
            nxt = toks[i + 1] if i + 1 < n else None
            if t.k in ('id', 'qid') and is_op(nxt, '.') and i + 2 < n and toks[i + 2].k in ('id', 'qid'):
                parts, j = read_name(toks, i)
                low = [p.lower() for p in parts]
                virt = None
                for k in range(len(low) - 1):
                    if (low[k], low[k + 1]) in VIRT_NAMES:
                        virt = VIRT_NAMES[(low[k], low[k + 1])]
                if virt:
                    ctx['virtual'].add(virt)
                    out.append(virt)
                else:
                    if 'dbo' in low[:-1]:
                        parts = parts[low.index('dbo') + 1:]
                    elif len(parts) >= 3 and parts[-2] == '':
                        parts = parts[-1:]
                    out.append('.'.join(qname(p) for p in parts))
                    ctx['names'].extend(parts)
                i = j
                continue
            if t.k == 'id' and is_op(nxt, '('):
                if u in ('CONVERT', 'TRY_CONVERT', 'CAST', 'TRY_CAST'):
                    j = match_paren(toks, i + 1)
                    inner = toks[i + 2:j]
                    if u.endswith('CAST'):
                        k = max(x for x in range(len(inner)) if inner[x].up() == 'AS')
                        ty, _ = parse_type(inner, k + 1)
                        out.append(self.cast(self.tr(inner[:k], ctx), ty, None))
                    else:
                        args = split_top(inner)
                        ty, _ = parse_type(args[0], 0)
                        out.append(self.cast(self.tr(args[1], ctx), ty, self.tr(args[2], ctx) if len(args) > 2 else None))
                    i = j + 1
                    continue
                if u in ('DATEADD', 'DATEDIFF', 'DATEPART', 'YEAR', 'MONTH', 'DAY'):
                    j = match_paren(toks, i + 1)
                    args = split_top(toks[i + 2:j])
                    if u in ('YEAR', 'MONTH', 'DAY'):
                        out.append("__datepart('%s', %s)" % (u.lower(), self.tr(args[0], ctx)))
                    else:
                        rest = ', '.join(self.tr(a, ctx) for a in args[1:])
                        out.append("__%s('%s', %s)" % (u.lower(), args[0][0].t.strip("'").lower(), rest))
                    i = j + 1
                    continue
                if u in FUNC_RENAME:
                    out.append(FUNC_RENAME[u])
                    i += 1
                    continue
                if u == 'WITH' and i + 2 < n and toks[i + 2].up() in HINTS:
                    i = match_paren(toks, i + 1) + 1
                    continue
            if t.k == 'id':
                if u == 'CURRENT_TIMESTAMP':
                    out.append('__getdate()')
                elif u in ('CLUSTERED', 'NONCLUSTERED'):
                    pass
                elif u == 'COLLATE' and nxt is not None:
                    out.append('COLLATE ' + ('BINARY' if '_CS_' in nxt.t.upper() or nxt.t.upper().endswith('_BIN')
                                             else 'NOCASE'))
                    i += 2
                    continue
                else:
                    out.append(t.t)
                    ctx['names'].append(t.t)
            elif t.k == 'qid':
                out.append(qname(t.t))
                ctx['names'].append(t.t)
            elif t.k == 'var':
                out.append(self.sysvar(t.t, ctx))
            elif t.k == 'num' and t.t[:2].lower() == '0x':
                out.append("X'%s'" % t.t[2:])
            else:
                out.append(t.t)
            i += 1
        return join_sql(out)

    def cast(self, expr, ty, style):
        d = ty[0]
        if d == 'date':
            return '(__to_date(%s) COLLATE DT)' % expr
        if d in DATE_TYPES:
            return '(__to_datetime(%s) COLLATE DT)' % expr
        if d in INT_TYPES:
            return 'CAST(%s AS INTEGER)' % expr
        if d == 'bit':
            return "__cv(%s, 'bit')" % expr
        if d in NUM_TYPES:
            return 'CAST(%s AS REAL)' % expr
        if 'binary' in d:
            return 'CAST(%s AS BLOB)' % expr
        return '__tostr(%s%s)' % (expr, ', ' + style if style else '')

    def sysvar(self, name, ctx):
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
        num = {'@@ROWCOUNT': self.rowcount, '@@SPID': self.spid, '@@ERROR': 0, '@@TRANCOUNT':
               0 if self.con is None or not self.con.in_transaction else 1, '@@MAX_PRECISION': 38,
               '@@TEXTSIZE': 2147483647}.get(u)
        return 'NULL' if num is None else str(num)

    # -- statements
    def execute(self, sql, params=None):
        """Run a T-SQL batch -> list of Result; SqlError carries the results before it in .partial."""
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
        u = [t.up() for t in toks[:4]] + [None] * 4
        first = u[0]
        if first == 'SET':
            if u[1] == 'FMTONLY':
                self.fmtonly = u[2] == 'ON'
            elif len(toks) > 1 and toks[1].k == 'var':
                raise SqlError(137, 'Must declare the scalar variable "%s".' % toks[1].t)
            return None
        if first == 'USE':
            parts, _ = read_name(toks, 1)
            return Result(pre=self.use(parts[-1]), done=True)
        if first in ('BEGIN', 'COMMIT', 'ROLLBACK', 'SAVE') and (first != 'BEGIN' or u[1] in ('TRAN', 'TRANSACTION')):
            return Result(pre=self.tran(first))
        if first == 'CREATE' and u[1] == 'DATABASE':
            return self.create_database(read_name(toks, 2)[0][-1])
        if first == 'DROP' and u[1] == 'DATABASE':
            return self.drop_database(read_name(toks, 2)[0][-1])
        if first == 'ALTER' and u[1] == 'DATABASE':
            return Result()
        if first == 'BACKUP':
            return self.backup(toks, params)
        if first == 'CREATE' and u[1] == 'TABLE':
            return self.create_table(toks)
        if first == 'ALTER' and u[1] == 'TABLE':
            return self.alter_table(toks)
        if first == 'DROP' and u[1] == 'TABLE':
            return self.drop_table(toks)
        if first == 'TRUNCATE' and u[1] == 'TABLE':
            toks = [Tok('id', 'DELETE'), Tok('id', 'FROM')] + toks[2:]
            first = 'DELETE'
        if first == 'PRINT':
            return Result(pre=msg_token(0xab, 0, ' '.join(t.t.strip("'") for t in toks[1:]), 0))
        if first in ('SELECT', 'INSERT', 'UPDATE', 'DELETE', 'WITH') or \
                (first == 'CREATE' and (u[1] in ('INDEX', 'VIEW') or u[2] == 'INDEX')) or \
                (first == 'DROP' and u[1] in ('INDEX', 'VIEW')):
            return self.dml(first, toks, params)
        if first in ('EXEC', 'EXECUTE'):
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
            self.con.execute('COMMIT' if what == 'COMMIT' else 'ROLLBACK')
        return envchange(9 if what == 'COMMIT' else 10, b'', desc)

    def create_database(self, name):
        if name.lower() == 'master' or find_catalog(name):
            raise SqlError(1801, "Database '%s' already exists. Choose a different database name." % name)
        if not re.match(r'^[\w.-]+$', name):
            raise SqlError(102, "Incorrect syntax near '%s'." % name)
        open_sqlite(os.path.join(DATA_DIR, name + '.db'), self).close()
        log('created database', name)
        return Result()

    def drop_database(self, name):
        real = find_catalog(name)
        if real is None:
            raise SqlError(3701, "Cannot drop the database '%s', because it does not exist or you do not have "
                                 "permission." % name)
        if real == self.db:
            raise SqlError(3702, "Cannot drop database \"%s\" because it is currently in use." % real)
        os.remove(os.path.join(DATA_DIR, real + '.db'))
        return Result()

    def backup(self, toks, params):
        parts, i = read_name(toks, 2)
        real = find_catalog(parts[-1]) if parts else None
        if real is None:
            raise SqlError(911, "Database '%s' does not exist. Make sure that the name is entered correctly."
                           % (parts[-1] if parts else ''))
        while i < len(toks) and toks[i].t != '=':
            i += 1
        if i + 1 >= len(toks):
            raise SqlError(102, "Incorrect syntax near 'BACKUP'.")
        v = toks[i + 1]
        path = params.get(v.t[1:].lower()) if v.k == 'var' else v.t[1:-1].replace("''", "'")
        if path is None:
            raise SqlError(137, 'Must declare the scalar variable "%s".' % v.t)
        target = str(path).replace('\\', '/')
        if not os.path.isdir(os.path.dirname(target) or '.'):
            e = SqlError(3201, "Cannot open backup device '%s'. Operating system error 3(The system cannot find "
                               "the path specified.)." % path)
            raise e
        src = sqlite3.connect(os.path.join(DATA_DIR, real + '.db'))
        if os.path.exists(target):
            os.remove(target)
        dst = sqlite3.connect(target)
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
        """T-SQL column definition -> (sqlite text, (dtype, maxlen, prec, scale), identity, nullable, pk)."""
        name = toks[0].t
        ty, i = parse_type(toks, 1)
        ident = pk = False
        nullable = True
        extra = []
        while i < len(toks):
            u = toks[i].up()
            if u == 'IDENTITY':
                ident = True
                i += 1
                if i < len(toks) and is_op(toks[i], '('):
                    i = match_paren(toks, i) + 1
            elif u == 'NOT' and i + 1 < len(toks) and toks[i + 1].up() == 'NULL':
                nullable = False
                i += 2
            elif u == 'PRIMARY':
                pk = True
                i += 2
            elif u == 'DEFAULT':
                j = i + 1
                e = j if is_op(toks[j], '(') else j + 1
                if e < len(toks) and is_op(toks[e], '('):
                    e = match_paren(toks, e)
                e += 1
                expr = toks[j:e]
                if any(t.up() in ('GETDATE', 'SYSDATETIME', 'CURRENT_TIMESTAMP') for t in expr):
                    extra.append("DEFAULT (strftime('%Y-%m-%d %H:%M:%f','now','localtime'))")
                else:
                    extra.append('DEFAULT (%s)' % self.tr(expr, ctx))
                i = e
            elif u == 'UNIQUE':
                extra.append('UNIQUE')
                i += 1
            elif u == 'CONSTRAINT':
                i += 2
            elif u in ('REFERENCES', 'CHECK', 'FOREIGN'):
                break
            else:
                i += 1
        decl = 'INTEGER PRIMARY KEY AUTOINCREMENT' if ident else sqlite_decl(ty)
        sql = '%s %s%s %s' % (qname(name), decl, '' if nullable or ident else ' NOT NULL', ' '.join(extra))
        return name, sql.strip(), ty, ident, nullable, pk

    def record_columns(self, table, defs, start):
        for pos, (name, _, ty, ident, nullable, _) in enumerate(defs, start):
            self.con.execute('INSERT OR REPLACE INTO %s VALUES (?,?,?,?,?,?,?,?,?)' % SIDE,
                             (table, name, pos, ty[0], ty[1], ty[2], ty[3], int(ident), int(nullable)))

    def create_table(self, toks):
        parts, i = read_name(toks, 2)
        table = parts[-1]
        if not is_op(toks[i] if i < len(toks) else None, '('):
            raise SqlError(102, "Incorrect syntax near '%s'." % table)
        j = match_paren(toks, i)
        ctx = new_ctx()
        defs, table_pk, uniques = [], [], []
        for item in split_top(toks[i + 1:j]):
            if not item:
                continue
            k = 2 if item[0].up() == 'CONSTRAINT' else 0
            head = item[k].up() if k < len(item) else None
            if head in ('PRIMARY', 'UNIQUE'):
                p = next(x for x in range(k, len(item)) if is_op(item[x], '('))
                cols = [c[0].t for c in split_top(item[p + 1:match_paren(item, p)]) if c]
                (table_pk if head == 'PRIMARY' else uniques).append(cols)
            elif head in ('FOREIGN', 'CHECK', 'INDEX') or k:
                continue
            else:
                defs.append(self.column_def(item, ctx))
        idents = [d for d in defs if d[3]]
        lines = [d[1] for d in defs]
        pk_cols = table_pk[0] if table_pk else [d[0] for d in defs if d[5]]
        if pk_cols and not (idents and [c.lower() for c in pk_cols] == [idents[0][0].lower()]):
            lines.append(('UNIQUE (%s)' if idents else 'PRIMARY KEY (%s)') % ', '.join(qname(c) for c in pk_cols))
        for cols in uniques:
            lines.append('UNIQUE (%s)' % ', '.join(qname(c) for c in cols))
        if table.lower() in [t.lower() for t in self.tables()]:
            raise SqlError(2714, "There is already an object named '%s' in the database." % table)
        self.run('CREATE TABLE %s (%s)' % (qname(table), ', '.join(lines)), {})
        self.con.execute('DELETE FROM %s WHERE tbl = ?' % SIDE, (table,))
        self.record_columns(table, defs, 1)
        return Result()

    def existing_table(self, name):
        for t in self.tables():
            if t.lower() == name.lower():
                return t
        raise SqlError(4902, "Cannot find the object \"%s\" because it does not exist or you do not have "
                             "permissions." % name)

    def alter_table(self, toks):
        parts, i = read_name(toks, 2)
        table = self.existing_table(parts[-1])
        verb = toks[i].up() if i < len(toks) else None
        cur = self.table_types(table)
        if verb == 'ADD':
            if i + 1 < len(toks) and toks[i + 1].up() in ('CONSTRAINT', 'PRIMARY', 'UNIQUE', 'FOREIGN', 'CHECK',
                                                           'DEFAULT'):
                return Result()
            ctx = new_ctx()
            defs = [self.column_def(item, ctx) for item in split_top(toks[i + 1:]) if item]
            names = [c[0].lower() for c in cur]
            for d in defs:
                if d[0].lower() in names:
                    raise SqlError(2705, "Column names in each table must be unique. Column name '%s' in table '%s' "
                                         "is specified more than once." % (d[0], table))
            if not [r for r in self.con.execute('SELECT 1 FROM %s WHERE tbl = ?' % SIDE, (table,))]:
                self.record_columns(table, [(c, '', t, ident, True, False) for c, t, ident in cur], 1)
            for d in defs:
                self.run('ALTER TABLE %s ADD COLUMN %s' % (qname(table), d[1].replace(' UNIQUE', '')), {})
            self.record_columns(table, defs, len(cur) + 1)
        elif verb == 'DROP' and i + 1 < len(toks) and toks[i + 1].up() == 'COLUMN':
            for item in split_top(toks[i + 2:]):
                self.run('ALTER TABLE %s DROP COLUMN %s' % (qname(table), qname(item[0].t)), {})
                self.con.execute('DELETE FROM %s WHERE tbl = ? AND col = ?' % SIDE, (table, item[0].t))
        elif verb == 'ALTER' and i + 1 < len(toks) and toks[i + 1].up() == 'COLUMN':
            ty, _ = parse_type(toks, i + 3)
            self.con.execute('UPDATE %s SET dtype=?, maxlen=?, prec=?, scale=? WHERE tbl=? AND col=?' % SIDE,
                             (ty[0], ty[1], ty[2], ty[3], table, toks[i + 2].t))
        return Result()

    def drop_table(self, toks):
        i = 2
        if len(toks) > 3 and toks[2].up() == 'IF' and toks[3].up() == 'EXISTS':
            i = 4
        for item in split_top(toks[i:]):
            name = read_name(item, 0)[0][-1]
            if name.lower() not in [t.lower() for t in self.tables()]:
                if i == 4:
                    continue
                raise SqlError(3701, "Cannot drop the table '%s', because it does not exist or you do not have "
                                     "permission." % name)
            self.run('DROP TABLE %s' % qname(name), {})
            self.con.execute('DELETE FROM %s WHERE tbl = ?' % SIDE, (name,))
        return Result()

    def wrap_writes(self, first, toks):
        """Wrap values stored into typed columns in __cv(value, type), as SQL Server converts them."""
        if first == 'INSERT':
            i = 2 if len(toks) > 1 and toks[1].up() == 'INTO' else 1
            parts, i = read_name(toks, i)
            if not parts:
                return toks
            types = {c.lower(): t for c, t, _ in self.table_types(parts[-1])}
            if i < len(toks) and is_op(toks[i], '('):
                j = match_paren(toks, i)
                cols = [c[-1].t for c in split_top(toks[i + 1:j]) if c]
                i = j + 1
            else:
                cols = [c for c, _, ident in self.table_types(parts[-1]) if not ident]
            out = toks[:i]
            returning = []
            if i < len(toks) and toks[i].up() == 'OUTPUT':
                k = i + 1
                while k < len(toks) and toks[k].up() not in ('VALUES', 'SELECT', 'DEFAULT'):
                    k += 1
                returning = [t for x, t in enumerate(toks[i + 1:k], i + 1)
                             if not (t.up() == 'INSERTED' or (is_op(t, '.') and toks[x - 1].up() == 'INSERTED'))]
                i = k
            if i < len(toks) and toks[i].up() == 'VALUES':
                out.append(toks[i])
                i += 1
                while i < len(toks) and is_op(toks[i], '('):
                    j = match_paren(toks, i)
                    vals = split_top(toks[i + 1:j])
                    out.append(Tok('op', '('))
                    for x, v in enumerate(vals):
                        if x:
                            out.append(Tok('op', ','))
                        t = types.get(cols[x].lower()) if x < len(cols) else None
                        out.extend(wrap(v, t))
                    out.append(Tok('op', ')'))
                    i = j + 1
                    if i < len(toks) and is_op(toks[i], ','):
                        out.append(toks[i])
                        i += 1
            out.extend(toks[i:])
            if returning:
                out += [Tok('id', 'RETURNING')] + returning
            return out
        if first == 'UPDATE':
            parts, i = read_name(toks, 1)
            if i >= len(toks) or toks[i].up() != 'SET' or not parts:
                return toks
            types = {c.lower(): t for c, t, _ in self.table_types(parts[-1])}
            end, depth = i + 1, 0
            while end < len(toks):
                if is_op(toks[end], '('):
                    depth += 1
                elif is_op(toks[end], ')'):
                    depth -= 1
                elif depth == 0 and toks[end].up() in ('WHERE', 'FROM', 'OUTPUT', 'OPTION'):
                    break
                end += 1
            out = toks[:i + 1]
            for x, a in enumerate(split_top(toks[i + 1:end])):
                if x:
                    out.append(Tok('op', ','))
                eq = next((k for k, t in enumerate(a) if is_op(t, '=')), None)
                if eq is None:
                    out.extend(a)
                    continue
                out.extend(a[:eq + 1] + wrap(a[eq + 1:], types.get(a[eq - 1].t.lower())))
            return out + toks[end:]
        return toks

    def run(self, sql, params):
        _tls.err = None
        try:
            return self.con.execute(sql, params)
        except sqlite3.Error as e:
            raise map_error(e, sql)
        except sqlite3.Warning as e:
            raise SqlError(102, 'The stand-in ran more than one statement: %s' % e)

    def dml(self, first, toks, params):
        if first in ('INSERT', 'UPDATE'):
            toks = self.wrap_writes(first, toks)
        if first == 'DELETE' and len(toks) > 1 and toks[1].up() != 'FROM':
            toks = toks[:1] + [Tok('id', 'FROM')] + toks[1:]
        ctx = new_ctx()
        aliases = select_aliases(toks) if first == 'SELECT' else {}
        sql = self.tr(toks, ctx)
        for v in ctx['virtual']:
            self.refresh_virtual(v)
        missing = [p for p in ctx['params'] if p not in params]
        if missing:
            raise SqlError(137, 'Must declare the scalar variable "@%s".' % missing[0])
        if self.fmtonly and first != 'SELECT':
            return None
        cur = self.run(sql, {'p_' + k: v for k, v in params.items() if k in ctx['params']})
        rows = cur.fetchall() if cur.description else None
        count = len(rows) if rows is not None and first == 'SELECT' else cur.rowcount
        if first == 'INSERT':
            target = read_name(toks, 2 if toks[1].up() == 'INTO' else 1)[0][-1]
            if any(ident for _, _, ident in self.table_types(target)) and cur.lastrowid:
                self.scope_identity = cur.lastrowid
            if rows is not None:
                count = len(rows)
        self.rowcount = count if count is not None and count >= 0 else 0
        if cur.description is None:
            return Result(curcmd=CURCMD[first], count=max(count, 0)) if first in CURCMD else Result()
        cols = self.result_types(cur.description, rows, ctx, aliases)
        return Result(cols=cols, rows=[] if self.fmtonly else rows, curcmd=CURCMD.get(first, 0xc1), count=len(rows))

    def result_types(self, desc, rows, ctx, aliases):
        known = {t.lower(): t for t in self.tables()}
        lookup = {}
        for name in reversed(list(ctx['virtual']) + [known[n.lower()] for n in ctx['names'] if n.lower() in known]):
            for c, ty, _ in self.table_types(name):
                lookup[c.lower()] = ty
        cols = []
        for x, d in enumerate(desc):
            name = d[0] or ''
            key = re.sub(r'\s+', '', name.lower())
            ty = lookup.get(aliases.get(name.lower(), name).lower().strip('"'))
            vals = [r[x] for r in rows]
            if ty is None:
                m = re.match(r'^(min|max)\("?(\w+)"?\)$', key)
                if key.startswith('count_big('):
                    ty = ('bigint',)
                elif key.startswith('count('):
                    ty = ('int',)
                elif '__scope_identity(' in key:
                    ty = ('numeric', None, 38, 0)
                elif key.startswith('(__to_date(') or key.startswith('__to_date('):
                    ty = ('date',)
                elif re.match(r'^\(?__(to_datetime|getdate|getutcdate)\(', key):
                    ty = ('datetime',)
                elif key.startswith('__dateadd('):
                    ty = ('date',) if all(v is None or len(str(v)) == 10 for v in vals) else ('datetime',)
                elif m and m.group(2) in lookup:
                    ty = lookup[m.group(2)]
                else:
                    ty = infer(vals)
            if re.search(r"[()'+*/=<>|]", name) or re.match(r'^[\d.:-]', name):
                name = ''
            cols.append((name, norm_type(vtype(tuple(ty)))))
        return cols


def wrap(expr, t):
    if t is None or not (t[0] in DATE_TYPES or t[0] in INT_TYPES or t[0] in NUM_TYPES or t[0] == 'bit'):
        return expr
    if len(expr) == 1 and expr[0].up() in ('NULL', 'DEFAULT'):
        return expr
    return [Tok('id', '__cv'), Tok('op', '(')] + expr + [Tok('op', ','), Tok('str', "'%s'" % t[0]), Tok('op', ')')]


def new_ctx():
    return {'virtual': set(), 'names': [], 'params': set()}


def infer(vals):
    nn = [v for v in vals if v is not None]
    if not nn:
        return ('int',)
    if all(isinstance(v, int) for v in nn):
        return ('int',) if all(-2 ** 31 <= v < 2 ** 31 for v in nn) else ('bigint',)
    if all(isinstance(v, (int, float)) for v in nn):
        return ('float',)
    if all(isinstance(v, bytes) for v in nn):
        return ('varbinary', -1)
    return ('nvarchar', 4000 if max(len(to_text(v)) for v in nn) <= 4000 else -1)


def select_aliases(toks):
    """alias -> column for 'SELECT col AS alias' items of the outer select list."""
    out = {}
    if not toks or toks[0].up() != 'SELECT':
        return out
    end, depth = len(toks), 0
    for k, t in enumerate(toks):
        if is_op(t, '('):
            depth += 1
        elif is_op(t, ')'):
            depth -= 1
        elif depth == 0 and t.up() == 'FROM':
            end = k
            break
    for item in split_top(toks[1:end]):
        if len(item) >= 2 and item[-1].k in ('id', 'qid'):
            body = item[:-2] if len(item) >= 3 and item[-2].up() == 'AS' else item[:-1]
            if body and body[-1].k in ('id', 'qid') and all(t.k in ('id', 'qid') or is_op(t, '.') for t in body):
                out[item[-1].t.lower()] = body[-1].t
    return out


def fix_paging(toks):
    """TOP n -> LIMIT n at the end of its SELECT; OFFSET .. FETCH -> LIMIT .. OFFSET."""
    toks = list(toks)
    i = 0
    while i < len(toks):
        if toks[i].up() == 'SELECT':
            k = i + 1
            if k < len(toks) and toks[k].up() in ('DISTINCT', 'ALL'):
                k += 1
            if k < len(toks) and toks[k].up() == 'TOP':
                if is_op(toks[k + 1], '('):
                    e = match_paren(toks, k + 1)
                    n = toks[k + 1:e + 1]
                else:
                    e, n = k + 1, [toks[k + 1]]
                end, depth = e + 1, 0
                while end < len(toks):
                    if is_op(toks[end], '('):
                        depth += 1
                    elif is_op(toks[end], ')'):
                        if depth == 0:
                            break
                        depth -= 1
                    elif depth == 0 and toks[end].up() in ('UNION', 'EXCEPT', 'INTERSECT'):
                        break
                    end += 1
                toks = toks[:k] + toks[e + 1:end] + [Tok('id', 'LIMIT')] + n + toks[end:]
        if toks[i].up() == 'OFFSET':
            k = i + 1
            while k < len(toks) and toks[k].up() not in ('ROWS', 'ROW'):
                k += 1
            off = toks[i + 1:k]
            lim = [Tok('num', '-1')]
            e = k + 1
            if e < len(toks) and toks[e].up() == 'FETCH':
                f = e + 2
                g = f
                while g < len(toks) and toks[g].up() not in ('ROWS', 'ROW'):
                    g += 1
                lim = toks[f:g]
                e = g + 2
            toks = toks[:i] + [Tok('id', 'LIMIT')] + lim + [Tok('id', 'OFFSET')] + off + toks[e:]
        i += 1
    return toks


def join_sql(parts):
    out = ''
    for p in parts:
        if not p:
            continue
        if out and not (p[0] in ',).' or out[-1] in '(.' or (p == '(' and (out[-1].isalnum() or out[-1] in '_"'))):
            out += ' '
        out += p
    return out


def map_error(e, sql):
    msg = str(e)
    fe = getattr(_tls, 'err', None)
    if fe is not None:
        _tls.err = None
        return fe
    m = re.search(r'no such table: (?:\w+\.)?(\S+)', msg)
    if m:
        return SqlError(208, "Invalid object name '%s'." % m.group(1))
    m = re.search(r'no such column: (\S+)', msg) or re.search(r'has no column named (\S+)', msg)
    if m:
        return SqlError(207, "Invalid column name '%s'." % m.group(1).split('.')[-1])
    m = re.search(r'NOT NULL constraint failed: (\w+)\.(\w+)', msg)
    if m:
        return SqlError(515, "Cannot insert the value NULL into column '%s', table '%s'; column does not allow "
                             "nulls. INSERT fails." % (m.group(2), m.group(1)))
    if 'UNIQUE constraint failed' in msg:
        return SqlError(2627, 'Violation of PRIMARY KEY or UNIQUE constraint. Cannot insert duplicate key. (%s)' % msg)
    m = re.search(r'near "([^"]*)": syntax error', msg)
    if m:
        return SqlError(102, "Incorrect syntax near '%s'." % m.group(1))
    m = re.search(r'You did not supply a value for binding parameter :p_(\w+)', msg)
    if m:
        return SqlError(137, 'Must declare the scalar variable "@%s".' % m.group(1))
    if 'already exists' in msg:
        return SqlError(2714, 'There is already an object with that name in the database. (%s)' % msg)
    if 'duplicate column name' in msg:
        return SqlError(2705, 'Column names in each table must be unique. (%s)' % msg)
    log('sqlite error:', msg, '| sql:', sql)
    return SqlError(50000, 'SQL Server stand-in: %s' % msg)


# ---------------------------------------------------------------- the TDS connection
class Connection(socketserver.BaseRequestHandler):
    def setup(self):
        self.sess = Session()
        self.packet_size = 4096
        self.pkt_id = 1

    def recv_exact(self, n):
        buf = bytearray()
        while len(buf) < n:
            chunk = self.request.recv(n - len(buf))
            if not chunk:
                raise EOFError
            buf += chunk
        return bytes(buf)

    def read_message(self):
        payload, first_status, typ = bytearray(), None, None
        while True:
            typ, status, length = struct.unpack('>BBH', self.recv_exact(4))
            self.recv_exact(4)
            payload += self.recv_exact(length - 8)
            if first_status is None:
                first_status = status
            if status & 1 or typ == 6:
                return typ, first_status, bytes(payload)

    def send(self, data, typ=4):
        size = self.packet_size - 8
        chunks = [data[i:i + size] for i in range(0, len(data), size)] or [b'']
        for x, c in enumerate(chunks):
            hdr = struct.pack('>BBHHBB', typ, 1 if x == len(chunks) - 1 else 0, len(c) + 8, self.sess.spid,
                              self.pkt_id, 0)
            self.pkt_id = (self.pkt_id + 1) % 256
            self.request.sendall(hdr + c)

    def handle(self):
        try:
            while True:
                typ, status, payload = self.read_message()
                if status & 0x18 and self.sess.con is not None:
                    self.reset(status & 0x10)
                if typ == 0x12:
                    self.send(prelogin_reply())
                elif typ == 0x10:
                    if not self.login(payload):
                        return
                elif typ == 0x01:
                    p = struct.unpack_from('<I', payload, 0)[0] if len(payload) >= 4 else 0
                    self.send(self.batch(payload[p:].decode('utf-16-le', 'replace'), {}, False))
                elif typ == 0x03:
                    self.send(self.rpc(payload))
                elif typ == 0x0e:
                    self.send(self.tm(payload))
                elif typ == 0x06:
                    self.send(done_token(0xfd, 0x20, 0, 0))
                else:
                    log('unsupported packet type 0x%02x' % typ)
                    self.send(msg_token(0xaa, 4002, 'The incoming tabular data stream (TDS) protocol stream is '
                                                    'incorrect.', 20) + done_token(0xfd, 2, 0, 0))
        except (EOFError, ConnectionError, OSError):
            pass
        except Exception:
            traceback.print_exc()
            sys.stderr.flush()
        finally:
            self.sess.close()

    def reset(self, keep_tran):
        s = self.sess
        if not keep_tran and s.con.in_transaction:
            s.con.execute('ROLLBACK')
        s.fmtonly = False
        if s.db != s.login_db:
            s.use(s.login_db)

    def login(self, p):
        self.packet_size = max(512, min(32767, struct.unpack_from('<I', p, 8)[0] or 4096))

        def field(off):
            o, n = struct.unpack_from('<HH', p, off)
            return p[o:o + n * 2].decode('utf-16-le', 'replace')
        user, app, dbname = field(40), field(48), field(68)
        dbname = dbname or 'master'
        try:
            pre = self.sess.use(dbname)
        except SqlError:
            log('login refused: no catalog', dbname)
            self.send(msg_token(0xaa, 4060, 'Cannot open database "%s" requested by the login. The login failed.'
                                % dbname, 11) +
                      msg_token(0xaa, 18456, "Login failed for user '%s'." % user, 14) + done_token(0xfd, 2, 0, 0))
            return False
        self.sess.login_db = self.sess.db
        prog = b_varchar('Microsoft SQL Server')
        ack = b'\x01\x74\x00\x00\x04' + prog + bytes([15, 0, 0x07, 0xd0])
        out = pre + envchange(7, COLLATION, b'') + envchange(2, 'us_english', '') + \
            msg_token(0xab, 5703, 'Changed language setting to us_english.', 0) + \
            b'\xad' + struct.pack('<H', len(ack)) + ack + \
            envchange(4, str(self.packet_size), '4096') + done_token(0xfd, 0, 0, 0)
        self.send(out)
        log('login', user or '?', 'to', self.sess.db, 'spid', self.sess.spid, app)
        return True

    def batch(self, sql, params, rpc):
        out = bytearray()
        try:
            results = self.sess.execute(sql, params)
            error = None
        except SqlError as e:
            results, error = e.partial, e
        except Exception as e:
            traceback.print_exc()
            results, error = [], SqlError(50000, 'SQL Server stand-in internal error: %s' % e)
        dones = [r for r in results if r.done or r.cols is not None]
        last = dones[-1] if dones else None
        for r in results:
            out += r.pre
            if r.cols is not None:
                out += result_tokens(r.cols, r.rows)
            if r.done or r.cols is not None:
                more = 1 if (r is not last or rpc or error) else 0
                status = more | (0x10 if r.count is not None else 0)
                out += done_token(0xff if rpc else 0xfd, status, r.curcmd, r.count)
        if error is not None:
            if error.number != 50000:
                log('error %d: %s | %s' % (error.number, error.msg, sql.strip()[:200].replace('\n', ' ')))
            out += msg_token(0xaa, error.number, error.msg, error.cls, error.state)
            if not rpc:
                out += done_token(0xfd, 2, 0, 0)
        elif not rpc and last is None:
            out += done_token(0xfd, 0, 0, 0)
        if rpc:
            out += b'\x79' + struct.pack('<i', 0 if error is None else -6)
            out += done_token(0xfe, 2 if error else 0, 0xe0, 0)
        return bytes(out)

    def rpc(self, b):
        p = struct.unpack_from('<I', b, 0)[0]
        n = struct.unpack_from('<H', b, p)[0]
        p += 2
        if n == 0xffff:
            pid = struct.unpack_from('<H', b, p)[0]
            p += 2
            name = {10: 'sp_executesql', 1: 'sp_cursor', 11: 'sp_prepare', 12: 'sp_execute',
                    13: 'sp_prepexec'}.get(pid, 'procedure %d' % pid)
        else:
            name = b[p:p + n * 2].decode('utf-16-le')
            p += n * 2
        p += 2
        try:
            params = []
            while p < len(b) and b[p] not in (0x80, 0xff, 0xfe):
                ln = b[p]
                pname = b[p + 1:p + 1 + ln * 2].decode('utf-16-le')
                p += 1 + ln * 2 + 1
                ti, p = read_typeinfo(b, p)
                val, p = read_value(b, p, ti)
                params.append((pname, val))
        except SqlError as e:
            return msg_token(0xaa, e.number, e.msg, e.cls) + done_token(0xfe, 2, 0, 0)
        if name.lower() in ('sp_reset_connection', 'sys.sp_reset_connection'):
            return b'\x79\x00\x00\x00\x00' + done_token(0xfe, 0, 0, 0)
        if name.lower() not in ('sp_executesql', 'sys.sp_executesql'):
            return msg_token(0xaa, 2812, "Could not find stored procedure '%s'." % name, 16) + done_token(0xfe, 2, 0, 0)
        stmt = params[0][1] if params else ''
        decl = re.findall(r'@[\w#$@]+', params[1][1] or '') if len(params) > 1 else []
        values = {}
        for x, (pname, val) in enumerate(params[2:]):
            pname = pname or (decl[x] if x < len(decl) else '@p%d' % x)
            values[pname.lstrip('@').lower()] = val
        return self.batch(stmt or '', values, True)

    def tm(self, b):
        p = struct.unpack_from('<I', b, 0)[0]
        req = struct.unpack_from('<H', b, p)[0]
        what = {5: 'BEGIN', 7: 'COMMIT', 8: 'ROLLBACK', 9: 'SAVE'}.get(req)
        try:
            pre = self.sess.tran(what) if what else b''
        except sqlite3.Error as e:
            return msg_token(0xaa, 3902, str(e), 16) + done_token(0xfd, 2, 0, 0)
        return pre + done_token(0xfd, 0, 0, 0)


def prelogin_reply():
    opts = [(0, bytes([15, 0, 0x07, 0xd0, 0, 0])), (1, b'\x02'), (2, b'\x00'), (4, b'\x00')]
    head, body, off = bytearray(), bytearray(), len(opts) * 5 + 1
    for tok, data in opts:
        head += struct.pack('>BHH', tok, off + len(body), len(data))
        body += data
    return bytes(head) + b'\xff' + bytes(body)


class TcpServer(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def browser(sock):
    """SQL Server Browser (SSRP): tells clients the TCP port of instance DORRITRA."""
    while True:
        try:
            data, addr = sock.recvfrom(4096)
        except OSError:
            return
        if not data:
            continue
        inst = data[1:].split(b'\x00')[0].decode('ascii', 'ignore')
        if data[0] in (2, 3) or (data[0] == 4 and inst.upper() == INSTANCE):
            msg = ('ServerName;%s;InstanceName;%s;IsClustered;No;Version;15.0.2000.5;tcp;%d;;'
                   % (SERVER_NAME, INSTANCE, TCP_PORT)).encode('ascii')
            sock.sendto(b'\x05' + struct.pack('<H', len(msg)) + msg, addr)


def split_go(text):
    batch, out = [], []
    for line in text.splitlines():
        if line.strip().upper() == 'GO':
            out.append('\n'.join(batch))
            batch = []
        else:
            batch.append(line)
    out.append('\n'.join(batch))
    return [b for b in out if b.strip()]


def bootstrap():
    script = os.path.normpath(os.path.join(HERE, '..', '..', 'src', 'CreateDatabase.txt'))
    seed = os.path.join(HERE, 'seed.sql')
    s = Session()
    try:
        s.use('master')
        s.execute('CREATE DATABASE [MINONIA1]')
        for path in (script, seed):
            if not os.path.exists(path):
                log('missing', path)
                continue
            if path == seed:
                s.use('MINONIA1')
            with open(path, encoding='utf-8-sig') as f:
                for b in split_go(f.read()):
                    s.execute(b)
            log('ran', path)
    finally:
        s.close()


def main():
    global DATA_DIR
    ap = argparse.ArgumentParser(description='SQL Server stand-in (TDS 7.4 on SQLite)')
    ap.add_argument('--data', default=DATA_DIR, help='folder of the catalogs (one SQLite file each)')
    DATA_DIR = os.path.abspath(ap.parse_args().data)
    os.makedirs(DATA_DIR, exist_ok=True)
    if not catalogs():
        bootstrap()
    udp = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
    udp.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    udp.bind((HOST, UDP_PORT))
    threading.Thread(target=browser, args=(udp,), daemon=True).start()
    server = TcpServer((HOST, TCP_PORT), Connection)
    log('listening on tcp %s:%d (instance %s, browser udp %d), data %s, catalogs %s'
        % (HOST, TCP_PORT, INSTANCE, UDP_PORT, DATA_DIR, ', '.join(catalogs())))
    try:
        server.serve_forever()
    except KeyboardInterrupt:
        pass


if __name__ == '__main__':
    main()
