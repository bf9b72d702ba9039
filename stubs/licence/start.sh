#!/bin/bash
# Starts the licence server stand-in (always refuses) on 127.0.0.1:18099.
cd "$(dirname "$0")"
python3 server.py --port 18099 > "$PEERS/licence.log" 2>&1 &
echo $! > "$PEERS/licence.pid"
