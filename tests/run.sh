#!/usr/bin/env bash
# Builds the library, its stand-ins and the tests, starts the local servers the tests use, runs
# the tests under Mono (dialogs under Xvfb) and ends with the line "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
work=$(mktemp -d /tmp/lorvavex-tests.XXXXXX)
export LORVAVEX_TEST_WORK="$work"
export MONO_EVENTLOG_TYPE="local:$work/eventlog"
pids=()
cleanup() { for p in "${pids[@]}"; do kill "$p" 2>/dev/null; done; }
trap cleanup EXIT

dotnet build tests/LORVAVEX.EVRERA.Tests.vbproj -nologo -v:q -clp:ErrorsOnly >"$work/build.log" 2>&1 || { cat "$work/build.log"; echo "0 passed, 1 failed"; exit 1; }

# SQL Server stand-in (stubs/SqlServer) on a free port; its databases are SQLite files under $work/sql
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 0 "$work/sql" >"$work/sqlserver.log" 2>&1 &
pids+=($!)
for _ in $(seq 100); do grep -q '^listening' "$work/sqlserver.log" && break; sleep 0.1; done
export LORVAVEX_SQL_PORT=$(sed -n 's/^listening on 127.0.0.1,//p' "$work/sqlserver.log")
export LORVAVEX_SQL_SERVER="127.0.0.1,$LORVAVEX_SQL_PORT"

# LDAP server (Debian's slapd) for CLS_ActiveDirectory.CheckConnection, on a free 127.0.0.1 port.
ldap="$work/ldap"; mkdir -p "$ldap/db"
ldap_port=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
cat >"$ldap/slapd.conf" <<CONF
include /etc/ldap/schema/core.schema
include /etc/ldap/schema/cosine.schema
include /etc/ldap/schema/inetorgperson.schema
pidfile $ldap/slapd.pid
modulepath /usr/lib/ldap
moduleload back_mdb
defaultsearchbase "dc=lorvavex,dc=test"
database mdb
suffix "dc=lorvavex,dc=test"
rootdn "cn=admin,dc=lorvavex,dc=test"
rootpw lorvavex-ldap
directory $ldap/db
CONF
printf 'dn: dc=lorvavex,dc=test\nobjectClass: dcObject\nobjectClass: organization\ndc: lorvavex\no: LORVAVEX\n' \
    | slapadd -q -f "$ldap/slapd.conf" >"$ldap/log" 2>&1
slapd -d 0 -f "$ldap/slapd.conf" -h "ldap://127.0.0.1:$ldap_port/" >>"$ldap/log" 2>&1 &
pids+=($!)
for _ in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$ldap_port") 2>/dev/null && break; sleep 0.1; done
export LORVAVEX_LDAP_SERVER="127.0.0.1:$ldap_port" LORVAVEX_LDAP_USER="cn=admin,dc=lorvavex,dc=test" \
    LORVAVEX_LDAP_PASSWORD="lorvavex-ldap"

# E-mail, FTP and SendGrid: Debian's SMTP sink (a maildir) and FTP server, the local SendGrid API
# stand-in, and the Outlook stand-in's outbox folder; each server on a free 127.0.0.1 port.
freeport() { python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])'; }
export LORVAVEX_SMTP_PORT=$(freeport) LORVAVEX_SMTP_MAILDIR="$work/maildir"
/usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$LORVAVEX_SMTP_PORT" -c aiosmtpd.handlers.Mailbox "$LORVAVEX_SMTP_MAILDIR" >"$work/smtp.log" 2>&1 & pids+=($!)
export LORVAVEX_FTP_PORT=$(freeport) LORVAVEX_FTP_ROOT="$work/ftp" LORVAVEX_FTP_USER=tester LORVAVEX_FTP_PASS=$RANDOM$RANDOM
mkdir -p "$LORVAVEX_FTP_ROOT"
/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$LORVAVEX_FTP_PORT" -w -d "$LORVAVEX_FTP_ROOT" -u "$LORVAVEX_FTP_USER" -P "$LORVAVEX_FTP_PASS" >"$work/ftp.log" 2>&1 & pids+=($!)
sgport=$(freeport); export SENDGRID_HOST="http://127.0.0.1:$sgport" LORVAVEX_SENDGRID_FOLDER="$work/sendgrid" OUTLOOK_OUTBOX="$work/outbox"
mono stubs/SendGridManager/Api/bin/Debug/net48/SendGridApi.exe "$sgport" "$LORVAVEX_SENDGRID_FOLDER" >"$work/sendgrid.log" 2>&1 & pids+=($!)
python3 - "$LORVAVEX_SMTP_PORT" "$LORVAVEX_FTP_PORT" "$sgport" <<'PY'
import socket, sys, time
for p in sys.argv[1:]:
    for _ in range(100):
        try: socket.create_connection(("127.0.0.1", int(p)), 1).close(); break
        except OSError: time.sleep(0.1)
PY

# A printer for the print previews (Mono's need an installed printer): Debian's CUPS scheduler on a
# free 127.0.0.1 port, with one default queue, "lorvavex", that prints to /dev/null.
cups="$work/cups"; mkdir -p "$cups/spool" "$cups/cache" "$cups/state" "$cups/log"
cups_port=$(freeport); export CUPS_SERVER="127.0.0.1:$cups_port"
printf 'Listen %s\nLogLevel warn\nBrowsing No\nDefaultAuthType None\n<Location />\n  Order allow,deny\n  Allow all\n</Location>\n<Location /admin>\n  Order allow,deny\n  Allow all\n</Location>\n<Policy default>\n  <Limit All>\n    Order deny,allow\n  </Limit>\n</Policy>\n' \
    "$CUPS_SERVER" >"$cups/cupsd.conf"
printf 'ServerRoot %s\nRequestRoot %s/spool\nTempDir %s/spool\nCacheDir %s/cache\nStateDir %s/state\nErrorLog %s/log/error_log\nAccessLog %s/log/access_log\nPageLog %s/log/page_log\nFileDevice Yes\nSandboxing Relaxed\n' \
    "$cups" "$cups" "$cups" "$cups" "$cups" "$cups" "$cups" "$cups" >"$cups/cups-files.conf"
cupsd -f -c "$cups/cupsd.conf" -s "$cups/cups-files.conf" >"$cups/log/cupsd.log" 2>&1 & pids+=($!)
for _ in $(seq 100); do (exec 3<>"/dev/tcp/127.0.0.1/$cups_port") 2>/dev/null && break; sleep 0.1; done
{ lpadmin -p lorvavex -E -v file:///dev/null -P tests/lorvavex.ppd && lpadmin -d lorvavex; } >>"$cups/log/cupsd.log" 2>&1

runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" tests/bin/Debug/net48/LORVAVEX.EVRERA.Tests.dll \
    -parallel none -noappdomain -xml "$work/results.xml" "$@"
python3 - "$work/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    a = ET.parse(sys.argv[1]).getroot().find('assembly')
    p, f, s = int(a.get('passed')), int(a.get('failed')) + int(a.get('errors', 0)), int(a.get('skipped'))
except Exception:
    p, f, s = 0, 1, 0
print(f"{p} passed, {f} failed" + (f", {s} skipped" if s else ""))
sys.exit(1 if f else 0)
PY
