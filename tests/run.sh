#!/usr/bin/env bash
# Builds the program and its tests, starts a throwaway PostgreSQL (port 55432, removed
# afterwards) made from db/schema.sql, and runs the tests under Mono on a virtual display.
set -euo pipefail
cd "$(dirname "$0")/.."
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
pgdir=$(mktemp -d)
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
[ "$(id -u)" = 0 ] && chown postgres "$pgdir"
as_pg "$pgbin/initdb" -D "$pgdir/data" -A trust -U postgres >/dev/null
as_pg "$pgbin/pg_ctl" -D "$pgdir/data" -o "-p 55432 -k $pgdir -c listen_addresses=localhost" -l "$pgdir/log" -w start >/dev/null
trap 'as_pg "$pgbin/pg_ctl" -D "$pgdir/data" -m immediate stop >/dev/null; rm -rf "$pgdir"' EXIT
psql -q -h localhost -p 55432 -U postgres -c "CREATE DATABASE h0541mta_test"
psql -q -h localhost -p 55432 -U postgres -d h0541mta_test -f db/schema.sql
export H0541MTA_TEST_DB="Host=localhost;Port=55432;Database=h0541mta_test;Username=postgres"
export MONO_IOMAP=all
dotnet build tests/H0541MTA.Tests -v q -nologo
out=tests/H0541MTA.Tests/bin/Debug/net48
xvfb-run -a mono "$out/xunit.console.exe" "$out/H0541MTA.Tests.dll" -noshadow -parallel none "$@"
