#!/usr/bin/env bash
# Starts the page (start.sh) on a fresh database, runs the tests in tests/PageTests against it, and stops it.
set -euo pipefail
cd "$(dirname "$0")"
export PORT=${PORT:-8080}
mkdir -p .run
rm -f src/App_Data/dialysis.db
setsid bash start.sh > .run/start.log 2>&1 &
server=$!
trap 'kill -- -$server 2>/dev/null || true' EXIT
until curl -sf -o /dev/null "http://127.0.0.1:$PORT/stubs/Login.aspx"; do
    kill -0 $server 2>/dev/null || { cat .run/start.log; exit 1; }
    sleep 2
done
PAGE_URL="http://127.0.0.1:$PORT" dotnet test tests/PageTests
