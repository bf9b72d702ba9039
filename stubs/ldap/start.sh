#!/bin/bash
# Starts the directory stand-in: Debian slapd on 127.0.0.1:3389 serving dc=contoso,dc=local (contoso.ldif, read
# anonymously) with the Windows directory names of ad.schema. Config and data in $PEERS/slapd, pid $PEERS/slapd.pid.
cd "$(dirname "$0")"
PEERS=${PEERS:-/tmp/itat-peers}
d="$PEERS/slapd"
rm -rf "$d"; mkdir -p "$d/db"
sed -e "s|@DIR@|$d|g" -e "s|@HERE@|$PWD|g" -e "s|@PEERS@|$PEERS|g" slapd.conf.in > "$d/slapd.conf"
/usr/sbin/slapadd -q -f "$d/slapd.conf" -l contoso.ldif > "$d/slapadd.log" 2>&1 || { cat "$d/slapadd.log" >&2; exit 1; }
/usr/sbin/slapd -f "$d/slapd.conf" -h ldap://127.0.0.1:3389/ > "$d/slapd.log" 2>&1
for i in $(seq 1 50); do
    ldapsearch -x -H ldap://127.0.0.1:3389 -b dc=contoso,dc=local -s base > /dev/null 2>&1 && exit 0
    sleep 0.1
done
echo "slapd did not answer on 127.0.0.1:3389 (see $d)" >&2
exit 1
