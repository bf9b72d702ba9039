#!/bin/bash
# Stops the test peers started by start-peers.sh.
PEERS=${PEERS:-/tmp/itat-peers}
for f in "$PEERS"/*.pid; do [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null; rm -f "$f"; done
exit 0
