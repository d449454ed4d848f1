#!/usr/bin/env bash
# Makes two earlier-version specification database folders for trying the MDT DB Manager (039):
#   DIR/Microgrid Design Tool v1.0.740.0/SpecificationDB.mdf (+ _log.ldf)      (older folder name)
#   DIR/Microgrid Design Toolkit v1.4.1929.0/SpecificationDB.mdf (+ _log.ldf)
# Each is made by the SQL Server stand-in (SQLite-backed .mdf) from the current schema followed by
# prev-<version>.sql, which takes out what the later update steps add and writes the older version.
# Usage: make-prev-dbs.sh DIR [PORT]   (PORT: a free port for the short-lived stand-in, default 14339)
# Needs stubs/SqlServerStandIn built (dotnet build stubs/SqlServerStandIn/SqlServerStandIn.csproj).
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
root="$(cd "$here/../.." && pwd)"
dir="$(mkdir -p "$1" && cd "$1" && pwd)"
port="${2:-14339}"
exe="$root/stubs/SqlServerStandIn/bin/Debug/SqlServerStandIn.exe"
schema="$root/038_MDT/src/Database/SpecificationDB.sql"
tmp="$(mktemp -d)"
trap 'rm -rf "$tmp"' EXIT
make() {   # make FOLDER VERSION
  mkdir -p "$dir/$1"
  rm -f "$dir/$1/SpecificationDB.mdf" "$dir/$1/SpecificationDB_log.ldf"
  cat "$schema" "$here/prev-$2.sql" > "$tmp/init.sql"
  mono "$exe" --port "$port" --init "$tmp/init.sql" --create "$dir/$1/SpecificationDB.mdf" 2> "$tmp/log" &
  local pid=$!
  for _ in $(seq 1 100); do
    grep -q "listening\|cannot create" "$tmp/log" && break
    kill -0 "$pid" 2>/dev/null || break
    sleep 0.2
  done
  kill "$pid" 2>/dev/null || true
  wait "$pid" 2>/dev/null || true
  grep -q "database ready" "$tmp/log" || { cat "$tmp/log" >&2; exit 1; }
  echo "made $dir/$1 (version $2)"
}
make "Microgrid Design Tool v1.0.740.0" 1.0.740
make "Microgrid Design Toolkit v1.4.1929.0" 1.4.1929
