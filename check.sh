#!/usr/bin/env bash
# Builds everything and runs the tests: starts PostgreSQL 15 if it is not running, creates the role
# and database that src/Setting.xml names, loads db/schema.sql and stubs/oracle.sql, then runs the
# Visual Basic tests under Mono in a virtual X display.
set -euo pipefail
cd "$(dirname "$0")"

as_root() { if [ "$(id -u)" = 0 ]; then "$@"; else sudo "$@"; fi; }
as_postgres() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else sudo -u postgres "$@"; fi; }

if ! pg_lsclusters -h | grep -q '^15 '; then
  as_root pg_createcluster 15 main
fi
if ! pg_lsclusters -h | grep -q '^15 .* online'; then
  as_root pg_ctlcluster 15 main start
fi

# The settings' Oracle-style connection string: User Id=...;Password=...;Data Source=host[:port]/name
conn=$(sed -n 's:.*<Xmlオラクル>\(.*\)</Xmlオラクル>.*:\1:p' src/Setting.xml)
user=$(sed 's/.*User Id=\([^;]*\).*/\1/' <<<"$conn")
export PGPASSWORD=$(sed 's/.*Password=\([^;]*\).*/\1/' <<<"$conn")
source=$(sed 's/.*Data Source=\([^;]*\).*/\1/' <<<"$conn")
host=${source%%/*}; db=${source#*/}
port=5432; [[ $host == *:* ]] && port=${host#*:} && host=${host%%:*}

as_postgres psql -p "$port" -v ON_ERROR_STOP=1 -q <<SQL
SELECT 'CREATE ROLE $user LOGIN PASSWORD ''$PGPASSWORD''' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = '$user') \gexec
SELECT 'CREATE DATABASE $db OWNER $user' WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = '$db') \gexec
SQL
for f in db/schema.sql stubs/oracle.sql; do
  psql -h "$host" -p "$port" -U "$user" -d "$db" -v ON_ERROR_STOP=1 -q -f "$f"
done

dotnet build Frm.sln -c Release
out=tests/bin/Release/net48
xvfb-run -a mono "$out/xunit.console.exe" "$out/Tests.dll" -parallel none -noappdomain
