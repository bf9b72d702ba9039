#!/bin/bash
# Starts the local test peers (each stubs/*/start.sh), all on 127.0.0.1; their state and pid files
# go to $PEERS (default /tmp/itat-peers). Ports: see README ("Test peers").
export PEERS=${PEERS:-/tmp/itat-peers}
mkdir -p "$PEERS"
cd "$(dirname "$0")"
for s in */start.sh; do
    [ -f "$s" ] && bash "$s"
done
exit 0
