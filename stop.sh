#!/usr/bin/env bash
# Stops what start.sh started, by the process ids it left in $BACKEND_RUN (default ./run), and
# returns once those processes have exited: until then they hold the back end's ports.
top=$(cd "$(dirname "$0")" && pwd)
ids=
for pid in "${BACKEND_RUN:-$top/run}"/{nginx,fastcgi}.pid; do
    [ -f "$pid" ] && ids="$ids $(cat "$pid")"
    rm -f "$pid"
done
[ -n "$ids" ] && kill $ids 2>/dev/null
for id in $ids; do
    while kill -0 "$id" 2>/dev/null; do sleep 0.1; done
done
exit 0
