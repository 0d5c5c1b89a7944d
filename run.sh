#!/bin/bash
# ./run.sh start: installs what is missing, builds the site and starts on 127.0.0.1 PostgreSQL (port 5433, with
# db/schema.sql), the mail receiver (port 2525, mail kept in var/mail) and the site (http://127.0.0.1:8080/).
# ./run.sh test: the same, then runs the tests.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD PG=/tmp/pharmacy-pg BIN=/usr/lib/postgresql/15/bin
if ! command -v fastcgi-mono-server4 psql nginx >/dev/null || ! /usr/bin/python3 -c 'import aiosmtpd' 2>/dev/null; then
    apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends \
        mono-devel libgdiplus mono-fastcgi-server4 nginx-light python3-aiosmtpd postgresql
fi
dotnet build src/App.vbproj
mkdir -p var
for f in var/*.pid; do [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null || true; rm -f "$f"; done
[ -f $PG/postmaster.pid ] && su postgres -c "$BIN/pg_ctl -D $PG stop -m fast" || true
rm -rf $PG && mkdir -p $PG && chown postgres $PG
su postgres -c "$BIN/initdb -D $PG --auth=trust -U postgres" >/dev/null
su postgres -c "$BIN/pg_ctl -D $PG -l $PG/log -w start -o '-p 5433 -k /tmp -c listen_addresses=127.0.0.1'"
psql -h 127.0.0.1 -p 5433 -U postgres -q -c 'CREATE DATABASE pharmacy'
psql -h 127.0.0.1 -p 5433 -U postgres -q -d pharmacy -v ON_ERROR_STOP=1 -f db/schema.sql
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$ROOT/var/mail" >var/smtp.log 2>&1 & echo $! > var/smtp.pid
fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9000 >var/fastcgi.log 2>&1 & echo $! > var/fastcgi.pid
nginx -p "$ROOT/" -c nginx.conf -e var/nginx-error.log
echo "Sign in at http://127.0.0.1:8080/Login.aspx"
if [ "${1:-start}" = test ]; then dotnet test tests; fi
