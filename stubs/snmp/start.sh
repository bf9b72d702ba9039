#!/bin/bash
# Starts the test SNMP agent (Debian snmpd) on 127.0.0.1:16161/udp from snmpd.conf.in: v1/v2c community public,
# v3 users with auth and privacy (see snmpd.conf.in). State and log in $PEERS/snmpd, pid file $PEERS/snmpd.pid.
# The SNMP code reaches it on that port when SNMP_AGENT_PORT=16161 (see stubs/snmp/SnmpSharpNet.vb).
cd "$(dirname "$0")"
PEERS=${PEERS:-/tmp/itat-peers}
d="$PEERS/snmpd"
rm -rf "$d"; mkdir -p "$d/persist"
sed -e "s|@DIR@|$d|g" -e "s|udp:127.0.0.1:161|udp:127.0.0.1:16161|" snmpd.conf.in > "$d/snmpd.conf"
/usr/sbin/snmpd -f -Lf "$d/snmpd.log" -C -c "$d/snmpd.conf" > /dev/null 2>&1 &
echo $! > "$PEERS/snmpd.pid"
for i in $(seq 1 50); do
    snmpget -v2c -c public -t 0.2 -r 0 127.0.0.1:16161 1.3.6.1.2.1.1.5.0 > /dev/null 2>&1 && exit 0
    sleep 0.1
done
echo "snmpd did not answer on 127.0.0.1:16161 (see $d/snmpd.log)" >&2
exit 1
