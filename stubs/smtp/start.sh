#!/bin/bash
# Starts the SMTP server the reports mail to: Debian's python3-aiosmtpd on 127.0.0.1:18025, no
# authentication, no TLS. Each message received is kept as one file in the Maildir $PEERS/mail
# (new/ holds the messages).
PEERS=${PEERS:-/tmp/itat-peers}
mkdir -p "$PEERS"   # Mailbox makes the Maildir (mail/new, cur, tmp) itself
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:18025 -c aiosmtpd.handlers.Mailbox "$PEERS/mail" > "$PEERS/smtp.log" 2>&1 &
echo $! > "$PEERS/smtp.pid"
