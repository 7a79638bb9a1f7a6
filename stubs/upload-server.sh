#!/usr/bin/env bash
# Stand-in for the upload server that FtpHelper sends to: Debian's OpenSSH server on loopback,
# port 22, with FtpHelper's account, which may only use SFTP and sees /srv/forensics-upload as
# its root (so the upload folder /TalviVelVELDANIA lands in /srv/forensics-upload/TalviVelVELDANIA).
# A line in /etc/hosts points the server's name at this machine. Its host key is upload-host-key
# beside this script, the one whose fingerprint FtpHelper expects. Run as root; needs openssh-server.
set -e
user='<SFTP_USER>'
root=/srv/forensics-upload
grep -q 'sftp.forensics-upload.example' /etc/hosts || echo '127.0.0.1 sftp.forensics-upload.example' >> /etc/hosts
id "$user" >/dev/null 2>&1 || useradd --badname -M -d / -s /usr/sbin/nologin "$user"
echo "$user:<SFTP_PASSWORD>" | chpasswd
mkdir -p "$root/TalviVelVELDANIA" /run/sshd
chown root:root "$root" && chmod 755 "$root"
chown "$user" "$root/TalviVelVELDANIA"
install -m 600 "$(dirname "$0")/upload-host-key" /run/forensics-upload-host-key
cat > /run/forensics-upload-sshd.conf <<CONF
ListenAddress 127.0.0.1:22
HostKey /run/forensics-upload-host-key
PasswordAuthentication yes
KbdInteractiveAuthentication no
UsePAM yes
Subsystem sftp internal-sftp
PidFile /run/forensics-upload-sshd.pid
Match User "$user"
    ChrootDirectory $root
    ForceCommand internal-sftp
CONF
[ -f /run/forensics-upload-sshd.pid ] && kill "$(cat /run/forensics-upload-sshd.pid)" 2>/dev/null && sleep 1
/usr/sbin/sshd -f /run/forensics-upload-sshd.conf
