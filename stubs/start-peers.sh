#!/bin/bash
# Starts the test peers that the tests and the start command use, all on 127.0.0.1 (state in /tmp/itat-peers).
PEERS=/tmp/itat-peers
mkdir -p $PEERS
