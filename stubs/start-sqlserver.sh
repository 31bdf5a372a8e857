#!/usr/bin/env bash
# Starts the SQL Server stand-in: installs and starts PostgreSQL, creates the login, the databases
# and the dbo.sysdatabases view that the database browser reads, makes a CA and a certificate for
# this machine that Mono trusts, builds the stand-in and starts it on the loopback port that
# standin.conf names. Does nothing that is already done; run as root.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
source "$here/standin.conf"
LOGIN_USER=${LOGIN_USER:-saf}
LOGIN_PASSWORD=${LOGIN_PASSWORD:-saf}

if ! command -v pg_ctlcluster >/dev/null || ! command -v openssl >/dev/null || [ ! -d /usr/lib/mono/4.5 ] || ! dpkg -s ca-certificates-mono >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql openssl mono-runtime ca-certificates-mono >/dev/null
fi

cluster=$(pg_lsclusters -h | awk 'NR==1 {print $1" "$2}')
[ -n "$cluster" ] || { pg_createcluster 15 main >/dev/null; cluster="15 main"; }
# A server that was stopped without shutting down leaves its socket's lock file, and where its process
# number now belongs to another process of the postgres user, the server won't start while it stands.
pg_lsclusters -h | grep -q online || { rm -f /var/run/postgresql/.s.PGSQL.$PG_PORT.lock; pg_ctlcluster $cluster start; }
psql_as() { su postgres -c "PGOPTIONS=--client-min-messages=warning psql -qtA -v ON_ERROR_STOP=1 -p $PG_PORT $*"; }
psql_as "-c \"DO \\\$\\\$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = '$LOGIN_USER') THEN CREATE ROLE $LOGIN_USER LOGIN PASSWORD '$LOGIN_PASSWORD'; END IF; END \\\$\\\$\""
for db in template1 tempdb demo; do
  [ "$(psql_as "-c \"SELECT 1 FROM pg_database WHERE datname = '$db'\"")" = 1 ] || psql_as "-c 'CREATE DATABASE $db OWNER $LOGIN_USER'"
  psql_as "-d $db -c 'CREATE SCHEMA IF NOT EXISTS dbo AUTHORIZATION $LOGIN_USER; CREATE OR REPLACE VIEW dbo.sysdatabases AS SELECT datname::text AS name FROM pg_database WHERE NOT datistemplate; GRANT USAGE ON SCHEMA dbo TO PUBLIC; GRANT SELECT ON dbo.sysdatabases TO PUBLIC'"
done

mkdir -p "$STATE_DIR"
if [ ! -f "$STATE_DIR/server.crt" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=SQL Server stand-in CA" \
    -keyout "$STATE_DIR/ca.key" -out "$STATE_DIR/ca.crt" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=localhost" -keyout "$STATE_DIR/server.key" -out "$STATE_DIR/server.csr" 2>/dev/null
  printf 'subjectAltName=DNS:localhost,DNS:%s,IP:127.0.0.1\nextendedKeyUsage=serverAuth\n' "$(hostname)" > "$STATE_DIR/server.ext"
  openssl x509 -req -in "$STATE_DIR/server.csr" -CA "$STATE_DIR/ca.crt" -CAkey "$STATE_DIR/ca.key" -CAcreateserial \
    -days 3650 -extfile "$STATE_DIR/server.ext" -out "$STATE_DIR/server.crt" 2>/dev/null
fi
if ! cmp -s "$STATE_DIR/ca.crt" /usr/local/share/ca-certificates/sqlserver-standin-ca.crt; then
  cp "$STATE_DIR/ca.crt" /usr/local/share/ca-certificates/sqlserver-standin-ca.crt
  update-ca-certificates >/dev/null 2>&1
fi

if ! (exec 3<>/dev/tcp/$LISTEN_ADDRESS/$LISTEN_PORT) 2>/dev/null; then
  dotnet build -nologo -v q -c Release -o "$STATE_DIR/bin" "$here/SqlServerStandIn/SqlServerStandIn.vbproj" >/dev/null
  nohup dotnet "$STATE_DIR/bin/SqlServerStandIn.dll" "$here/standin.conf" > "$STATE_DIR/standin.log" 2>&1 &
  for _ in $(seq 50); do (exec 3<>/dev/tcp/$LISTEN_ADDRESS/$LISTEN_PORT) 2>/dev/null && break; sleep 0.2; done
  (exec 3<>/dev/tcp/$LISTEN_ADDRESS/$LISTEN_PORT) 2>/dev/null || { cat "$STATE_DIR/standin.log"; exit 1; }
fi
echo "SQL Server stand-in on $LISTEN_ADDRESS:$LISTEN_PORT (login $LOGIN_USER, databases demo and tempdb)"
