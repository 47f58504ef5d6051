#!/usr/bin/env bash
# Builds, then starts the SQL Server stand-in (fresh database), fastcgi-mono-server4 on src/ and nginx,
# all on 127.0.0.1; stopping this script stops all three.
#   ./run.sh start   serves the example page at http://127.0.0.1:8080/Default.aspx until stopped
#   ./run.sh test    builds the tests too, runs them against the started program, then stops
set -euo pipefail
cd "$(dirname "$0")"
mode=${1:-start}
build() { dotnet build "$1" -nologo -v q -clp:ErrorsOnly; }
build stubs/SqlServer/SqlServer.vbproj
build src/UITrlMixPayUC.vbproj
[ "$mode" = test ] && build tests/Tests.vbproj

rm -rf run && mkdir run
pids=()
trap 'kill "${pids[@]}" 2>/dev/null || true; wait 2>/dev/null || true' EXIT
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 14330 run/standin.db DataLayer/schema.sql >run/sqlserver.log 2>&1 &
pids+=($!)
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9100 >run/fastcgi.log 2>&1 &
pids+=($!)
nginx -p "$PWD/" -c nginx.conf &
pids+=($!)
url=http://127.0.0.1:8080/Default.aspx
for _ in $(seq 120); do
    curl -fs -o /dev/null "$url" && break
    sleep 1
done
curl -fs -o /dev/null "$url" || { echo "the page did not start; see run/*.log" >&2; exit 1; }

if [ "$mode" = test ]; then
    runner=$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console" -name xunit.console.exe -path '*net472*' | head -n 1)
    mono "$runner" tests/bin/Debug/net48/Tests.dll
else
    echo "The example page: $url (Ctrl+C stops it)"
    wait
fi
