#!/usr/bin/env bash
# Stops what start.sh started, by the process ids it left in $BACKEND_RUN (default ./run).
top=$(cd "$(dirname "$0")" && pwd)
for pid in "${BACKEND_RUN:-$top/run}"/{nginx,fastcgi}.pid; do
    [ -f "$pid" ] && kill "$(cat "$pid")" 2>/dev/null
    rm -f "$pid"
done
exit 0
