#!/bin/bash
# Stops what start.sh started, by the process ids it wrote to run/.
RUN="$(cd "$(dirname "$0")" && pwd)/run"
for f in "$RUN"/*.pid; do
  [ -f "$f" ] || continue
  pid=$(cat "$f")
  kill "$pid" 2>/dev/null
  for i in $(seq 1 20); do kill -0 "$pid" 2>/dev/null || break; sleep 0.25; done
  kill -9 "$pid" 2>/dev/null
  rm -f "$f"
done
exit 0
