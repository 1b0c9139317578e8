#!/usr/bin/env bash
# Builds everything and runs all the tests against a throwaway PostgreSQL cluster on loopback,
# which it starts (as the postgres user when run as root) and stops again.
set -euo pipefail
cd "$(dirname "$0")/.."
bin=$(dirname "$(ls /usr/lib/postgresql/*/bin/initdb 2>/dev/null | tail -n 1)")
[ -x "$bin/initdb" ] || bin=$(dirname "$(command -v initdb)")
data=$(mktemp -d)
as=()
if [ "$(id -u)" = 0 ]; then chown postgres "$data"; as=(runuser -u postgres --); fi
"${as[@]}" "$bin/initdb" -D "$data/db" -A trust -U postgres >/dev/null
trap '"${as[@]}" "$bin/pg_ctl" -D "$data/db" -m fast stop >/dev/null || true; rm -rf "$data"' EXIT
for try in 1 2 3 4 5; do
  port=$((20000 + RANDOM % 20000))
  if "${as[@]}" "$bin/pg_ctl" -D "$data/db" -w -l "$data/log" -o "-c listen_addresses=127.0.0.1 -p $port -k $data" start >/dev/null; then
    started=1; break
  fi
done
[ -n "${started:-}" ] || { cat "$data/log"; exit 1; }
export APCC_TEST_PG="Host=127.0.0.1;Port=$port;Username=postgres;Database=postgres"
dotnet build example
status=0
dotnet test tests | tee "$data/out" || status=$?
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\),.*/tests: \2 passed, \1 failed/p' "$data/out"
exit $status
