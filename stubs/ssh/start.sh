#!/bin/bash
# Starts Debian's openssh-server on 127.0.0.1:2222 for the Linux inventory tests (issue 8): own host key and
# sshd_config in $PEERS/ssh, pid file $PEERS/sshd.pid, and a login made for it (user itatscan, password below,
# the only user let in). The tests log in as this user.
PEERS=${PEERS:-/tmp/itat-peers}
D="$PEERS/ssh"
[ -f "$PEERS/sshd.pid" ] && kill -0 "$(cat "$PEERS/sshd.pid")" 2>/dev/null && exit 0
mkdir -p "$D" /run/sshd
id itatscan >/dev/null 2>&1 || useradd -m -s /bin/bash -c "IT asset scan test" itatscan
echo 'itatscan:Scan-2222-pw' | chpasswd
[ -f "$D/host_ed25519" ] || ssh-keygen -q -t ed25519 -N '' -f "$D/host_ed25519"
cat > "$D/sshd_config" <<CFG
Port 2222
ListenAddress 127.0.0.1
HostKey $D/host_ed25519
PidFile $PEERS/sshd.pid
AllowUsers itatscan
UsePAM yes
PasswordAuthentication yes
KbdInteractiveAuthentication yes
PermitRootLogin no
CFG
/usr/sbin/sshd -f "$D/sshd_config" -E "$PEERS/sshd.log"
