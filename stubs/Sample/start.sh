#!/usr/bin/env bash
# Starts the main program (bin/JallevexDataBox2MultiBox.exe) with what it needs from stubs/: the SQL
# Server stand-in (127.0.0.1:14330) with 002_JallevexDataBox2/sql/JallevexDS.sql and this folder's
# sample.sql, and the ISDS stand-in (127.0.0.1:18080) with stubs/ISDS/sample-state.xml, both on fresh
# copies in a temporary folder; copies this folder's JallevexDS.config into bin/. Build first
# (dotnet build BackEnd.sln). Without a desktop: xvfb-run -a bash stubs/Sample/start.sh
set -euo pipefail
root="$(cd "$(dirname "$0")/../.." && pwd)"
work="$(mktemp -d)"
cat "$root/002_JallevexDataBox2/sql/JallevexDS.sql" "$root/stubs/Sample/sample.sql" > "$work/setup.sql"
cp "$root/stubs/ISDS/sample-state.xml" "$work/isds-state.xml"

mono "$root/bin/SqlServer.exe" --port 14330 --data "$work/db" --login jallevex:Jallevex-DS-1 \
    --script "JallevexDS=$work/setup.sql" > "$work/sql.log" 2>&1 &
sql=$!
mono "$root/bin/ISDS.exe" 18080 "$work/isds-state.xml" > "$work/isds.log" 2>&1 &
isds=$!
trap 'kill $sql $isds 2>/dev/null || true' EXIT

for i in $(seq 150); do
    if grep -q "Listening" "$work/sql.log" && grep -q "ISDS listening" "$work/isds.log"; then break; fi
    if ! kill -0 $sql 2>/dev/null || ! kill -0 $isds 2>/dev/null; then
        echo "A stand-in did not start; logs in $work" >&2; cat "$work/sql.log" "$work/isds.log" >&2; exit 1
    fi
    sleep 0.2
done

cp "$root/stubs/Sample/JallevexDS.config" "$root/bin/JallevexDS.config"
cd "$root/bin"
MONO_IOMAP=all mono JallevexDataBox2MultiBox.exe
